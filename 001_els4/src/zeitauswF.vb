' Evaluates time-clock bookings per person and day into a list view of paired begin and end
' periods with day and month totals, and optionally into an Excel sheet through the zaexport
' component. On Shown, the person combo is filled according to Me.Tag and the month combo is
' filled from the earliest booking onward. The combo click handlers then derive the end-month and
' day choices from the start month and StartDay. cmdOk calls Show_KomGeh once per month for one
' person to get detail lines. cmdAll calls it per person and month in summary mode and feeds
' WriteExcelExport, which sets up the sheet on its first call. A nonzero MousePointer serves as
' the busy flag that the handlers check, and closing is routed through a timer so Unload can
' release state before the form actually closes.
Imports Microsoft.VisualBasic.Compatibility

Friend Class zeitauswF
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Registry value under which StartDay persists between sessions; it is read in Load and
    ''' written back in Unload.
    ''' </summary>
    Const START_DAY_KEY = "zeitauswF_StartDay"
    ''' <summary>
    ''' Passed as HorizontalAlignment to SetColValues to right-align the numeric and time columns.
    ''' </summary>
    Const xlHAlignRight = -4152

    ''' <summary>
    ''' Formatting for one sheet column, filled in InitExcelExport and handed field by field to
    ''' SetColValues; fields left at zero or Nothing are passed as they are.
    ''' </summary>
    Private Structure LocalColumnType
        Dim RowInteriorColor As Integer
        Dim ColInteriorColor As Integer
        Dim ColumnWidth As Integer
        Dim HorizontalAlignment As Integer
        Dim VerticalAlignment As Integer
        Dim FormulaR1C1 As String
        Dim NumberFormat As String
    End Structure
    ''' <summary>
    ''' Closing is deferred through this timer so the handler that requested it can return before
    ''' Unload and Close run.
    ''' </summary>
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    Private excexp As exccom4.zaexport
    ''' <summary>
    ''' excCol and excDat are used from index 1 up to the column count (39, or 44 with saldo);
    ''' excDat is the shared row buffer for the header and for every data row.
    ''' </summary>
    Private excCol() As LocalColumnType
    Private excDat() As String
    Private f1 As findlvF
    Private excDatum As String
    ''' <summary>
    ''' ulLoading during Load, ulUser after a successful Shown, ulUnload once closing is scheduled;
    ''' FormClosing only lets a close through when the mode is not ulUser.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Grand total in minutes over all summary lines, reset when a run starts with ClearList.
    ''' </summary>
    Private summeall As Integer
    ''' <summary>
    ''' Last sheet row written; cmdAll resets it to 0, so the header lands in row 1 and a value
    ''' above 0 means something was exported.
    ''' </summary>
    Private excRowIdx As Integer
    ''' <summary>
    ''' ListIndex of the end month in cbMonatJahr2, i.e. how many months follow the start month;
    ''' nonzero means the range spans several months.
    ''' </summary>
    Private mj2 As Integer
    Private excRowCount As Integer
    Private excColumnCount As Integer
    ''' <summary>
    ''' First day of the evaluation period, kept within 1 to 31 by Load.
    ''' </summary>
    Private StartDay As Integer
    Private LoadingForm As Boolean
    ''' <summary>
    ''' Set by Esc or by a database failure inside Show_KomGeh; the run loops in cmdOk and cmdAll
    ''' check it after each call.
    ''' </summary>
    Private CancelRequest As Boolean
    Private SaldoOk As Boolean
    ''' <summary>
    ''' These three flags are set per run from the modifier keys and reset when the run ends.
    ''' </summary>
    Private excInsertRow As Boolean
    Private excAppendSaldo As Boolean
    Private ShowAllDays As Boolean

    ''' <summary>
    ''' Switching to ulUnload here makes the later Close in Unload pass FormClosing instead of being
    ''' cancelled again.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Releases the find dialog, empties all combos and the list, persists StartDay and drops the
    ''' export objects, but only when the load flag is set; it then closes with mode ulUnload, so
    ''' FormClosing saves form and list view settings.
    ''' </summary>
    Public Sub Unload()
        If zeitauswF_loaded Then
            UnloadNewFindLvF(f1)
            CancelRequest = False
            cbName.Items.Clear()
            cbTag1.Items.Clear()
            cbMonatJahr1.Items.Clear()
            cbTag2.Items.Clear()
            cbMonatJahr2.Items.Clear()
            lvZA.Clear(False)
            SaveSetting(AppTitle, "Settings", START_DAY_KEY, CStr(StartDay))
            If Not excexp Is Nothing Then
                excDat = Nothing
                excCol = Nothing
                excexp = Nothing
            End If
        End If
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps 0, 11 and 13 to cursors; any other value raises error 5. While a run is busy it stays
    ''' nonzero, so every handler starting with "If MousePointer Then Exit Sub" ignores input,
    ''' including the ClickX events raised when a run sets combo ListIndex itself.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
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

    ''' <summary>
    ''' Also locks the main form els4F during a run; cmdExcel is handled separately by the callers,
    ''' and cmdEsc stays usable so a cancel can be requested.
    ''' </summary>
    Private Sub EnableControls(ByVal xbool As Boolean)
        els4F.Enabled = xbool
        cbName.Enabled = xbool
        cbTag1.Enabled = xbool
        cbMonatJahr1.Enabled = xbool
        cbTag2.Enabled = xbool
        cbMonatJahr2.Enabled = xbool
        cmdSearch.Enabled = xbool
        cmdOk.Enabled = xbool
        cmdAll.Enabled = xbool
        cmdPrint.Enabled = xbool
    End Sub

    ''' <summary>
    ''' Creates the export component; on any error it shows the class and DLL names with the error
    ''' text and returns False, which makes Shown abandon the form.
    ''' </summary>
    Private Function Create_ExcExp() As Boolean
        On Error GoTo L1
        excexp = New exccom4.zaexport
        Create_ExcExp = True
L0:
        Exit Function
L1:
        Dim e As String = Err.Description
        Dim ProgName As String = "zaexport"
        Dim dll As String = "exccom4.dll"
        MsgBoxDbg(using2S(LG(851), ProgName, dll) & vbCrLf & "(" & e & ")", vbExclamation, "")
        Resume L0
    End Function

    ''' <summary>
    ''' Reports the last error number and description recorded by the export component.
    ''' </summary>
    Private Sub ExcelErrMsg()
        Dim l1 As Integer = excexp.ErrNumber
        Dim l2 As String = excexp.ErrDescription
        MsgBox1(LG(1323) & ": " & CStr(l1) & " - " & l2, vbExclamation, "")
    End Sub

    ''' <summary>
    ''' Sizes the sheet, configures every column and writes the header row. The layout is: columns
    ''' 1–5 identity, 6–36 days 1 to 31, 37 total formula, 38 month, 39 year, and 40–44 saldo when
    ''' excAppendSaldo is set. Returns True only when all column settings and the header write
    ''' succeed.
    ''' </summary>
    Private Function InitExcelExport(ByVal jahr As Integer, ByVal monat As Integer) As Boolean
        Dim c, ColumnCount, idxday, RowsNeeded As Integer
        Dim datumstr As String
        ' Weekday of each day (1 Monday to 7 Sunday) in single-month mode; it stays 0 for
        ' multi-month ranges and for days the month does not have.
        Dim ExpTag(31) As Integer
        Dim AvailDayCount As Integer
        If excAppendSaldo Then
            ColumnCount = 44
        Else
            ColumnCount = 39
        End If
        ' ReDim to ColumnCount leaves index 0 unused; all loops run from 1.
        ReDim excCol(ColumnCount)

        excexp.ExcelSheetName = excDatum
        excexp.Protect = kennwort
        ' One row per person and month plus the header. Example: 10 persons over 3 months (mj2 =
        ' 2) gives 10 * 3 + 1 = 31 rows, and with excInsertRow 9 separator rows are added, for 40.
        idxday = mj2 + 1
        RowsNeeded = cbName.Items.Count
        RowsNeeded = RowsNeeded * idxday + 1
        If excInsertRow Then incrI(RowsNeeded, cbName.Items.Count - 1)
        excexp.ReDimRowColArray(RowsNeeded, ColumnCount)
        excRowCount = RowsNeeded
        excColumnCount = ColumnCount

        For c = 1 To 3
            excCol(c).HorizontalAlignment = xlHAlignRight
            excCol(c).ColumnWidth = 11
        Next
        c = 4
        excCol(c).ColumnWidth = 11
        c = 5
        excCol(c).ColumnWidth = 23
        excCol(c).RowInteriorColor = 12648447
        ' In a multi-month range a day column serves several months, so it gets one color and no
        ' weekday. Otherwise CDate fails for a day the month lacks, such as day 30 of February; On
        ' Error Resume Next then leaves ExpTag at 0, and that column gets color 0 and no heading.
        ' Weekdays 1–5 count into AvailDayCount, and 6 and 7 get the second color.
        For c = 6 To 36
            excCol(c).HorizontalAlignment = xlHAlignRight
            excCol(c).ColumnWidth = 4
            idxday = c - 5
            If mj2 Then
                ExpTag(idxday) = 0
                excCol(c).ColInteriorColor = 12648447
            Else
                On Error Resume Next
                datumstr = CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(idxday, 2)
                ExpTag(idxday) = Weekday(CDate(datumstr), FirstDayOfWeek.Monday)
                On Error GoTo 0
                If ExpTag(idxday) = 0 Then
                    excCol(c).ColInteriorColor = 0
                ElseIf ExpTag(idxday) < 6 Then
                    excCol(c).ColInteriorColor = 12648447
                    AvailDayCount += 1
                Else
                    excCol(c).ColInteriorColor = 14745568
                End If
            End If
            ' The [h] form lets the hours run past 24, so 1500 minutes shows as 25:00; code 31
            ' gets its own spelling of the format.
            If ExcelCountryCode = 31 Then
                excCol(c).NumberFormat = "[u]:mm"
            Else
                excCol(c).NumberFormat = "[h]:mm"
            End If
        Next
        c = 37
        excCol(c).HorizontalAlignment = xlHAlignRight
        excCol(c).ColumnWidth = 8
        excCol(c).ColInteriorColor = 8438015
        If ExcelCountryCode = 31 Then
            excCol(c).NumberFormat = "[u]:mm"
        Else
            excCol(c).NumberFormat = "[h]:mm"
        End If
        ' Column 37 sums the 31 cells to its left, offsets -31 to -1, which are columns 6 to 36.
        ' Codes 31, 33 and 49 get localized function names and reference letters; any other code
        ' gets the SUM spelling.
        Select Case ExcelCountryCode
            Case 31
                excCol(c).FormulaR1C1 = "=SOM(RK[-31]:RK[-1])"
            Case 33
                excCol(c).FormulaR1C1 = "=SOMME(LC(-31):LC(-1))"
            Case 49
                excCol(c).FormulaR1C1 = "=SUMME(ZS(-31):ZS(-1))"
            Case Else
                excCol(c).FormulaR1C1 = "=SUM(RC[-31]:RC[-1])"
        End Select
        c = 38
        excCol(c).HorizontalAlignment = xlHAlignRight
        excCol(c).ColumnWidth = 6

        c = 39
        excCol(c).HorizontalAlignment = xlHAlignRight
        excCol(c).ColumnWidth = 5

        ' Saldo columns: 40 holds working days, 41 the target per day (empty in data rows), and 42
        ' = column 40 × column 41. Column 43 points one row up and one column right, at the
        ' previous row's column 44. Column 44 = column 37 + column 43 − column 42, i.e. total plus
        ' carried saldo minus target. These formulas use the ZS notation whatever the country
        ' code.
        If excAppendSaldo Then
            c = 40
            excCol(c).HorizontalAlignment = xlHAlignRight
            excCol(c).ColumnWidth = 8

            c = 41
            excCol(c).HorizontalAlignment = xlHAlignRight
            excCol(c).ColumnWidth = 8
            excCol(c).NumberFormat = "[h]:mm"

            c = 42
            excCol(c).HorizontalAlignment = xlHAlignRight
            excCol(c).ColumnWidth = 8
            excCol(c).ColInteriorColor = 8438015
            excCol(c).NumberFormat = "[h]:mm"
            excCol(c).FormulaR1C1 = "=ZS(-2) * ZS(-1)"

            c = 43
            excCol(c).HorizontalAlignment = xlHAlignRight
            excCol(c).ColumnWidth = 10
            excCol(c).NumberFormat = "[h]:mm"
            excCol(c).FormulaR1C1 = ("=Z(-1)S(1)")

            c = 44
            excCol(c).HorizontalAlignment = xlHAlignRight
            excCol(c).ColumnWidth = 10
            excCol(c).ColInteriorColor = 12648447
            excCol(c).NumberFormat = "[h]:mm"
            excCol(c).FormulaR1C1 = ("=ZS(-7)+ZS(-1)-ZS(-2)")
        End If

        ' The first column the component rejects stops the setup with a message, and the function
        ' returns its default False.
        For c = 1 To excColumnCount
            If Not excexp.SetColValues(c, excCol(c).RowInteriorColor, _
                excCol(c).ColInteriorColor, _
                excCol(c).ColumnWidth, _
                excCol(c).HorizontalAlignment, _
                excCol(c).VerticalAlignment, _
                excCol(c).FormulaR1C1, _
                excCol(c).NumberFormat) Then
                ExcelErrMsg()
                Exit Function
            End If
        Next

        ' ReDim without Preserve empties the buffer before the header texts go in. Day headings
        ' are plain numbers for multi-month ranges; in single-month mode they are weekday name
        ' plus day, with days the month lacks left empty.
        ReDim excDat(excColumnCount)
        idxday = 0
        excDat(1) = LG(522)    'Stammnummer
        excDat(2) = LG(226)    'Stammtyp
        excDat(3) = xFeld(idxday, 1)    'Ident-Nr
        excDat(4) = xFeld(idxday, 3)    'Personal-Nr
        excDat(5) = LG(337)             'Name
        For c = 6 To 36
            idxday = c - 5  'Day
            If mj2 Then
                excDat(c) = CStr(idxday)
            Else
                If ExpTag(idxday) > 0 Then excDat(c) = wTag(ExpTag(idxday) - 1) & " " & CStr(idxday)
            End If
        Next
        excDat(37) = LG(1347)   'Gesamtzeit
        excDat(38) = LG(706)    'Monat
        excDat(39) = LG(1346)   'Jahr
        If excAppendSaldo Then
            excDat(40) = "Arb.tage (Monat)"
            excDat(41) = "Sollzeit (Tag)"
            excDat(42) = "Sollzeit (Monat)"
            excDat(43) = "Saldo (Vormonat)"
            excDat(44) = "Saldo"
        End If

        ' Each SetRowValues call writes to the next row index; a failure returns False after the
        ' message.
        incrI(excRowIdx, 1)
        If Not excexp.SetRowValues(excRowIdx, excDat) Then
            ExcelErrMsg()
            Exit Function
        End If

        Return True
    End Function

    ''' <summary>
    ''' Writes one data row for a person and month; on the first call of a run (ClearList) it first
    ''' sets up the sheet and header. mTagSum(d) holds the minutes of day d. Returns True only when
    ''' the row was written.
    ''' </summary>
    Private Function WriteExcelExport( _
        ByVal StammNr As Integer, _
        ByRef mTagSum() As Integer, _
        ByVal ClearList As Boolean, _
        ByVal jahr As Integer, _
        ByVal monat As Integer, _
        ByVal mFirstDay As Integer, _
        ByVal mLastDay As Integer) As Boolean

        Dim datumstr As String
        Dim ExpTag As Integer
        Dim i As Integer
        Dim xcolor As String
        Dim order0 As String = ""
        Dim datfield As Integer
        Dim StammAnzRows As Integer
        Dim StammAnzFlds As Integer
        Dim lowload As Boolean
        Dim lDsNr As Integer
        Dim WorkDayCount As Integer
        Dim SearchDB As String
        Dim GetStammstring As String
        Dim rFld(,) As String
        Dim xFld As String
        Dim DummyDat() As String

        If ClearList Then
            If Not InitExcelExport(jahr, monat) Then
                Exit Function
            End If
        End If
        ' Reads one row of six person fields from Stamms; if the read fails, no row is written and
        ' False is returned.
        SearchDB = "quadalin.Stamms"
        GetStammstring = "StammTyp,KartenNr,Name,Vorname,Feld1,Feld3"
        xFld = "where StammNr=" & CStr(StammNr)
        StammAnzFlds = 6
        StammAnzRows = 1
        ReDim rFld(StammAnzRows, StammAnzFlds)
        If Not ReadXRowsXFields(SearchDB, GetStammstring, xFld, order0, StammAnzFlds, StammAnzRows, rFld, 0, lDsNr, lowload, 0, 0) Then
            rFld = Nothing
            Exit Function
        End If
        excDat(1) = CStr(StammNr)
        excDat(2) = rFld(1, 2)
        excDat(3) = rFld(1, 5)
        excDat(4) = rFld(1, 6)
        excDat(5) = NameVorname(rFld(1, 3), rFld(1, 4))
        rFld = Nothing

        ' Days 1 to mLastDay get "hh:mm" from str60, or stay empty for zero minutes; WorkDayCount
        ' counts Monday to Friday over these days. In multi-month runs, Saturday and Sunday cells
        ' get a color prefix, because the column colors there do not follow weekdays.
        For i = 1 To mLastDay
            datumstr = CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(i, 2)
            On Error Resume Next
            ExpTag = Weekday(CDate(datumstr), FirstDayOfWeek.Monday)
            On Error GoTo 0
            If ExpTag > 0 And ExpTag < 6 Then incrI(WorkDayCount, 1)
            xcolor = ""
            If mj2 Then
                If ExpTag > 5 Then xcolor = "$(&H00E0FFE0)"
            End If
            datfield = i + 5
            If mTagSum(i) Then
                excDat(datfield) = xcolor & str60(mTagSum(i))
            Else
                excDat(datfield) = xcolor
            End If
        Next
        ' Days outside the range get only the color prefix and no time. Example: a period starting
        ' on day 16 of a 30-day month has mFirstDay 16 and mLastDay 30, so days 1–15 and day 31
        ' are prefixed.
        If mFirstDay > 1 Then
            For i = 1 To mFirstDay - 1
                xcolor = "$(&H0040FFFF)"
                datfield = i + 5
                excDat(datfield) = xcolor
            Next
        End If
        ' mLastDay is ByVal, so this increment only moves the start of the trailing loop.
        incrI(mLastDay, 1)
        For i = mLastDay To 31
            xcolor = "$(&H0040FFFF)"
            datfield = i + 5
            excDat(datfield) = xcolor
        Next
        ' Column 37 stays empty because its column formula computes the total.
        excDat(37) = ""
        excDat(38) = CStr(monat)
        excDat(39) = CStr(jahr)

        ' Only the working-day count is filled. Column 43 gets a single space for the first month
        ' of the range (cbMonatJahr2.ListIndex 0, which cmdAll sets per month) and is empty
        ' otherwise.
        If excAppendSaldo Then
            For i = 40 To 44
                excDat(40) = CStr(WorkDayCount)
                excDat(41) = ""
                excDat(42) = ""
                If cbMonatJahr2.ListIndex = 0 Then
                    excDat(43) = " "
                Else
                    excDat(43) = ""
                End If
                excDat(44) = ""
            Next
        End If

        ' Before the first month of every person except the first, a row whose first cell is
        ' "$(CR)" is written; it is one of the extra rows reserved in InitExcelExport.
        If excInsertRow Then
            i = cbName.ListIndex
            If i Then
                i = cbMonatJahr2.ListIndex
                If i = 0 Then
                    ReDim DummyDat(excColumnCount)
                    DummyDat(1) = "$(CR)"
                    incrI(excRowIdx, 1)
                    If Not excexp.SetRowValues(excRowIdx, DummyDat) Then
                        ExcelErrMsg()
                        Exit Function
                    End If
                    Array.Clear(DummyDat, 0, DummyDat.Length)
                End If
            End If
        End If

        incrI(excRowIdx, 1)
        If Not excexp.SetRowValues(excRowIdx, excDat) Then
            ExcelErrMsg()
            Exit Function
        End If

        Return True
    End Function

    ''' <summary>
    ''' Used when a day's first booking is an end: reads the previous day's last booking and, if its
    ''' ZE_Buchung is "1", returns its time as "HHMM00" in zeit6, otherwise an empty string. Returns
    ''' False only when a lookup sets lowref.
    ''' </summary>
    Private Function Get_ZEBuc_Before(ByVal xTag As Integer, ByVal monat As Integer, ByVal jahr As Integer, ByVal ErInfoNr As String, ByRef zeit6 As String) As Boolean
        Dim datumstr, gDatum, xfeld, order0, getstring As String
        Dim lowref As Boolean
        zeit6 = ""
        ' Steps back one day, rolling into the previous month and from month 1 into month 12 of
        ' the previous year; the day then comes from xLastDay.
        decrI(xTag, 1)
        If xTag < 1 Then
            decrI(monat, 1)
            If monat < 1 Then
                monat = 12
                decrI(jahr, 1)
            End If
            xTag = xLastDay(monat, jahr)
        End If
        datumstr = "'" & CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(xTag, 2) & "'"
        ' The date-only comparison is written per database: dbo.date for MSSQL, a cast for
        ' Firebird, and date() otherwise.
        If USE_MSSQL Then
            xfeld = "where dbo.date(EreignisDatum) = " & datumstr
        ElseIf USE_FBSQL Then
            xfeld = "where cast(EreignisDatum as date) = " & datumstr
        Else
            xfeld = "where date(EreignisDatum) = " & datumstr
        End If
        xfeld = xfeld & " and EreignisInfoNr in (" & ErInfoNr & ")"
        xfeld = xfeld & " and ZE_Buchung >0"
        ' Descending order makes the first row the day's last booking; both lookups share filter
        ' and order, so they read ZE_Buchung and EreignisDatum of that same row.
        order0 = "order by EreignisDatum desc,LfdNr desc"
        getstring = "quadalin.Ereignisse"
        gDatum = Get_FieldWithOrder(getstring, "ZE_Buchung", xfeld, order0, False, lowref)
        If lowref Then Exit Function
        If gDatum = "1" Then
            gDatum = Get_FieldWithOrder(getstring, "EreignisDatum", xfeld, order0, False, lowref)
            If lowref Then Exit Function
            ' EreignisDatum text has the hour at characters 12–13 and the minute at 15–16; seconds
            ' are set to 00 so val60 can read the value.
            zeit6 = Mid(gDatum, 12, 2) & Mid(gDatum, 15, 2) & "00"
        End If
        Return True
    End Function

    ''' <summary>
    ''' Mirror of Get_ZEBuc_Before for a day ending in an open start: reads the next day's first
    ''' booking in ascending order and returns its time only when ZE_Buchung is "2".
    ''' </summary>
    Private Function Get_ZEBuc_After(ByVal xTag As Integer, ByVal monat As Integer, ByVal jahr As Integer, ByVal mLastDay As Integer, ByVal ErInfoNr As String, ByRef zeit6 As String) As Boolean
        Dim datumstr, gDatum, xfeld, order0, Getstring As String
        Dim lowref As Boolean
        zeit6 = ""
        ' Past the month's last day it moves to day 1 of the next month, and from month 12 to
        ' month 1 of the next year.
        incrI(xTag, 1)
        If xTag > xLastDay(monat, jahr) Then
            incrI(monat, 1)
            If monat > 12 Then
                monat = 1
                incrI(jahr, 1)
            End If
            xTag = 1
        End If
        datumstr = "'" & CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(xTag, 2) & "'"
        If USE_MSSQL Then
            xfeld = "where dbo.date(EreignisDatum) = " & datumstr
        ElseIf USE_FBSQL Then
            xfeld = "where cast(EreignisDatum as date) = " & datumstr
        Else
            xfeld = "where date(EreignisDatum) = " & datumstr
        End If
        xfeld = xfeld & " and EreignisInfoNr in (" & ErInfoNr & ")"
        xfeld = xfeld & " and ZE_Buchung >0"
        order0 = "order by EreignisDatum,LfdNr"
        Getstring = "quadalin.Ereignisse"
        gDatum = Get_FieldWithOrder(Getstring, "ZE_Buchung", xfeld, order0, False, lowref)
        If lowref Then Exit Function
        If gDatum = "2" Then
            gDatum = Get_FieldWithOrder(Getstring, "EreignisDatum", xfeld, order0, False, lowref)
            If lowref Then Exit Function
            zeit6 = Mid(gDatum, 12, 2) & Mid(gDatum, 15, 2) & "00"
        End If
        Return True
    End Function

    ''' <summary>
    ''' Formats minutes as hh:mm, zero-padding hours below 100 to two digits: 125 gives "02:05", -75
    ''' gives "-01:15", 6000 gives "100:00".
    ''' </summary>
    Private Function str60(ByVal summe As Integer) As String
        Dim sign As String = ""
        If summe < 0 Then
            sign = "-"
            summe = Math.Abs(summe)
        End If
        Dim h As Integer = summe \ 60
        Dim m As Integer = (summe Mod 60)
        Dim hh As String
        If h > 99 Then
            hh = CStr(h)
        Else
            hh = str0(h, 2)
        End If
        Dim mm As String = str0(m, 2)
        Return sign & hh & ":" & mm
    End Function

    ''' <summary>
    ''' Reads an HHMMSS number as minutes and drops the seconds: "153000" gives 15 * 60 + 30 = 930,
    ''' "090000" gives 540; a negative input keeps its sign.
    ''' </summary>
    Private Function val60(ByVal z As String) As Integer
        Dim v As Integer = valI(z)
        Dim n As Boolean = v < 0
        If n Then v = Math.Abs(v)
        Dim h As Integer = v \ 10000
        Dim m As Integer = (v \ 100) Mod 100
        v = h * 60 + m
        If n Then val60 = -v Else val60 = v
    End Function

    ''' <summary>
    ''' February gets 29 when the year is divisible by 4, otherwise 28; a month outside 1 to 12
    ''' returns 0.
    ''' </summary>
    Private Function xLastDay(ByVal monat As Integer, ByVal jahr As Integer) As Integer
        Select Case monat
            Case 2
                If jahr Mod 4 Then
                    xLastDay = 28
                Else
                    xLastDay = 29
                End If
            Case 4, 6, 9, 11
                xLastDay = 30
            Case 1, 3, 5, 7, 8, 10, 12
                xLastDay = 31
        End Select
    End Function

    ''' <summary>
    ''' Fills cbName with every person whose Stammtyp is in StammtypenSelect and who has
    ''' ZE_Buchung_Ok=1, ordered by name. The count is read first to size the array, and ItemData
    ''' holds the StammNr that Show_KomGeh looks up. It returns quietly on a read failure or when
    ''' there are no rows.
    ''' </summary>
    Private Sub Get_StammZA()
        Dim rows, lDsNr As Integer
        Dim lowref As Boolean
        Dim fields As Integer
        Dim lowload As Boolean
        Dim anz As Integer
        Dim StammNr As Integer
        Dim rFld(,) As String    'Array in dem die Daten direkt eingelesen werden
        Dim Getstring, gfelder, xfeld, order0 As String

        Getstring = "quadalin.Stamms"
        gfelder = "StammNr,KartenNr,Name,Vorname"
        xfeld = "where stammtyp in (" & StammtypenSelect & ")"
        xfeld = xfeld & " and ZE_Buchung_Ok=1"
        order0 = "order by Name,Vorname"
        rows = Get_Count(Getstring, xfeld, 1, lowref)
        If lowref Then Exit Sub
        fields = 4 'Anzahl Felder
        ReDim rFld(rows, fields)
        CheckMandant = True
        If Not ReadXRowsXFields(Getstring, gfelder, xfeld, order0, fields, rows, rFld, 100, lDsNr, lowload, 0, 0) Then
            rFld = Nothing
            Exit Sub
        End If
        If lDsNr = 0 Then
            rFld = Nothing
            Exit Sub
        End If
        For anz = 1 To lDsNr
            StammNr = valI(rFld(anz, 1))
            cbName.Items.Add(New VB6.ListBoxItem(KartenName20(StammNr, rFld(anz, 2), NameVorname(rFld(anz, 3), rFld(anz, 4))), StammNr))
            ' Every 20 items the message loop runs, so the form stays responsive during long
            ' lists.
            If anz Mod 20 = 0 Then Application.DoEvents()
        Next
        rFld = Nothing
    End Sub

    ''' <summary>
    ''' Adds one "  MM.YYYY" entry per month, from the month of the earliest booking through the
    ''' current month. The two leading spaces are why the handlers read the month with Mid(…,3,2)
    ''' and the year with Mid(…,6,4).
    ''' </summary>
    Private Sub Fill_MonatJahr()
        cbMonatJahr1.Items.Clear()
        cbMonatJahr2.Items.Clear()
        Dim maxrangebis As Integer
        Dim maxrangevon As Integer
        Dim xfeld As String
        Dim gDatum As String
        Dim lowref As Boolean
        Dim Getstring, Gfeld As String

        Getstring = "quadalin.Ereignisse"
        Gfeld = "min(EreignisDatum)"
        xfeld = "where ZE_Buchung >0"

        gDatum = Get_Field(Getstring, Gfeld, xfeld, lowref, False)
        ' With no bookings the combo stays empty, and Shown reports that.
        If lowref Or gDatum = "" Then Exit Sub
        maxrangevon = Date10ToInteger(DateDbToGr(Mid(gDatum, 1, 10)))
        maxrangebis = DateToInteger()
        If maxrangevon > maxrangebis Then Exit Sub

        Dim ItemIdx, YearThisMonth, MonthThisMonth As Integer
        YearThisMonth = valI(Mid(gDatum, 1, 4))
        MonthThisMonth = valI(Mid(gDatum, 6, 2))

        Dim xDate As String
        Dim xMonth, xYear As Integer
        ' DateString has the form MM-dd-yyyy, so the month is characters 1–2 and the year
        ' characters 7–10.
        xDate = DateString
        xYear = valI(Mid(xDate, 7, 4))
        xMonth = valI(Mid(xDate, 1, 2))

        ' Stops at the current month and selects it. When StartDay > 1 it selects the month
        ' before, so the default period runs from the start day to the day before it in the
        ' current month; MaxI keeps a single-entry list at index 0.
        Do
            ItemIdx = cbMonatJahr1.Items.Add("  " & str0(MonthThisMonth, 2) & "." & CStr(YearThisMonth))
            If MonthThisMonth = xMonth And YearThisMonth = xYear Then
                If (StartDay > 1) Then
                    cbMonatJahr1.ListIndex = MaxI(0, ItemIdx - 1)
                Else
                    cbMonatJahr1.ListIndex = ItemIdx
                End If
                Exit Do
            End If
            MonthThisMonth = MonthThisMonth + 1
            If MonthThisMonth > 12 Then
                MonthThisMonth = 1
                YearThisMonth = YearThisMonth + 1
            End If
        Loop
    End Sub

    ''' <summary>
    ''' For each day from mFirstDay to mLastDay of one month, reads the selected person's bookings
    ''' in time order and pairs starts with ends into periods, summing minutes per day and month. In
    ''' detail mode it writes one list line per period. With OnlyMonthResult it writes one month
    ''' line and hands the day totals to WriteExcelExport. Any database failure sets CancelRequest.
    ''' </summary>
    Private Sub Show_KomGeh(ByVal jahr As Integer, _
                            ByVal monat As Integer, _
                            ByVal mFirstDay As Integer, _
                            ByVal mLastDay As Integer, _
                            ByVal ClearList As Boolean, _
                            ByVal OnlyMonthResult As Boolean, _
                            ByRef DisplayResult As Boolean)
        Dim j As Integer
        ' Day totals in minutes, indexed by day 1 to 31, that are passed on to the Excel row.
        Dim mTagSumm(31) As Integer
        Dim xdate As Date
        Dim gdauer, gbeginn, ende As Integer
        Dim gzeit, ggrenze As Integer
        Dim merkbeginn As Integer
        Dim merkende As Integer
        Dim TagSumme As Integer
        Dim MonatSumme As Integer
        Dim BuchungDauer As Integer
        Dim zeit6 As String
        Dim ANr1 As Integer
        Dim ANr2 As Integer
        Dim xrows As Integer
        Dim CancelReading As Boolean
        Dim lowref As Boolean
        Dim lowref2 As Boolean
        Dim AreaChanged As Boolean
        Dim nvl As Boolean
        Dim irow As Integer
        Dim idx As Integer
        Dim SelLine As Integer
        Dim objLi As ListViewItem
        Dim stammname As String
        Dim InfoList As String
        Dim szzp1, szzp2 As String
        Dim SelectedStammNr As Integer
        Dim gInfoNr As String = ""
        Dim ergebnisfeld As String
        Dim stammidx As Integer
        Dim MeldungText As String
        Dim searchAreaZE As String
        Dim gStammDesc As String = ""
        Dim datumstr0Mon2, datumstr1, zstr1, jDayOfweekW, sstr0 As String
        Dim jDayOfweek As Integer
        Dim rFld2() As String

        ' Without a selected person or start month there is nothing to evaluate, so the form is
        ' closed through the timer.
        If cbName.ListIndex = -1 Or cbMonatJahr1.ListIndex = -1 Then
            StartUnloadTimer()
            Exit Sub
        End If
        objLi = Nothing
        stammname = ""

        ' ClearList is true only for the first call of a run; it empties the list and the grand
        ' total.
        If ClearList Then
            lvZA.Clear(False)
            summeall = 0
            Application.DoEvents()
        End If
        ' Separator lines with excInsertRow: in summary mode before the first month of each person
        ' except the first; in a multi-month ShowAllDays detail run before each month after the
        ' first.
        If excInsertRow Then
            If OnlyMonthResult Then
                idx = cbName.ListIndex
                If idx Then
                    idx = cbMonatJahr2.ListIndex
                    If idx = 0 Then
                        objLi = lvZA.ListItems.Add("")
                        SelLine = objLi.Index
                        lvZA.xSubItems(SelLine, 7) = ""
                    End If
                End If
            ElseIf mj2 Then
                If ShowAllDays Then
                    idx = cbMonatJahr2.ListIndex
                    If idx > 0 Then
                        objLi = lvZA.ListItems.Add("")
                        SelLine = objLi.Index
                        lvZA.xSubItems(SelLine, 7) = ""
                    End If
                End If
            End If
        End If

        ' InfoList becomes a comma list of the person's EreignisInfoNr values for the IN filter:
        ' MSSQL and Firebird build it with Get_FieldList, others use a list() aggregate. Without
        ' infos, summary mode jumps straight to a zero month line, ShowAllDays uses "-1" so the IN
        ' clause stays non-empty and empty day lines still appear, and detail mode returns with no
        ' lines.
        stammidx = cbName.ListIndex
        SelectedStammNr = cbName.ItemData(stammidx)
        gStammDesc = cbName.List(stammidx)
        searchAreaZE = "quadalin.Ereignis_Infos"
        szzp1 = "where StammNr=" & CStr(SelectedStammNr)
        If USE_MSSQL Or USE_FBSQL Then
            ergebnisfeld = "EreignisInfoNr"
            InfoList = Get_FieldList(searchAreaZE, ergebnisfeld, szzp1, lowref, False)
        Else
            ergebnisfeld = "list(EreignisInfoNr)"
            InfoList = Get_Field(searchAreaZE, ergebnisfeld, szzp1, lowref, False)
        End If
        If lowref Then GoTo aCancel
        If InfoList = "" Then
            If OnlyMonthResult Then
                GoTo nomonth
            ElseIf ShowAllDays Then
                InfoList = "-1"
            Else
                Exit Sub
            End If
        End If

        searchAreaZE = "quadalin.VEreignisse"
        ergebnisfeld = "EreignisInfo,Ereignisdatum,ZE_Buchung"
        ' Per day, three forms of the date are built: an SQL literal, dd.mm.yyyy for display, and
        ' a weekday name from wTag, where Monday is index 0.
        For j = mFirstDay To mLastDay
            datumstr0Mon2 = "'" & CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(j, 2) & "'"
            zstr1 = str0(j, 2) & "." & str0(monat, 2) & "." & CStr(jahr)
            datumstr1 = CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(j, 2)
            xdate = CDate(datumstr1)
            jDayOfweek = Weekday(xdate, FirstDayOfWeek.Monday)
            jDayOfweekW = wTag(jDayOfweek - 1)
            If USE_MSSQL Then
                szzp1 = "where dbo.date(EreignisDatum) = " & datumstr0Mon2
            ElseIf USE_FBSQL Then
                szzp1 = "where cast(EreignisDatum as date) = " & datumstr0Mon2
            Else
                szzp1 = "where date(EreignisDatum) = " & datumstr0Mon2
            End If
            szzp1 = szzp1 & " and EreignisInfoNr in (" & InfoList & ")"
            If USE_FBSQL Then
                szzp1 = szzp1 & " and ZE_Buchung in (1,2,3,4)"
            Else
                szzp1 = szzp1 & " and ZE_Buchung >0"
            End If
            szzp2 = "order by EreignisDatum, LfdNr"

            'InitialValues
            TagSumme = 0
            ' merkbeginn -1 means no period is open. ANr1 caps the rows read per day, and rFld2(1
            ' to 3) receives EreignisInfo, Ereignisdatum and ZE_Buchung.
            merkbeginn = -1
            merkende = -1
            ANr1 = 32760    'Maximum rows in Array (real rows - 1)
            ANr2 = 3        'Array columns num (0 to ANr2)
            irow = 0

            ' Each day runs as prepared statement S3 with cursor C3; aFehler closes and drops both
            ' so the next day can reuse the names.
            sstr0 = "prepare S3 from select " & ergebnisfeld
            sstr0 = sstr0 & " from " & searchAreaZE
            sstr0 = sstr0 & " " & szzp1
            sstr0 = sstr0 & " " & szzp2

            ' The following line is needed for firebird scripts
            If USE_FBSQL Then sstr0 = Replace(sstr0, "quadalin.", "", 1, 1, CompareMethod.Text)

            If Not SendWsqlExec(sstr0, xrows, 3, lowref2, "") Then GoTo aCancel
            If Not SendWsqlExec("DECLARE C3 CURSOR FOR S3", xrows, 0, lowref2, "") Then GoTo aCancel
            If Not SendWsqlExec("OPEN C3", xrows, 0, lowref2, sstr0) Then GoTo aCancel

            ReDim rFld2(ANr2)
' irow counts fetched rows. When FetchSqlDb returns False the day ends and irow is stepped back,
' so irow = 0 afterwards means the day had no bookings. Passing the row cap ends the day with a
' message naming it.
a1:
            If OnlyMonthResult Then Application.DoEvents()
            irow = irow + 1
            If irow > ANr1 Then    'Timeover
                CancelReading = True
                GoTo aFehler
            End If
            If Not FetchSqlDb(ANr2, rFld2, 3, 100, lowref2, 0) Then
                irow = irow - 1
                GoTo aFehler
            End If

            ' In detail mode without ShowAllDays, a blank line goes before each day's first
            ' booking unless the list is still empty, which separates the days.
            If OnlyMonthResult = False Then
                If ShowAllDays Then
                    GoTo rowfound
                End If
                If irow = 1 Then
                    If lvZA.Count > 0 Then
                        objLi = lvZA.ListItems.Add("")
                        SelLine = objLi.Index
                        lvZA.xSubItems(SelLine, 7) = ""
                    End If
                End If
            End If
rowfound:

            ' The booking time becomes "HHMM00" for val60, the line's name column comes from the
            ' booking's EreignisInfo, and ende holds the booking code. nvl and AreaChanged are
            ' reset per row, so after the loop they describe the last booking only.
            zeit6 = Mid(rFld2(2), 12, 2) & Mid(rFld2(2), 15, 2) & "00"
            stammname = rFld2(1)
            ende = valI(rFld2(3))
            nvl = False
            AreaChanged = False

            ' With no open period, codes 1, 3 and 4 open one at this time; any other code is an
            ' end without a start and is shown with "--:--" as begin.
            Select Case merkbeginn
                Case -1
                    If OnlyMonthResult = False Then
                        objLi = lvZA.ListItems.Add(stammname)
                        SelLine = objLi.Index
                        lvZA.xSubItems(SelLine, 1) = jDayOfweekW
                        lvZA.xSubItems(SelLine, 2) = zstr1
                        lvZA.xSubItems(SelLine, 7) = ""
                    End If
                    Select Case ende
                        Case 1, 3, 4
                            merkbeginn = val60(zeit6)
                            If OnlyMonthResult = False Then lvZA.xSubItems(SelLine, 3) = Mid(rFld2(2), 12, 5)
                            AreaChanged = True
                        Case Else
                            If OnlyMonthResult = False Then
                                lvZA.xSubItems(SelLine, 3) = "--:--"
                                lvZA.xSubItems(SelLine, 4) = Mid(rFld2(2), 12, 5)
                                lvZA.xSubItems(SelLine, 5) = objLi.SubItems(3).Text
                                lvZA.xSubItems(SelLine, 6) = str60(TagSumme)
                                lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
                            End If
                            ' When the day's first booking is such an end at or before 09:00, and
                            ' the previous day's last booking was a start at or after 15:00, the
                            ' period is treated as overnight. The minutes from midnight are then
                            ' counted on this day and the line shows "(00:00)". Example: end at
                            ' 06:15 adds 375 minutes.
                            If irow = 1 Then
                                gbeginn = val60(zeit6)
                                gdauer = val60("090000")
                                If gbeginn <= gdauer Then
                                    If Get_ZEBuc_Before(j, monat, jahr, InfoList, gInfoNr) = False Then GoTo aCancel
                                    If Len(gInfoNr) = 6 Then
                                        gzeit = val60(gInfoNr)
                                        ggrenze = val60("150000")
                                        If gzeit >= ggrenze Then
                                            BuchungDauer = gbeginn
                                            TagSumme = TagSumme + BuchungDauer
                                            MonatSumme = MonatSumme + BuchungDauer
                                            If OnlyMonthResult = False Then
                                                lvZA.xSubItems(SelLine, 3) = "(00:00)"
                                                lvZA.xSubItems(SelLine, 4) = Mid(rFld2(2), 12, 5)
                                                lvZA.xSubItems(SelLine, 5) = str60(BuchungDauer)
                                                lvZA.xSubItems(SelLine, 6) = str60(TagSumme)
                                                lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                ' With a period open, codes 2, 3 and 4 close it: 07:30 to 12:00 gives 720 − 450 =
                ' 270, shown "04:30". Code 2 leaves nothing open. Codes 3 and 4 open a new period
                ' at the same minute on a new line, and nvl marks that line so it is removed if no
                ' booking follows.
                Case Else
                    Select Case ende
                        Case 2, 3, 4
                            merkende = val60(zeit6)
                            BuchungDauer = merkende - merkbeginn

                            TagSumme = TagSumme + BuchungDauer
                            MonatSumme = MonatSumme + BuchungDauer
                            If OnlyMonthResult = False Then
                                lvZA.xSubItems(SelLine, 4) = Mid(rFld2(2), 12, 5)
                                lvZA.xSubItems(SelLine, 5) = str60(BuchungDauer)
                                lvZA.xSubItems(SelLine, 6) = str60(TagSumme)
                                lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
                            End If

                            Select Case ende
                                Case 2
                                    merkbeginn = -1
                                    merkende = -1
                                Case Else
                                    If OnlyMonthResult = False Then
                                        objLi = lvZA.ListItems.Add(stammname)
                                        SelLine = objLi.Index
                                        lvZA.xSubItems(SelLine, 1) = jDayOfweekW
                                        lvZA.xSubItems(SelLine, 2) = zstr1
                                        lvZA.xSubItems(SelLine, 3) = Mid(rFld2(2), 12, 5)
                                        lvZA.xSubItems(SelLine, 7) = ""
                                    End If
                                    nvl = True
                                    merkbeginn = merkende
                            End Select
                        ' A further start while a period is open closes the previous line with
                        ' "--:--" as end and no minutes counted, then begins a new line at this
                        ' booking.
                        Case Else
                            merkbeginn = val60(zeit6)
                            If OnlyMonthResult = False Then
                                lvZA.xSubItems(SelLine, 4) = "--:--"
                                lvZA.xSubItems(SelLine, 5) = objLi.SubItems(4).Text
                                lvZA.xSubItems(SelLine, 6) = str60(TagSumme)
                                lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
                                objLi = lvZA.ListItems.Add(stammname)
                                SelLine = objLi.Index
                                lvZA.xSubItems(SelLine, 1) = jDayOfweekW
                                lvZA.xSubItems(SelLine, 2) = zstr1
                                lvZA.xSubItems(SelLine, 3) = Mid(rFld2(2), 12, 5)
                                lvZA.xSubItems(SelLine, 7) = ""
                            End If
                            AreaChanged = True
                    End Select
            End Select
            GoTo a1

' Reached after the last row, the row cap or a failed fetch; in each case cursor C3 is closed and
' S3 dropped.
aFehler:
            If CancelReading Then
                CancelReading = False
                MeldungText = using1S(LG(692), zstr1) & vbCrLf
                MeldungText = MeldungText & LG(693)
                BeepZ()
                MsgBox1(MeldungText, vbExclamation, "")
            End If
            Call SendWsqlExec("CLOSE C3", xrows, 0, lowref2, "")
            Call SendWsqlExec("DROP STATEMENT S3", xrows, 0, lowref2, "")
            ' A line opened by a trailing code 3 or 4 with nothing after it is removed; a period
            ' opened by the day's last booking gets "--:--" as end and the current sums.
            If OnlyMonthResult = False Then
                If nvl Then
                    lvZA.ListItems.RemoveAt(SelLine)
                ElseIf AreaChanged Then
                    lvZA.xSubItems(SelLine, 4) = "--:--"
                    lvZA.xSubItems(SelLine, 5) = objLi.SubItems(4).Text
                    lvZA.xSubItems(SelLine, 6) = str60(TagSumme)
                    lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
                End If
            End If
            ' If the day ends on a code 1 at or after 15:00 and the next day's first booking is a
            ' 2 at or before 09:00, the minutes up to midnight are counted here and shown as
            ' "(24:00)". Example: start 22:30 = 1350, and 1440 − 1350 = 90, shown "01:30"; the
            ' part after midnight is counted on the next day by the "(00:00)" branch.
            If AreaChanged Then
                If ende = 1 Then
                    gzeit = merkbeginn
                    ggrenze = val60("150000")
                    If gzeit >= ggrenze Then
                        If Get_ZEBuc_After(j, monat, jahr, mLastDay, InfoList, gInfoNr) = False Then GoTo aCancel
                        If Len(gInfoNr) = 6 Then
                            gbeginn = val60(gInfoNr)
                            gdauer = val60("090000")
                            If gbeginn <= gdauer Then
                                BuchungDauer = 24 * 60 - gzeit
                                TagSumme = TagSumme + BuchungDauer
                                MonatSumme = MonatSumme + BuchungDauer
                                If OnlyMonthResult = False Then
                                    lvZA.xSubItems(SelLine, 4) = "(24:00)"
                                    lvZA.xSubItems(SelLine, 5) = str60(BuchungDauer)
                                    lvZA.xSubItems(SelLine, 6) = str60(TagSumme)
                                    lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            nvl = False
            AreaChanged = False
            '--------------
            If OnlyMonthResult = False Then
                ' With ShowAllDays, a day without bookings still gets a line with "--:--" and the
                ' running sums; the name comes from Get_StammDesc when no booking has supplied one
                ' yet.
                If ShowAllDays Then
                    If irow = 0 Then
                        If stammname = "" Then
                            stammname = Get_StammDesc(SelectedStammNr, lowref)
                            If lowref Then GoTo aCancel
                        End If
                        objLi = lvZA.ListItems.Add(stammname)
                        SelLine = objLi.Index
                        lvZA.xSubItems(SelLine, 1) = jDayOfweekW
                        lvZA.xSubItems(SelLine, 2) = zstr1
                        lvZA.xSubItems(SelLine, 3) = "--:--"
                        lvZA.xSubItems(SelLine, 4) = objLi.SubItems(3).Text
                        lvZA.xSubItems(SelLine, 5) = objLi.SubItems(4).Text
                        lvZA.xSubItems(SelLine, 6) = str60(TagSumme)
                        lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
                    End If
                End If
            End If
            '--------------
            mTagSumm(j) = TagSumme
        Next

' Summary mode adds one line per person and month with the month total and adds that total to
' summeall. On the run's last call (DisplayResult) it also adds a dash line and the grand total.
nomonth:
        If OnlyMonthResult Then
            objLi = lvZA.ListItems.Add(gStammDesc)
            SelLine = objLi.Index
            lvZA.xSubItems(SelLine, 2) = str0(monat, 2) & "." & CStr(jahr)
            For idx = 3 To 6
                lvZA.xSubItems(SelLine, idx) = "--:--"
            Next
            lvZA.xSubItems(SelLine, 7) = str60(MonatSumme)
            summeall = summeall + MonatSumme
            If DisplayResult Then
                objLi = lvZA.ListItems.Add("")
                SelLine = objLi.Index
                lvZA.xSubItems(SelLine, 7) = StringS("-", 10)
                objLi = lvZA.ListItems.Add(LG(694))
                SelLine = objLi.Index
                lvZA.xSubItems(SelLine, 7) = str60(summeall)
            End If

            objLi.EnsureVisible()
            objLi.Selected = True
            objLi.Selected = False
            Application.DoEvents()
        Else
            ' Detail mode scrolls to the last line and focuses the list, with errors suppressed
            ' around it.
            If lvZA.Count > 0 Then
                On Error Resume Next
                lvZA.ListItems.Item(0).Selected = False
                objLi = lvZA.ListItems.Item(lvZA.ListItems.Count - 1)
                SelLine = objLi.Index
                objLi.EnsureVisible()
                objLi.Selected = True
                objLi.Selected = False
                xSetFocus(lvZA, False)
                On Error GoTo 0
            End If
        End If
        ' The Excel row is written only in summary mode with Excel available; a write failure
        ' cancels the run.
        If OnlyMonthResult And ExcelAvailable Then
            mTagSumm(0) = MonatSumme
            If WriteExcelExport(SelectedStammNr, mTagSumm, ClearList, jahr, monat, mFirstDay, mLastDay) = False Then GoTo aCancel
        End If
        Exit Sub

aCancel:
        CancelRequest = True
    End Sub

    ''' <summary>
    ''' A new start month clears the results and offers the start month plus up to 11 following
    ''' months as end months, then lists the start month's days. If StartDay exceeds the month, for
    ''' example 31 in a 30-day month, the last day is selected. Setting cbMonatJahr2.ListIndex
    ''' raises its ClickX, which builds the end days; with StartDay &gt; 1 the second entry is
    ''' chosen where one exists (MinI).
    ''' </summary>
    Private Sub cbMonatJahr1_ClickX() Handles cbMonatJahr1.ClickX
        Dim JahrBis As Integer
        Dim tag As Integer
        Dim ttt As Integer
        Dim item1 As Integer
        Dim ival As Integer
        Dim Selidx As Integer
        If MousePointer Then Exit Sub
        If lvZA.Count > 0 Then lvZA.Clear(False)
        If cbMonatJahr1.Items.Count = 0 Then Exit Sub
        cbMonatJahr2.Items.Clear()
        Selidx = cbMonatJahr1.ListIndex
        cbMonatJahr2.AddItem(cbMonatJahr1.List(Selidx), -1)
        For ival = 2 To 12
            incrI(Selidx, 1)
            If Selidx = cbMonatJahr1.Items.Count Then Exit For
            cbMonatJahr2.AddItem(cbMonatJahr1.List(Selidx), -1)
        Next

        cbTag1.Items.Clear()
        Selidx = cbMonatJahr1.ListIndex
        item1 = valI(Mid(cbMonatJahr1.List(Selidx), 3, 2))
        JahrBis = valI(Mid(cbMonatJahr1.List(Selidx), 6, 4))
        ttt = xLastDay(item1, JahrBis)
        For ival = 1 To ttt
            tag = cbTag1.AddItem(str0(ival, 2), -1)
            If ival = StartDay Then cbTag1.ListIndex = tag
        Next
        If cbTag1.ListIndex = -1 Then
            If cbTag1.ListCount > 0 Then cbTag1.ListIndex = cbTag1.ListCount - 1
        End If
        If StartDay > 1 Then
            cbMonatJahr2.ListIndex = MinI(1, cbMonatJahr2.ListCount - 1)
        Else
            cbMonatJahr2.ListIndex = 0
        End If

        cmdExcel.Enabled = False
    End Sub

    ''' <summary>
    ''' End days start at the chosen start day when end and start month are the same, otherwise at
    ''' 1. Day StartDay − 1 is preselected, giving a period such as day 16 to day 15; when that day
    ''' is not listed (StartDay 1, or beyond the month), the last day is selected.
    ''' </summary>
    Private Sub cbMonatJahr2_ClickX() Handles cbMonatJahr2.ClickX
        Dim Von As Integer
        Dim i As Integer
        Dim JaBis As Integer
        Dim mDayLast, MonatBis As Integer
        Dim idx As Integer

        If MousePointer Then Exit Sub
        If lvZA.Count > 0 Then lvZA.Clear(False)
        cbTag2.Items.Clear()
        idx = cbMonatJahr2.ListIndex
        MonatBis = valI(Mid(cbMonatJahr2.List(idx), 3, 2))
        JaBis = valI(Mid(cbMonatJahr2.List(idx), 6, 4))
        If cbMonatJahr1.List(cbMonatJahr1.ListIndex) = cbMonatJahr2.List(idx) Then
            Von = MaxI(1, valI(cbTag1.List(cbTag1.ListIndex)))
        Else
            Von = 1
        End If
        mDayLast = xLastDay(MonatBis, JaBis)
        For i = Von To mDayLast
            idx = cbTag2.AddItem(str0(i, 2), -1)
            If i = StartDay - 1 Then cbTag2.ListIndex = idx
        Next
        If cbTag2.ListIndex = -1 Then
            If cbTag2.ListCount > 0 Then cbTag2.ListIndex = cbTag2.ListCount - 1
        End If

        cmdExcel.Enabled = False
    End Sub

    ''' <summary>
    ''' Another person invalidates both the shown lines and the exportable sheet.
    ''' </summary>
    Private Sub cbName_ClickX() Handles cbName.ClickX
        If MousePointer Then Exit Sub
        If lvZA.Count > 0 Then lvZA.Clear(False)
        cmdExcel.Enabled = False
    End Sub

    ''' <summary>
    ''' The chosen start day becomes StartDay, which Unload persists, and the end days are rebuilt
    ''' to match.
    ''' </summary>
    Private Sub cbTag1_ClickX() Handles cbTag1.ClickX
        Dim idx As Integer
        If MousePointer Then Exit Sub
        idx = cbTag1.ListIndex
        If idx < 0 Then Exit Sub
        StartDay = MaxI(1, valI(VB6.GetItemString(cbTag1, idx)))
        cbMonatJahr2_ClickX()
    End Sub

    ''' <summary>
    ''' Summary run over every person in cbName and every month of the range. Key code 16 (Shift)
    ''' adds separator rows, and 17 (Ctrl) together with the DisplayZASaldo setting adds the saldo
    ''' columns. The combo ListIndex changes in the loop do not trigger their handlers, because
    ''' MousePointer is 11.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAll.Click
        Dim j As Integer
        Dim Jahr, i As Integer
        Dim monat As Integer
        Dim Von, Bis As Integer
        Dim idx As Integer

        If MousePointer Then Exit Sub
        MousePointer = 11
        EnableControls(False)
        CancelRequest = False
        excInsertRow = SpecialKeyPressed(16)
        excAppendSaldo = SpecialKeyPressed(17) And SaldoOk
        excRowIdx = 0
        cmdExcel.Enabled = False
        xSetFocus(lvZA, False)

        ' The sheet name is the trimmed start month, or "start-end" when the range spans several
        ' months.
        mj2 = cbMonatJahr2.ListIndex
        excDatum = Trim(cbMonatJahr1.List(cbMonatJahr1.ListIndex))
        If mj2 Then excDatum = excDatum & "-" & Trim(cbMonatJahr2.List(cbMonatJahr2.ListIndex))

        If ExcelAvailable Then
            ' Runs with more than 2400 person-month rows are refused; for example 250 persons over
            ' 12 months gives 3000.
            If cbName.ListCount * (mj2 + 1) > 2400 Then
                MsgBox1(LG(315) & vbCrLf & LG(1262), vbExclamation, "")
                GoTo bailout
            End If
        End If

        ' The first month starts at the cbTag1 day, the last month ends at the cbTag2 day, and
        ' months in between are whole. The first call (ClearList) sets up the export, and the last
        ' call (DisplayResult) adds the grand total.
        For i = 0 To cbName.ListCount - 1
            cbName.ListIndex = i
            For idx = 0 To mj2
                cbMonatJahr2.ListIndex = idx
                j = cbMonatJahr2.ListIndex
                monat = valI(Mid(cbMonatJahr2.List(j), 3, 2))
                Jahr = valI(Mid(cbMonatJahr2.List(j), 6, 4))
                Von = 1
                Bis = xLastDay(monat, Jahr)
                If idx = 0 Then
                    Von = MaxI(1, valI(cbTag1.List(cbTag1.ListIndex)))
                End If
                If idx = mj2 Then
                    Bis = MaxI(1, valI(cbTag2.List(cbTag2.ListIndex)))
                End If
                Show_KomGeh(Jahr, monat, Von, Bis, (i = 0 And idx = 0), True, (i = cbName.ListCount - 1 And idx = mj2))
                If CancelRequest Then
                    MsgBox1(LG(695) & " ...", vbInformation, "")
                    cbMonatJahr2.ListIndex = mj2
                    GoTo bailout
                End If
            Next
        Next
        ' Export is offered only when at least the header row was written.
        cmdExcel.Enabled = excRowIdx > 0

' Both the normal end and a cancel pass through here, so controls and key flags are always
' restored.
bailout:
        EnableControls(True)
        excAppendSaldo = False
        excInsertRow = False
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Sets CancelRequest for the running loop's next check; while busy it only beeps, otherwise it
    ''' hides the form.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        CancelRequest = True
        If MousePointer Then BeepZ() : Exit Sub
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Shows the sheet built by the last cmdAll run unless Excel is reported busy; on failure the
    ''' form comes to the front before the error message.
    ''' </summary>
    Private Sub cmdExcel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExcel.Click
        Dim msg As String

        If MousePointer Then Exit Sub
        MousePointer = 11
        EnableControls(False)
        cmdExcel.Enabled = False

        If ExcelBusyCheck() Then
            MsgBox1(LG(269), vbInformation, "")
        Else
            With excexp
                If Not .ShowExcelSheet(False, 2, 6, 37, True) Then
                    msg = using1I(LG(772), .ErrNumber) & vbCrLf & .ErrDescription
                    SetForegroundWindow(Me.Handle.ToInt32)
                    MsgBoxDbg(msg, vbExclamation, "")
                End If
            End With
        End If

        cmdExcel.Enabled = True
        EnableControls(True)
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Detail run for the selected person, month by month. Key code 16 adds separator lines and 17
    ''' sets ShowAllDays, and only the first month's call clears the list. DoEvents between months
    ''' lets Esc set CancelRequest. An empty result is reported with the name and range.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim j As Integer
        Dim MonatBis As Integer
        Dim JahrBis As Integer
        Dim VonTag As Integer, BisTag As Integer
        Dim idx As Integer
        Dim s1 As String
        Dim mstr As String

        If MousePointer Then Exit Sub
        MousePointer = 11
        EnableControls(False)
        CancelRequest = False
        excInsertRow = SpecialKeyPressed(16)
        ShowAllDays = SpecialKeyPressed(17)
        excRowIdx = 0
        cmdExcel.Enabled = False
        xSetFocus(lvZA, False)

        mj2 = cbMonatJahr2.ListIndex
        For idx = 0 To mj2
            cbMonatJahr2.ListIndex = idx
            j = cbMonatJahr2.ListIndex
            MonatBis = valI(Mid(cbMonatJahr2.List(j), 3, 2))
            JahrBis = valI(Mid(cbMonatJahr2.List(j), 6, 4))
            VonTag = 1
            BisTag = xLastDay(MonatBis, JahrBis)
            If idx = 0 Then
                VonTag = MaxI(1, valI(cbTag1.List(cbTag1.ListIndex)))
            End If
            If idx = mj2 Then
                BisTag = MaxI(1, valI(cbTag2.List(cbTag2.ListIndex)))
            End If
            Show_KomGeh(JahrBis, MonatBis, VonTag, BisTag, idx = 0, False, False)
            If idx < mj2 Then
                Application.DoEvents()
                If CancelRequest Then
                    MsgBox1(LG(695) & " ...", vbInformation, "")
                    cbMonatJahr2.ListIndex = mj2
                    GoTo bailout
                End If
            End If
        Next

        If lvZA.Count = 0 Then
            s1 = cbName.List(cbName.ListIndex) & vbCrLf
            mstr = Trim(cbMonatJahr1.List(cbMonatJahr1.ListIndex))
            If mj2 Then
                mstr = mstr & "-" & Trim(cbMonatJahr2.List(cbMonatJahr2.ListIndex))
            End If
            s1 = s1 & using1S(LG(696), mstr)
            MsgBox1(s1, vbInformation, "")
        End If

