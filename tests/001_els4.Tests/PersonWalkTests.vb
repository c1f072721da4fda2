Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports els4

' A person's Hitag-S tag programmed at a programming reader (the device stand-in stubs/devsim on
' UDP at 127.0.0.1), then the person dialog as the person list's Ändern opens it. Both run only
' with a licence option that sets the intelligent transponder mode (OPTIONEN 8192, as
' Get_ELS_Config sets PRO_TRSMODE_INTELLIGENT): tried behind that check with the mode set.
Public Class PersonWalkTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>The person dialog shows when the tag was programmed, not the text now(*).</summary>
    <Fact>
    Public Sub ProgrammedHitagSTagShowsItsProgrammingTime()
        Const StammNr As Integer = 9977
        LoginAsDba(fx)
        Assert.True(ELS_4.Get_ELS_Config(), "Get_ELS_Config" & vbLf & LastMessage())
        ELS_4.xLG_DB = 1                                ' S4 of ELS_VarConfig, seeded 1
        Assert.True(HISTORY1.Read_EventDesc(), "Read_EventDesc" & vbLf & LastMessage())
        Assert.True(DEVICE1.Get_Device_Typen(), "Get_Device_Typen" & vbLf & LastMessage())
        If DC.dalbevio Is Nothing Then Assert.True(DC.Create_DalbeVio())
        DC.dalbevio.CommObject = DC.xComm1
        DC.dalbevio.SockObject = DC.xSock1
        DC.xSock1.ConnectTimeout = 10
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As Integer = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(New Uri(GetType(PersonWalkTests).Assembly.CodeBase).LocalPath), "devsim.exe") & """ /dev=3500009977 /tcp=0 /thk=0 /udp=" & port)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Dim nr As Integer, shown As String = Nothing
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.Journal where Vorgang like ?", "%Hitagzeit%")
                                  Exec("delete from quadalin.Stamm_History where TransponderTypSNr=?", "0C5A5A9977")
                                  Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
                                  Exec("delete from quadalin.Devices where DeviceTyp='35' and DeviceSerienNr='00009977'")
                              End Sub
        clean()
        Try
            Assert.Equal("ready", sim.StandardOutput.ReadLine())
            Assert.True(DEVICE1.Insert_Device_Dummy("35", "00009977", "Programmierleser", 1, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("35", nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("35", nr, "TCP_HostPort", CStr(port), "Port", "DBA", True), LastMessage())
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, ST_S1, ST_I1, ST_I2, MandantNr, LetzteAenderung_von) values (?, '01', '0C', '5A5A9977', '9977', 'Hitagzeit', 'Hanna', 0, ?, ?, 1, 0, 0, 0, 'DBA')",
                 StammNr, Today.AddDays(-1), Today.AddYears(1))
            sim.StandardInput.WriteLine("tag 0C5A5A9977")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            ELS_4.PRO_TRSMODE_INTELLIGENT = True
            RunOnSta(Sub()
                         ' the validity's end, as offered
                         Dim tm As New System.Windows.Forms.Timer With {.Interval = 300}
                         AddHandler tm.Tick, Sub()
                                                 For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                     If TypeOf w Is gueltigx4F Then CType(w, gueltigx4F).cmdOk.PerformClick()
                                                 Next
                                             End Sub
                         tm.Start()
                         ' the device dialog's Hitag-S button
                         DEVICE2.HitagSTrsProg(nr)
                         tm.Stop()
                         ' then the person, as Bearbeiten > Ändern opens it
                         Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
                         ELS_4.stammF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     shown = f.lblEdit(18).Text
                                                                     f.Close()
                                                                 End Sub)
                         STAMM1.Edit_Stamm(StammNr, "01", False)
                     End Sub)
        Finally
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
            clean()
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Programmierleser%Geräte-Nr: " & nr & "%")
        End Try
        Assert.Matches("^\[@\] : \d\d\.\d\d\.\d{4} \d\d:\d\d$", shown)
    End Sub
End Class
