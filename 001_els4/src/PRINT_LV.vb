Option Strict Off
Option Explicit On

Imports System.Drawing.Printing

' List printing of els4: the printer chosen by File > Select printer and the print of a list
' (the selected rows, or all) with its title, written to a print file beside the program first.
Module PRINT_LV

    Public PrinterDeviceName As String

    Private PrintLines As List(Of String)
    Private PrintLineIdx As Integer
    Private PrintTitle As String

    Public Function Get_Printer_DeviceName() As String
        On Error Resume Next
        Get_Printer_DeviceName = ""
        Get_Printer_DeviceName = New PrinterSettings().PrinterName
    End Function

    Public Sub Select_Printer()
        Dim dlg As New PrintDialog
        dlg.PrinterSettings = New PrinterSettings
        If PrinterDeviceName <> "" Then dlg.PrinterSettings.PrinterName = PrinterDeviceName
        dlg.AllowSomePages = False
        If dlg.ShowDialog() = DialogResult.OK Then PrinterDeviceName = dlg.PrinterSettings.PrinterName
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
        PrintLines.Add(SubTitle)
        PrintLines.Add(DateTimeDbToGr(DateTimeToDB()) & "  " & bediener)
        PrintLines.Add("")
        line = ""
        For i = 0 To lv.Columns.Count - 1
            line = line & lv.Columns(i).Text & vbTab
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
        Dim fnt As New Font("Courier New", 9)
        Dim fntTitle As New Font("Arial", 12, FontStyle.Bold)
        Dim y As Single = e.MarginBounds.Top
        Dim tabs() As Single = {120}

        e.Graphics.DrawString(PrintTitle, fntTitle, Brushes.Black, e.MarginBounds.Left, y)
        y = y + fntTitle.GetHeight(e.Graphics) * 2
        Using fmt As New StringFormat
            fmt.SetTabStops(0, tabs)
            Do While PrintLineIdx < PrintLines.Count
                If y + fnt.GetHeight(e.Graphics) > e.MarginBounds.Bottom Then
                    e.HasMorePages = True
                    Exit Sub
                End If
                e.Graphics.DrawString(PrintLines(PrintLineIdx), fnt, Brushes.Black, e.MarginBounds.Left, y, fmt)
                y = y + fnt.GetHeight(e.Graphics)
                PrintLineIdx = PrintLineIdx + 1
            Loop
        End Using
        e.HasMorePages = False
    End Sub

End Module
