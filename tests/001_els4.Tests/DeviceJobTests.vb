Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports els4

' The program's modules and default forms are shared by every test of this assembly.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The device jobs of els4 behind its demo licence (which disables the device menus): the device
' dialog's clock read and Datenübertragung > Daten schreiben, run as the menu and the dialog run
' them, against the device stand-in (stubs/devsim) playing an ACM door device (type 32) on a free
' UDP port of 127.0.0.1; the device row is written by the program's own routines and points there.
Public Class DeviceJobTests
    Implements IClassFixture(Of StartFixture), IDisposable

    Private Const DevTyp As String = "32"
    Private Const DevSNr As String = "000012AB"
    Private ReadOnly fx As StartFixture
    Private ReadOnly Sim As Process
    Private ReadOnly Port As Integer

    Public Sub New(ByVal f As StartFixture)
        fx = f
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Port = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Sim = StartSim("/dev=" & DevTyp & DevSNr & " /tcp=0 /thk=0 /udp=" & Port, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopSim(Sim)
    End Sub



    ''' <summary>
    ''' Login and els4F's start jobs, then the device row as the new-device path inserts it
    ''' (Insert_Device_Dummy: type and serial) with its IP address and port.
    ''' </summary>
    Private Function PrepareDevice() As Integer
        LoginWithConfig(fx)
        Assert.True(ELS_4.DEMO_VERSION)
        ' els4F_Shown after its licence checks: event texts, device types, dalbevio and its ports
        ELS_4.xLG_DB = 1                                ' S4 of ELS_VarConfig, seeded 1
        Assert.True(HISTORY1.Read_EventDesc(), "Read_EventDesc" & vbLf & LastMessage())
        Assert.True(DEVICE1.Get_Device_Typen(), "Get_Device_Typen" & vbLf & LastMessage())
        Assert.True(DC.Create_DalbeVio())
        DC.dalbevio.CommObject = DC.xComm1
        DC.dalbevio.SockObject = DC.xSock1
        DC.xSock1.ConnectTimeout = 10
        Dim nr As Integer
        Assert.True(DEVICE1.Insert_Device_Dummy(DevTyp, DevSNr, "devsim", 1, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), "TCP_HostAdresse" & vbLf & LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "TCP_HostPort", CStr(Port), "Port", "DBA", True), "TCP_HostPort" & vbLf & LastMessage())
        Return nr
    End Function

    <Fact>
    Public Sub DeviceDialogReadsTheDeviceClockAndVersion()
        Dim nr As Integer = PrepareDevice()
        Dim shown As String = Nothing, version As String = Nothing
        RunOnSta(Sub()
                     ELS_4.deviceF_loaded = False               ' this thread's dialog is a new one
                     Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                     AddHandler f.Shown, Sub()
                                             f.BeginInvoke(Sub()
                                                               ' the demo licence keeps the dialog's device buttons
                                                               ' disabled (Buttons_Enable): run what the button runs
                                                               GetType(deviceF).GetMethod("cmdGetDateTime_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdGetDateTime, EventArgs.Empty})
                                                               shown = f.txtEdit(4).Text
                                                               ' and Version lesen, into the field headed Firmware-Version
                                                               GetType(deviceF).GetMethod("cmdGetVersion_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdGetVersion, EventArgs.Empty})
                                                               version = f.txtEdit(3).Text
                                                               f.Unload()
                                                           End Sub)
                                         End Sub
                     DEVICE1.Edit_Device(nr)
                 End Sub)
        ' the E reply as the dialog shows it: weekday, date and time of the device, its first 24
        ' characters and nothing of the holiday dates behind them (with two-letter weekdays a "0")
        Assert.True(shown IsNot Nothing, "the dialog ended before its clock was read" & vbLf & LastMessage())
        Assert.Matches("^ \S+ +\d{1,2}\.\d\d\.\d{4} +\d{1,2}:\d\d:\d\d *$", shown)
        Assert.Contains("." & Now.ToString("MM.yyyy") & " ", shown)
        ' the Q reply (devsim: V1.6 and its build date)
        Assert.StartsWith(" V1.6", version)
    End Sub

    ''' <summary>
    ''' The dialog's configure button of an ACM door (the IR dongle's page) sends the system number
    ''' with ">", which no device answers, and then asks whether the device took it: Ja reports it
    ''' written, Nein not (els4.lg 1550 asked 'Die Einstellung wirklich ändern?' after the fact).
    ''' </summary>
    <Fact>
    Public Sub ConfigureAsksWhetherTheDeviceTookTheSetting()
        Dim nr As Integer = PrepareDevice()
        Dim messages As New List(Of String)
        ELS_4.AUTO_DB_BACKUP = False                    ' the question is shown and answered Ja
        Try
            RunOnSta(messages, DialogResult.Yes,
                     Sub() EditDevice(nr, Sub(f) GetType(deviceF).GetMethod("cmdConfigTTyp2_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdConfigTTyp2, EventArgs.Empty})))
        Finally
            ELS_4.AUTO_DB_BACKUP = True
        End Try
        Assert.Equal({"Hat das Gerät die Einstellung übernommen?", "Die Konfiguration wurde geschrieben."}, messages)
    End Sub

    <Fact>
    Public Sub WriteDataWritesTheTimeZonesIntoTheDevice()
        Dim nr As Integer = PrepareDevice()
        Dim DbError As Boolean
        If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0 Then
            Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), "Insert_Zeitzone_Dummy" & vbLf & LastMessage())
        End If
        Dim before As Integer = Len(LastMessage())
        ' the menu's job for one device; progselF is confirmed with its preset steps (daylight
        ' saving, time zones, holidays, rights), progdevF then writes them
        Dim inside As Boolean, steps As New List(Of String)
        RunOnSta(Sub()
                     Dim p As progselF = Global.els4.My.MyProject.Forms.progselF
                     AddHandler p.Shown, Sub() p.BeginInvoke(Sub() p.cmdOk.PerformClick())
                     Dim d As progdevF = Global.els4.My.MyProject.Forms.progdevF
                     AddHandler d.Shown, Sub() inside = d.ClientRectangle.Contains(d.cmdEsc.Bounds)
                     AddHandler d.lblProgdevInfo.TextChanged, Sub(l, e) steps.Add(CType(l, Label).Text)
                     DEVICE1.Execute_Progdev(CStr(nr), DevTyp, "devsim")
                 End Sub)
        ' Abbrechen within progdevF's client area (not cut off at its bottom)
        Assert.True(inside)
        Assert.DoesNotContain(ELS_4.LG(384), Mid(LastMessage(), before + 1))
        ' after the holidays the school holidays (FEIERTAG1.Config_Ferien, P8) are written, and named so
        Assert.Contains(steps, Function(s) s.EndsWith(vbCrLf & "Ferien werden geschrieben .........."))
        ' zone 1 as Insert_Zeitzone_Dummy makes it: 00:00-23:59 on each of the 7 days
        Dim zone As String = "zone 1 01"
        For d As Integer = 1 To 7
            zone &= "0000173B" & New String("F"c, 16)
        Next
        Assert.Contains(zone, Show(Sim))
    End Sub

End Class
