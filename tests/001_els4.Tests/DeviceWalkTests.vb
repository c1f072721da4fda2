Imports System.Drawing
Imports System.Threading
Imports els4

' Device jobs of els4 walked as a user sees them, behind the demo licence: the direct connection
' dialog (directconnectF, Bearbeiten index 13 on a selected device once the licence's line
' option is on) opened for a device row of its own, as the menu's code opens it; a device's
' sub-dialog opened from the device dialog (Edit_Device, as a double click on the row opens it).
Public Class DeviceWalkTests
    Implements IClassFixture(Of StartFixture)

    Private Const DevNr As Integer = 10985
    Private Const RfDevNr As Integer = 10980
    Private Const OemDevNr As Integer = 10976
    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>
    ''' The dialog's frames take the control colour (ColorTranslator.FromOle(-2147483633) is the
    ''' control colour under Windows only; Mono made it near-black and its buttons unreadable), and
    ''' its third action, which reads the device's events (Read_Events), is captioned so.
    ''' </summary>
    <Fact>
    Public Sub DirectConnectionShowsItsActionsReadable()
        LoginForJobs(fx)
        Exec("delete from quadalin.Devices where DeviceNr=?", DevNr)
        Exec("insert into quadalin.Devices values(?,'32','0000A985',null,'127.0.0.1','1','Walk Direkt',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", DevNr)
        Dim frames As New List(Of Color)
        Dim caption As String = ""
        Try
            RunOnSta(Sub()
                         Dim f As directconnectF = Global.els4.My.MyProject.Forms.directconnectF
                         Dim done As Boolean
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     frames.AddRange({f.frmSettings.BackColor, f.frmXDev.BackColor, f.frmAction.BackColor})
                                                                     caption = f.cmdAction(3).Text
                                                                     f.Unload()
                                                                     done = True
                                                                 End Sub)
                         f.Tag = CStr(DevNr)
                         f.Show()
                         PumpUntil(Function() done, 60)
                     End Sub)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", DevNr)
        End Try
        Assert.Equal({SystemColors.Control, SystemColors.Control, SystemColors.Control}, frames)
        Assert.Equal(ELS_4.RemoveShortCut(ELS_4.LG(46)), caption)
    End Sub

    ''' <summary>
    ''' The RF I/O button of an RF NetManager (type 4B) opens its I/O dialog: the dialog's load
    ''' chose the first entry of an input or output list while that list's extra-code list was
    ''' still empty, and the selection's handler set the empty list's index (out of range), so the
    ''' dialog never opened. Input 1's entry that opens the door opener's time (Zeit B, as
    ''' CheckTuerOffenOk has it for entries 8-11) is named a door opener (els4.lg 1482 read "Klingel").
    ''' Each input's 'invertiert' box names its own input (input 1's read 'Eingang 2 invertiert').
    ''' </summary>
    <Fact>
    Public Sub RFNetManagerOpensItsIODialog()
        LoginForJobs(fx)
        Exec("delete from quadalin.Devices where DeviceNr=?", RfDevNr)
        Exec("insert into quadalin.Devices values(?,'4B','0000E2A5',null,'127.0.0.1','1','Walk RF',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", RfDevNr)
        Dim shown As String = ""
        Dim opener As String = ""
        Dim inverted As String = ""
        Dim failed As Exception = Nothing
        Try
            RunOnSta(Sub()
                         Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                         ELS_4.deviceF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     ' the I/O dialog is closed as soon as it shows
                                                                     Dim t As New System.Windows.Forms.Timer With {.Interval = 200}
                                                                     AddHandler t.Tick, Sub()
                                                                                            For Each o As Form In Application.OpenForms
                                                                                                If TypeOf o Is rfioconfigF AndAlso o.Visible Then
                                                                                                    ' input 1's first entry that opens the door opener's time (Zeit B)
                                                                                                    opener = CType(o, rfioconfigF).cbEingang1.List(8)
                                                                                                    inverted = CType(o, rfioconfigF).chkEingang1.Text & " / " & CType(o, rfioconfigF).chkEingang2.Text
                                                                                                    shown = o.Text : o.Close() : Exit For
                                                                                                End If
                                                                                            Next
                                                                                        End Sub
                                                                     t.Start()
                                                                     Try
                                                                         GetType(deviceF).GetMethod("cmdRFIO_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdRFIO, EventArgs.Empty})
                                                                     Catch ex As Exception
                                                                         failed = ex
                                                                     End Try
                                                                     t.Stop()
                                                                     f.Unload()
                                                                 End Sub)
                         DEVICE1.Edit_Device(RfDevNr)
                     End Sub)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", RfDevNr)
        End Try
        Assert.Null(failed)
        Assert.Contains("RF NetManager", shown)
        Assert.Equal("Türöffner", opener)
        Assert.Equal("Eingang 1 invertiert / Eingang 2 invertiert", inverted)
    End Sub

    ''' <summary>
    ''' The outputs dialog of an OEM door (Sonderfunktion, conf_zmF, opened by the device dialog's
    ''' button) shows the door's module layout (DX_I4 "31": a module of 2 outputs, then one of 4) with
    ''' each choice named by its outputs, as its ItemData counts them (none, 2, 4; els4.lg 1278-1280
    ''' read "aus", "ein", "Impuls"), a row per output whose label shows its number whole, and OK
    ''' stores the descriptions typed, one row per output.
    ''' </summary>
    <Fact>
    Public Sub OemOutputsDialogNamesTheModulesAndStoresTheDescriptions()
        LoginForJobs(fx)
        Exec("delete from quadalin.IO_Device_OutputDesc where DeviceNr=?", OemDevNr)
        Exec("delete from quadalin.Devices where DeviceNr=?", OemDevNr)
        Exec("insert into quadalin.Devices values(?,'15','0000E976',null,'127.0.0.1','1','Walk OEM',0,1000,1,0,0,0,null,null,-256,0,0,31,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", OemDevNr)
        Dim modules As New List(Of String)
        Dim rows As New List(Of String)
        Try
            RunOnSta(Sub()
                         Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                         ELS_4.deviceF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     ' the outputs dialog is filled in once shown: its Load, run while it
                                                                     ' is already Visible, lets messages through (xSetFocus) half way
                                                                     Dim z As conf_zmF = Global.els4.My.MyProject.Forms.conf_zmF
                                                                     AddHandler z.Shown, Sub() z.BeginInvoke(Sub()
                                                                                                                 For i As Integer = 1 To 4
                                                                                                                     modules.Add(z.cb(i).Text)
                                                                                                                 Next
                                                                                                                 For i As Integer = 1 To 16
                                                                                                                     If Not z.txt(i).Enabled Then Exit For
                                                                                                                     Dim l As Label = z.lblZM(i)
                                                                                                                     rows.Add(l.Text & If(TextRenderer.MeasureText(l.Text, l.Font).Width > l.Width, " (cut)", ""))
                                                                                                                     z.txt(i).Text = "Ausgang " & i
                                                                                                                 Next
                                                                                                                 z.cmdOk.PerformClick()
                                                                                                             End Sub)
                                                                     GetType(deviceF).GetMethod("cmdConfZMLE_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdConfZMLE, EventArgs.Empty})
                                                                     f.Unload()
                                                                 End Sub)
                         DEVICE1.Edit_Device(OemDevNr)
                     End Sub)
            Dim DbError As Boolean
            Assert.Equal("Ausgang 6", ELS_4.Get_Field("quadalin.IO_Device_OutputDesc", "Beschreibung", "where DeviceNr=" & OemDevNr & " and Ausgang=6", DbError))
            Assert.Equal(6, ELS_4.Get_Count("quadalin.IO_Device_OutputDesc", "where DeviceNr=" & OemDevNr, 0, DbError))
        Finally
            Exec("delete from quadalin.IO_Device_OutputDesc where DeviceNr=?", OemDevNr)
            Exec("delete from quadalin.Devices where DeviceNr=?", OemDevNr)
        End Try
        Assert.Equal({"  1 - 2 Ausgänge", "  2 - 4 Ausgänge", "  3 - kein Modul", "  4 - kein Modul"}, modules)
        Assert.Equal({"Modul: 1 - Ausgang: 1", "Modul: 1 - Ausgang: 2", "Modul: 2 - Ausgang: 1", "Modul: 2 - Ausgang: 2", "Modul: 2 - Ausgang: 3", "Modul: 2 - Ausgang: 4"}, rows)
    End Sub

    ''' <summary>
    ''' A deleted device (Bearbeiten > Löschen runs Delete_Device) takes its readers (Device_OtherData)
    ''' with it: one left behind was refused to any other device as already present. So it does its
    ''' module's assignment (ACM_SPS_Zuordnung, as Insert_SPS_Config_Zuo writes it): one left behind
    ''' was counted when the module was deleted at another door ("2 Geräte sind zugeordnet." for one).
    ''' The assignment needs the schema's cascade from ACM_SPS_Zuordnung to Devices.
    ''' </summary>
    <Fact>
    Public Sub DeletedDeviceTakesItsReadersWithIt()
        LoginForJobs(fx)
        Dim DbError, done As Boolean
        Exec("delete from quadalin.Devices where DeviceNr=?", OemDevNr + 1)
        Exec("insert into quadalin.Devices values(?,'32','0000E977',null,'127.0.0.1','1','Walk ACM',0,1000,1,0,0,0,null,null,-256,0,0,0,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", OemDevNr + 1)
        Try
            Assert.True(DEVICE1.Write_DeviceOtherData(OemDevNr + 1, 1, "DeviceSerienNr", "00C0FFEE"), LastMessage())
            Exec("insert into quadalin.ACM_SPS_Zuordnung values(?,'1','000000000000000000',now(),'DBA')", OemDevNr + 1)
            Assert.True(DEVICE1.Delete_Device("k_32_" & (OemDevNr + 1), False, True, done) AndAlso done, LastMessage())
            Assert.Equal(0, ELS_4.Get_Count("quadalin.Device_OtherData", "where DeviceNr=" & (OemDevNr + 1), 0, DbError))
            Assert.Equal(0, ELS_4.Get_Count("quadalin.ACM_SPS_Zuordnung", "where DeviceNr=" & (OemDevNr + 1), 0, DbError))
        Finally
            Exec("delete from quadalin.Device_OtherData where DeviceNr=?", OemDevNr + 1)
            Exec("delete from quadalin.ACM_SPS_Zuordnung where DeviceNr=?", OemDevNr + 1)
            Exec("delete from quadalin.Devices where DeviceNr=?", OemDevNr + 1)
        End Try
    End Sub

    ''' <summary>
    ''' Bearbeiten > Löschen of two devices of no client chosen together by an operator with a
    ''' client selected: each is refused once with its message and both stay (the refused row stayed
    ''' selected and was taken again and again, the message without end).
    ''' </summary>
    <Fact>
    Public Sub SharedDevicesRefusedInAMultiDeleteAreToldOnceEach()
        LoginForJobs(fx)
        Dim DbError As Boolean
        Dim messages As New List(Of String)
        Dim wasHaendler As Boolean = ELS_4.HAENDLER_VERSION
        Assert.True(LINE1.Read_Lines(), LastMessage())  ' as the main window's Load reads them
        For Each nr As Integer In {1150, 1151}
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("insert into quadalin.Devices values(?,'12',?,null,'127.0.0.1','1','Walk Mandant',0,1000,1,0,0,0,null,null,-256,0,0,0,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr, "0000" & nr)
        Next
        Try
            RunOnSta(messages, DialogResult.OK, Sub()
                                                    Dim lv1 As New skctrl4.ctrl_lv, lv2 As New skctrl4.ctrl_lv, tv1 As New skctrl4.ctrl_tv
                                                    lv2.ListItems.Add("D-12-1150", "Walk Mandant", 0).Selected = True
                                                    lv2.ListItems.Add("D-12-1151", "Walk Mandant", 0).Selected = True
                                                    ELS_4.SelectedKey = "multiselect"
                                                    ELS_4.mandant.MandantSel = True
                                                    ELS_4.HAENDLER_VERSION = False
                                                    ELS_4.AUTO_DB_BACKUP = False    ' the questions are shown and answered
                                                    DEVICE1.Delete_Devices_lv2(tv1, lv1, lv2)
                                                End Sub)
            Assert.Equal(2, messages.Where(Function(m) m.Contains("Walk Mandant")).Count())
            Assert.Equal(2, ELS_4.Get_Count("quadalin.Devices", "where DeviceNr in (1150,1151)", 0, DbError))
        Finally
            ELS_4.mandant.MandantSel = False
            ELS_4.HAENDLER_VERSION = wasHaendler
            ELS_4.AUTO_DB_BACKUP = True
            ELS_4.SelectedKey = ""
            Exec("delete from quadalin.Devices where DeviceNr in (1150,1151)")
        End Try
    End Sub

    ''' <summary>
    ''' Device dialog > IP, "Konfiguration >>> RS232" checked and the NetManager button (run as the demo
    ''' licence keeps it disabled): the interface dialog (directconnectF) hides itself for the network
    ''' module's dialog (conf_ipF), Konfigurieren against devsim's NetManager (ports 19000/19001, the
    ''' broadcasts to this machine). Afterwards the device dialog takes clicks again (under Mono a modal
    ''' dialog ended by hiding it left its owner disabled: the device dialog stayed grey and the program had
    ''' to be ended) and shows the mask and gateway the module answered, as without the RS232 box (it kept
    ''' the old ones).
    ''' </summary>
    <Fact>
    Public Sub RS232ConfigurationGivesTheDeviceDialogBack()
        LoginForJobs(fx)
        Const nr As Integer = 7273
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'32','00007273',null,'127.0.0.1','1','Walk RS232',0,1000,1,2,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Environment.SetEnvironmentVariable("SKWSOCK4_BROADCAST", "127.0.0.1")
        Dim sim As Process = StartSim("/nm=C0007273AB /tcp=0", Nothing)
        Dim status As String = "", enabled As Boolean, fields As String = ""
        Try
            RunOnSta(Sub()
                         Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                         ELS_4.deviceF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     Dim d As directconnectF = Global.els4.My.MyProject.Forms.directconnectF
                                                                     AddHandler d.Shown, Sub() d.BeginInvoke(Sub() d.cmdOK.PerformClick())
                                                                     Dim c As conf_ipF = Global.els4.My.MyProject.Forms.conf_ipF
                                                                     AddHandler c.Shown, Sub() c.BeginInvoke(Sub()
                                                                                                                 c.txtMask.Text = "255.255.0.0"
                                                                                                                 c.txtGate.Text = "127.0.0.254"
                                                                                                                 ' the winsock stand-in's events where they arrive (DeviceCommTests)
                                                                                                                 Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
                                                                                                                 c.cmdOk.PerformClick()
                                                                                                                 status = c.DialogResult.ToString() & " " & c.lblStatus.Text
                                                                                                                 If c.DialogResult = DialogResult.None Then c.cmdEsc.PerformClick()
                                                                                                             End Sub)
                                                                     f.chkRS232IPConfig.CheckState = CheckState.Checked
                                                                     GetType(deviceF).GetMethod("cmdConfigIPDevice_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdConfigIPDevice, EventArgs.Empty})
                                                                     enabled = f.Enabled
                                                                     fields = f.txtEdit(15).Text & " " & f.txtEdit(16).Text
                                                                     f.DialogResult = DialogResult.Cancel
                                                                 End Sub)
                         DEVICE1.Edit_Device(nr)
                         f.Dispose()
                     End Sub)
        Finally
            StopSim(sim)
            Exec("delete from quadalin.Journal where position(? in Vorgang) > 0", "Walk RS232 [Geräte-Nr: 7273]")
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        Assert.True(status.StartsWith("OK"), status & vbLf & LastMessage())
        Assert.True(enabled, "the device dialog stays disabled")
        Assert.Equal("255.255.0.0 127.0.0.254", fields)
    End Sub

    ''' <summary>
    ''' Two doors selected in the device list and Bearbeiten > Ändern (Geräte-Optionen, with the
    ''' online option set as Get_ELS_Config sets it from the licence): "Freigabe löschen" asks
    ''' whether to delete the doors' SQL release and takes them offline (Status 0). Each option ran
    ''' the action of the option listed before it (this one asked to release the doors).
    ''' </summary>
    <Fact>
    Public Sub DeviceOptionRunsTheActionItNames()
        LoginForJobs(fx)
        Dim nrs() As Integer = {10970, 10971}
        For Each nr As Integer In nrs
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("insert into quadalin.Devices values(?,'32',?,null,'127.0.0.1','1','Walk Option',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr, "0000" & Hex(nr))
        Next
        Dim online As Boolean = ELS_4.ELSDB_ONLINE1, messages As New List(Of String), title As String = "", DbError, done As Boolean
        Try
            ELS_4.AUTO_DB_BACKUP = False        ' the question is shown and answered Yes
            RunOnSta(messages, DialogResult.Yes, Sub()
                                                     Dim m As els4F = MainWindow()
                                                     ELS_4.ELSDB_ONLINE1 = True
                                                     m.Select_tv1("tvlv-geraet_X1", False, False)
                                                     Application.DoEvents()
                                                     For Each it As ListViewItem In m.lv2.ListItems
                                                         it.Selected = nrs.Any(Function(nr) it.Name.EndsWith("-" & nr))
                                                     Next
                                                     m.lv2.DoClick()
                                                     title = m.lblTitle.Text
                                                     Dim o As optiondeviceF = Global.els4.My.MyProject.Forms.optiondeviceF
                                                     AddHandler o.Shown, Sub() o.BeginInvoke(Sub()
                                                                                                 o.optDevice(1).Checked = True
                                                                                                 o.cmdOk.PerformClick()
                                                                                                 o.cmdEsc.PerformClick()
                                                                                                 done = True
                                                                                             End Sub)
                                                     m.mEdit_EditMode_Edit.PerformClick()
                                                     PumpUntil(Function() done, 60)
                                                 End Sub)
            For Each nr As Integer In nrs
                Assert.True("0" = ELS_4.Get_Field("quadalin.Devices", "Status", "where DeviceNr=" & nr, DbError), String.Join(vbLf, messages) & vbLf & LastMessage())
            Next
        Finally
            ELS_4.AUTO_DB_BACKUP = True
            ELS_4.ELSDB_ONLINE1 = online
            For Each nr As Integer In nrs
                Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
                Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Next
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Walk Option%")
        End Try
        Assert.Contains(using1S(ELS_4.LG(264), title), messages)
    End Sub

    ''' <summary>
    ''' Two offline doors dropped together on the online devices (Device_Status_Aendern), the second
    ''' deleted meanwhile at another workstation so that its status update fails: the first door
    ''' stays offline (the R1 queued for it had committed its status change before the rollback).
    ''' </summary>
    <Fact>
    Public Sub FailedDropLeavesTheEarlierDevicesStatus()
        LoginForJobs(fx)
        Dim nrs() As Integer = {9100, 9101}, DbError, changed As Boolean, messages As New List(Of String)
        For Each nr As Integer In nrs
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("insert into quadalin.Devices values(?,'32',?,null,'127.0.0.1','1','Walk Drop',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,0,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr, "0000" & Hex(nr))
        Next
        Try
            RunOnSta(messages, DialogResult.OK, Sub()
                                                    Dim m As els4F = MainWindow()
                                                    m.Select_tv1("tvlv-geraet_X0", False, False)
                                                    Application.DoEvents()
                                                    Exec("delete from quadalin.Devices where DeviceNr=?", nrs(1))
                                                    Dim d As New DataObject
                                                    d.SetFileDropList(New Specialized.StringCollection From {"tvlv-geraet_X0_32_9100", "tvlv-geraet_X0_32_9101"})
                                                    changed = ONLINE.Device_Status_Aendern(m.lv2, d, "1", "0", "0", False)
                                                End Sub)
            Assert.False(changed)
            Assert.True("0" = ELS_4.Get_Field("quadalin.Devices", "Status", "where DeviceNr=" & nrs(0), DbError), String.Join(vbLf, messages) & vbLf & LastMessage())
        Finally
            For Each nr As Integer In nrs
                Exec("delete from quadalin.OnlineCmd where DeviceNr=?", nr)
                Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
                Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Next
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Walk Drop%")
        End Try
    End Sub
End Class
