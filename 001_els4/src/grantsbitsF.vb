Option Strict Off
Option Explicit On

''' <summary>
''' The output rights (sBytes bits) of the cards selected in cardshowF on its device xdevice(1),
''' as grantabF does for the two A/B outputs, here for every output of the device
''' (IO_Device_OutputDesc). An output all selected cards share shows checked or unchecked, a mixed
''' one indeterminate; only outputs the operator changes are written. cmdOk.Tag returns the
''' number of cards changed.
''' </summary>
Friend Class grantsbitsF

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormLoaded As Boolean
    Private sBitArray() As Integer

    Public Sub Unload()
        If Not FormLoaded Then Exit Sub
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub grantsbitsF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rec(,) As String
        Dim n, i, bits As Integer
        Dim more, found As Boolean
        Dim item As ListViewItem
        Dim NextItemNr As Integer
        Dim DeviceNr As Integer = xdevice(1).DeviceNr

        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.Text = Format2(LG(380), LG(1172) & " - " & LG(1276))
        lblInfo.Text = DEVICE1.Get_LeserName20(DeviceNr)
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)

        ReDim rec(8, 2)
        If Not ReadXRowsXFields("quadalin.IO_Device_OutputDesc", "Ausgang,Beschreibung", "where DeviceNr=" & DeviceNr, "order by Ausgang", 2, 8, rec, 100, n, more, 0, 0) Then n = 0
        If n = 0 Then
            n = 2
            rec(1, 1) = "1" : rec(1, 2) = "" : rec(2, 1) = "2" : rec(2, 2) = ""
        End If
        ReDim sBitArray(n)
        lstOutputs.Items.Clear()
        For i = 1 To n
            lstOutputs.Items.Add(Format2(rec(i, 1), rec(i, 2)))
            sBitArray(i) = -1
        Next

        Do
            item = cardshowF.lvCardShow.Get_NextSelected(NextItemNr)
            If item Is Nothing Then Exit Do
            bits = valHexStrI(ELS_4.Get_Field("quadalin.Device_Rechte", "sBytes", "where StammNr=" & valI(Mid(item.Name, 15)) & " and DeviceNr=" & DeviceNr, found, False))
            If found Then Exit Do
            For i = 1 To n
                If sBitArray(i) = -1 Then
                    sBitArray(i) = IIf((bits And xBit(i - 1)) <> 0, 1, 0)
                ElseIf sBitArray(i) <> IIf((bits And xBit(i - 1)) <> 0, 1, 0) Then
                    sBitArray(i) = 2
                End If
            Next
        Loop
        For i = 1 To n
            If sBitArray(i) = -1 Then sBitArray(i) = 0
            lstOutputs.SetItemCheckState(i - 1, CType(sBitArray(i), CheckState))
        Next
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim item As ListViewItem
        Dim NextItemNr, i, stammNr, bits, newBits, rechte, updateCount As Integer
        Dim found As Boolean
        Dim DeviceNr As Integer = xdevice(1).DeviceNr

        Do
            item = cardshowF.lvCardShow.Get_NextSelected(NextItemNr)
            If item Is Nothing Then Exit Do
            stammNr = valI(Mid(item.Name, 15))
            ' cards without a right on the device are skipped
            If Not Get_Device_Rechte(stammNr, DeviceNr, rechte) Then Continue Do
            bits = valHexStrI(ELS_4.Get_Field("quadalin.Device_Rechte", "sBytes", "where StammNr=" & stammNr & " and DeviceNr=" & DeviceNr, found, False))
            If found Then Exit Do
            newBits = bits
            For i = 1 To lstOutputs.Items.Count
                Select Case lstOutputs.GetItemCheckState(i - 1)
                    Case CheckState.Checked : If sBitArray(i) <> 1 Then newBits = newBits Or xBit(i - 1)
                    Case CheckState.Unchecked : If sBitArray(i) <> 0 Then newBits = newBits And Not xBit(i - 1)
                End Select
            Next
            If newBits <> bits Then
                If Not Update_Device_Rechte_OEM(stammNr, DeviceNr, 0, 0, 0, 0, 0, 0, 0, newBits, 0, bediener, xdevice(1).DeviceMndt, False, True, False) Then found = True : Exit Do
                updateCount = updateCount + 1
            End If
        Loop
        If updateCount > 0 Then
            If found OrElse Not Commit() Then
                Rollback() : updateCount = 0
            End If
        End If
        cmdOk.Tag = CStr(updateCount)
        Me.Tag = "ok"
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub grantsbitsF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

End Class
