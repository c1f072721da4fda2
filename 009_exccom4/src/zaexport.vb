''' <summary>
''' Builds and shows a formatted Excel worksheet through late-bound COM automation. A caller first
''' sizes the buffers with ReDimRowColArray, then fills the per-column settings with SetColValues
''' and the cell text with SetRowValues, and sets ExcelSheetName and Protect. It then calls
''' ShowExcelSheet, which attaches to or starts Excel, formats each column from row 1, writes rows 2
''' onward in two passes and can protect the result. The public methods that fail store Err.Number
''' and Err.Description in fields that ErrNumber and ErrDescription return once and then clear.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("zaexport_NET.zaexport")> Public Class zaexport

    ''' <summary>
    ''' Settings for one column, kept in ColArray by column number. A colour of zero means no colour
    ''' is set, so true black cannot be requested.
    ''' </summary>
    Private Structure xlColumnType
        Public RowInteriorColor As Integer
        Public ColInteriorColor As Integer
        Public ColumnWidth As Integer
        Public HorizontalAlignment As Integer
        Public VerticalAlignment As Integer
        Public FormulaR1C1 As String
        Public NumberFormat As String
    End Structure

    Private Const xlMaximized As Integer = -4137
    Private Const xlMinimized As Integer = -4140
    Private Const xlNormal As Integer = -4143
    Private Const xlNoRestrictions As Integer = 0
    Private Const xlUnlockedCells As Integer = 1
    Private Const xlNoSelection As Integer = -4142
    Private Const xlVAlignBottom As Integer = -4107
    Private Const xlVAlignCenter As Integer = -4108
    Private Const xlHAlignCenter As Integer = -4108
    Private Const xlHAlignLeft As Integer = -4131
    Private Const xlHAlignRight As Integer = -4152
    Private Const xlVAlignTop As Integer = -4160
    Private Const MB_OK As Integer = &H0
    Private Const MB_ICONEXCLAMATION As Integer = &H30
    ''' <summary>
    ''' These COM references are held in fields and are released in ShowExcelSheet's cleanup block,
    ''' whether it ends normally or through an error.
    ''' </summary>
    Private xlApp As Object
    Private xlBook As Object
    Private xlSheet As Object
    Private xlCell As Object
    Private xlRange As Object
    Private ColArray() As xlColumnType
    Private RowColArray(,) As String
    Private xlSheetName As String
    Private sProtect As String
    Private xErrDescription As String
    Private xErrNumber As Integer
    Private xlRowCount As Integer
    Private xlColumnCount As Integer
    ''' <summary>
    ''' Tracks whether the arrays are allocated, so that a call to free them does nothing when
    ''' nothing was allocated.
    ''' </summary>
    Private ReDimDone As Boolean

    ' FindWindow is the stand-in's (stubs/Excel, Running.vb); MessageBox is WinForms'.
    Private Function MessageBox(ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Integer) As Integer
        ' Trailing null characters are trimmed from the text and caption, and wType is cast
        ' straight to MessageBoxIcon, so MB_ICONEXCLAMATION (&H30 = 48) maps to the Exclamation
        ' icon.
        Return System.Windows.Forms.MessageBox.Show(lpText.TrimEnd(vbNullChar), lpCaption.TrimEnd(vbNullChar), MessageBoxButtons.OK, CType(wType, MessageBoxIcon))
    End Function

    Public Sub ReDimRowColArray(ByVal r As Integer, ByVal c As Integer)
        ' A row or column count below 1 frees both arrays and resets the counts.
        If r < 1 Or c < 1 Then 'to free the array
            If ReDimDone Then
                RowColArray = Nothing : ColArray = Nothing
                xlRowCount = 0 : xlColumnCount = 0
                ReDimDone = False
            End If
        Else
            ' ReDim without Preserve discards any earlier settings and rows. The arrays are
            ' zero-based but the rest of the code uses only indices 1 to c and 1 to r.
            ReDim ColArray(c)
            ReDim RowColArray(r, c)
            xlRowCount = r : xlColumnCount = c
            ReDimDone = True
        End If
    End Sub

    ''' <summary>
    ''' c must be between 0 and the column count set by ReDimRowColArray. Otherwise the index error
    ''' is recorded and the function returns False.
    ''' </summary>
    Public Function SetColValues(ByVal c As Integer _
                                 , ByVal RowInteriorColor As Integer _
                                 , ByVal ColInteriorColor As Integer _
                                 , ByVal ColumnWidth As Integer _
                                 , ByVal HorizontalAlignment As Integer _
                                 , ByVal VerticalAlignment As Integer _
                                 , ByVal FormulaR1C1 As String _
                                 , ByVal NumberFormat As String) As Boolean
        On Error GoTo Err_Handler
        With ColArray(c)
            .RowInteriorColor = RowInteriorColor
            .ColInteriorColor = ColInteriorColor
            .ColumnWidth = ColumnWidth
            .HorizontalAlignment = HorizontalAlignment
            .VerticalAlignment = VerticalAlignment
            .FormulaR1C1 = FormulaR1C1
            .NumberFormat = NumberFormat
        End With
        'initialize
        If ColArray(c).ColumnWidth = Nothing Then ColArray(c).ColumnWidth = 10
        If ColArray(c).HorizontalAlignment = Nothing Then ColArray(c).HorizontalAlignment = xlHAlignLeft
        If ColArray(c).VerticalAlignment = Nothing Then ColArray(c).VerticalAlignment = xlVAlignBottom
        SetColValues = True
Exit_Here:
        Exit Function
Err_Handler:
        xErrNumber = Err.Number
        xErrDescription = Err.Description
        Resume Exit_Here
    End Function

    ''' <summary>
    ''' xvalues is read from index 1 to xlColumnCount and index 0 is ignored. A shorter array, or an
    ''' r outside the allocated rows, records the error and returns False.
    ''' </summary>
    Public Function SetRowValues(ByVal r As Integer, ByRef xvalues() As String) As Boolean
        On Error GoTo Err_Handler
        Dim c As Integer
        For c = 1 To xlColumnCount
            RowColArray(r, c) = xvalues(c)
        Next
        SetRowValues = True
Exit_Here:
        Exit Function
Err_Handler:
        xErrNumber = Err.Number
        xErrDescription = Err.Description
        Resume Exit_Here
    End Function

    Public WriteOnly Property ExcelSheetName() As String
        Set(ByVal Value As String)
            xlSheetName = Value
        End Set
    End Property

    Public WriteOnly Property Protect() As String
        Set(ByVal Value As String)
            sProtect = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading this clears the stored text, so a second read returns an empty string until the next
    ''' failure.
    ''' </summary>
    Public ReadOnly Property ErrDescription() As String
        Get
            ErrDescription = xErrDescription
            xErrDescription = ""
        End Get
    End Property

    Public ReadOnly Property ErrNumber() As Integer
        Get
            ErrNumber = xErrNumber
            xErrNumber = 0
        End Get
    End Property

    ''' <summary>
    ''' Returns False when Excel rejects the formula. The error is swallowed here and not recorded
    ''' in the error fields.
    ''' </summary>
    Private Function SetFormulaR1C1(ByVal xxRange As Object, ByVal xxFormulaR1C1 As String) As Boolean
        On Error GoTo Err_Handler
        xxRange.FormulaR1C1 = xxFormulaR1C1
        SetFormulaR1C1 = True
        Exit Function
Exit_Here:
        Exit Function
Err_Handler:
        Resume Exit_Here
    End Function

    ''' <summary>
    ''' rx and cx pick the start cell and the freeze point, cxx picks the column activated while the
    ''' second pass runs, and BookSaved marks the new workbook as unchanged. Returns True unless an
    ''' error 1004 occurred along the way.
    ''' </summary>
    Public Function ShowExcelSheet(ByVal DoProtect As Boolean _
                                   , ByVal rx As Integer, ByVal cx As Integer, ByVal cxx As Integer _
                                   , ByVal BookSaved As Boolean) As Boolean
        Dim WorkBookMod As Boolean
        On Error GoTo Err_Handler

        Dim ra, rb As String
        Dim r, c, hWnd As Integer
        Dim bExcelWasRunning, ExcelIsRunning As Boolean
        Dim xInteriorColor, xxR1C1 As String
        Dim ExcelWB As String

        'construct class
        ExcelWB = "XLMAIN"
        'Is there an Excel main window
        hWnd = FindWindow(ExcelWB, 0)
        ' An existing Excel window means the running instance is reused through GetObject, and a
        ' new workbook is added to it.
        bExcelWasRunning = (hWnd <> 0)
        If bExcelWasRunning Then
            xlApp = GetObject(, "Excel.Application")
            ExcelIsRunning = True
        Else
            xlApp = CreateObject("Excel.Application")
        End If

        'Add a new workbook
        xlBook = xlApp.Workbooks.Add
        ' The workbook uses the 1904 date system, so date serial numbers written into it count
        ' from 1904.
        xlBook.Date1904 = True
        ' The number of sheets in a new workbook depends on Excel's settings. Sheets are added
        ' until at least two exist, because sheet 2 is activated below.
        Do Until xlBook.Worksheets.Count >= 2
            xlSheet = xlBook.Worksheets.Add
        Loop

        With Me
            'refer to sheet 1
            .xlSheet = xlBook.Worksheets(1)
            xlSheet.Name = xlSheetName
            xlBook.Worksheets(2).Activate
            'define font in sheet2, if not defined sheet1 SetColValues doesn't work
            .xlCell = xlSheet.Cells(1, 1)
            .xlCell.Style.Font.Name = "Arial"
            .xlCell.Style.Font.Size = 8
            .xlCell.Style.Borders(1).LineStyle = 1
            .xlCell.Style.Borders(1).Color = 8421631
            .xlCell.Style.Borders(3).LineStyle = 1
            .xlCell.Style.Borders(3).Color = 8421631

            'set columns as settings in array
            r = 1
            For c = 1 To .xlColumnCount
                ' Only row 1 is visited here. Its cell gives the header height, width and header
                ' colour, while alignment, row colour, number format and formula are spread down
                ' the column as a range.
                With xlSheet.Cells(r, c)
                    If c = 1 Then .RowHeight = 30
                    .ColumnWidth = ColArray(c).ColumnWidth
                    .WrapText = True 'rowheight by the size of the font
                    If ColArray(c).ColInteriorColor <> Nothing Then 'hintergrundfarbe =0 ist schwarz !!!
                        .Interior.Color = ColArray(c).ColInteriorColor
                    End If
                    ' The alignment is applied to rows 1 to xlRowCount only when the row-1 cell
                    ' does not already have the wanted value.
                    If .HorizontalAlignment <> ColArray(c).HorizontalAlignment Then
                        ra = xlSheet.Cells(r, c).Address
                        rb = xlSheet.Cells(xlRowCount, c).Address
                        xlRange = xlSheet.Range(ra, rb)
                        xlRange.HorizontalAlignment = ColArray(c).HorizontalAlignment
                    End If
                    If .VerticalAlignment <> ColArray(c).VerticalAlignment Then
                        ra = xlSheet.Cells(r, c).Address
                        rb = xlSheet.Cells(xlRowCount, c).Address
                        xlRange = xlSheet.Range(ra, rb)
                        xlRange.VerticalAlignment = ColArray(c).VerticalAlignment
                    End If
                    ' The row colour, number format and formula cover rows 2 to xlRowCount and
                    ' leave the header untouched.
                    If ColArray(c).RowInteriorColor <> Nothing Then 'hintergrundfarbe =0 ist schwarz !!!
                        ra = xlSheet.Cells(2, c).Address
                        rb = xlSheet.Cells(xlRowCount, c).Address
                        xlRange = xlSheet.Range(ra, rb)
                        xlRange.Interior.Color = ColArray(c).RowInteriorColor
                    End If
                    If ColArray(c).NumberFormat <> "" Then 'formating format e.g. #,##0.00
                        ra = xlSheet.Cells(2, c).Address
                        rb = xlSheet.Cells(xlRowCount, c).Address
                        xlRange = xlSheet.Range(ra, rb)
                        xlRange.NumberFormat = ColArray(c).NumberFormat
                    End If
                    If ColArray(c).FormulaR1C1 <> "" Then
                        ra = xlSheet.Cells(2, c).Address
                        rb = xlSheet.Cells(xlRowCount, c).Address
                        xlRange = xlSheet.Range(ra, rb)
                        ' When a formula is rejected, every cell of its data range is coloured,
                        ' its number format is cleared and it shows the text fx() error.
                        If Not SetFormulaR1C1(xlRange, ColArray(c).FormulaR1C1) Then
                            xlRange.Interior.Color = 8421631
                            xlRange.NumberFormat = ""
                            xlRange.Value = "fx() error"
                        End If
                    End If
                    If RowColArray(r, c) <> "" Then .Value = RowColArray(r, c)
                End With
            Next
        End With

        'set rows as settings in array
        If rx = Nothing Then rx = 1
        If rx > xlRowCount Then rx = 1
        If cx = Nothing Then cx = 1
        If cx > xlColumnCount Then cx = 1
        ' The first pass fills columns 1 to cx-1 (always at least column 1) and the second pass
        ' fills the remaining columns up to xlColumnCount, so each data cell is written once; row 1
        ' was written with the column setup.
        For r = 2 To xlRowCount
            For c = 1 To Math.Max(cx - 1, 1)
                With xlSheet.Cells(r, c)
                    If RowColArray(r, c) <> "" Then
                        ' A colour marker has the layout $(&H plus eight hex digits plus ),
                        ' followed by optional text. For $(&H000000FF)Total, Mid from position 3
                        ' for 10 characters gives &H000000FF, Val reads that as 255 for the
                        ' interior colour, and the text from position 14 on, Total, becomes the
                        ' cell value.
                        If Mid(RowColArray(r, c), 1, 4) = "$(&H" Then
                            xInteriorColor = Mid(RowColArray(r, c), 3, 10)
                            .Interior.Color = Val(xInteriorColor)
                            xInteriorColor = Mid(RowColArray(r, c), 14)
                            If xInteriorColor <> "" Then .Value = xInteriorColor
                        Else
                            If c = 1 Then
                                ' The $(CR), $(CF) and $(CL) markers are honoured only in column
                                ' 1; they reset the whole row, then the text after the 5-character
                                ' marker goes into column 1. The other columns from cx on are
                                ' filled later by the second pass, so their values survive the reset.
                                If Mid(RowColArray(r, c), 1, 5) = "$(CR)" Then 'replace 1 cell with stretched range
                                    ra = xlSheet.Cells(r, c).Address
                                    rb = xlSheet.Cells(r, xlColumnCount).Address
                                    xlRange = xlSheet.Range(ra, rb)
                                    xlRange.Clear
                                    xxR1C1 = Mid(RowColArray(r, c), 6)
                                    If xxR1C1 <> "" Then .Value = xxR1C1
                                ElseIf Mid(RowColArray(r, c), 1, 5) = "$(CF)" Then ' rest format of stretched range
                                    ra = xlSheet.Cells(r, c).Address
                                    rb = xlSheet.Cells(r, xlColumnCount).Address
                                    xlRange = xlSheet.Range(ra, rb)
                                    xlRange.ClearFormats
                                    xxR1C1 = Mid(RowColArray(r, c), 6)
                                    If xxR1C1 <> "" Then .Value = xxR1C1
                                ElseIf Mid(RowColArray(r, c), 1, 5) = "$(CL)" Then ' rest stretched cell
                                    ra = xlSheet.Cells(r, c).Address
                                    rb = xlSheet.Cells(r, xlColumnCount).Address
                                    xlRange = xlSheet.Range(ra, rb)
                                    xlRange.Formula = ""
                                    xxR1C1 = Mid(RowColArray(r, c), 6)
                                    If xxR1C1 <> "" Then .Value = xxR1C1
                                Else
                                    ' Column 1 is written untrimmed, while the other columns are
                                    ' trimmed.
                                    .Value = RowColArray(r, c)
                                End If
                            Else
                                .Value = Trim(RowColArray(r, c))
                            End If
                        End If
                    End If
                End With
            Next c
        Next r
        'activate sheet and start cell
        xlSheet.Activate
        xlSheet.Cells(rx, cx).Activate
        ' Panes freeze at the active cell, so the rows above rx and the columns left of cx stay in
        ' view. Nothing is frozen when either value is 1.
        If rx > 1 And cx > 1 Then xlApp.ActiveWindow.FreezePanes = True

        'bring Excel to the foreground
        If xlApp.WindowState = xlMinimized Then
            xlApp.WindowState = xlNormal
        End If
        ' Excel becomes visible only after the first pass. ExcelIsRunning tells the cleanup block
        ' that this point was reached.
        xlApp.Visible = True
        ExcelIsRunning = True

        System.Windows.Forms.Application.DoEvents()
        ' Sends an Alt keystroke to the foreground window. DoEvents runs before and after so that
        ' pending window messages are handled around it.
        System.Windows.Forms.SendKeys.SendWait("%")
        System.Windows.Forms.Application.DoEvents()

        ' An out-of-range cxx falls back to cx.
        If cxx < 1 Or cxx > xlColumnCount Then cxx = cx
        ' Rows are filled from the bottom up, with the column cxx cell of each row activated
        ' first. When the loop ends, the active cell is therefore (2, cxx), not (rx, cx).
        For r = xlRowCount To 2 Step -1
            xlSheet.Cells(r, cxx).Activate
            For c = Math.Max(cx, 2) To xlColumnCount
                With xlSheet.Cells(r, c)
                    If RowColArray(r, c) <> "" Then
                        If Mid(RowColArray(r, c), 1, 4) = "$(&H" Then
                            xInteriorColor = Mid(RowColArray(r, c), 3, 10)
                            .Interior.Color = Val(xInteriorColor)
                            xInteriorColor = Mid(RowColArray(r, c), 14)
                            If xInteriorColor <> "" Then .Value = xInteriorColor
                        Else
                            .Value = Trim(RowColArray(r, c))
                        End If
                    End If
                End With
            Next c
        Next r

        'protect book
        If DoProtect = True Then
            ' xlNoRestrictions lets any cell still be selected after the sheet and the workbook
            ' are both protected with the same sProtect password.
            xlSheet.EnableSelection = xlNoRestrictions
            xlSheet.Protect(sProtect)
            xlBook.Protect(sProtect)
        End If
        ' Marking the workbook as saved means Excel does not ask to save this freshly built book
        ' when it is closed.
        If BookSaved = True Then xlBook.Saved = True
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.SendKeys.SendWait("{ESC}") 'for printing
        System.Windows.Forms.Application.DoEvents()

        ' WorkBookMod is set only by the 1004 branch of the error handler, so any such error makes
        ' the result False even though the build went on.
        ShowExcelSheet = Not WorkBookMod
