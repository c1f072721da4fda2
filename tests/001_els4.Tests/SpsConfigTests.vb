Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports els4

' The SPS page of the device dialog behind the demo licence (which disables its buttons): a module
' file loaded with Laden (its file dialog answered as a user answers it) and written into the
' door with Steuerung konfigurieren, as the buttons run after the licence check, against the
' device stand-in (stubs/devsim) playing an ACM door device (type 32) on a free UDP port of
' 127.0.0.1; the device row is written by the program's own routines and points there.
Public Class SpsConfigTests
    Implements IClassFixture(Of StartFixture)

    Private Const DevTyp As String = "32"
    Private Const DevSNr As String = "000012E1"
    Private Const Desc As String = "SPS-Test Tuer 12E1"
    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    ''' <summary>
    ''' A module file as Load_SPS_Config_deviceF reads it: description, the contact and timer texts
    ''' (80 characters each), the timers' edit flags, the module's memory (hex, NUL padded), then
    ''' the rest of its layout. An ACM door's .sp3 (5472 bytes): seven texts, flags 1010, Z66, no
    ''' additional readers, group 0 (type 32), the rest empty. An OEM door's .sp2 (4840 bytes): eight
    ''' texts, flags 0000, no inputs or outputs of the access module needed, the rest zero.
    ''' </summary>
    Private Shared Function ModuleFile(ByVal ext As String, ByVal texts As Integer, ByVal flags As String, ByVal eep As String, ByVal rest As String) As String
        Dim b As New List(Of Byte)
        Dim txt As Func(Of String, Integer, Char, Byte()) = Function(s, n, pad) Encoding.ASCII.GetBytes(s.PadRight(n, pad))
        b.AddRange(txt(Desc, 80, " "c))
        For i As Integer = 1 To texts
            b.AddRange(txt("", 80, " "c))
        Next
        b.AddRange(txt(flags, 4, " "c))
        b.AddRange(txt(eep, 4096, Chr(0)))
        b.AddRange(Encoding.ASCII.GetBytes(rest))
        Dim f As String = Path.Combine(Path.GetTempPath(), "de_spstest." & ext)
        File.WriteAllBytes(f, b.ToArray())
        Return f
    End Function

    ''' <summary>
    ''' A door (type, serial) on devsim, its row written by the program's own routines, its
    ''' dialog opened with Edit_Device: Laden of the module file (its file dialog answered), the
    ''' configuration chosen noted, Steuerung konfigurieren, closed. Gives what the door keeps
    ''' (devsim show), its assignment's times (table zuo) and the messages shown; the rows of the
    ''' configuration (table cfg), the assignment and the door are deleted. With emptyTyp, a door
    ''' of that type with no module is opened next in the same dialog: page gives its SPS page
    ''' (each label's text, Tag and tooltip, the five fields).
    ''' </summary>
    Private Function Configure(ByVal typ As String, ByVal file As String, ByVal cfg As String, ByVal zuo As String, ByRef chosen As String, ByRef times As String, ByRef shown As String, Optional ByVal emptyTyp As String = Nothing, Optional ByRef page As String = Nothing) As List(Of String)
        LoginForJobs(fx)
        Dim nr, nr2 As Integer
        Dim DbError As Boolean
        Dim before As Integer = Len(LastMessage())
        Exec("delete from quadalin." & cfg & " where Beschreibung=?", Desc)
        Assert.True(ELS_4.DEMO_VERSION)
        DC.xSock1.ConnectTimeout = 10
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As Integer = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Dim sim As Process = StartSim("/dev=" & typ & DevSNr & " /tcp=0 /thk=0 /udp=" & port, Nothing)
        Dim kept As New List(Of String)
        Dim ch As String = Nothing
        Try
            Assert.True(DEVICE1.Insert_Device_Dummy(typ, DevSNr, "SPS-Tür 12E1", 1, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX(typ, nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX(typ, nr, "TCP_HostPort", CStr(port), "Port", "DBA", True), LastMessage())
            If emptyTyp IsNot Nothing Then Assert.True(DEVICE1.Insert_Device_Dummy(emptyTyp, "000012E2", "SPS-Tür 12E1 leer", 1, "DBA", 0, 0, nr2, True), LastMessage())
            Dim n As Integer = nr
            Dim pg As String = Nothing
            RunOnSta(Sub()
                         ' the file dialog of Laden: the module file typed in and opened
                         Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                         Dim tm As System.Windows.Forms.Timer = AnswerMessageBoxes(Function(text) DialogResult.OK,
                                                                                    Sub(w)
                                                                                        If w.GetType().Name <> "DialogForm" Then Return
                                                                                        AnswerFileDialog(f.cDlg1Open, file)
                                                                                    End Sub)
                         ELS_4.deviceF_loaded = False               ' this thread's dialog is a new one
                         AddHandler f.Shown, Sub()
                                                 f.BeginInvoke(Sub()
                                                                   If ELS_4.device.DeviceNr = nr2 Then
                                                                       ' the door with no module: its page as shown
                                                                       pg = String.Join("|", Enumerable.Range(0, 8).Select(Function(i) f.lblSPS(i).Text & CStr(f.lblSPS(i).Tag) & f.ToolTip1.GetToolTip(f.lblSPS(i)))) & "|" & String.Join("|", Enumerable.Range(8, 5).Select(Function(i) f.txtEdit(i).Text)) & "|" & f.lblEdit(20).Text
                                                                       f.Unload()
                                                                       Return
                                                                   End If
                                                                   ' the demo licence keeps the SPS page's buttons disabled
                                                                   ' (Buttons_Enable): run what each button runs
                                                                   Dim bf As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                                                                   GetType(deviceF).GetMethod("cmdLoadSPS_Click", bf).Invoke(f, {f.cmdLoadSPS, EventArgs.Empty})
                                                                   ch = f.cbSPSConfig.Text
                                                                   GetType(deviceF).GetMethod("cmdConfigSPS_Click", bf).Invoke(f, {f.cmdConfigSPS, EventArgs.Empty})
                                                                   ' closed with Abbrechen when the next door follows: the dialog is shown again as it was
                                                                   If nr2 <> 0 Then GetType(deviceF).GetMethod("cmdEsc_Click", bf).Invoke(f, {f.cmdEsc, EventArgs.Empty}) Else f.Unload()
                                                               End Sub)
                                             End Sub
                         Try
                             DEVICE1.Edit_Device(n)
                             ' deviceF is one instance, shown again for the next door
                             If nr2 <> 0 Then DEVICE1.Edit_Device(nr2)
                         Finally
                             tm.Stop()
                         End Try
                     End Sub)
            kept = Show(sim)
            page = pg
            ' the times and time zone of the door's assignment (Z66 for ACM)
            If zuo <> "ACM_SPS_Zuordnung" Then times = String.Join(" ", {"Z1", "Z2", "Z3", "Z4", "ZeitzonenNr"}.Select(Function(c) ELS_4.Get_Field("quadalin." & zuo, c, "where DeviceNr=" & nr, DbError)))
        Finally
            StopSim(sim)
            chosen = ch
            Exec("delete from quadalin." & zuo & " where DeviceNr=?", nr)
            Exec("delete from quadalin." & cfg & " where Beschreibung=?", Desc)
            Exec("delete from quadalin.Journal where Vorgang like '%12E1%'")
            Exec("delete from quadalin.Device_History where DeviceNr in (?,?)", nr, nr2)
            Exec("delete from quadalin.Devices where DeviceNr in (?,?)", nr, nr2)
            IO.File.Delete(file)
            shown = Mid(LastMessage(), before + 1)
        End Try
        Return kept
    End Function

    ''' <summary>
    ''' Laden of a module file, chosen, then Steuerung konfigurieren: the settings saved, the door
    ''' written with the module's memory (opened with "60", locked with "61" at its byte 0), its
    ''' five parameters and its name.
    ''' </summary>
    <Fact>
    Public Sub ConfigureWritesTheLoadedModuleIntoAnAcmDoor()
        Dim eep As String = "6020" & String.Concat(Enumerable.Range(2, 198).Select(Function(i) i.ToString("X2")))
        Dim file As String = ModuleFile("sp3", 7, "1010", eep, ("0A001E00320064000500" & New String("0"c, 46)).PadRight(66) & ("00" & "0000" & "0000" & "00000000" & "00000000").PadRight(26) & Space(640))
        Dim chosen As String = Nothing, times As String = Nothing, shown As String = Nothing, page As String = Nothing
        Dim kept As List(Of String) = Configure(DevTyp, file, "SPS_Config_ACM", "ACM_SPS_Zuordnung", chosen, times, shown, "12", page)
        Dim info As String = chosen & vbLf & String.Join(vbLf, kept) & vbLf & shown
        ' the module loaded and chosen, the settings saved, not refused as invalid
        Assert.True(chosen IsNot Nothing AndAlso chosen.Contains(Desc), info)
        Assert.DoesNotContain(ELS_4.LG(162), shown)
        Assert.Contains(ELS_4.LG(163), shown)
        ' the door keeps the module's memory, locked, and its name as Q8 sends it (32 characters)
        Assert.Contains("sps memory 61" & Mid(eep, 3), kept)
        Assert.Contains("sps Q8 " & String.Concat(Encoding.ASCII.GetBytes(Desc.PadRight(32)).Select(Function(c) c.ToString("X2"))), kept)
        ' its five parameters as the page shows them from the module's Z66 (times flagged "0" in tenths)
        Assert.Equal({"sps T8 00 00000A", "sps T8 01 01001E", "sps T8 02 020032", "sps T8 03 030064", "sps T8 04 040005"}, kept.Where(Function(s) s.StartsWith("sps T8 ")))
        ' a type-12 door with no module opened next in the same dialog keeps none of this one's page;
        ' the first time is captioned as the module's timer it stands beside
        Assert.Equal(New String("|"c, 13) & "Zeit 1 :", page)
    End Sub

    ''' <summary>
    ''' The same for an OEM door (type 15) new to the module: the page shows the module's four
    ''' times and time zone, so the door keeps the module's memory as loaded and its assignment the
    ''' module's times.
    ''' </summary>
    <Fact>
    Public Sub ConfigureWritesTheLoadedModuleIntoAnOemDoor()
        ' what the loader checks (6020 at 1, 3400 at 9, 20 at 17, 4200..4203 at 23, 31, 39, 47);
        ' time zone 00 at 11, times 10, 30, 50, 100 low byte first at 27, 35, 43, 51
        Dim eep As String = "60200000340000002000004200" & "0A00" & "4201" & "1E00" & "4202" & "3200" & "4203" & "6400" & String.Concat(Enumerable.Range(27, 60).Select(Function(i) i.ToString("X2")))
        Dim file As String = ModuleFile("sp2", 8, "0000", eep, New String("0"c, 20))
        Dim chosen As String = Nothing, times As String = Nothing, shown As String = Nothing
        Dim kept As List(Of String) = Configure("15", file, "SPS_Config_OEM", "OEM_SPS_Zuordnung", chosen, times, shown)
        Assert.True(chosen IsNot Nothing AndAlso chosen.Contains(Desc), chosen & vbLf & String.Join(vbLf, kept) & vbLf & shown)
        Assert.Contains(ELS_4.LG(163), shown)
        ' the door keeps the module's memory as loaded, locked; the assignment the module's times
        Assert.Contains("sps memory 61" & Mid(eep, 3), kept)
        Assert.Equal("10 30 50 100 0", times)
    End Sub

    ''' <summary>
    ''' A module file of a type-12 door (.sps, 1374 bytes as Load_SPS_Config_deviceF reads it):
    ''' description, contact texts, the timers' flags and texts, four more texts (60 characters
    ''' each), then TAB_VZ (the four times low byte first and the time zone), the AND and OR
    ''' tables with their inversions.
    ''' </summary>
    Private Shared Function MfsModuleFile(ByVal tabVZ As String) As String
        Dim b As New List(Of Byte)
        Dim txt As Func(Of String, Integer, Byte()) = Function(s, n) Encoding.ASCII.GetBytes(s.PadRight(n, "0"c))
        b.AddRange(Encoding.ASCII.GetBytes(Desc.PadRight(60)))
        b.AddRange(Encoding.ASCII.GetBytes(New String(" "c, 480) & "1111" & New String(" "c, 480)))
        b.AddRange(txt(tabVZ, 18))
        b.AddRange(txt("", 160 + 6 + 160 + 6))
        Dim f As String = Path.Combine(Path.GetTempPath(), "gr_spstest.sps")
        File.WriteAllBytes(f, b.ToArray())
        Return f
    End Function

    ''' <summary>
    ''' The same for a type-12 door new to the module: the page shows the module's four times and
    ''' time zone (its TAB_VZ), so the door keeps TAB_VZ as loaded and its assignment the module's
    ''' times.
    ''' </summary>
    <Fact>
    Public Sub ConfigureWritesTheLoadedModuleIntoAType12Door()
        ' times 10, 30, 50, 100 (low byte first), time zone 3
        Dim tabVZ As String = "0A001E003200640003"
        Dim file As String = MfsModuleFile(tabVZ)
        Dim chosen As String = Nothing, times As String = Nothing, shown As String = Nothing
        Dim kept As List(Of String) = Configure("12", file, "SPS_Config", "MFS_SPS_Zuordnung", chosen, times, shown)
        Assert.True(chosen IsNot Nothing AndAlso chosen.Contains(Desc), chosen & vbLf & String.Join(vbLf, kept) & vbLf & shown)
        Assert.Contains(ELS_4.LG(163), shown)
        Assert.Contains("sps F8 " & tabVZ, kept)
        Assert.Equal("10 30 50 100 3", times)
    End Sub

    ''' <summary>
    ''' Steuerung konfigurieren of a Pro cylinder (type 41) and a PTG reader (type 18), their pages
    ''' unchanged, goes out to the device (a UDP port of 127.0.0.1 that receives and doesn't
    ''' answer, as devsim plays neither protocol), which then is reported unreachable (LG 749). The
    ''' cylinder's page shows what its row keeps: DX_I4 &amp;H03050A02, alarm relay mode 3 and LP
    ''' mode; no battery set stored, #1. Both were refused with LG 161 (no configuration), as
    ''' cbSPSConfig stayed empty for them.
    ''' </summary>
    <Fact>
    Public Sub ConfigureSendsTheProAndPtgPages()
        LoginForJobs(fx)
        DC.xSock1.ConnectTimeout = 10
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As String = CStr(CType(u.Client.LocalEndPoint, IPEndPoint).Port)
        Dim before As Integer = Len(LastMessage())
        Dim page As String = Nothing
        Dim sent As New List(Of Boolean)
        Dim bf As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Exec("delete from quadalin.Devices where DeviceNr in (10880,10881)")
        Exec("insert into quadalin.Devices values(10880,'41','0000EA07',null,'127.0.0.1',?,'R2 PRO',0,1000,1,0,0,0,null,1283,0,0,0,50661890,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", port)
        Exec("insert into quadalin.Devices values(10881,'18','0000EA08',null,'127.0.0.1',?,'R2 PTG',0,1000,1,0,0,0,null,0,0,0,0,0,null,null,null,null,'0A141E280500',null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", port)
        Try
            For Each nr As Integer In {10880, 10881}
                RunOnSta(Sub() EditDevice(nr, Sub(f)
                                                  If nr = 10880 Then page = f.cbSPSConfig.Text & " " & f.chkLPMode.Checked & " " & f.cbBattDepassiv.Text
                                                  GetType(deviceF).GetMethod("cmdConfigSPS_Click", bf).Invoke(f, {f.cmdConfigSPS, EventArgs.Empty})
                                              End Sub))
                sent.Add(u.Available > 0)
                Do While u.Available > 0
                    u.Receive(Nothing)
                Loop
            Next
        Finally
            u.Close()
            Exec("delete from quadalin.Device_History where DeviceNr in (10880,10881)")
            Exec("delete from quadalin.Devices where DeviceNr in (10880,10881)")
        End Try
        Dim shown As String = Mid(LastMessage(), before + 1)
        Assert.Equal("3 True #1", page)
        Assert.DoesNotContain(ELS_4.LG(161), shown)
        Assert.Equal({True, True}, sent)
        Assert.Equal(2, Split(shown, ELS_4.LG(749)).Length - 1)
    End Sub

End Class
