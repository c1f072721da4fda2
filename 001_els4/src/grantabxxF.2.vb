Option Strict Off
Option Explicit On

' grantabxxF members its handlers call and no file held: the grid of the person's rights on the
' both-sided PRO devices (4D, 4F) and setting the selected toggle cells.
Partial Friend Class grantabxxF

    ''' <summary>
    ''' One row per device: name, DeviceNr, type, reader number, then the two sides (columns 4
    ''' and 5, "&lt;+&gt;" when granted). sBytes 1 or 2 grants one side; 0 or anything else both.
    ''' changeable counts the rows of devices in the user's mandant.
    ''' </summary>
    Private Function Get_ProBothSidedRights_fg(ByVal StammNr As Integer, ByVal MandantNr As Integer, ByRef changeable As Integer) As Boolean
        Dim rec(,) As String
        Dim n, r, c, access As Integer
        Dim more As Boolean
        Dim DbError As Boolean
        Dim xWhere As String

        changeable = 0
        xWhere = "where StammNr=" & StammNr & " and DeviceTyp in ('4D','4F')"
        n = Get_Count("quadalin.VDevice_Rechte", xWhere, 0, DbError)
        If DbError Then Exit Function
        ReDim rec(MaxI(n, 1), 6)
        If Not ReadXRowsXFields("quadalin.VDevice_Rechte", "Beschreibung,DeviceNr,DeviceTyp,LeserNr,sBytes,MandantNr", xWhere, "order by Beschreibung,DeviceNr", 6, MaxI(n, 1), rec, 100, n, more, 0, 0) Then Exit Function

        fg1.Rows.Clear()
        fg1.Columns.Clear()
        fg1.Columns.Add("c0", LG(239))
        fg1.Columns.Add("c1", LG(169))
        fg1.Columns.Add("c2", LG(1006))
        fg1.Columns.Add("c3", leser)
        fg1.Columns.Add("c4", LG(1452))
        fg1.Columns.Add("c5", LG(1453))
        fg1.AllowUserToAddRows = False
        fg1.ReadOnly = True
        For r = 1 To n
            fg1.Rows.Add()
            For c = 0 To 3
                fg1_TextMatrix(r - 1, c) = rec(r, c + 1)
            Next
            access = valHexStrI(rec(r, 5))
            If access <> 1 And access <> 2 Then access = 3
            fg1_TextMatrix(r - 1, 4) = IIf((access And 1) = 1, "<+>", "")
            fg1_TextMatrix(r - 1, 5) = IIf((access And 2) = 2, "<+>", "")
            If MandantNr = 0 OrElse valI(rec(r, 6)) = 0 OrElse valI(rec(r, 6)) = MandantNr Then changeable += 1
        Next
        Get_ProBothSidedRights_fg = True
    End Function

    ''' <summary>
    ''' Grants (or removes) the toggle cells selected in the grid, columns 4 and 5 only.
    ''' </summary>
    Private Sub Set_RowColSel(ByVal SetOn As Boolean)
        Dim cell As DataGridViewCell
        For Each cell In fg1.SelectedCells
            If cell.ColumnIndex >= 4 AndAlso cell.ColumnIndex <= 5 Then
                cell.Value = IIf(SetOn, "<+>", "")
            End If
        Next
    End Sub

End Class
