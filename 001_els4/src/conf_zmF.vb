' Dialog that sets up to four add-on modules for a device and names their outputs, 16 at most.
' Load reads the stored module code and the description of each output. Each change of a module
' selection goes through cb_SelectedIndexChanged, which lays out the output rows in module order.
' txt_Leave keeps typed text in ZMAusgDesc so it survives that layout. cmdZM can read the
' configuration from the device into zmconf20, and cmdOk writes the module code, device fields and
' output descriptions back. MousePointer also works as a busy flag that blocks OK, Cancel and
' closing while work runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.Compatibility
Friend Class conf_zmF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Descriptions indexed by module (1 to 4) and by output within that module (1 to 4); index 0
    ''' of each dimension is not used. Typed text kept here survives when the rows are laid out
    ''' again.
    ''' </summary>
    Dim ZMAusgDesc(4, 4) As String
	''' <summary>
	''' Row background per module, set in Load to alternate between two colours so adjacent modules
	''' stand apart.
	''' </summary>
	Dim bCol(4) As Integer
	
	''' <summary>
	''' Module code as stored in DX_I4, one character per module ("3" or "1"); cmdOk compares
	''' against it to decide whether the field must be written.
	''' </summary>
	Dim zmconfX As String
	''' <summary>
	''' Twenty-character configuration read from the device by cmdZM; cmdOk writes the transponder
	''' limit and DX_C1 only when it holds exactly 20 characters.
	''' </summary>
	Dim zmconf20 As String

    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
    ''' <summary>
    ''' Unloads the loaded rows and combos in reverse order of creation and clears the description
    ''' cache. It then closes with ulUnload, so FormClosing does not treat this as a user close.
    ''' </summary>
    Sub Unload()
        If Not FormLoaded Then Exit Sub
        On Error Resume Next
		Dim i As Short
        For i = 16 To 1 Step -1
            txt.Unload((i))
            lblZM.Unload((i))
        Next i
        For i = 4 To 1 Step -1
            cb.Unload((i))
        Next i
        System.Array.Clear(ZMAusgDesc, 0, ZMAusgDesc.Length)
        On Error GoTo 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Values 0, 11 and 13 map to cursors, and any other value raises error 5. A non-zero value
    ''' marks the form as busy for cmdOk, cmdEsc and FormClosing.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 : Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 : Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 : Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property

    ''' <summary>
    ''' Lays out the 16 output rows again whenever a module selection changes. The item data of the
    ''' selected entry gives the module's output count (0, 2 or 4), and rows are handed out one
    ''' after another. Example: module 1 with 4 outputs and module 2 with 2 gives rows 1-4 tagged
    ''' "1.1".."1.4" and rows 5-6 tagged "2.1","2.2"; rows 7-16 are blanked and disabled.
    ''' </summary>
    Private Sub cb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb.SelectedIndexChanged
        Dim zx, n, i, m, focusIdx As Short
        Dim idx As Short = cb.GetIndex(sender)
        ' Setting SelectedIndex on later combos below raises this event again; the static flag
        ' makes those nested calls return at once.
        Static recursiveCall As Boolean
        If recursiveCall Then Exit Sub
        recursiveCall = True
        On Error GoTo L1

        ' Choosing "none" for a module resets and disables every later module, so the modules in
        ' use always run from 1 without gaps.
        If cb(idx).SelectedIndex = 0 Then
            cb(idx).BackColor = System.Drawing.SystemColors.Window
            For i = idx + 1 To 4
                cb(i).BackColor = System.Drawing.SystemColors.Window
                cb(i).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
                cb(i).SelectedIndex = 0
                cb(i).Enabled = False
            Next i
        Else
            cb(idx).BackColor = System.Drawing.ColorTranslator.FromOle(bCol(idx))
            If idx < 4 Then
            End If
        End If
        For i = 1 To 4
            n = VB6.GetItemData(cb(i), cb(i).SelectedIndex)
            ' Rows of modules before the changed one keep their content, but zx still advances
            ' over every module so row numbers stay consecutive.
            If i >= idx Then
                For m = zx + 1 To zx + n
                    lblZM(m).Tag = CStr(i) & "." & CStr(m - zx)
                    lblZM(m).BackColor = System.Drawing.ColorTranslator.FromOle(bCol(i))
                    lblZM(m).Text = LG(1277) & ": " & CStr(i) & " - " & LG(1265) & ": " & CStr(m - zx)
                    lblZM(m).Enabled = True
                    ' During Load, the description read from the database for row m seeds the
                    ' cache entry of the module output that row now stands for.
                    If LoadingForm Then
                        If CStr(txt(m).Tag) <> "" Then ZMAusgDesc(i, m - zx) = txt(m).Tag
                    End If
                    txt(m).Text = ZMAusgDesc(i, m - zx)
                    txt(m).BackColor = System.Drawing.ColorTranslator.FromOle(RGB(239, 255, 255))
                    txt(m).Enabled = True
                Next m
                ' Focus moves to the first row of the changed module only when the form is visible
                ' and that module has outputs.
                If Me.Visible Then
                    If i = idx Then
                        If n <> 0 Then focusIdx = zx + 1
                    End If
                End If
            End If
            zx = zx + n
        Next i
        ' Rows past the last used output lose their Tag and are disabled, so cmdOk stops before
        ' them.
        For m = zx + 1 To 16
            lblZM(m).Tag = ""
            lblZM(m).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
            lblZM(m).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            lblZM(m).Text = "....."
            lblZM(m).Enabled = False
            txt(m).Text = ""
            txt(m).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txt(m).Enabled = False
        Next m
        If focusIdx > 0 Then xSetFocus(txt(focusIdx), False)
