Option Strict Off
Option Explicit On

Imports System.Drawing.Printing

' List printing of els4: the printer and copies chosen by File > Select printer and the print of a list
' (the selected rows, or all) with its title, written to a print file beside the program first.
Module PRINT_LV

    Public PrinterDeviceName As String
    Public PrinterCopies As Short = 1

    Private PrintLines As List(Of String)
    Private PrintLineIdx As Integer
    Private PrintTitle As String
    Private PrintFont As Font
    Private PrintWidths() As Single

    Public Function Get_Printer_DeviceName() As String
        On Error Resume Next
        Get_Printer_DeviceName = ""
        Get_Printer_DeviceName = New PrinterSettings().PrinterName
    End Function

    Public Sub Select_Printer()
        Dim dlg As New PrintDialog
        dlg.PrinterSettings = New PrinterSettings
        If PrinterDeviceName <> "" Then dlg.PrinterSettings.PrinterName = PrinterDeviceName
        dlg.PrinterSettings.Copies = PrinterCopies
        dlg.AllowSomePages = False
        If dlg.ShowDialog() = DialogResult.OK Then PrinterDeviceName = dlg.PrinterSettings.PrinterName : PrinterCopies = dlg.PrinterSettings.Copies
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Prints the columns of lv (its selected rows, or all rows when none or one is selected)
    ''' under Title and SubTitle. The lines are also written to PrintFile in AppDir.
    ''' </summary>
    Public Sub Print_ListView_lv(ByVal frm As Form, ByVal lv As ListView, ByVal Title As String, ByVal SubTitle As String, ByVal PrintFile As String, ByVal Landscape As Boolean)
        Dim itm As ListViewItem
        Dim i As Integer
        Dim line As String
        Dim rows As IEnumerable

        PrintLines = New List(Of String)
        PrintTitle = Title
        PrintFont = lv.Font
        ReDim PrintWidths(lv.Columns.Count - 1)
        PrintLines.Add(SubTitle)
        PrintLines.Add(DateTimeDbToGr(DateTimeToDB()) & "  " & bediener)
        PrintLines.Add("")
        line = ""
        For i = 0 To lv.Columns.Count - 1
            line = line & lv.Columns(i).Text & vbTab
            PrintWidths(i) = lv.Columns(i).Width
        Next
        PrintLines.Add(line)
        If lv.SelectedItems.Count > 1 Then rows = lv.SelectedItems Else rows = lv.Items
        For Each itm In rows
            line = ""
            For i = 0 To MinI(lv.Columns.Count, itm.SubItems.Count) - 1
                line = line & itm.SubItems(i).Text & vbTab
            Next
            PrintLines.Add(line)
        Next

        On Error GoTo PrintError
        System.IO.File.WriteAllLines(AppDir & PrintFile, PrintLines.ToArray())

        Dim doc As New PrintDocument
        If PrinterDeviceName <> "" Then doc.PrinterSettings.PrinterName = PrinterDeviceName
        doc.PrinterSettings.Copies = PrinterCopies
        doc.DefaultPageSettings.Landscape = Landscape
        doc.DocumentName = Title
        PrintLineIdx = 0
        AddHandler doc.PrintPage, AddressOf PrintPage
        doc.Print()
        doc.Dispose()
        Exit Sub
PrintError:
        MsgBox1(Title & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
    End Sub

    Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' the list's font and column widths, narrowed alike where the columns are wider than the margins
        Dim k As Single = Math.Min(1, e.MarginBounds.Width / PrintWidths.Sum())
        Dim fnt As New Font(PrintFont.FontFamily, PrintFont.SizeInPoints * k, PrintFont.Style)
        Dim fntTitle As New Font("Arial", 12, FontStyle.Bold)
        Dim y As Single = e.MarginBounds.Top
        Dim x, w As Single
        Dim cells() As String
        Dim i As Integer

        ' Mono draws text in points, where the page's bounds count in hundredths of an inch (set anew: every page has the same Graphics)
        If Type.GetType("Mono.Runtime") IsNot Nothing Then e.Graphics.ResetTransform() : e.Graphics.ScaleTransform(0.72, 0.72)
        e.Graphics.DrawString(PrintTitle, fntTitle, Brushes.Black, e.MarginBounds.Left, y)
        y = y + fntTitle.GetHeight(e.Graphics) * 2
        Do While PrintLineIdx < PrintLines.Count
            If y + fnt.GetHeight(e.Graphics) > e.MarginBounds.Bottom Then
                e.HasMorePages = True
                Exit Sub
            End If
            ' each column's text cut to its width less a blank (measured as a dot), the last one to the right margin
            x = e.MarginBounds.Left
            cells = Split(PrintLines(PrintLineIdx), vbTab)
            For i = 0 To UBound(cells)
                w = e.MarginBounds.Right - x
                If i < UBound(cells) Then w = Math.Min(w, PrintWidths(i) * k)
                Do While cells(i) <> "" AndAlso e.Graphics.MeasureString(cells(i) & ".", fnt).Width > w
                    cells(i) = Left(cells(i), Len(cells(i)) - 1)
                Loop
                e.Graphics.DrawString(cells(i), fnt, Brushes.Black, x, y)
                x = x + w
            Next
            y = y + fnt.GetHeight(e.Graphics)
            PrintLineIdx = PrintLineIdx + 1
        Loop
        e.HasMorePages = False
    End Sub

End Module
