' Edits a device's six-character validity setting, stored as the Beschreibung field of the
' IO_Device_InputDesc row with Eingang=-123. The setting is either "00" followed by an hour and a
' minute pair, or "01" followed by an hour-count pair and "FF". When shown, the form loads the
' stored value into the option buttons and text boxes. OK saves it to the database. Write saves it
' and then sends it to the first tagged device, and Read shows the value the device returns.
' FrmBusy stays set during each of these actions so the form cannot close halfway through.
Imports skwsock4
Friend Class validconfigF
    ''' <summary>
    ''' Last value loaded or saved; AssignValidConfig compares against it to skip writing an
    ''' unchanged setting.
    ''' </summary>
    Private XXValidCfg6 As String
    ''' <summary>
    ''' Set in Load; used in the window title and in the comment logged with each database write.
    ''' </summary>
    Private DeviceDesc As String

    Public Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            ' Only the three cursor constants below are accepted; any other value raises error 5
            ' after FrmMousePtr has already been stored.
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case vbDefault
                    Cursor = Cursors.Default
                Case vbHourglass
                    Cursor = Cursors.WaitCursor
                Case vbAppStarting
                    Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    Private FrmMousePtr As Integer
    Private MaxValidHours As Integer
    Private FrmBusy As Boolean
    Private TagDisabled As Boolean
    Private Sub ShowValidConfig(ByVal ValidCfg6 As String)
        Dim I, J As Integer, Bin(2) As Byte

        J = 0
        ' Characters 1-2, 3-4 and 5-6 fill Bin(0), Bin(1) and Bin(2) in turn.
        For I = 1 To 5 Step 2
            Bin(J) = valHexStrB(Mid(ValidCfg6, I, 2))
            J = J + 1
        Next
        ' A first pair of "00" means hh:mm mode, so Bin(1) and Bin(2) are hour and minute;
        ' otherwise Bin(1) is the hour count and Bin(2) is ignored.
        If Bin(0) = 0 Then
            txtHhmm.Text = str0(Bin(1), 2) & ":" & str0(Bin(2), 2)
            txtHours.Text = ""
            optHhmm.Checked = True
        Else
            txtHhmm.Text = ""
            txtHours.Text = Bin(1)
            optHours.Checked = True
        End If
    End Sub
    Private Function QueryValidConfig() As Boolean
        Dim QueryErr As Boolean
        Dim QueryTable As String
        Dim QueryWhere As String
        Dim QueryField As String

        QueryTable = "quadalin.IO_Device_InputDesc"
        QueryWhere = WhereDeviceNr(device.DeviceNr) & " and Eingang=-123"
        QueryField = "Beschreibung"
        ' The value is cached even when it has the wrong length, so a later save always sees it as
        ' changed and writes the rebuilt value.
        XXValidCfg6 = Get_Field(QueryTable, QueryField, QueryWhere, QueryErr, False)
        If QueryErr Then
            Return False
        End If
        If Len(XXValidCfg6) <> 6 Then
            ' Clearing and then setting the option makes CheckedChanged fire even if it was
            ' already checked, so the enabled state and colours of the boxes are refreshed.
            optHhmm.Checked = False
            optHhmm.Checked = True
            ' A missing or malformed stored value falls back to 23:50, and the function returns
            ' False.
            txtHhmm.Text = "23:50"
            Return False
        Else
            ShowValidConfig(XXValidCfg6)
            Return True
        End If
    End Function
    Private Function AssignValidConfig() As Boolean

        Dim SetErr As Boolean
        Dim TableDrehscheibe As Boolean
        Dim InsertKomment As String
        Dim InsertTable As String
        Dim InsertWhere As String
        Dim InsertSqlDo As String
        Dim InsertRecValue As String
        Dim InsertMandant As Integer
        Dim NewValidCfg6 As String
        NewValidCfg6 = BuildValidConfig3x2()
        ' An empty result means the input failed validation and focus has already moved to the bad
        ' box.
        If Len(NewValidCfg6) <> 6 Then Return False
        ' Nothing is written when the value matches what was loaded or last saved, and this still
        ' counts as success.
        If NewValidCfg6 = XXValidCfg6 Then Return True
        If Mid$(NewValidCfg6, 1, 2) = "00" Then
            InsertKomment = DeviceDesc & " - " & Format2(LG(1511), optHhmm.Text) & " = " & txtHhmm.Text
        Else
            InsertKomment = DeviceDesc & " - " & Format2(LG(1511), optHours.Text) & " = " & txtHours.Text
        End If
        InsertTable = "quadalin.IO_Device_InputDesc"
        InsertWhere = LG(494)
        InsertMandant = device.DeviceMndt
        InsertRecValue = device.DeviceNr & ",-123," & AddHk(NewValidCfg6)
        InsertSqlDo = using2S("insert into # values(#)", _
                                     InsertTable, InsertRecValue)
        ' The early exits below return False without calling Rollback here.
        If Not SQL_ExecInsertStatement(InsertWhere, device.DeviceTyp.Value, _
                                       InsertKomment, InsertSqlDo, _
                                        -193, TableDrehscheibe, _
                                       bediener, InsertMandant, False) Then Exit Function
        ' When the insert call reports TableDrehscheibe, the same row is also updated by device
        ' number and Eingang=-123 before the commit.
        If TableDrehscheibe Then
            Dim SetRefDef As String
            Dim SetRefVal As String
            Dim SetSqlDo As String
            SetRefDef = "Beschreibung" & "=" & AddHk(NewValidCfg6)
            SetRefVal = WhereDeviceNr(device.DeviceNr) & " and Eingang=-123"
            SetSqlDo = using2S("update # set # ", InsertTable, SetRefDef) & SetRefVal
            If Not SQL_ExecUpdateStatement(InsertWhere, "", InsertKomment, _
                                               SetSqlDo, 0, _
                                               SetErr, bediener, InsertMandant, False) Then Exit Function
        End If
        ' The cache is updated only after a successful commit, so a failed save still counts as a
        ' change next time.
        If Commit() Then
            XXValidCfg6 = NewValidCfg6
            AssignValidConfig = True
        Else
            Rollback()
            Exit Function
        End If
    End Function
    Private Function ReadValidConfig() As Boolean
        Dim CurCmd As String
        Dim AnzDevice As Integer
        Dim TagErr As Boolean
        Dim TagLinAdrNotEqual As Boolean
        Dim TagDevAdrNotEqual As Boolean
        Dim DeviceNr As Integer
        If Not Get_TaggedDevices(CStr(device.DeviceNr), AnzDevice, TagLinAdrNotEqual, TagDevAdrNotEqual, TagErr, False) Then Exit Function
        ' With no tagged device the read ends with a beep and returns False.
        If AnzDevice = 0 Then
            BeepZ()
            Exit Function
        End If
        ' A second local IP forces the user to choose a network card; cancelling the choice aborts
        ' the read.
        If xSock1.LocalHostIP2 <> "" AndAlso Not SelectNetworkCardDialog() Then
            BeepZ()
            Exit Function
        End If

        ' Only the first entry of xdevice is addressed.
        DeviceNr = 1

        dalbevio.Set_EpromAddr(0, -1)
        CurCmd = ""
        If Not Send_DalbeVio(xdevice(DeviceNr).IP_Adresse, xdevice(DeviceNr).IP_Port, _
                           xdevice(DeviceNr).DeviceTyp.Value, xdevice(DeviceNr).DeviceSNr.Value, _
                           xdevice(DeviceNr).DeviceDesc, "3³", -1, 2, False, CurCmd) Then Exit Function
        ' The reply left in CurCmd is parsed with the same six-character layout as the stored
        ' value.
        ShowValidConfig(CurCmd)
        Return True
    End Function
    Private Function WriteValidConfig() As Boolean
        Dim CurCmd As String
        Dim AnzDevice As Integer
        Dim TagErr As Boolean
        Dim TagLinAdrNotEqual As Boolean
        Dim TagDevAdrNotEqual As Boolean
        Dim DeviceNr As Integer
        If Not Get_TaggedDevices(CStr(device.DeviceNr), AnzDevice, TagLinAdrNotEqual, TagDevAdrNotEqual, TagErr, False) Then Exit Function
        If AnzDevice = 0 Then
            BeepZ()
            Exit Function
        End If
        ' Unlike ReadValidConfig, a cancelled network-card choice shows a message instead of
        ' beeping.
        If xSock1.LocalHostIP2 <> "" AndAlso Not SelectNetworkCardDialog() Then
            MsgBox1(LG(374), MsgBoxStyle.Information, "")
            Exit Function
        End If
        ' The database is saved first; the device is written only if that save succeeds or the
        ' value is unchanged.
        If Not AssignValidConfig() Then Exit Function
        ' Rebuilt from the same boxes, so this is the value AssignValidConfig just saved.
        CurCmd = BuildValidConfig3x2()
        dalbevio.Set_EpromAddr(3, -1)
        dalbevio.Set_EpromHexBuf(CurCmd)
        DeviceNr = 1
        If Not Send_DalbeVio(xdevice(DeviceNr).IP_Adresse, xdevice(DeviceNr).IP_Port, xdevice(DeviceNr).DeviceTyp.Value, _
                           xdevice(DeviceNr).DeviceSNr.Value, xdevice(DeviceNr).DeviceDesc, "3³", -1, 2, _
                           False, CurCmd) Then Exit Function
        MsgBox1(LG(790), MsgBoxStyle.Information, "") '24h-Güligkeitszähler zurückgesetzt. 
        Return True
    End Function
    Private Function BuildValidConfig3x2() As String
        Dim Stunden As String
        Dim HStunden As Integer
        Dim Stunden_ok As Boolean
        Dim hhmmValue As String
        Dim Kanal1Cmd As String
        If optHhmm.Checked Then
            hhmmValue = txtHhmm.Text
            ' Exactly five characters are required. Hour is taken from characters 1-2 and minute
            ' from 4-5; the separator and the ranges are not checked. Example: "23:50" gives "00"
            ' & hex0(23, 2) & hex0(50, 2).
            If Len(hhmmValue) <> 5 Then
                BeepZ()
                txtHhmm.Focus()
                Return ""
            End If
            Kanal1Cmd = "00" & hex0(valI(Mid(hhmmValue, 1, 2)), 2) & hex0(valI(Mid(hhmmValue, 4, 2)), 2)
            BuildValidConfig3x2 = Kanal1Cmd
        Else
            Stunden = Me.txtHours.Text
            Stunden_ok = Stunden <> ""
            If Stunden_ok Then
                HStunden = valI(Stunden)
                ' The hour count must lie from 1 to MaxValidHours (24, set in Load). Example: "8"
                ' gives "01" & hex0(8, 2) & "FF", while "0", "25" or an empty box fail.
                Stunden_ok = HStunden > 0 AndAlso HStunden <= MaxValidHours
            End If
            If Not Stunden_ok Then
                BeepZ()
                txtHours.Focus()
                ' An empty string tells callers the input was rejected.
                Return ""
            End If
            Stunden = hex0(HStunden, 2)
            Kanal1Cmd = "01" & Stunden & "FF"
            BuildValidConfig3x2 = Kanal1Cmd
        End If
    End Function
    Private Sub cmdRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRead.Click
        ' FrmBusy makes FormClosing refuse to close the form until the read finishes.
        FrmBusy = True
        MousePointer = vbHourglass
        pause(50)
        ReadValidConfig()
        MousePointer = vbDefault
        FrmBusy = False
    End Sub
    Private Sub cmdWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWrite.Click
        FrmBusy = True
        MousePointer = vbHourglass
        pause(50)
        WriteValidConfig()
        MousePointer = vbDefault
        FrmBusy = False
    End Sub
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim Assigned As Boolean
        FrmBusy = True
        MousePointer = vbHourglass
        pause(50)
        Assigned = AssignValidConfig()
        MousePointer = vbDefault
        FrmBusy = False
        ' The form stays open when the save fails or the input is rejected.
        If Assigned Then Close()
    End Sub
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub
    Private Sub validconfigF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        FrmBusy = True
        MousePointer = vbHourglass
        pause(100)
        ' Shown runs after Load, so MaxValidHours and the option captions are already set when the
        ' stored value is displayed.
        QueryValidConfig()
        xSetFocus(cmdEsc, False)
        MousePointer = vbDefault
        FrmBusy = False
    End Sub
    Private Sub validconfigF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = deviceF.Icon
        CenterToParent()
        frmX.Text = TTText(LG(1511))
        DeviceDesc = "DOM ACM Terminal"
        Me.Text = LG(494) & " " & DeviceDesc
        cmdRead.Text = LG(1512)
        cmdWrite.Text = LG(1513) 'Schreiben der 24 Stunden Güligkeit (Hexcode: 00<Std><Min>)
        ' Used by BuildValidConfig3x2 as the upper limit and inserted into the hours caption on
        ' the next line.
        MaxValidHours = 24
        optHhmm.Text = LG(1516) 'Auswahl hh:mm (Stunde:Minute)
        optHours.Text = using1I(LG(1517), MaxValidHours) 'Auswahl Stunden (1 .._ 0<m>))
        cmdOk.Text = LG(97) 'Ok
        cmdEsc.Text = LG(10) 'Abbruch
    End Sub
    Private Sub rfioconfigF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing is cancelled with a beep while a read, write, save or initial load is running.
        If FrmBusy Then
            BeepZ()
            e.Cancel = True
            Exit Sub
        End If
    End Sub
    Private Sub optHhmm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optHhmm.CheckedChanged
        ' The two options are exclusive, so both are handled by one routine that looks only at
        ' optHours.Checked.
        optHours_CheckedChanged(sender, e)
    End Sub
    Private Sub optHours_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optHours.CheckedChanged
        If optHours.Checked Then
            txtHours.Enabled = True
            txtHhmm.Enabled = False
            txtHours.BackColor = Color.Ivory
            txtHhmm.BackColor = ColorTranslator.FromOle(&HC0FFFF)
        Else
            txtHours.Enabled = False
            txtHhmm.Enabled = True
            txtHours.BackColor = ColorTranslator.FromOle(&HC0FFFF)
            txtHhmm.BackColor = Color.Ivory
        End If
    End Sub
    Private Sub txtHhmm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHhmm.LostFocus
        Dim TimeStr As String
        Dim Monat As String
        Dim Jahr As String
        Dim Tag As String
        Dim HBin(4) As Byte
        Dim TmpDate As String
        Dim Stunde As String
        Dim Minute As String
        Dim ValidKeys As String
        TimeStr = DateString
        ValidKeys = txtHhmm.Text
        ' Only a complete five-character entry is adjusted; anything else is left for
        ' BuildValidConfig3x2 to reject.
        If Len(ValidKeys) <> 5 Then Exit Sub
        Monat = Mid(TimeStr, 4, 2)
        Tag = Mid(TimeStr, 1, 2)
        Jahr = Mid(TimeStr, 9, 2)
        Stunde = Mid(ValidKeys, 1, 2)
        Minute = Mid(ValidKeys, 4, 2)
        ' Characters 4-5, 1-2 and 9-10 of DateString are joined with the entered hour and minute
        ' into one ten-digit string, which is passed to PRO_Insert_Gueltig as a number.
        TmpDate = Monat & Tag & Jahr & Stunde & Minute
        dalbevio.PRO_Insert_Gueltig(valD(TmpDate), False, 0, HBin)
        TmpDate = str0(HBin(0), 2)
        For I As Integer = 1 To 4
            TmpDate = TmpDate & str0(HBin(I), 2)
        Next
        ' The box is rewritten with the hour and minute that PRO_Insert_Gueltig returns in HBin(3)
        ' and HBin(4), so the displayed time may differ from what was typed.
        Stunde = str0(HBin(3), 2)
        Minute = str0(HBin(4), 2)
        txtHhmm.Text = Stunde & ":" & Minute
    End Sub
End Class