L0:
        recursiveCall = False
        Exit Sub
' Errors are reported, and the recursion flag is still reset through L0 so later selections keep
' working.
L1:
        Display_ErrMsg(Err, Me.Name, "cb_Click", CStr(idx), False)
        Resume L0
    End Sub

    ''' <summary>
    ''' While busy, the dialog result is reset to None so the form stays open.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If MousePointer <> 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Writes the device fields first, then the module code, then the output descriptions with a
    ''' change log entry. Any failure jumps to Err_Exit and leaves the dialog open. Failures of the
    ''' DX_C1 write and of the description and log steps call Rollback first.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim cbStr, z, IP_Beschreibung, sql, Werte As String
        Dim u As String
        Dim p As Short
        Dim DeviceMndtAlt As Integer
        Dim Max_Transponder As Integer

        Dim Entry_Changing, Update_Changing, execErr As Boolean
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11

        cbStr = ""
        z = ""
        ' Encodes the combos as the module code: entry 1 gives "3" and entry 2 gives "1", stopping
        ' at the first module with no selection. For example, 4 outputs then 2 outputs gives "13";
        ' no modules gives "0", the same default Load uses.
        For p = 1 To 4
            Select Case cb(p).SelectedIndex
                Case 1 : cbStr = cbStr & "3"
                Case 2 : cbStr = cbStr & "1"
                Case Else : Exit For
            End Select
        Next p
        If cbStr = "" Then cbStr = "0"
        ' Applies only after cmdZM has read the device. A code starting with "3F" allows 3000
        ' transponders and anything else allows 1000; for example, "0301" followed by zeros gives
        ' 1000.
        If Len(zmconf20) = 20 Then
            Select Case Mid(zmconf20, 1, 2)
                Case "3F" : Max_Transponder = 3000
                Case Else : Max_Transponder = 1000
            End Select
            If Not DEVICE1.UpdateX_DeviceFeldX(device.DeviceNr, "Max_Transponder", CStr(Max_Transponder), False) Then
                GoTo Err_Exit
            End If
            If Not DEVICE1.UpdateX_DeviceFeldX(device.DeviceNr, "DX_C1", zmconf20, True) Then
                Rollback()
                GoTo Err_Exit
            End If
        End If
        ' A changed module code also sets Update_Changing, so the description table is rewritten
        ' even when no text changed.
        If cbStr <> zmconfX Then
            u = "DX_I4"
            z = LG(1276)
            If Not DEVICE1.Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, u, cbStr, z, bediener, False) Then GoTo Err_Exit
            Update_Changing = True
            Entry_Changing = True
        End If
        ' Rows are processed up to the first disabled one. The cleaned text is written back into
        ' the box, and any difference from the loaded description marks a change.
        For p = 1 To 16
            If Not txt(p).Enabled Then Exit For
            IP_Beschreibung = CheckSql(txt(p).Text, True)
            txt(p).Text = IP_Beschreibung
            If Not Update_Changing Then Update_Changing = (IP_Beschreibung <> CStr(txt(p).Tag))
        Next p
        ' Every description row of the device is deleted and inserted again, with the row number
        ' as output number, so outputs that no longer exist disappear.
        If Update_Changing Then
            Dim Tabelle As String = "quadalin.IO_Device_OutputDesc"
            sql = ELS4_FCT.using2S("delete from # where DeviceNr=#", Tabelle, CStr(device.DeviceNr))
            If Not SQL_ExecDeleteStatement(Tabelle, "", "", sql, 100, execErr, "", -1, False) Then
                Rollback()
                GoTo Err_Exit
            End If
            For p = 1 To 16
                If Not txt(p).Enabled Then Exit For
                Werte = CStr(device.DeviceNr) & "," & CStr(CInt(p)) & "," & AddHk(txt(p).Text)
                sql = ELS4_FCT.using2S("insert into # values (#)", Tabelle, Werte)
                If Not SQL_ExecInsertStatement(Tabelle, "", "", sql, 0, execErr, "", -1, False) Then
                    Rollback()
                    GoTo Err_Exit
                End If
            Next p
            ' If the module code was logged above, the entry reuses that text with -1. Otherwise
            ' the reader name is put in front, and the device's current DeviceMndt is passed.
            If Entry_Changing Then
                DeviceMndtAlt = -1
            Else
                IP_Beschreibung = Get_LeserName20(device.DeviceNr) & " : "
                z = IP_Beschreibung & LG(1276)
                DeviceMndtAlt = device.DeviceMndt
            End If
            If Not DEVICE1.Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), z, bediener, DeviceMndtAlt, True) Then
                Rollback()
                GoTo Err_Exit
            End If
        End If
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
Err_Exit:
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Controls stay disabled while the device is queried. Err_Exit is also the normal exit, so
    ''' every path enables them again.
    ''' </summary>
    Private Sub cmdZM_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZM.Click
        Dim LeserNr, cmd, b As String
        Dim einlesen As Boolean
        Dim x As Short
        MousePointer = 11
        LeserNr = ""
        frm2.Enabled = False
        cmdZM.Enabled = False
        cmdOk.Enabled = False
        cmdEsc.Enabled = False
        If Not Send_DalbeVio(device.IP_Adresse, device.IP_Port, device.DeviceTyp.Value, device.DeviceSNr.Value, device.DeviceDesc, "Q", -1, 2, False, LeserNr) Then GoTo Err_Exit
        ' A reply starting with "V1" means the firmware has no add-on module support. A
        ' 20-character code of "0301" plus zeros is stored so cmdOk still writes the transponder
        ' fields.
        If VB.Left(LeserNr, 2) = "V1" Then
            If xLG_PG = 1 Then
                b = ELS4_FCT.using1S("Firmwareversion: '#' unterstützt keine Zusatzmodule.!", LeserNr)
            Else
                b = ELS4_FCT.using1S("Firmware version: '#' doesn't support Add-On-Modules.!", LeserNr)
            End If
            MsgBox1(b, MsgBoxStyle.Exclamation, "")
            zmconf20 = "0301" & ELS4_FCT.StringS("0", 16)
        Else
            If Not Send_DalbeVio(device.IP_Adresse, device.IP_Port, device.DeviceTyp.Value, device.DeviceSNr.Value, device.DeviceDesc, "S8X", -1, 2, False, zmconf20) Then GoTo Err_Exit
            einlesen = True
        End If
        ' Characters 5 to 14 of the device configuration hold the module code, in the same "3"/"1"
        ' encoding as DX_I4.
        LeserNr = Mid(zmconf20, 5, 10)

        ' Resetting module 1 first clears all modules through the change handler, so the loop
        ' below starts from an empty layout.
        cb(1).SelectedIndex = 0
        ELS4_FCT.pause(300)

        For x = 1 To 4
            cmd = Mid(LeserNr, x, 1)
            Select Case cmd
                Case "3" : cb(x).SelectedIndex = 1
                Case "1" : cb(x).SelectedIndex = 2
                Case Else : Exit For
            End Select
        Next x
        ' The message appears only when the device was actually read and reported no module.
        If cb(1).SelectedIndex = 0 Then
            If einlesen Then MsgBox1(LG(1278) & Space(10), MsgBoxStyle.Information, "")
        End If
