' Builds an Excel workbook that shows a SchliessPlan matrix and a Zeitzonen table from data the
' caller loads into this object, and later reads the edited matrix back from the running Excel
' into a caller-supplied callback object. The caller first sets StammNrAnz and DeviceNrAnz to size
' the arrays. It then fills them with SetStamm, SetDevice, SetDeviceRechte, SetZeitzone and
' SetTage, sets the caption properties, and calls SchliessPlanAnzeigen, which drives Excel through
' late binding. SchliessPlanHolen finds the sheet by name and checks its A1 text against the
' caller's value, normally the one SPlanDatumZeit returned. It then passes every cell to the
' object given to SetCallBackObject. Both Excel methods return False on failure and leave a code
' in ErrNumber and ErrDescription.
Imports Microsoft.VisualBasic.ControlChars

''' <summary>
''' The ProgId gives COM clients a fixed name under which to create this class.
''' </summary>
<System.Runtime.InteropServices.ProgId("splan_NET.splan")> Public Class splan

    ''' <summary>
    ''' These mirror Excel's enumeration values, so the late-bound calls on Object references can
    ''' pass them without a reference to the Excel type library.
    ''' </summary>
    Private Const xlMaximized = -4137
    Private Const xlMinimized = -4140
    Private Const xlNormal = -4143
    Private Const xlNoRestrictions = 0
    Private Const xlUnlockedCells = 1
    Private Const xlNoSelection = -4142
    Private Const xlVAlignBottom = -4107
    Private Const xlVAlignCenter = -4108
    Private Const xlHAlignCenter = -4108
    Private Const xlHAlignLeft = -4131
    Private Const xlHAlignRight = -4152
    Private Const xlVAlignTop = -4160

    ''' <summary>
    ''' These match the Win32 MessageBox flags; the wrapper below casts wType to MessageBoxIcon,
    ''' whose Exclamation member has the same value 48 (&amp;H30).
    ''' </summary>
    Private Const MB_OK = &H0
    Private Const MB_ICONEXCLAMATION = &H30

    ''' <summary>
    ''' Declared as Object so every Excel call is late bound. Both Excel methods assign these and
    ''' then drop them in their ExitProc blocks, so no Excel reference is kept between calls.
    ''' </summary>
    Private xlApp As Object
    Private xlBook As Object
    Private xlSheet As Object
    Private xlSheetX As Object
    Private xlCell As Object
    Private xlRange As Object

    ''' <summary>
    ''' Used only by SchliessPlanHolen, which calls DeviceNrAnz, StammNrAnz, SetStamm, SetDevice and
    ''' SetDeviceRechte on it by late binding; it stays Nothing until SetCallBackObject is called.
    ''' </summary>
    Private elsClbk As Object

    ''' <summary>
    ''' Parallel arrays indexed 1 to StammNrAnz or 1 to DeviceNrAnz. They are allocated by the count
    ''' setters with one extra slot at index 0, which the display loops never read.
    ''' </summary>
    Private xStammName() As String
    Private xDeviceName() As String
    Private xKarteNr() As String
    Private xLeserNr() As String
    Private xStammNr() As Integer
    Private xDeviceNr() As Integer
    ''' <summary>
    ''' Indexed (Stamm index, device index) in both sheet layouts. It holds the Zeitzonen number for
    ''' each pair, and 0 means the cell is left empty. SetDeviceRechte allocates it on first use.
    ''' </summary>
    Private xDeviceRechte(,) As Integer
    Private xSperrFlag() As Boolean

    ''' <summary>
    ''' Fixed 0..32 slots. A slot i counts as in use only when xZeitzonenNr(i) &gt; 0, and the
    ''' display loops walk slots 1 to 32.
    ''' </summary>
    Private xZeitzonenName(32) As String
    Private xZeitzonenIntv(32) As String
    ''' <summary>
    ''' Slots 1 to 7 hold the seven day headers for the Zeitzonen sheet; slot 0 is unused.
    ''' </summary>
    Private xTage(7) As String
    Private xZeitzonenNr(32) As Byte

    Private sSchliessPlanName As String
    Private sZeitzonenPlanName As String

    Private sStammsatzID As String
    Private sKartenNr As String
    Private sGesperrt As String
    Private sGeraeteID As String
    Private sLeserNr As String
    Private sTitel As String
    Private sProtect As String
    Private sZeitzonenNr As String

    ''' <summary>
    ''' Set to the current time when the plan is shown and written into A1. SchliessPlanHolen later
    ''' requires A1 to equal the caller's DateTime string.
    ''' </summary>
    Private xSPlanDatumZeit As String

    ''' <summary>
    ''' Error state for COM callers; each property clears its value when it is read.
    ''' </summary>
    Private xErrDescription As String
    Private xErrNumber As Integer

    Private xStammNrAnz As Integer
    Private xDeviceNrAnz As Integer

    ''' <summary>
    ''' Track whether the arrays were allocated, so that a count below 1 releases them only once and
    ''' SetDeviceRechte allocates the matrix only once.
    ''' </summary>
    Private ReDimStammDone As Boolean
    Private ReDimDeviceDone As Boolean
    Private RedimRechteDone As Boolean

    ' FindWindow is the stand-in's (stubs/Excel, Running.vb); MessageBox is WinForms'.
    Private Function MessageBox(ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Integer) As Integer
        ' Keeps the Win32-style signature but ignores hwnd. Trailing null characters, which
        ' callers append, are trimmed before the text reaches the WinForms dialog, and the result
        ' is the DialogResult as an Integer.
        Return System.Windows.Forms.MessageBox.Show(lpText.TrimEnd(vbNullChar), lpCaption.TrimEnd(vbNullChar), MessageBoxButtons.OK, CType(wType, MessageBoxIcon))
    End Function

#Region "Klasse"

    Public Sub New()
        Initialize_Class()
    End Sub

    'Klasse Initialisieren
    Private Sub Initialize_Class()

    End Sub

    'Klasse Terminieren
    Private Sub Terminate_Class()

    End Sub

#End Region

#Region " VB-Property-Procedures deklarieren "

    ''' <summary>
    ''' The count is the highest usable index. ReDim creates Count+1 elements (0..Count) so the
    ''' 1-based loops fit, and because it has no Preserve, setting the count discards every entry
    ''' already stored. It must therefore be set before SetStamm.
    ''' </summary>
    Public Property StammNrAnz() As Integer
        Get
            Return xStammNrAnz
        End Get
        Set(ByVal Value As Integer)
            xStammNrAnz = Value

            ' A count below 1 frees the Stamm arrays and the rights matrix. For example, setting 0
            ' after 5 leaves all of them Nothing and clears both flags, so a later SetDeviceRechte
            ' does nothing until both counts are positive again.
            If xStammNrAnz < 1 Then
                If ReDimStammDone = True Then
                    xStammName = Nothing
                    xKarteNr = Nothing
                    xStammNr = Nothing
                    xSperrFlag = Nothing

                    ReDimStammDone = False
                End If
                If RedimRechteDone = True Then
                    xDeviceRechte = Nothing
                    RedimRechteDone = False
                End If
                Exit Property
            End If

            ReDim xStammName(xStammNrAnz)
            ReDim xKarteNr(xStammNrAnz)
            ReDim xStammNr(xStammNrAnz)
            ReDim xSperrFlag(xStammNrAnz)

            ReDimStammDone = True
        End Set
    End Property

    ''' <summary>
    ''' Same rules as StammNrAnz: setting the count reallocates the device arrays empty with indices
    ''' 0..Count, and a value below 1 frees them along with the rights matrix.
    ''' </summary>
    Public Property DeviceNrAnz() As Integer
        Get
            Return xDeviceNrAnz
        End Get
        Set(ByVal Value As Integer)
            xDeviceNrAnz = Value

            If xDeviceNrAnz < 1 Then
                If ReDimDeviceDone = True Then
                    xDeviceName = Nothing
                    xLeserNr = Nothing
                    xDeviceNr = Nothing
                    ReDimDeviceDone = False
                End If
                If RedimRechteDone = True Then
                    xDeviceRechte = Nothing
                    RedimRechteDone = False
                End If
                Exit Property
            End If

            ReDim xDeviceName(xDeviceNrAnz)
            ReDim xLeserNr(xDeviceNrAnz)
            ReDim xDeviceNr(xDeviceNrAnz)

            ReDimDeviceDone = True
        End Set
    End Property

