Imports System.IO
Imports System.Xml

''' <summary>
''' splan and zaexport against the Excel stand-in (stubs/Excel): a shown workbook is a
''' SpreadsheetML file, which the tests read and edit as a user would edit the sheet.
''' </summary>
Public Class SplanTests
    Private Const ss As String = "urn:schemas-microsoft-com:office:spreadsheet"

    Private Shared Function Sheet(ByVal doc As XmlDocument, ByVal Name As String) As XmlElement
        Dim nm As New XmlNamespaceManager(doc.NameTable)
        nm.AddNamespace("ss", ss)
        Return CType(doc.SelectSingleNode("/ss:Workbook/ss:Worksheet[@ss:Name='" & Name & "']", nm), XmlElement)
    End Function

    Private Shared Function CellText(ByVal sh As XmlElement, ByVal Row As Integer, ByVal Col As Integer) As String
        Dim nm As New XmlNamespaceManager(sh.OwnerDocument.NameTable)
        nm.AddNamespace("ss", ss)
        Dim n As XmlNode = sh.SelectSingleNode("ss:Table/ss:Row[@ss:Index='" & Row & "']/ss:Cell[@ss:Index='" & Col & "']/ss:Data", nm)
        Return If(n Is Nothing, Nothing, n.InnerText)
    End Function

    ' Saves the workbook that the export left open in the running Excel, ends Excel and gives the
    ' workbook's file.
    Private Shared Function SaveAndQuitExcel() As String
        Dim xl As Excel.Application = CType(GetObject(, "Excel.Application"), Excel.Application)
        SaveAndQuitExcel = xl.Workbooks(1).FullName
        xl.Workbooks(1).Save()
        xl.Quit()
    End Function

    Private Shared Function NewPlan() As splan
        Dim p As New splan
        p.SchliessPlanName = "Plan"
        p.ZeitzonenPlanName = "Zeitzonen"
        p.StammNrAnz = 2
        p.DeviceNrAnz = 2
        p.SetStamm(1, False, 101, "0001", "Meier")
        p.SetStamm(2, True, 102, "0002", "Huber")
        p.SetDevice(1, 11, "1", "Tor")
        p.SetDevice(2, 12, "1", "Lager")
        p.EraseZeitzonen()
        p.SetZeitzone(1, "Tag", "0800170000000000000000000")
        p.SetZeitzone(2, "Nacht", "2000240000000000000000000")
        p.SetTage("Mo", "Di", "Mi", "Do", "Fr", "Sa", "So")
        p.SetDeviceRechte(1, 1, 1)
        p.SetDeviceRechte(2, 1, 32)
        Return p
    End Function

    <Fact>
    Public Sub PlanIsShownEditedAndReadBackThroughClbk()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "splan" & Guid.NewGuid().ToString("N"))
        ' Excel is already open, as a user has it: splan attaches to it.
        Dim xl As New Excel.Application With {.DefaultFilePath = dir, .Visible = True}
        Try
            Dim p As splan = NewPlan()
            Assert.True(p.SchliessPlanAnzeigen(False, False, False), "ErrNumber " & p.ErrNumber)
            Dim book As Excel.Workbook = xl.Workbooks(1)
            book.Save()

            ' Columns layout: devices in rows 5-6, persons in columns D-E.
            Dim doc As New XmlDocument
            doc.Load(book.FullName)
            Dim sh As XmlElement = Sheet(doc, "Plan")
            Assert.Equal("101", CellText(sh, 1, 4))
            Assert.Equal("12", CellText(sh, 6, 1))
            Assert.Equal("1", CellText(sh, 5, 4))
            Assert.Equal("32", CellText(sh, 5, 5))
            Assert.Null(CellText(sh, 6, 4))

            ' The user gives Meier zone 2 on device 12 (cell D6).
            Dim nm As New XmlNamespaceManager(doc.NameTable)
            nm.AddNamespace("ss", ss)
            Dim row As XmlNode = sh.SelectSingleNode("ss:Table/ss:Row[@ss:Index='6']", nm)
            Dim c As XmlElement = doc.CreateElement("Cell", ss)
            c.SetAttribute("Index", ss, "4")
            Dim d As XmlElement = doc.CreateElement("Data", ss)
            d.SetAttribute("Type", ss, "String")
            d.InnerText = "2"
            c.AppendChild(d)
            row.AppendChild(c)
            doc.Save(book.FullName)

            ' A plan stamped at another time is refused (10010).
            Dim cb As New Clbk
            p.SetCallBackObject(cb)
            Assert.False(p.SchliessPlanHolen("x" & p.SPlanDatumZeit, "Fehler", "test", 10, 10))
            Assert.Equal(10010, p.ErrNumber)

            Assert.True(p.SchliessPlanHolen(p.SPlanDatumZeit, "Fehler", "test", 10, 10), "ErrNumber " & p.ErrNumber)
            Assert.Equal(2, cb.StammNrAnz)
            Assert.Equal(102, cb.GetStamm(2))
            Assert.Equal(12, cb.GetDevice(2))
            Assert.Equal(1, cb.GetDeviceRechte(1, 1))
            Assert.Equal(32, cb.GetDeviceRechte(2, 1))
            Assert.Equal(2, cb.GetDeviceRechte(1, 2))
            Assert.Equal(0, cb.GetDeviceRechte(2, 2))
        Finally
            xl.Quit()
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub TimeExportFileHoldsItsRows()
        Dim z As New zaexport
        z.ExcelSheetName = "Zeiten"
        z.ReDimRowColArray(3, 3)
        z.SetColValues(1, 0, 0, 20, 0, 0, "", "")
        z.SetColValues(2, 0, 0, 8, 0, 0, "", "[h]:mm")
        z.SetColValues(3, 0, 0, 8, 0, 0, "=SUM(RC[-1]:RC[-1])", "[h]:mm")
        z.SetRowValues(1, {"", "Name", "Tag 1", "Summe"})
        z.SetRowValues(2, {"", "Meier", " 0,5 ", ""})
        z.SetRowValues(3, {"", "$(&H000000FF)Huber", "0,25", ""})
        ' No Excel is open: zaexport starts one through CreateObject("Excel.Application").
        Assert.True(z.ShowExcelSheet(False, 2, 2, 2, True), "ErrNumber " & z.ErrNumber)
        Dim f As String = SaveAndQuitExcel()
        Try
            Dim doc As New XmlDocument
            doc.Load(f)
            Dim sh As XmlElement = Sheet(doc, "Zeiten")
            Assert.Equal("Name", CellText(sh, 1, 1))
            Assert.Equal("Summe", CellText(sh, 1, 3))
            Assert.Equal("Meier", CellText(sh, 2, 1))
            Assert.Equal("0,5", CellText(sh, 2, 2))
            Assert.Equal("Huber", CellText(sh, 3, 1))
            Assert.Equal("0,25", CellText(sh, 3, 2))
            Assert.Equal("=SUM(RC[-1]:RC[-1])", CType(sh.SelectSingleNode("*/*[@ss:Index='3']/*[@ss:Index='3']", NS(doc)), XmlElement).GetAttribute("Formula", ss))
        Finally
            File.Delete(f)
        End Try
    End Sub

    <Fact>
    Public Sub TimeExportFromColumnOneHonoursRowMarkers()
        Dim z As New zaexport
        z.ExcelSheetName = "Zeiten"
        z.ReDimRowColArray(2, 2)
        z.SetColValues(1, 0, 0, 20, 0, 0, "", "")
        z.SetColValues(2, 0, 0, 8, 0, 0, "", "")
        z.SetRowValues(1, {"", "Name", "Tag 1"})
        z.SetRowValues(2, {"", "$(CR)Gesamt", "1,5"})
        ' Start column 1: the $(CR) marker of column 1 is honoured and the row's other cells stay.
        Assert.True(z.ShowExcelSheet(False, 2, 1, 1, True), "ErrNumber " & z.ErrNumber)
        Dim f As String = SaveAndQuitExcel()
        Try
            Dim doc As New XmlDocument
            doc.Load(f)
            Dim sh As XmlElement = Sheet(doc, "Zeiten")
            Assert.Equal("Gesamt", CellText(sh, 2, 1))
            Assert.Equal("1,5", CellText(sh, 2, 2))
        Finally
            File.Delete(f)
        End Try
    End Sub

    Private Shared Function NS(ByVal doc As XmlDocument) As XmlNamespaceManager
        NS = New XmlNamespaceManager(doc.NameTable)
        NS.AddNamespace("ss", ss)
    End Function

End Class
