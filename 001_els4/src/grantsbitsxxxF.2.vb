Option Strict Off
Option Explicit On

' grantsbitsxxxF members its handlers call and no file held: the grid of the person's output
' rights on the devices with add-on modules (type 15) and setting the selected output cells.
Partial Friend Class grantsbitsxxxF

    ''' <summary>
    ''' One row per device: name, DeviceNr, type, reader number, then one column per output
    ''' (column 4 = output 1, "&lt;+&gt;" when its bit is set in sBytes). The row Tag (RowData)
    ''' holds the last column of the device's own outputs (IO_Device_OutputDesc), 0 for a device
    ''' of another mandant.
    ''' </summary>
    Private Function Get_AddModuleRights_fg(ByVal StammNr As Integer, ByVal MandantNr As Integer) As Boolean
        Dim rec(,) As String
        Dim n, r, c, bits, outputs, maxOutputs As Integer
        Dim more As Boolean
        Dim DbError As Boolean
        Dim xWhere As String
        Dim outCount() As Integer

        xWhere = "where StammNr=" & StammNr & " and DeviceTyp='15'"
        n = Get_Count("quadalin.VDevice_Rechte", xWhere, 0, DbError)
        If DbError Then Exit Function
        ReDim rec(MaxI(n, 1), 6)
        If Not ReadXRowsXFields("quadalin.VDevice_Rechte", "Beschreibung,DeviceNr,DeviceTyp,LeserNr,sBytes,MandantNr", xWhere, "order by Beschreibung,DeviceNr", 6, MaxI(n, 1), rec, 100, n, more, 0, 0) Then Exit Function

        ReDim outCount(MaxI(n, 1))
        maxOutputs = 1
        For r = 1 To n
            outputs = Get_Count("quadalin.IO_Device_OutputDesc", "where DeviceNr=" & valI(rec(r, 2)), 0, DbError)
            If DbError Then Exit Function
            outCount(r) = MinI(MaxI(outputs, 1), 8)
            maxOutputs = MaxI(maxOutputs, outCount(r))
        Next

        fg1.Rows.Clear()
        fg1.Columns.Clear()
        fg1.Columns.Add("c0", LG(239))
        fg1.Columns.Add("c1", LG(169))
        fg1.Columns.Add("c2", LG(1006))
        fg1.Columns.Add("c3", leser)
        For c = 1 To maxOutputs
            fg1.Columns.Add("c" & CStr(c + 3), CStr(c))
        Next
        fg1.AllowUserToAddRows = False
        fg1.ReadOnly = True
        For r = 1 To n
            fg1.Rows.Add()
            For c = 0 To 3
                fg1_TextMatrix(r - 1, c) = rec(r, c + 1)
            Next
            bits = valHexStrI(rec(r, 5))
            For c = 1 To maxOutputs
                fg1_TextMatrix(r - 1, c + 3) = IIf((bits And xBit(c - 1)) <> 0, "<+>", "")
            Next
            If MandantNr = 0 OrElse valI(rec(r, 6)) = 0 OrElse valI(rec(r, 6)) = MandantNr Then
                fg1_RowData(r - 1) = outCount(r) + 3
            Else
                fg1_RowData(r - 1) = 0
            End If
        Next
        Get_AddModuleRights_fg = True
    End Function

    ''' <summary>
    ''' Grants (or removes) the output cells selected in the grid; a grant only up to the row's
    ''' last output.
    ''' </summary>
    Private Sub Set_RowColSel(ByVal SetOn As Boolean)
        Dim cell As DataGridViewCell
        For Each cell In fg1.SelectedCells
            If cell.ColumnIndex >= 4 Then
                If Not SetOn Then
                    cell.Value = ""
                ElseIf cell.ColumnIndex <= fg1_RowData(cell.RowIndex) Then
                    cell.Value = "<+>"
                End If
            End If
        Next
    End Sub

End Class
