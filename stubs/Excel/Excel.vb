' Stand-in for Microsoft Excel (a host program that can't be had here), found by
' CreateObject("Excel.Application"): Mono's Microsoft.VisualBasic looks the ProgId up in the
' assemblies beside the exe (and beside the calling assembly), so Excel.dll only has to sit there.
' It has only the members that 009_exccom4 (splan, zaexport) and 001_els4 (ExcelOk) call. Cells
' hold what they are given (values, formulas, formats). A shown workbook (Application.Visible True)
' is written as an XML spreadsheet (SpreadsheetML, which Excel and LibreOffice open) to
' DefaultFilePath\BookN.xml (its path goes to the console), and again a moment after each later
' change; what is written into that file meanwhile is read back the next time the workbook's
' sheets are asked for. So the file takes the place of the Excel window the user would edit. It
' speaks as an English Excel 2010.
Imports System.IO
Imports System.Xml

Namespace Excel

    <System.Runtime.InteropServices.ProgId("Excel.Application")> Public Class Application

        Private Const xlNormal As Integer = -4143

        Private Shared Shown As New List(Of Application)
        Private Shared LastHwnd As Integer = &H10000
        Private xVisible As Boolean
        Friend BookCount As Integer

        Public ReadOnly Property Hwnd As Integer
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public ReadOnly Property ActiveWindow As New Window
        Public Property WindowState As Integer = xlNormal
        Public Property DefaultFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Public ReadOnly Property Version As String = "14.0"

        Public Sub New()
            Hwnd = Threading.Interlocked.Increment(LastHwnd)
        End Sub

        ''' <summary>
        ''' The first instance shown and not quit, as FindWindow and GetObject find Excel.
        ''' </summary>
        Public Shared Function Running() As Application
            SyncLock Shown
                If Shown.Count = 0 Then Return Nothing
                Return Shown(0)
            End SyncLock
        End Function

        ''' <summary>
        ''' Showing writes every workbook to its file; while shown, changes follow to the file.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return xVisible
            End Get
            Set(ByVal Value As Boolean)
                xVisible = Value
                SyncLock Shown
                    If Value And Not Shown.Contains(Me) Then Shown.Add(Me)
                End SyncLock
                If Value Then
                    For Each b As Workbook In Workbooks.Books
                        b.Save()
                        Console.WriteLine("Excel (stand-in): " & b.FullName)
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only xlCountryCode (1): this stand-in is an English Excel.
        ''' </summary>
        Public ReadOnly Property International(ByVal Index As Integer) As Object
            Get
                If Index = 1 Then Return 1
                Return Nothing
            End Get
        End Property

        Public Sub Quit()
            Workbooks.Close()
            SyncLock Shown
                Shown.Remove(Me)
            End SyncLock
        End Sub

    End Class

    Public Class Window
        Public Property FreezePanes As Boolean
    End Class

    <Reflection.DefaultMember("Item")> Public Class Workbooks
        Private App As Application
        Friend Books As New List(Of Workbook)

        Friend Sub New(ByVal xl As Application)
            App = xl
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Books.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Workbook
            Get
                Return Books(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' A new book has three sheets, Sheet1 to Sheet3, as Excel's default.
        ''' </summary>
        Public Function Add() As Workbook
            App.BookCount += 1
            Dim b As New Workbook(App, "Book" & App.BookCount)
            Books.Add(b)
            Return b
        End Function

        Public Sub Close()
            For Each b As Workbook In Books
                b.Flush()
            Next
            Books.Clear()
        End Sub
    End Class

    Public Class Workbook
        Private App As Application
        Private xSheets As Sheets
        Private LastText As String
        Private FlushTimer As Threading.Timer
        Friend Dirty As Boolean

        Public ReadOnly Property Name As String
        Public Property FullName As String = ""
        Public Property Saved As Boolean
        Public Property Date1904 As Boolean
        Public Property ProtectContents As Boolean

        Friend Sub New(ByVal xl As Application, ByVal BookName As String)
            App = xl
            Name = BookName
            xSheets = New Sheets(Me)
            For i As Integer = 1 To 3
                xSheets.Add()
            Next
            FlushTimer = New Threading.Timer(AddressOf FlushTick)
        End Sub

        ''' <summary>
        ''' Reads the file back first when something else wrote into it.
        ''' </summary>
        Public ReadOnly Property Worksheets As Sheets
            Get
                SyncLock Me
                    If FullName <> "" AndAlso Not Dirty AndAlso File.Exists(FullName) Then
                        Dim s As String = File.ReadAllText(FullName)
                        If s <> LastText Then Load(s)
                    End If
                End SyncLock
                Return xSheets
            End Get
        End Property

        Public Sub Protect(Optional ByVal Password As Object = Nothing)
            ProtectContents = True
        End Sub

        Public Sub Save()
            If FullName = "" Then FullName = Path.Combine(App.DefaultFilePath, Name & ".xml")
            SaveAs(FullName)
        End Sub

        Public Sub SaveAs(ByVal FileName As String)
            SyncLock Me
                FullName = FileName
                Dim ms As New MemoryStream
                Dim ws As New XmlWriterSettings With {.Indent = True, .Encoding = New Text.UTF8Encoding(False)}
                Using w As XmlWriter = XmlWriter.Create(ms, ws)
                    Const ns As String = "urn:schemas-microsoft-com:office:spreadsheet"
                    w.WriteProcessingInstruction("mso-application", "progid=""Excel.Sheet""")
                    w.WriteStartElement("Workbook", ns)
                    w.WriteAttributeString("xmlns", "ss", Nothing, ns)
                    For Each sh As Worksheet In xSheets.List
                        w.WriteStartElement("Worksheet", ns)
                        w.WriteAttributeString("Name", ns, sh.Name)
                        w.WriteStartElement("Table", ns)
                        Dim row As Integer = 0
                        For Each kv As KeyValuePair(Of Long, Cell) In sh.CellMap
                            If kv.Value.Value Is Nothing And kv.Value.Formula = "" Then Continue For
                            Dim r As Integer = CInt(kv.Key \ Cell.RowKey)
                            If r <> row Then
                                If row <> 0 Then w.WriteEndElement()
                                w.WriteStartElement("Row", ns)
                                w.WriteAttributeString("Index", ns, CStr(r))
                                row = r
                            End If
                            w.WriteStartElement("Cell", ns)
                            w.WriteAttributeString("Index", ns, CStr(kv.Key Mod Cell.RowKey))
                            If kv.Value.Formula <> "" Then w.WriteAttributeString("Formula", ns, kv.Value.Formula)
                            If kv.Value.Value IsNot Nothing Then
                                w.WriteStartElement("Data", ns)
                                If TypeOf kv.Value.Value Is String Then
                                    w.WriteAttributeString("Type", ns, "String")
                                    w.WriteString(CStr(kv.Value.Value))
                                ElseIf TypeOf kv.Value.Value Is Boolean Then
                                    w.WriteAttributeString("Type", ns, "Boolean")
                                    w.WriteString(If(CBool(kv.Value.Value), "1", "0"))
                                Else
                                    w.WriteAttributeString("Type", ns, "Number")
                                    w.WriteString(Convert.ToString(kv.Value.Value, Globalization.CultureInfo.InvariantCulture))
                                End If
                                w.WriteEndElement()
                            End If
                            w.WriteEndElement()
                        Next
                        If row <> 0 Then w.WriteEndElement()
                        w.WriteEndElement()
                        w.WriteEndElement()
                    Next
                    w.WriteEndElement()
                End Using
                LastText = Text.Encoding.UTF8.GetString(ms.ToArray())
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(FileName)))
                File.WriteAllText(FileName, LastText)
                Dirty = False
                Saved = True
            End SyncLock
        End Sub

        ''' <summary>
        ''' Takes the cell values and formulas of the file into the sheets, by position.
        ''' </summary>
        Private Sub Load(ByVal Text As String)
            Dim doc As New XmlDocument
            doc.LoadXml(Text)
            Dim nm As New XmlNamespaceManager(doc.NameTable)
            nm.AddNamespace("ss", "urn:schemas-microsoft-com:office:spreadsheet")
            Dim i As Integer = 0
            For Each xs As XmlElement In doc.SelectNodes("/ss:Workbook/ss:Worksheet", nm)
                i += 1
                If i > xSheets.List.Count Then Exit For
                Dim sh As Worksheet = xSheets.List(i - 1)
                For Each c As Cell In sh.CellMap.Values
                    c.Value = Nothing
                    c.Formula = ""
                Next
                Dim r As Integer = 0
                For Each xr As XmlElement In xs.SelectNodes("ss:Table/ss:Row", nm)
                    r = If(xr.HasAttribute("Index", nm.LookupNamespace("ss")), CInt(xr.GetAttribute("Index", nm.LookupNamespace("ss"))), r + 1)
                    Dim c As Integer = 0
                    For Each xc As XmlElement In xr.SelectNodes("ss:Cell", nm)
                        c = If(xc.HasAttribute("Index", nm.LookupNamespace("ss")), CInt(xc.GetAttribute("Index", nm.LookupNamespace("ss"))), c + 1)
                        Dim cl As Cell = sh.GetCell(r, c)
                        cl.Formula = xc.GetAttribute("Formula", nm.LookupNamespace("ss"))
                        Dim d As XmlElement = CType(xc.SelectSingleNode("ss:Data", nm), XmlElement)
                        If d IsNot Nothing Then
                            Select Case d.GetAttribute("Type", nm.LookupNamespace("ss"))
                                Case "Number"
                                    cl.Value = Double.Parse(d.InnerText, Globalization.CultureInfo.InvariantCulture)
                                Case "Boolean"
                                    cl.Value = (d.InnerText = "1")
                                Case Else
                                    cl.Value = d.InnerText
                            End Select
                        End If
                    Next
                Next
            Next
            LastText = Text
        End Sub

        ''' <summary>
        ''' A change to a shown book reaches its file a second after the last change.
        ''' </summary>
        Friend Sub Changed()
            Saved = False
            If FullName = "" Then Exit Sub
            Dirty = True
            FlushTimer.Change(1000, Threading.Timeout.Infinite)
        End Sub

        Friend Sub Flush()
            If Dirty Then SaveAs(FullName)
        End Sub

        ''' <summary>
        ''' A write that meets a change under way is tried again a second later.
        ''' </summary>
        Private Sub FlushTick(ByVal state As Object)
            Try
                Flush()
            Catch ex As InvalidOperationException
                Changed()
            End Try
        End Sub
    End Class

    <Reflection.DefaultMember("Item")> Public Class Sheets
        Private Book As Workbook
        Friend List As New List(Of Worksheet)

        Friend Sub New(ByVal wb As Workbook)
            Book = wb
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>
        ''' By position (from 1) or by name.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return List.Find(Function(s) String.Compare(s.Name, CStr(Index), True) = 0)
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add() As Worksheet
            Dim n As Integer = List.Count + 1
            Do While List.Exists(Function(s) s.Name = "Sheet" & n)
                n += 1
            Loop
            Dim ws As New Worksheet(Book, "Sheet" & n)
            List.Add(ws)
            Return ws
        End Function
    End Class

    Public Class Worksheet
        Friend Book As Workbook
        Friend CellMap As New SortedDictionary(Of Long, Cell)
        Private xName As String

        Public Property EnableSelection As Integer
        Public Property ProtectContents As Boolean

        Friend Sub New(ByVal wb As Workbook, ByVal SheetName As String)
            Book = wb
            xName = SheetName
        End Sub

        Public Property Name As String
            Get
                Return xName
            End Get
            Set(ByVal Value As String)
                xName = Value
                Book.Changed()
            End Set
        End Property

        Friend Function GetCell(ByVal Row As Integer, ByVal Column As Integer) As Cell
            Dim k As Long = Row * Cell.RowKey + Column
            Dim c As Cell = Nothing
            If Not CellMap.TryGetValue(k, c) Then
                c = New Cell
                CellMap(k) = c
            End If
            Return c
        End Function

        Public Function Cells(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Range
            Return New Range(Me, CInt(RowIndex), CInt(ColumnIndex), CInt(RowIndex), CInt(ColumnIndex))
        End Function

        ''' <summary>
        ''' Range("B2"), Range("A1:C3") or Range("A1", "C3"); "$" signs are allowed.
        ''' </summary>
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Dim a() As String = CStr(Cell1).Split(":"c)
            Dim r1, c1, r2, c2 As Integer
            ParseAddress(a(0), r1, c1)
            r2 = r1 : c2 = c1
            If a.Length > 1 Then ParseAddress(a(1), r2, c2)
            If Cell2 IsNot Nothing Then ParseAddress(CStr(Cell2), r2, c2)
            Return New Range(Me, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function

        Private Shared Sub ParseAddress(ByVal s As String, ByRef Row As Integer, ByRef Column As Integer)
            s = UCase(Replace(s, "$", ""))
            Dim i As Integer = 0
            Column = 0
            Do While i < s.Length AndAlso Char.IsLetter(s(i))
                Column = Column * 26 + (AscW(s(i)) - 64)
                i += 1
            Loop
            Row = CInt(s.Substring(i))
        End Sub

        Public Sub Activate()
        End Sub

        Public Sub Protect(Optional ByVal Password As Object = Nothing)
            ProtectContents = True
        End Sub
    End Class

    Public Class Cell
        Friend Const RowKey As Long = 100000
        Public Value As Object
        Public Formula As String = ""
        Public Formats As New Dictionary(Of String, Object)
    End Class

    ''' <summary>
    ''' A block of cells; a property set goes to every cell, a get reads the first one.
    ''' </summary>
    Public Class Range
        Private Sheet As Worksheet
        Private Row1, Col1, Row2, Col2 As Integer

        Friend Sub New(ByVal ws As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            Sheet = ws
            Row1 = r1 : Col1 = c1 : Row2 = r2 : Col2 = c2
        End Sub

        Private Iterator Function All() As IEnumerable(Of Cell)
            For r As Integer = Row1 To Row2
                For c As Integer = Col1 To Col2
                    Yield Sheet.GetCell(r, c)
                Next
            Next
        End Function

        Friend Function GetFormat(ByVal Key As String, ByVal DefaultValue As Object) As Object
            Dim v As Object = Nothing
            If Sheet.GetCell(Row1, Col1).Formats.TryGetValue(Key, v) Then Return v
            Return DefaultValue
        End Function

        Friend Sub SetFormat(ByVal Key As String, ByVal Value As Object)
            For Each c As Cell In All()
                c.Formats(Key) = Value
            Next
            Sheet.Book.Changed()
        End Sub

        ''' <summary>
        ''' A text starting with an apostrophe is kept as text without it, as Excel does.
        ''' </summary>
        Public Property Value As Object
            Get
                Return Sheet.GetCell(Row1, Col1).Value
            End Get
            Set(ByVal v As Object)
                If TypeOf v Is String AndAlso CStr(v).StartsWith("'") Then v = CStr(v).Substring(1)
                For Each c As Cell In All()
                    c.Value = v
                    c.Formula = ""
                Next
                Sheet.Book.Changed()
            End Set
        End Property

        Public Property Formula As String
            Get
                Return Sheet.GetCell(Row1, Col1).Formula
            End Get
            Set(ByVal f As String)
                For Each c As Cell In All()
                    c.Formula = f
                    c.Value = Nothing
                Next
                Sheet.Book.Changed()
            End Set
        End Property

        Public Property FormulaR1C1 As String
            Get
                Return Formula
            End Get
            Set(ByVal f As String)
                Formula = f
            End Set
        End Property

        Public ReadOnly Property Address As String
            Get
                Dim a As String = "$" & ColumnName(Col1) & "$" & Row1
                If Row2 <> Row1 Or Col2 <> Col1 Then a &= ":$" & ColumnName(Col2) & "$" & Row2
                Return a
            End Get
        End Property

        Private Shared Function ColumnName(ByVal c As Integer) As String
            ColumnName = ""
            Do While c > 0
                ColumnName = ChrW(65 + (c - 1) Mod 26) & ColumnName
                c = (c - 1) \ 26
            Loop
        End Function

        Public Sub Clear()
            For Each c As Cell In All()
                c.Value = Nothing
                c.Formula = ""
                c.Formats.Clear()
            Next
            Sheet.Book.Changed()
        End Sub

        Public Sub ClearFormats()
            For Each c As Cell In All()
                c.Formats.Clear()
            Next
            Sheet.Book.Changed()
        End Sub

        Public Sub Activate()
        End Sub

        Public Sub [Select]()
        End Sub

        Public ReadOnly Property Interior As New Format(Me, "Interior.")
        Public ReadOnly Property Font As New Format(Me, "Font.")
        Public ReadOnly Property Style As New Format(Me, "Style.")

        Public Property ColumnWidth As Object
            Get
                Return GetFormat("ColumnWidth", 8.43)
            End Get
            Set(ByVal v As Object)
                SetFormat("ColumnWidth", v)
            End Set
        End Property

        Public Property RowHeight As Object
            Get
                Return GetFormat("RowHeight", 15)
            End Get
            Set(ByVal v As Object)
                SetFormat("RowHeight", v)
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return GetFormat("HorizontalAlignment", 1)
            End Get
            Set(ByVal v As Object)
                SetFormat("HorizontalAlignment", v)
            End Set
        End Property

        Public Property VerticalAlignment As Object
            Get
                Return GetFormat("VerticalAlignment", -4107)
            End Get
            Set(ByVal v As Object)
                SetFormat("VerticalAlignment", v)
            End Set
        End Property

        Public Property WrapText As Object
            Get
                Return GetFormat("WrapText", False)
            End Get
            Set(ByVal v As Object)
                SetFormat("WrapText", v)
            End Set
        End Property

        Public Property Orientation As Object
            Get
                Return GetFormat("Orientation", 0)
            End Get
            Set(ByVal v As Object)
                SetFormat("Orientation", v)
            End Set
        End Property

        Public Property Locked As Object
            Get
                Return GetFormat("Locked", True)
            End Get
            Set(ByVal v As Object)
                SetFormat("Locked", v)
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                Return GetFormat("NumberFormat", "General")
            End Get
            Set(ByVal v As Object)
                SetFormat("NumberFormat", v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Interior, Font, Style and Borders(i) of a range: their properties are held in its cells.
    ''' </summary>
    Public Class Format
        Private Rng As Range
        Private Key As String

        Friend Sub New(ByVal r As Range, ByVal k As String)
            Rng = r
            Key = k
        End Sub

        Public ReadOnly Property Font As Format
            Get
                Return New Format(Rng, Key & "Font.")
            End Get
        End Property

        Public ReadOnly Property Borders(ByVal Index As Integer) As Format
            Get
                Return New Format(Rng, Key & "Borders" & Index & ".")
            End Get
        End Property

        Public Property Color As Object
            Get
                Return Rng.GetFormat(Key & "Color", Nothing)
            End Get
            Set(ByVal v As Object)
                Rng.SetFormat(Key & "Color", v)
            End Set
        End Property

        Public Property Size As Object
            Get
                Return Rng.GetFormat(Key & "Size", Nothing)
            End Get
            Set(ByVal v As Object)
                Rng.SetFormat(Key & "Size", v)
            End Set
        End Property

        Public Property Name As Object
            Get
                Return Rng.GetFormat(Key & "Name", Nothing)
            End Get
            Set(ByVal v As Object)
                Rng.SetFormat(Key & "Name", v)
            End Set
        End Property

        Public Property Bold As Object
            Get
                Return Rng.GetFormat(Key & "Bold", False)
            End Get
            Set(ByVal v As Object)
                Rng.SetFormat(Key & "Bold", v)
            End Set
        End Property

        Public Property LineStyle As Object
            Get
                Return Rng.GetFormat(Key & "LineStyle", Nothing)
            End Get
            Set(ByVal v As Object)
                Rng.SetFormat(Key & "LineStyle", v)
            End Set
        End Property
    End Class

End Namespace
