Option Strict Off
Option Explicit On

' The Shown handler that zeitzoneF's constructor attaches: it loads the time zone ZZoneNr
' (Tag "update") into ar, the description, the 42 interval fields and when and by whom it was
' last changed (read-only with the view right alone), or starts a new one.
Partial Friend Class zeitzoneF

    Private Sub zeitzoneF_Shown(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rec(,) As String
        Dim n, i As Integer
        Dim more As Boolean
        Dim s As String

        ReDim ar(3)
        ar(1) = CStr(ZeitzonenNr) : ar(2) = "" : ar(3) = ""
        lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)
        If CStr(Me.Tag) = "update" Then
            ReDim rec(1, 5)
            If Not ReadXRowsXFields(xtable, "ZeitzonenNr,Beschreibung,ZeitenString,LetzteAenderung_am,LetzteAenderung_von", "where ZeitzonenNr=" & ZeitzonenNr, "", 5, 1, rec, 100, n, more, 0, 0) Then Me.Unload() : Exit Sub
            If n = 1 Then
                ar(1) = rec(1, 1) : ar(2) = rec(1, 2) : ar(3) = rec(1, 3)
                lblLastChanged.Text = DateTimeDbToGr(rec(1, 4)) & vbCrLf & rec(1, 5)
            End If
            ' the view right alone (1) shows the zone read-only, as FormClosing undoes it
            If USER1.ZUGRIFFSRECHT(1) = 1 Then
                txtEdit(1).Enabled = False : txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
                For i = 1 To 42 : intv(i).Enabled = False : intv(i).BackColor = txtEdit(1).BackColor : Next
                cmdDelIntv.Enabled = False : cmdOk.Enabled = False : cmdOk.Tag = "cancel"
            End If
        End If
        txtEdit(0).Text = ar(1)
        txtEdit(1).Text = ar(2)
        ' An interval pair left at 0000-0000 shows empty (CheckIntervals reads empty as 0000).
        For i = 1 To 6 * 7
            s = Mid(ar(3), i * 4 - 3, 4)
            If s = "" Then s = N4
            xIntv(i) = s
        Next
        For i = 1 To 6 * 7 Step 2
            If xIntv(i) = N4 And xIntv(i + 1) = N4 Then
                intv(i).Text = "" : intv(i + 1).Text = ""
            Else
                intv(i).Text = xIntv(i) : intv(i + 1).Text = xIntv(i + 1)
            End If
        Next
        UnloadMode = UnloadModeEnum.ulUser
        xSetFocus(txtEdit(1), False)
    End Sub

End Class