Exit_Here:
        ' Cleanup must not raise errors of its own. If the run stopped before Excel was shown,
        ' Excel is made visible here, and then only the references are dropped, leaving the
        ' workbook open in Excel.
        On Error Resume Next
        If ExcelIsRunning = False Then
            If Not xlApp.Visible Then xlApp.Visible = True
        End If
        If Not xlRange Is Nothing Then xlRange = Nothing
        If Not xlCell Is Nothing Then xlCell = Nothing
        If Not xlSheet Is Nothing Then xlSheet = Nothing
        If Not xlBook Is Nothing Then xlBook = Nothing
        If Not xlApp Is Nothing Then xlApp = Nothing
        Exit Function
Err_Handler:
        xErrNumber = Err.Number
        xErrDescription = Err.Description
        ' Resume Next continues with the statement after the one that failed, so the sheet is
        ' still built.
        If xErrNumber = 1004 Then ' Excel is in Edit Mode
            WorkBookMod = True 'User has to stop edit mode manually
            'ERROR1 exccom.zaexport: Application-defined or object-defined error
            Resume Next
        End If
        ' Any other error minimises a visible Excel window and jumps to cleanup, and the function
        ' returns False. AndAlso keeps Visible from being read on a missing application object.
        If Not xlApp Is Nothing AndAlso xlApp.Visible Then xlApp.WindowState = xlMinimized
        Resume Exit_Here
    End Function

End Class