bailout:
        EnableControls(True)
        ShowAllDays = False
        excInsertRow = False
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' The printed page title is the month range, plus the search info when lblInfo.Tag is "ok",
    ''' which only a completed search sets.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        If MousePointer Then Exit Sub
        MousePointer = 11
        Dim tPage As String
        Dim idx As Integer
        idx = cbMonatJahr1.ListIndex
        If idx = -1 Then BeepZ() : Exit Sub

        tPage = Trim(cbMonatJahr1.List(idx))
        If cbMonatJahr2.ListIndex > 0 Then tPage = tPage & "-" & Trim(cbMonatJahr2.List(cbMonatJahr2.ListIndex))
        If CStr(lblInfo.Tag) = "ok" Then tPage = tPage & " (" & lblInfo.Text & ")"
        Dim pFile As String = TS_SESSION_ID & "za.$$$"
        Print_ListView_lv(Me, lvZA, LG(697), tPage, pFile, False)
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Replaces cbName with the persons chosen in searchstammF. Their StammNr is the item data with
    ''' its last two characters removed, for example 471102 gives 4711. lblInfo then shows the
    ''' search criteria with the count.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim idx As Integer
        Dim l1 As Integer
        Dim anz As Integer
        Dim s1 As String
        Dim lDsNr As Integer
        If MousePointer Then Exit Sub
        MousePointer = 11
        searchstammF.Tag = "Key_Zeitausw"
        Dim ret As System.Windows.Forms.DialogResult = searchstammF.ShowDialog()
        DoEvents(False)
        If ret = System.Windows.Forms.DialogResult.OK Then
            With searchstammF
                cbName.Items.Clear()
                lblInfo.Text = ""
                lblInfo.Tag = "Key_nothing"
                If .lstFound.SelCount > 1 Then
                    For anz = 0 To .lstFound.ListCount - 1
                        If .lstFound.Selected(anz) Then
                            s1 = CStr(.lstFound.ItemData(anz))
                            lDsNr = valI(Microsoft.VisualBasic.Left(s1, Len(s1) - 2))
                            l1 = cbName.AddItem(Get_KartenName20(lDsNr), -1)
                            cbName.ItemData(l1) = lDsNr
                            If anz Mod 20 = 0 Then Application.DoEvents()
                        End If
                    Next
                Else
                    idx = .lstFound.ListIndex
                    s1 = CStr(.lstFound.ItemData(idx))
                    lDsNr = valI(Microsoft.VisualBasic.Left(s1, Len(s1) - 2))
                    l1 = cbName.AddItem(Get_KartenName20(lDsNr), -1)
                    cbName.ItemData(l1) = lDsNr
                End If
            End With
            ' The wait cursor goes first, or cbName_ClickX would keep the previous person's rows.
            MousePointer = 0
            cbName.ListIndex = 0
            With searchstammF
                lblInfo.Text = Format2(.cb1.List(.cb1.ListIndex) & " : " & .txt1(0).Text, CStr(cbName.ListCount))
                lblInfo.Tag = "ok"
            End With
        End If
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Only unmodified keys are handled: F1 opens help and F6 starts the search when it is enabled.
    ''' </summary>
    Private Sub zeitauswF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case Keys.F1
                els4F.ShowHelpContextID(7310)
            Case Keys.F6
                If cmdSearch.Enabled Then cmdSearch_Click(cmdSearch, New System.EventArgs())
        End Select
    End Sub

    ''' <summary>
    ''' Runs once per load, guarded by LoadingForm. Me.Tag selects the persons: "Key_nothing" means
    ''' all time-clock persons, "Key_SelItems" means the items selected in els4F.lv2 that have
    ''' ZE_Buchung_Ok = 1, and any other Tag is read as a single StammNr. The bailout path
    ''' re-enables the main form and closes this one through the timer.
    ''' </summary>
    Private Sub zeitauswF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim idxStammListTo As Integer
        Dim idxRecStammList As Integer
        Dim idx10 As Integer
        Dim DSNr10 As Integer
        Dim Alltypes As Boolean
        Dim lowref As Boolean

        If LoadingForm = False Then Exit Sub
        LoadingForm = False
        lblInfo.Text = ""
        lblInfo.Tag = "Key_nothing"
        MousePointer = 11
        EnableControls(False)
        Me.Refresh()

        If ExcelAvailable Then
            If Create_ExcExp() = False Then GoTo bailout
        End If
        Select Case CStr(Me.Tag)
            Case "Key_nothing"
                Get_StammZA()
                If cbName.ListCount > 0 Then
                    cbName.ListIndex = 0
                Else
                    MsgBox1(LG(698), vbInformation, "")
                    GoTo bailout
                End If
                lblInfo.Text = Format2(LG(699), CStr(cbName.Items.Count))
            Case "Key_SelItems"
                With els4F.lv2
                    For idxRecStammList = 1 To .ListItems.Count
                        If .ListItems.Item(idxRecStammList - 1).Selected Then
                            idx10 = idx10 + 1
                            ' The StammNr is read from the list item's Name starting at character
                            ' 6.
                            DSNr10 = valI(Mid(.ListItems.Item(idxRecStammList - 1).Name, 6))
                            Alltypes = Get_Field("quadalin.Stamms", "ZE_Buchung_Ok", "where StammNr=" & CStr(DSNr10), lowref, False) = "1"
                            If lowref Then Exit For
                            If Alltypes Then
                                idxStammListTo = cbName.AddItem(Get_KartenName20(DSNr10), -1)
                                cbName.ItemData(idxStammListTo) = DSNr10
                            End If
                        End If
                        If idxRecStammList Mod 20 = 0 Then Application.DoEvents()
                    Next
                End With
                If cbName.ListCount > 0 Then
                    cbName.ListIndex = 0
                    If cbName.ListCount > 1 Then
                        lblInfo.Text = Format2(using1S(LG(701), Last_EditTitle), CStr(cbName.ListCount))
                    Else
                        lblInfo.Text = using1S(LG(700), Last_EditTitle)
                    End If
                Else
                    ' When nothing usable was found, the message depends on how many items were
                    ' selected: none, one or several.
                    Select Case idx10
                        Case 0
                            MsgBox1(using1S(LG(702), Last_EditTitle), vbInformation, "")
                        Case 1
                            MsgBox1(LG(703), vbInformation, "")
                        Case Else
                            MsgBox1(LG(704), vbInformation, "")
                    End Select
                    GoTo bailout
                End If
            Case Else
                idxRecStammList = valI(CStr(Me.Tag))
                cbName.AddItem(Get_KartenName20(idxRecStammList), -1)
                cbName.ItemData(0) = idxRecStammList
                cbName.ListIndex = 0
        End Select

        Fill_MonatJahr()
        If cbMonatJahr1.ListCount = 0 Then
            MsgBox1(LG(705), vbInformation, "")
            GoTo bailout
        End If
        EnableControls(True)
        MousePointer = 0
        ' Once the controls are enabled and the cursor is back to default, this click builds the
        ' end-month and day combos from the start month.
        Call cbMonatJahr1_ClickX()
        UnloadMode = UnloadModeEnum.ulUser
        Exit Sub