Err_Exit:
        cmdEsc.Enabled = True
        cmdOk.Enabled = True
        cmdZM.Enabled = True
        frm2.Enabled = True
        MousePointer = 0
        ELS4_FCT.xSetFocus(cmdZM, False)
    End Sub

    Private Sub conf_zmF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only an unmodified F1 opens help.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Return
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1 : els4F.ShowHelpContextID(HelpContextID)
        End Select
    End Sub

    ''' <summary>
    ''' From here on, a close counts as user-initiated, which FormClosing blocks while the form is
    ''' busy.
    ''' </summary>
    Private Sub conf_zmF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer
    Private FormLoaded As Boolean
    Private LoadingForm As Boolean
    ''' <summary>
    ''' Builds the rows and combos from element 0 of each control array, then loads the stored code
    ''' and descriptions. LoadingForm stays true until the end so the change handler copies the
    ''' database descriptions into the cache.
    ''' </summary>
    Private Sub conf_zmF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        LoadingForm = True
        Me.Text = Format2(LG(1276), xDeviceTypen(21))
        Me.Icon = deviceF.Icon
        frm1.Text = Format2(LG(1276), LG(494))
        frm2.Text = ""
        bCol(1) = &HD0FF
        bCol(2) = &HB0FF
        bCol(3) = &HD0FF
        bCol(4) = &HB0FF
        Dim n As Short
        Dim Err1 As Boolean
        ' The first combo is moved up by one spacing (34) so its first loaded copy takes its
        ' original place; the labels and text boxes below shift the same way by 17.
        cb(0).Enabled = False
        cb(0).Top = cb(0).Top - 34
        For n = 1 To 4
            cb.Load((n))
            cb(n).Top = cb(n - 1).Top + 34
            cb(n).Items.Add("  " & n & " - " & LG(1278))
            cb(n).Items.Add("  " & n & " - " & LG(1279))
            cb(n).Items.Add("  " & n & " - " & LG(1280))
            ' Item data is the number of outputs for each entry (none, 2 or 4), which the change
            ' handler reads.
            VB6.SetItemData(cb(n), 0, 0)
            VB6.SetItemData(cb(n), 1, 2)
            VB6.SetItemData(cb(n), 2, 4)
            cb(n).Visible = True
        Next n
        cmdZM.Text = LG(1276) & " ?"
        cmdZM.Visible = Not ELSLINE_ONLINE2
        lblZM(0).Top = lblZM(0).Top - 17
        txt(0).Top = txt(0).Top - 17
        lbl2.Text = LG(1277) & " - " & LG(1265)
        lbl3.Text = LG(120)
        Dim Feld As String
        Dim Where As String
        Dim WhereAusgang As String
        For n = 1 To 16
            lblZM.Load((n))
            lblZM(n).Top = lblZM(n - 1).Top + 17
            lblZM(n).Text = "....."
            lblZM(n).Enabled = False
            lblZM(n).Visible = True
            txt.Load((n))
            txt(n).Top = txt(n - 1).Top + 17
            txt(n).Text = ""
            txt(n).Enabled = False
            txt(n).Visible = True
        Next n
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
        Feld = "DX_I4"
        Where = "where DeviceNr=" & CStr(device.DeviceNr)
        ' An empty DX_I4 is treated as "0", meaning no modules.
        zmconfX = Get_Field("quadalin.Devices", Feld, Where, Err1, False)
        If zmconfX = "" Then zmconfX = "0"
        ' Descriptions are read for output numbers 1 to 16 into the Tag of the matching row;
        ' reading stops at the first error.
        If Not Err1 Then
            Feld = "Beschreibung"
            WhereAusgang = Where & " and Ausgang="
            For n = 1 To 16
                Where = WhereAusgang & CStr(n)
                txt(n).Tag = Get_Field("quadalin.IO_Device_OutputDesc", Feld, Where, Err1, False)
                If Err1 Then Exit For
            Next n
        End If
        ' Starts from an empty layout, then applies each code character in order. The loop stops
        ' at the first character that is not "3" or "1", so "0" leaves every module off.
        cb(1).SelectedIndex = 0

        For n = 1 To 4
            Feld = Mid(zmconfX, n, 1)
            Select Case Feld
                Case "3" : cb(n).SelectedIndex = 1
                Case "1" : cb(n).SelectedIndex = 2
                Case Else : Exit For
            End Select
        Next n
        ' Kept empty so that cmdOk writes no device configuration unless cmdZM has run.
        zmconf20 = ""
        HelpContextID = 4222
        LoadingForm = False
    End Sub

    ''' <summary>
    ''' A user close is cancelled while work is in progress; closes from OK, Cancel or Unload carry
    ''' another mode and pass.
    ''' </summary>
    Private Sub conf_zmF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            If MousePointer <> 0 Then
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub conf_zmF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' Enter acts like Tab and moves on to the next control.
    ''' </summary>
    Private Sub txt_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txt.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Then
            SendKeys.SendWait("{Tab}")
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Stores the edited text in the cache under the module and output parsed from the row's Tag
    ''' "module.output"; for example, "2.1" gives module 2, output 1. Errors from an empty Tag are
    ''' ignored through On Error Resume Next.
    ''' </summary>
    Private Sub txt_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txt.Leave
        Dim idx As Short = txt.GetIndex(eventSender)
        Dim n, Zeile, Ausgang As Integer
        On Error Resume Next
        n = InStr(2, lblZM(idx).Tag, ".")
        Zeile = valI(Mid(lblZM(idx).Tag, 1, n - 1))
        Ausgang = valI(Mid(lblZM(idx).Tag, n + 1))
        ZMAusgDesc(Zeile, Ausgang) = txt(idx).Text
        On Error GoTo 0
    End Sub
End Class
