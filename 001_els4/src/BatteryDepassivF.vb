Option Strict Off
Option Explicit On

''' <summary>
''' The four battery-depassivation parameter sets of the PRO devices (VarConfig C6, 4 x 12 hex
''' digits; deviceF's cbBattDepassiv picks one per device and SPS1 sends it). LoadForm reads them
''' into BattDepassivParams4, OK writes the changed sets back.
''' </summary>
Friend Class BatteryDepassivF

    Private txtSet(3) As TextBox

    Public Sub LoadForm()
        Dim DbError As Boolean
        Dim i As Integer
        Dim s As String

        txtSet(0) = txtSet0 : txtSet(1) = txtSet1 : txtSet(2) = txtSet2 : txtSet(3) = txtSet3
        Me.Text = LG(1551)
        lblInfo.Text = using1S(LG(1552), xDeviceTypen(73))
        s = Read_VarConfig(BATTERY_DEPASSIV_PARAMS, DbError)
        If DbError Then s = ""
        If Len(s) <> 12 * 4 Then s = ""
        BattDepassivParams4 = s
        For i = 0 To 3
            Controls("lblSet" & CStr(i)).Text = using1I(LG(1553), i + 1) & " :"
            txtSet(i).Text = Mid(s, 1 + i * 12, 12)
        Next
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim i, j As Integer
        Dim s As String = ""
        Dim t As String

        For i = 0 To 3
            t = Trim(txtSet(i).Text)
            ' each set is six bytes in hex
            If Len(t) <> 12 Then GoTo BadSet
            For j = 1 To 12
                If InStr("0123456789ABCDEF", Mid(t, j, 1)) = 0 Then GoTo BadSet
            Next
            s = s & t
        Next
        If s <> BattDepassivParams4 Then
            If Not Write_VarConfig(BATTERY_DEPASSIV_PARAMS, AddHk(s)) Then Exit Sub
            BattDepassivParams4 = s
            DATABASE.Write_Journal("U", LG(1551), "", s, bediener, mandant.MandantNr, True)
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
BadSet:
        BeepZ()
        MsgBox1(LG(1554), MsgBoxStyle.Exclamation, "")
        txtSet(i).Focus()
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

End Class