bailout:
        els4F.Enabled = True
        StartUnloadTimer()
    End Sub

    ''' <summary>
    ''' The list view's automatic back color follows whether this form is active.
    ''' </summary>
    Private Sub zeitauswF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        lvZA.DisableBackColorAutoSet = False
    End Sub

    Private Sub zeitauswF_Deactivate(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
        lvZA.DisableBackColorAutoSet = True
    End Sub

    ''' <summary>
    ''' The global load flag keeps a second Load from repeating setup. Load also sets the texts and
    ''' the eight list columns, reads SaldoOk from the ini file and restores StartDay clamped to 1
    ''' through 31.
    ''' </summary>
    Private Sub zeitauswF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If zeitauswF_loaded Then Exit Sub
        zeitauswF_loaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        LoadingForm = True
        Me.CenterToScreen()

        Text = ELS4_INFO & LG(697)

        lblMonatJahr1.Text = LG(125) & " / " & LG(706)
        lblMonatJahr2.Text = lblMonatJahr1.Text
        lblName.Text = LG(3) & " :"
        lblInfo.Text = ""
        lblInfo.Tag = "Key_nothing"

        With lvZA
            .ColumnHeaders.Add(LG(3), 166)                                                              'Name
            .ColumnHeaders.Add(LG(125), 39)                                                             'Tag
            .ColumnHeaders.Add(LG(452), 71, System.Windows.Forms.HorizontalAlignment.Center)            'Kommt/Geht
            .ColumnHeaders.Add(LG(707), 59, System.Windows.Forms.HorizontalAlignment.Center)            'Beginn
            .ColumnHeaders.Add(LG(708), 59, System.Windows.Forms.HorizontalAlignment.Center)            'Ende
            .ColumnHeaders.Add(LG(709), 59, System.Windows.Forms.HorizontalAlignment.Center)            'Anwesend
            .ColumnHeaders.Add(LG(710), 59, System.Windows.Forms.HorizontalAlignment.Center)            'Summe Tag
            .ColumnHeaders.Add(LG(711), 73, System.Windows.Forms.HorizontalAlignment.Center)            'Summe Monat
        End With

        Dim keyF6 As String
        keyF6 = "F6"
        ToolTip1.SetToolTip(cmdSearch, " " & LG(583) & "   " & keyF6 & " ")

        cmdOk.Text = LG(712)
        cmdAll.Text = LG(713)
        ToolTip1.SetToolTip(cmdExcel, " " & RemoveShortCut(LG(1092)) & " ")
        cmdPrint.Text = LG(20)
        cmdEsc.Text = LG(10)

        cmdExcel.Visible = ExcelAvailable
        cmdExcel.Enabled = False
        SaldoOk = SearchIniString(ELS4_Inifile, "Settings", "DisplayZASaldo", "@") = "1"
        StartDay = valI(GetSetting(AppTitle, "Settings", START_DAY_KEY, "1"))
        If StartDay < 1 Then StartDay = 1
        If StartDay > 31 Then StartDay = 31
        LoadFormSettings(Me)
        LoadListViewSettings(Me, lvZA)
    End Sub

    ''' <summary>
    ''' A close by the user (mode ulUser) is always cancelled: while busy it is ignored, otherwise
    ''' it is handed to the timer and Unload, which closes again with mode ulUnload. Only that
    ''' second pass saves the settings.
    ''' </summary>
    Private Sub zeitauswF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = UnloadModeEnum.ulUser Then
            If MousePointer Then
                e.Cancel = True
            Else
                StartUnloadTimer()
                e.Cancel = True
            End If
            Exit Sub
        End If
        SaveFormSettings(Me)
        SaveListViewSettings(Me, lvZA)
    End Sub

    ''' <summary>
    ''' Clearing the global flag lets the next instance run its full Load.
    ''' </summary>
    Private Sub zeitauswF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        zeitauswF_loaded = False
    End Sub

    ''' <summary>
    ''' Sorting is refused with a beep; the running day and month sums are only meaningful in
    ''' insertion order.
    ''' </summary>
    Private Sub lvZA_ColumnClickX1(ByRef SortOk As Boolean) Handles lvZA.ColumnClickX
        BeepZ()
        SortOk = False
    End Sub

    ''' <summary>
    ''' Searching the list goes through Find_lv with the find dialog held in f1, which Unload
    ''' releases.
    ''' </summary>
    Private Sub lvZA_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZA.xStartFind
        Find_lv(Me, f1, lvZA, FindNext)
        findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' The timer is stopped before Unload so the unload runs only once.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Unload()
    End Sub

End Class