#Region "READ"

    'Properties lesen
    Public ReadOnly Property SPlanDatumZeit() As String
        Get
            Return xSPlanDatumZeit
        End Get
    End Property

    ''' <summary>
    ''' Reading returns the stored text and clears it, so a second read gives an empty string until
    ''' the next failure.
    ''' </summary>
    Public ReadOnly Property ErrDescription() As String
        Get
            ErrDescription = xErrDescription
            xErrDescription = ""
        End Get
    End Property

    ''' <summary>
    ''' Reading returns the code and resets it to 0, so callers should read it once per failed call.
    ''' </summary>
    Public ReadOnly Property ErrNumber() As Integer
        Get
            ErrNumber = xErrNumber
            xErrNumber = 0
        End Get
    End Property

#End Region

#Region "WRITE"

    'Properties schreiben
    Public WriteOnly Property SchliessPlanName() As String
        Set(ByVal Value As String)
            ' These write-only captions are copied into header cells by SchliessPlanAnzeigen;
            ' nothing in this class reads them anywhere else.
            sSchliessPlanName = Value
        End Set
    End Property

    Public WriteOnly Property ZeitzonenPlanName() As String
        Set(ByVal Value As String)
            sZeitzonenPlanName = Value
        End Set
    End Property

    Public WriteOnly Property StammsatzID() As String
        Set(ByVal Value As String)
            sStammsatzID = Value
        End Set
    End Property

    Public WriteOnly Property KartenNr() As String
        Set(ByVal Value As String)
            sKartenNr = Value
        End Set
    End Property

    Public WriteOnly Property Gesperrt() As String
        Set(ByVal Value As String)
            sGesperrt = Value
        End Set
    End Property

    Public WriteOnly Property GeraeteID() As String
        Set(ByVal Value As String)
            sGeraeteID = Value
        End Set
    End Property

    Public WriteOnly Property LeserNr() As String
        Set(ByVal Value As String)
            sLeserNr = Value
        End Set
    End Property

    Public WriteOnly Property Titel() As String
        Set(ByVal Value As String)
            sTitel = Value
        End Set
    End Property

    ''' <summary>
    ''' Password passed to Worksheet.Protect on both sheets and to Workbook.Protect, but only when
    ''' SchliessPlanAnzeigen gets DoProtect = True.
    ''' </summary>
    Public WriteOnly Property Protect() As String
        Set(ByVal Value As String)
            sProtect = Value
        End Set
    End Property

    Public WriteOnly Property ZeitzonenNr() As String
        Set(ByVal Value As String)
            ' Caption placed in A1 of the Zeitzonen sheet above the column of Zeitzonen numbers.
            sZeitzonenNr = Value
        End Set
    End Property

#End Region

#End Region

#Region " VB-Methods "

    ''' <summary>
    ''' Must be called before SchliessPlanHolen; without it that method stops with error 10014.
    ''' </summary>
    Public Sub SetCallBackObject(ByVal CallBackObject As Object)
        elsClbk = CallBackObject
    End Sub

    ''' <summary>
    ''' Index must lie in 0..StammNrAnz after the count has been set; on unallocated arrays or an
    ''' index out of range, .NET throws, because this method has no error handler.
    ''' </summary>
    Public Sub SetStamm(ByVal Index As Integer, ByVal SperrFlag As Boolean, ByVal StammNr As Integer, ByVal Karte As String, ByVal xName As String)
        xSperrFlag(Index) = SperrFlag
        xStammNr(Index) = StammNr
        xKarteNr(Index) = Karte
        xStammName(Index) = xName
    End Sub

    ''' <summary>
    ''' Reads back a number stored by SetStamm; it has the same index rules.
    ''' </summary>
    Public Function GetStammNr(ByVal Index As Integer) As Integer
        GetStammNr = xStammNr(Index)
    End Function

    ''' <summary>
    ''' Index must lie in 0..DeviceNrAnz after DeviceNrAnz has been set; the arrays are cleared
    ''' whenever the count is set again.
    ''' </summary>
    Public Sub SetDevice(ByVal Index As Integer, ByVal DeviceNr As Integer, ByVal Leser As String, ByVal xName As String)
        xDeviceNr(Index) = DeviceNr
        xLeserNr(Index) = Leser
        xDeviceName(Index) = xName
    End Sub

    Public Function GetDeviceNr(ByVal Index As Integer) As Integer
        GetDeviceNr = xDeviceNr(Index)
    End Function

    ''' <summary>
    ''' Calls made while either count is below 1 are dropped silently. The first accepted call
    ''' allocates a zero-filled matrix of (StammNrAnz+1) by (DeviceNrAnz+1), and later calls write
    ''' into that same matrix.
    ''' </summary>
    Public Sub SetDeviceRechte(ByVal StammIndex As Integer, ByVal DeviceIndex As Integer, ByVal ZZone As Byte)

        If xStammNrAnz < 1 Or xDeviceNrAnz < 1 Then
            Exit Sub
        End If

        If RedimRechteDone = False Then
            ReDim xDeviceRechte(xStammNrAnz, xDeviceNrAnz)

            RedimRechteDone = True
        End If

        xDeviceRechte(StammIndex, DeviceIndex) = ZZone

    End Sub

    ''' <summary>
    ''' Reallocates all three arrays to 0..32 with zero numbers, so every slot counts as unused and
    ''' the Zeitzonen sheet shows no rows.
    ''' </summary>
    Public Sub EraseZeitzonen()
        ReDim xZeitzonenName(32)
        ReDim xZeitzonenNr(32)
        ReDim xZeitzonenIntv(32)
    End Sub

    ''' <summary>
    ''' The number is both the slot index and the stored value, so slot 7 always holds 7. Values
    ''' above 32 throw, and a number of 0 leaves its slot counted as unused.
    ''' </summary>
    Public Sub SetZeitzone(ByVal ZeitzonenNr As Byte, ByVal xName As String, ByVal intv As String)
        xZeitzonenNr(ZeitzonenNr) = ZeitzonenNr
        xZeitzonenName(ZeitzonenNr) = xName
        xZeitzonenIntv(ZeitzonenNr) = intv
    End Sub

    Public Sub SetTage(ByVal t1 As String, ByVal t2 As String, ByVal t3 As String, ByVal t4 As String, ByVal t5 As String, ByVal t6 As String, ByVal t7 As String)
        xTage(1) = t1
        xTage(2) = t2
        xTage(3) = t3
        xTage(4) = t4
        xTage(5) = t5
        xTage(6) = t6
        xTage(7) = t7
    End Sub

    ''' <summary>
    ''' Workbooks.Close closes every open workbook, and Excel asks about any unsaved one. If the
    ''' user cancels, or another error occurs, the handler records 10001. The result is True only
    ''' when no workbook is left open afterwards.
    ''' </summary>
    Private Function CloseWorkbooks() As Boolean

        On Error GoTo ErrorHandler

        xlApp.Workbooks.Close

ExitProc:
        CloseWorkbooks = (CInt(xlApp.Workbooks.Count) = 0)
        Exit Function

ErrorHandler:
        xErrNumber = 10001
        xErrDescription = "<User defined error>"

        Resume ExitProc
    End Function

    ''' <summary>
    ''' Returns True only after both sheets are built and Excel is shown. On any error, or when open
    ''' workbooks cannot be closed, it returns False, with ErrNumber set by the handler or by
    ''' CloseWorkbooks.
    ''' </summary>
    Public Function SchliessPlanAnzeigen(ByVal DoProtect As Boolean, ByVal UnlockNotOk As Boolean, ByVal DisplayStammInRows As Boolean) As Boolean
        Dim xRangeString1 As String
        Dim xRangeString2 As String
        Dim CellRow As Integer
        Dim CellColumn As Integer
        Dim StartColumn As Integer
        Dim StartRow As Integer
        Dim BookValid As Boolean
        Dim ExcelWasStarted As Boolean
        Dim BookNotSaved As Boolean
        Dim ObjName As String
        Dim vRet As Integer
        Dim RetVal As Integer
        Dim BookNr As Integer
        Dim IntvPos As Integer
        Dim i As Integer
        Dim j As Integer
        Dim MaxDeviceNr As Integer
        Dim MaxStammNr As Integer

        On Error GoTo ErrorHandler

        ObjName = "XLMAIN"

        ' A nonzero result for the window class "XLMAIN" is taken to mean an Excel instance is
        ' already running, so it is reused instead of starting a new one.
        RetVal = FindWindow(ObjName, 0)

        BookValid = Not (RetVal = 0)

        ' Callers can only force the row layout on. With more than 250 Stamm entries it is used
        ' anyway; at 250 entries the column layout already reaches column 253, because entries
        ' start after column C.
        If DisplayStammInRows = False Then
            DisplayStammInRows = xStammNrAnz > 250
        End If

        ' The Max values are at least 1, so the formatted header ranges below always span at least
        ' one cell, even when a count is zero.
        If xDeviceNrAnz < 1 Then
            MaxDeviceNr = 1
        Else
            MaxDeviceNr = xDeviceNrAnz
        End If

        If xStammNrAnz < 1 Then
            MaxStammNr = 1
        Else
            MaxStammNr = xStammNrAnz
        End If

        ' The loop stops at the first unsaved workbook, and that one makes Excel visible. The save
        ' prompt raised by Workbooks.Close then appears in a window the user can see.
        If BookValid = True Then
            xlApp = GetObject(, "Excel.Application")

            For BookNr = 1 To xlApp.Workbooks.Count
                BookNotSaved = Not CBool(xlApp.Workbooks(BookNr).Saved)
                If BookNotSaved Then
                    Exit For
                End If
            Next

            If BookNotSaved Then
                If xlApp.WindowState = xlMinimized Then
                    xlApp.WindowState = xlNormal
                End If

                xlApp.Visible = True
            End If

            ' If any workbook stays open, Excel is minimized and the method leaves with False.
            ' ExcelWasStarted is still False at this point, so ExitProc does not show Excel again.
            If CloseWorkbooks() = False Then
                xlApp.WindowState = xlMinimized
                GoTo ExitProc
            End If

            ' Excel is kept hidden while the sheets are built. ExcelWasStarted tells ExitProc to
            ' make it visible if the build fails part way.
            xlApp.Visible = False
            ExcelWasStarted = True
        Else
            xlApp = CreateObject("Excel.Application")
            ' A new instance starts hidden; ExitProc shows it if the function leaves early.
            ExcelWasStarted = True
        End If

        ' The number of sheets in a new workbook depends on Excel's settings, so sheets are added
        ' until there are at least two. Sheet 1 becomes the Zeitzonen table and sheet 2 the
        ' SchliessPlan.
        xlBook = xlApp.Workbooks.Add

        Do While xlBook.Worksheets.Count < 2
            xlSheet = xlBook.Worksheets.Add
        Loop

        xlSheet = xlBook.Worksheets(1)

        xlBook.Worksheets(2).Activate
        ' Changing Style on a cell edits the named style the cell uses, so this font and border
        ' setup applies to every cell in the workbook with that style, not just A1.
        xlCell = xlSheet.Cells(1, 1)

        xlCell.Style.Font.Name = "Arial"
        xlCell.Style.Font.Size = 8
        xlCell.Style.Borders(1).LineStyle = 1
        xlCell.Style.Borders(1).Color = &H8080FF
        xlCell.Style.Borders(3).LineStyle = 1
        xlCell.Style.Borders(3).Color = &H8080FF

        xlSheet.Name = sZeitzonenPlanName

        ' Counts the Zeitzonen slots in use, with a minimum of 1, to size the formatted ranges.
        ' For example, slots 3 and 7 in use give 2, so rows 2 to 3 are formatted.
        vRet = 0
        For i = 1 To 32
            If xZeitzonenNr(i) > 0 Then
                vRet = vRet + 1
            End If
        Next

        If vRet < 1 Then vRet = 1

        StartRow = 1
        StartColumn = 2

        CellRow = 1
        CellColumn = 1

        With xlSheet.Cells(CellRow, CellColumn)
            .Columnwidth = 14
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            .Value = sZeitzonenNr
        End With

        CellRow = 1
        CellColumn = 2

        With xlSheet.Cells(CellRow, CellColumn)
            .Columnwidth = 30
            .HorizontalAlignment = xlVAlignCenter
            .VerticalAlignment = xlVAlignCenter
            .Interior.Color = QBColor(12)
            .Font.Color = QBColor(15)
            .Font.Size = 14
            .WrapText = True
            .Value = sTitel
        End With

        CellRow = 1

        xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
        xRangeString2 = xlSheet.Cells(CellRow, 7 + StartColumn).Address

        xlRange = xlSheet.Range(xRangeString1, xRangeString2)

        xlRange.Columnwidth = 11
        xlRange.WrapText = True

        For CellColumn = 1 To 7
            With xlSheet.Cells(CellRow, CellColumn + StartColumn)
                .Value = xTage(CellColumn)
            End With
        Next

        CellColumn = 1

        xRangeString1 = xlSheet.Cells(1 + StartRow, CellColumn).Address
        xRangeString2 = xlSheet.Cells(vRet + StartRow, CellColumn).Address

        xlRange = xlSheet.Range(xRangeString1, xRangeString2)

        xlRange.RowHeight = 36
        xlRange.VerticalAlignment = xlVAlignTop

        CellRow = 1

        ' Rows are filled in slot order and unused slots are skipped, so slots 3 and 7 land on
        ' rows 2 and 3 with no gap.
        For i = 1 To 32
            If xZeitzonenNr(i) > 0 Then
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = CStr(xZeitzonenNr(i))
                End With
                CellRow = CellRow + 1
            End If
        Next

        CellColumn = 2

        xRangeString1 = xlSheet.Cells(1 + StartRow, CellColumn).Address
        xRangeString2 = xlSheet.Cells(vRet + StartRow, CellColumn).Address

        xlRange = xlSheet.Range(xRangeString1, xRangeString2)

        xlRange.Interior.Color = &HC0FFFF
        xlRange.VerticalAlignment = xlVAlignTop
        xlRange.WrapText = True

        CellRow = 1

        For i = 1 To 32
            If xZeitzonenNr(i) > 0 Then
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = xZeitzonenName(i)
                End With
                CellRow = CellRow + 1
            End If
        Next

        CellColumn = 3

        xRangeString1 = xlSheet.Cells(1 + StartRow, CellColumn).Address
        xRangeString2 = xlSheet.Cells(vRet + StartRow, 7 + StartColumn).Address

        xlRange = xlSheet.Range(xRangeString1, xRangeString2)

        xlRange.VerticalAlignment = xlVAlignTop
        xlRange.WrapText = True

        CellRow = 1

        ' Each day uses 12 two-character pieces (24 characters), and IntvPos carries on across
        ' days, so a full string is 168 characters. "080012001300170000000000" becomes
        ' "08:00-12:00, 13:00-17:00, 00:00-00:00". Mid past the end yields "", so a short string
        ' still produces the separators.
        For i = 1 To 32
            If xZeitzonenNr(i) > 0 Then
                If xZeitzonenIntv(i) <> "" Then
                    IntvPos = 1
                    For CellColumn = 1 To 7
                        Dim t As String
                        t = ""
                        For j = 1 To 12
                            t = t & Mid(xZeitzonenIntv(i), IntvPos, 2)
                            IntvPos = IntvPos + 2
                            Select Case j
                                Case 1, 3, 5, 7, 9, 11
                                    t = t + ":"
                                Case 2, 6, 10
                                    t = t + "-"
                                Case 4, 8
                                    t = t + ", "
                            End Select
                        Next
                        xlSheet.Cells(CellRow + StartRow, CellColumn + StartColumn).Value = t
                    Next
                End If
                CellRow = CellRow + 1
            End If
        Next

        xlSheet.Activate

        ' The Zeitzonen sheet is protected before the SchliessPlan sheet is built;
        ' xlNoRestrictions keeps every cell selectable.
        If DoProtect Then
            xlSheet.EnableSelection = xlNoRestrictions
            xlSheet.Protect(sProtect)
        End If

        xlSheet = xlBook.Worksheets(2)

        xlSheet.Name = sSchliessPlanName

        ' StartRow and StartColumn mark the cell just before the matrix. In the row layout, Stamm
        ' entries fill rows from 4 using columns A to D, and devices fill columns from E with
        ' headers in rows 1 to 3. In the column layout, devices fill rows from 5 using columns A
        ' to C, and Stamm entries fill columns from D with headers in rows 1 to 4.
        If DisplayStammInRows Then
            StartRow = 3
            StartColumn = 4
        Else
            StartRow = 4
            StartColumn = 3
        End If

        CellRow = 1
        CellColumn = 1

        With xlSheet.Cells(CellRow, CellColumn)
            ' Now is converted to text with the current culture settings. The leading apostrophe
            ' makes Excel keep A1 as that exact text rather than a date, which SchliessPlanHolen
            ' depends on when it compares A1 with its DateTime argument.
            xSPlanDatumZeit = Now
            .Columnwidth = 10
            .WrapText = True
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .Value = "'" & xSPlanDatumZeit
        End With

        CellRow = 1
        CellColumn = 2

        ' The counts written here tell SchliessPlanHolen which layout it is reading. The row
        ' layout puts the device count in C1 and the Stamm count in A2; the column layout puts the
        ' Stamm count in B1 and the device count in A3.
        With xlSheet.Cells(CellRow, CellColumn)
            If DisplayStammInRows Then
                .Columnwidth = 10
            Else
                .Columnwidth = 8
                .Value = CStr(xStammNrAnz)
            End If
        End With

        If DisplayStammInRows Then
            CellRow = 1
            CellColumn = 3

            With xlSheet.Cells(CellRow, CellColumn)
                .Value = CStr(xDeviceNrAnz)
            End With
        End If

        CellRow = 1
        ' CInt(True) is -1 in VB, so Math.Abs gives 1 for the row layout and 0 otherwise: column D
        ' versus column C here, and row 3 versus row 4 further down.
        CellColumn = 3 + Math.Abs(CInt(DisplayStammInRows))

        With xlSheet.Cells(CellRow, CellColumn)
            .Columnwidth = 30
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            If DisplayStammInRows Then
                .Value = sGeraeteID
            Else
                .Value = sStammsatzID
            End If
        End With

        If DisplayStammInRows Then
            CellRow = 2
            CellColumn = 1

            With xlSheet.Cells(CellRow, CellColumn)
                .Value = CStr(xStammNrAnz)
            End With
        Else
            CellRow = 3
            CellColumn = 1

            With xlSheet.Cells(CellRow, CellColumn)
                .Value = CStr(xDeviceNrAnz)
            End With
        End If

        CellRow = 2
        CellColumn = 3 + Math.Abs(CInt(DisplayStammInRows))

        With xlSheet.Cells(CellRow, CellColumn)
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            If DisplayStammInRows Then
                .Value = sLeserNr
            Else
                .Value = sKartenNr
            End If
        End With

        ' C3 holds the Gesperrt caption in both layouts; in the row layout it heads a narrow,
        ' rotated flag column.
        CellRow = 3
        CellColumn = 3

        With xlSheet.Cells(CellRow, CellColumn)
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            If DisplayStammInRows Then
                .Columnwidth = 3
                .Orientation = 90
            End If
            .Value = sGesperrt
        End With

        CellRow = 4 - Math.Abs(CInt(DisplayStammInRows))
        CellColumn = 1

        With xlSheet.Cells(CellRow, CellColumn)
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            If DisplayStammInRows Then
                .Value = sStammsatzID
            Else
                .Value = sGeraeteID
            End If
        End With

        CellRow = 4 - Math.Abs(CInt(DisplayStammInRows))
        CellColumn = 2

        With xlSheet.Cells(CellRow, CellColumn)
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            If DisplayStammInRows Then
                .Value = sKartenNr
            Else
                .Value = sLeserNr
            End If
        End With

        ' The title lands on (StartRow, StartColumn), the corner cell above and left of the
        ' matrix: D3 in the row layout and C4 in the column layout.
        CellRow = 4 - Math.Abs(CInt(DisplayStammInRows))
        CellColumn = 3 + Math.Abs(CInt(DisplayStammInRows))

        With xlSheet.Cells(CellRow, CellColumn)
            .HorizontalAlignment = xlHAlignCenter
            .VerticalAlignment = xlVAlignCenter
            .Interior.Color = QBColor(12)
            .Font.Color = QBColor(15)
            .Font.Size = 14
            .WrapText = True
            .Value = sTitel
        End With

        ' Each header block writes one field per Stamm entry, either down a column (row layout) or
        ' across a row (column layout). Ranges are formatted up to MaxStammNr, so they cover one
        ' cell even when there are no entries.
        If DisplayStammInRows Then
            CellColumn = 1
            For CellRow = 1 To xStammNrAnz
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = CStr(xStammNr(CellRow))
                End With
            Next
        Else
            CellRow = 1
            xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
            xRangeString2 = xlSheet.Cells(CellRow, MaxStammNr + StartColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Columnwidth = 3
            xlRange.Orientation = 90

            For CellColumn = 1 To xStammNrAnz
                With xlSheet.Cells(CellRow, CellColumn + StartColumn)
                    .Value = CStr(xStammNr(CellColumn))
                End With
            Next

        End If

        If DisplayStammInRows Then
            CellColumn = 2
            For CellRow = 1 To xStammNrAnz
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = xKarteNr(CellRow)
                End With
            Next
        Else
            CellRow = 2
            xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
            xRangeString2 = xlSheet.Cells(CellRow, MaxStammNr + StartColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Orientation = 90

            For CellColumn = 1 To xStammNrAnz
                With xlSheet.Cells(CellRow, CellColumn + StartColumn)
                    .Value = xKarteNr(CellColumn)
                End With
            Next
        End If

        ' The whole flag range gets white, bold, centred text, and only flagged entries receive
        ' the QBColor(12) fill and an "x".
        If DisplayStammInRows Then
            CellColumn = 3
            xRangeString1 = xlSheet.Cells(1 + StartRow, CellColumn).Address
            xRangeString2 = xlSheet.Cells(MaxStammNr + StartRow, CellColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.HorizontalAlignment = xlHAlignCenter
            xlRange.Font.Bold = True
            xlRange.Font.Color = QBColor(15)

            For CellRow = 1 To xStammNrAnz
                If xSperrFlag(CellRow) Then
                    xlSheet.Cells(CellRow + StartRow, CellColumn).Interior.Color = QBColor(12)
                    xlSheet.Cells(CellRow + StartRow, CellColumn).Value = "x"
                End If
            Next
        Else
            CellRow = 3
            xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
            xRangeString2 = xlSheet.Cells(CellRow, MaxStammNr + StartColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.HorizontalAlignment = xlHAlignCenter
            xlRange.Font.Bold = True
            xlRange.Font.Color = QBColor(15)

            For CellColumn = 1 To xStammNrAnz
                If xSperrFlag(CellColumn) Then
                    xlSheet.Cells(CellRow, CellColumn + StartColumn).Interior.Color = QBColor(12)
                    xlSheet.Cells(CellRow, CellColumn + StartColumn).Value = "x"
                End If
            Next
        End If

        If DisplayStammInRows Then
            CellColumn = 4
            xRangeString1 = xlSheet.Cells(1 + StartRow, CellColumn).Address
            xRangeString2 = xlSheet.Cells(MaxStammNr + StartRow, CellColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Interior.Color = &HC0FFFF
            For CellRow = 1 To xStammNrAnz
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = xStammName(CellRow)
                End With
            Next
        Else
            CellRow = 4
            xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
            xRangeString2 = xlSheet.Cells(CellRow, MaxStammNr + StartColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Interior.Color = &HC0FFFF
            xlRange.VerticalAlignment = xlVAlignBottom
            xlRange.Orientation = 90
            For CellColumn = 1 To xStammNrAnz
                With xlSheet.Cells(CellRow, CellColumn + StartColumn)
                    .Value = xStammName(CellColumn)
                End With
            Next
        End If


        ' Device headers mirror the Stamm headers: across rows 1 to 3 in the row layout, or down
        ' columns A to C in the column layout.
        If DisplayStammInRows Then
            CellRow = 1
            xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
            xRangeString2 = xlSheet.Cells(CellRow, MaxDeviceNr + StartColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Columnwidth = 3
            xlRange.Orientation = 90
            For CellColumn = 1 To xDeviceNrAnz
                With xlSheet.Cells(CellRow, CellColumn + StartColumn)
                    .Value = CStr(xDeviceNr(CellColumn))
                End With
            Next
        Else
            CellColumn = 1
            For CellRow = 1 To xDeviceNrAnz
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = CStr(xDeviceNr(CellRow))
                End With
            Next
        End If


        If DisplayStammInRows Then
            CellRow = 2
            xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
            xRangeString2 = xlSheet.Cells(CellRow, MaxDeviceNr + StartColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Orientation = 90
            For CellColumn = 1 To xDeviceNrAnz
                With xlSheet.Cells(CellRow, CellColumn + StartColumn)
                    .Value = xLeserNr(CellColumn)
                End With
            Next
        Else
            CellColumn = 2
            For CellRow = 1 To xDeviceNrAnz
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = xLeserNr(CellRow)
                End With
            Next
        End If

        If DisplayStammInRows Then
            CellRow = 3
            xRangeString1 = xlSheet.Cells(CellRow, 1 + StartColumn).Address
            xRangeString2 = xlSheet.Cells(CellRow, MaxDeviceNr + StartColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Orientation = 90
            xlRange.VerticalAlignment = xlVAlignBottom
            xlRange.Interior.Color = &HC0FFFF
            For CellColumn = 1 To xDeviceNrAnz
                With xlSheet.Cells(CellRow, CellColumn + StartColumn)
                    .Value = xDeviceName(CellColumn)
                End With
            Next
        Else
            CellColumn = 3
            xRangeString1 = xlSheet.Cells(1 + StartRow, CellColumn).Address
            xRangeString2 = xlSheet.Cells(MaxDeviceNr + StartRow, CellColumn).Address

            xlRange = xlSheet.Range(xRangeString1, xRangeString2)

            xlRange.Interior.Color = &HC0FFFF
            For CellRow = 1 To xDeviceNrAnz
                With xlSheet.Cells(CellRow + StartRow, CellColumn)
                    .Value = xDeviceName(CellRow)
                End With
            Next
        End If

        ' When SetDeviceRechte was never called, this allocates the zero matrix so the fill loops
        ' can index it. If either count is below 1 the call is ignored, but then the loops below
        ' never read the matrix.
        If RedimRechteDone = False Then
            SetDeviceRechte(1, 1, 0)
        End If

        xlSheet.Activate

        ' Freezing panes at the first matrix cell keeps the header rows and columns visible while
        ' scrolling.
        xlSheet.Cells(1 + StartRow, 1 + StartColumn).Activate
        xlApp.ActiveWindow.FreezePanes = True

        If xlApp.WindowState = xlMinimized Then
            xlApp.WindowState = xlNormal
        End If

        ' Excel is shown before the matrix is filled. ExcelWasStarted is cleared so ExitProc
        ' leaves visibility alone from here on.
        xlApp.Visible = True
        ExcelWasStarted = False

        System.Windows.Forms.Application.DoEvents()
        ' SendWait sends an Alt keypress to whatever window has focus and waits for it to be
        ' handled; the DoEvents calls around it let pending messages run.
        System.Windows.Forms.SendKeys.SendWait("%")
        System.Windows.Forms.Application.DoEvents()

        ' The matrix is always indexed (Stamm, device), so the column layout swaps the loop roles.
        ' Stamm entries are walked from last to first, the first matrix cell of each is activated
        ' before writing, and only values above 0 are written, so zero stays an empty cell.
        If DisplayStammInRows Then
            For CellRow = xStammNrAnz To 1 Step -1
                xlSheet.Cells(CellRow + StartRow, 1 + StartColumn).Activate
                For CellColumn = 1 To xDeviceNrAnz
                    If xDeviceRechte(CellRow, CellColumn) > 0 Then
                        xlSheet.Cells(CellRow + StartRow, CellColumn + StartColumn).Value = xDeviceRechte(CellRow, CellColumn)
                    End If
                Next
            Next
        Else
            For CellColumn = xStammNrAnz To 1 Step -1
                xlSheet.Cells(1 + StartRow, CellColumn + StartColumn).Activate
                For CellRow = 1 To xDeviceNrAnz
                    If xDeviceRechte(CellColumn, CellRow) > 0 Then
                        xlSheet.Cells(CellRow + StartRow, CellColumn + StartColumn).Value = xDeviceRechte(CellColumn, CellRow)
                    End If
                Next
            Next
        End If

        ' Bottom-right corner of the matrix. For example, 10 Stamm entries and 5 devices in the
        ' row layout give row 13 and column 9, so the range is E4:I13.
        If DisplayStammInRows Then
            CellRow = MaxStammNr + StartRow
            CellColumn = MaxDeviceNr + StartColumn
        Else
            CellRow = MaxDeviceNr + StartRow
            CellColumn = MaxStammNr + StartColumn
        End If

        ' Locked takes UnlockNotOk, so passing False leaves the matrix cells editable after
        ' protection, while every other cell keeps Excel's default lock.
        If xDeviceNrAnz > 0 And xStammNrAnz > 0 Then
            xRangeString1 = xlSheet.Cells(1 + StartRow, 1 + StartColumn).Address

            xRangeString2 = xlSheet.Cells(CellRow, CellColumn).Address

            With xlSheet.Range(xRangeString1, xRangeString2)
                .Locked = UnlockNotOk
                .HorizontalAlignment = xlVAlignCenter
            End With

        End If
        If DoProtect Then
            xlSheet.EnableSelection = xlNoRestrictions
            xlSheet.Protect(sProtect)
            xlBook.Protect(sProtect)
        End If

        ' Marking the book saved stops Excel from asking to save it when it is closed without
        ' changes.
        xlBook.Saved = True

        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.SendKeys.SendWait("{ESC}")
        System.Windows.Forms.Application.DoEvents()

        SchliessPlanAnzeigen = True

' On Error Resume Next keeps the cleanup from jumping back into the handler. Every path,
' successful or not, ends here and drops all Excel references.
ExitProc:
        On Error Resume Next

        If ExcelWasStarted = True Then
            If xlApp.Visible = False Then
                xlApp.Visible = True
            End If
        End If


        If Not xlRange Is Nothing Then xlRange = Nothing
        If Not xlCell Is Nothing Then xlCell = Nothing
        If Not xlSheet Is Nothing Then xlSheet = Nothing
        If Not xlBook Is Nothing Then xlBook = Nothing
        If Not xlApp Is Nothing Then xlApp = Nothing

        Exit Function

' Records the error and minimizes a visible Excel; the function result stays False.
ErrorHandler:
        xErrNumber = Err.Number
        xErrDescription = Err.Description

        If Not xlApp Is Nothing AndAlso xlApp.Visible Then
            xlApp.WindowState = xlMinimized
        End If

        Resume ExitProc
    End Function

    ''' <summary>
    ''' DateTime must equal the text in A1 of the found sheet. zeErrMsg and appID are the text and
    ''' caption of the message box for a bad cell, and gMax and pMax cap the device and Stamm counts
    ''' read from the sheet.
    ''' </summary>
    Public Function SchliessPlanHolen(ByVal DateTime As String, ByVal zeErrMsg As String, ByVal appID As String, ByVal gMax As Integer, ByVal pMax As Integer) As Boolean
        Dim CellRow As Integer
        Dim CellColumn As Integer
        Dim StammIndex As Integer
        Dim DeviceIndex As Integer
        Dim BookValid As Boolean
        Dim SheetValid As Boolean
        Dim StammInRows As Boolean
        Dim ObjName As String
        Dim vRet As Integer
        Dim i As Integer
        Dim j As Integer
        Dim MaxDeviceNr As Integer
        Dim MaxStammNr As Integer
        Dim CellP1 As Object
        Dim CellP2 As Object
        Dim StartRow As Integer
        Dim StartColumn As Integer
        Dim xValue As Object
        Dim xString As String
        Dim ZZIsOk As Boolean
        Dim ZZNr As Integer

        On Error GoTo ErrorHandler

        ObjName = "XLMAIN"

        vRet = FindWindow(ObjName, 0)

        BookValid = Not (vRet = 0)

        ' Without an Excel window there is nothing to read, so the method fails with 10011 before
        ' calling GetObject.
        If BookValid = False Then
            xErrNumber = 10011
            xErrDescription = "<User defined error>"
            GoTo ExitProc
        End If

        xlApp = GetObject(, "Excel.Application")

        ' Every sheet of every open workbook is checked by name. A second match fails with 10009.
        ' A match whose A1 differs from DateTime fails with 10010, with the A1 value as the
        ' description.
        For i = 1 To xlApp.Workbooks.Count
            xlBook = xlApp.Workbooks(i)
            For j = 1 To xlBook.Worksheets.Count
                xlSheetX = xlBook.Worksheets(j)
                If xlSheetX.Name = sSchliessPlanName Then
                    If SheetValid = True Then
                        xErrNumber = 10009
                        xErrDescription = "<User defined error>"
                        GoTo ExitProc
                    End If
                    If xlSheetX.Cells(1, 1).Value = DateTime Then
                        xlSheet = xlSheetX
                        SheetValid = True
                    Else
                        xErrNumber = 10010
                        xErrDescription = xlSheetX.Cells(1, 1).Value
                        GoTo ExitProc
                    End If
                End If
            Next
        Next

        If SheetValid = False Then
            xErrNumber = 10012
            xErrDescription = "<User defined error>"
            GoTo ExitProc
        End If

        ' Layout detection depends on where SchliessPlanAnzeigen wrote the counts. Numbers in C1
        ' and A2 mean the row layout, for example C1 "5" and A2 "10" for 5 devices and 10 Stamm
        ' entries. In the column layout, C1 holds a caption and A2 is empty, so Val gives 0 and A3
        ' and B1 are read instead. A literal "0" count fails with 10020.
        CellP1 = xlSheet.Range("C1").Value
        CellP2 = xlSheet.Range("A2").Value

        If CStr(CellP1) = "0" Or CStr(CellP2) = "0" Then
            xErrNumber = 10020
            xErrDescription = "<User defined error>"
            GoTo ExitProc
        End If

        MaxDeviceNr = Val(CellP1)
        MaxStammNr = Val(CellP2)

        If MaxDeviceNr = 0 Or MaxStammNr = 0 Then

            CellP1 = xlSheet.Range("A3").Value
            CellP2 = xlSheet.Range("B1").Value

            If CStr(CellP1) = "0" Or CStr(CellP2) = "0" Then
                xErrNumber = 10020
                xErrDescription = "<User defined error>"
                GoTo ExitProc
            End If

            MaxDeviceNr = Val(CellP1)
            MaxStammNr = Val(CellP2)

            If MaxDeviceNr = 0 Or MaxStammNr = 0 Then
                xErrNumber = 10013
                xErrDescription = "<User defined error>"
                GoTo ExitProc
            End If

            StartRow = 4
            StartColumn = 3

        Else

            StammInRows = True
            StartRow = 3
            StartColumn = 4

        End If

        ' Counts above the caller's limits fail with 10013, the same code used for unreadable
        ' counts, and a missing callback fails with 10014; both leave the result False.
        If MaxDeviceNr > gMax Or MaxStammNr > pMax Then
            xErrNumber = 10013
            xErrDescription = "<User defined error>"

        ElseIf elsClbk Is Nothing Then
            xErrNumber = 10014
            xErrDescription = "<User defined error>"

        Else

            ' The callback is sized before any entries are passed, device count first, matching
            ' the order its setters are given here.
            elsClbk.DeviceNrAnz = MaxDeviceNr
            elsClbk.StammNrAnz = MaxStammNr

            StammIndex = 0
            If StammInRows Then
                For CellRow = 1 + StartRow To MaxStammNr + StartRow
                    StammIndex = StammIndex + 1
                    elsClbk.SetStamm(StammIndex, CInt(Val(xlSheet.Cells(CellRow, 1).Value)))
                    DeviceIndex = 0
                    For CellColumn = 1 + StartColumn To MaxDeviceNr + StartColumn
                        DeviceIndex = DeviceIndex + 1
                        ' Device numbers come from the header row and are passed only once, while
                        ' the first Stamm row is read.
                        If StammIndex = 1 Then
                            elsClbk.SetDevice(DeviceIndex, CInt(Val(xlSheet.Cells(1, CellColumn).Value)))
                        End If
                        ' Cell rules: an empty or blank cell gives 0. "x" in either case gives 32,
                        ' which is always accepted. Text longer than two characters is forced to
                        ' 0, and 1 to 31 are accepted only if SetZeitzone filled that slot on this
                        ' object. So "07" with slot 7 set gives 7, while "0", "100", "-1" or "ab"
                        ' stop the read with 10015.
                        xValue = xlSheet.Cells(CellRow, CellColumn).Value
                        If IsNothing(xValue) Then
                            xValue = 0
                        Else
                            If Trim(xValue) = "" Then
                                xValue = 0
                            Else
                                xString = UCase(Trim(xValue))
                                If xString = "X" Then
                                    xString = "32"
                                Else
                                    If Len(xString) > 2 Then
                                        xString = "0"
                                    End If
                                End If
                                ZZNr = Val(xString)
                                Select Case ZZNr
                                    Case 1 To 31
                                        xValue = ZZNr
                                        ZZIsOk = xZeitzonenNr(ZZNr) > 0
                                    Case 32
                                        xValue = 32
                                        ZZIsOk = True
                                    Case Else
                                        ZZIsOk = False
                                End Select
                                ' The bad cell is selected and Excel brought forward before the
                                ' message, so the user sees which cell failed. Entries already
                                ' passed to the callback stay there.
                                If ZZIsOk = False Then
                                    If xlApp.WindowState = xlMinimized Then
                                        xlApp.WindowState = xlNormal
                                    End If
                                    xlSheet.Activate
                                    xlApp.Visible = True
                                    xlSheet.Cells(CellRow, CellColumn).Select
                                    MessageBox(vRet, zeErrMsg & vbNullChar, appID & vbNullChar, MB_ICONEXCLAMATION)
                                    xErrNumber = 10015
                                    xErrDescription = "<User defined error>"
                                    GoTo ExitProc
                                End If
                            End If
                        End If
                        ' At this point xValue is 0, 32 or an accepted Zeitzonen number, so the
                        ' conversion cannot fail.
                        elsClbk.SetDeviceRechte(StammIndex, DeviceIndex, CInt(Val(xValue)))
                    Next
                Next
            Else
                ' Column layout: Stamm numbers are read from row 1 and device numbers from column
                ' A, with the same cell rules as the row layout.
                For CellColumn = 1 + StartColumn To MaxStammNr + StartColumn
                    StammIndex = StammIndex + 1
                    elsClbk.SetStamm(StammIndex, CInt(Val(xlSheet.Cells(1, CellColumn).Value)))
                    DeviceIndex = 0
                    For CellRow = 1 + StartRow To MaxDeviceNr + StartRow
                        DeviceIndex = DeviceIndex + 1
                        If StammIndex = 1 Then
                            elsClbk.SetDevice(DeviceIndex, CInt(Val(xlSheet.Cells(CellRow, 1).Value)))
                        End If
                        xValue = xlSheet.Cells(CellRow, CellColumn).Value
                        If IsNothing(xValue) Then
                            xValue = 0
                        Else
                            If Trim(xValue) = "" Then
                                xValue = 0
                            Else
                                xString = UCase(Trim(xValue))
                                If xString = "X" Then
                                    xString = "32"
                                Else
                                    If Len(xString) > 2 Then
                                        xString = "0"
                                    End If
                                End If
                                ZZNr = Val(xString)
                                Select Case ZZNr
                                    Case 1 To 31
                                        xValue = ZZNr
                                        ZZIsOk = xZeitzonenNr(ZZNr) > 0
                                    Case 32
                                        xValue = 32
                                        ZZIsOk = True
                                    Case Else
                                        ZZIsOk = False
                                End Select
                                If ZZIsOk = False Then
                                    If xlApp.WindowState = xlMinimized Then
                                        xlApp.WindowState = xlNormal
                                    End If
                                    xlSheet.Activate
                                    xlApp.Visible = True
                                    xlSheet.Cells(CellRow, CellColumn).Select
                                    MessageBox(vRet, zeErrMsg & vbNullChar, appID & vbNullChar, MB_ICONEXCLAMATION)
                                    xErrNumber = 10015
                                    xErrDescription = "<User defined error>"
                                    GoTo ExitProc
                                End If
                            End If
                        End If
                        elsClbk.SetDeviceRechte(StammIndex, DeviceIndex, CInt(Val(xValue)))
                    Next
                Next
            End If

            SchliessPlanHolen = True

        End If

' Every exit path drops the Excel references here; On Error Resume Next keeps a failing release
' from re-entering the handler.
ExitProc:
        On Error Resume Next

        If Not xlRange Is Nothing Then xlRange = Nothing
        If Not xlCell Is Nothing Then xlCell = Nothing
        If Not xlSheetX Is Nothing Then xlSheetX = Nothing
        If Not xlSheet Is Nothing Then xlSheet = Nothing
        If Not xlBook Is Nothing Then xlBook = Nothing
        If Not xlApp Is Nothing Then xlApp = Nothing

        Exit Function

' Any unexpected Excel or callback error is recorded and the result stays False.
ErrorHandler:
        xErrNumber = Err.Number
        xErrDescription = Err.Description
        Resume ExitProc
    End Function

#End Region

End Class
