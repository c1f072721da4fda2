''' <summary>
''' ZalriTia's IP configuration over LAN against a fresh NetManager of the device stand-in
''' (stubs/devsim): broadcast search, the selection and its question answered as a user would,
''' then login, IP data read, set and read back, to the saving logout.
''' </summary>
<Collection("devsim UDP 19001")>
Public Class FreshModuleTests

    Private Const App As String = "SolnoRio-IPConfig"
    Private Shared ReadOnly LoadLg As Type = GetType(IPConfigF).Assembly.GetType("ZalriTia.LOAD_LG")

    ''' <summary>Chooses the first module in the selection, answers Yes to the question.</summary>
    Private Shared Sub AnswerDialogs()
        For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not w.Modal Then Continue For
            Dim lv() As Control = w.Controls.Find("lvSelect", True)
            If lv.Length > 0 Then
                Dim l As ListView = CType(lv(0), ListView)
                If l.Items.Count = 0 Then Continue For
                l.Items(0).Selected = True
                CType(w.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                Continue For
            End If
            w.DialogResult = DialogResult.Yes
        Next
    End Sub

    ''' <summary>Starts the device stand-in with the given arguments; searches go to this machine.</summary>
    Private Shared Function StartSim(ByVal args As String) As Process
        Environment.SetEnvironmentVariable("SKWSOCK4_BROADCAST", "127.0.0.1")
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(FreshModuleTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ " & args)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Return Process.Start(psi)
    End Function

    ''' <summary>Enters the address (mask 255.255.255.0, gateway 127.0.0.254), clicks OK with the
    ''' dialogs answered, and gives back the window's log lines.</summary>
    Private Shared Function GiveAddress(ByVal f As IPConfigF, ByVal ip As String) As List(Of String)
        f.txtIPAddr.Text = ip
        f.txtIPMask.Text = "255.255.255.0"
        f.txtGateway.Text = "127.0.0.254"
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub() AnswerDialogs()
        t.Start()
        f.cmdOk.PerformClick()
        t.Stop()
        Dim lines As New List(Of String)
        For i As Integer = 0 To f.lstInfo.ListCount - 1
            lines.Add(f.lstInfo.List(i))
        Next
        Return lines
    End Function

    <Fact>
    Public Sub SearchSetIPAndReadBack_OnAFreshModule()
        Dim oldLan As String = GetSetting(App, "Settings", "IPConfigLAN", "0")
        Dim oldLang As String = GetSetting(App, "Settings", "Language", "GR")
        SaveSetting(App, "Settings", "IPConfigLAN", "1")
        SaveSetting(App, "Settings", "Language", "UK")
        Dim sim As Process = StartSim("/nm=C012AB34CD /tcp=0")
        Try
            Assert.Equal("ready", sim.StandardOutput.ReadLine())
            Assert.True(CBool(LoadLg.GetMethod("LoadLanguage").Invoke(Nothing, New Object() {"UK"})))
            Dim f As New IPConfigF
            f.Show()
            Dim lines As List(Of String) = GiveAddress(f, "127.0.0.1")
            Assert.True(f.Controls.Find("pbOk", True)(0).Visible, String.Join(vbLf, lines))
            Assert.Equal("C0", f.txtTheklaTyp.Text)
            Assert.Equal("12AB34CD", f.txtTheklaSNr.Text)
            Assert.Contains(">>>>: 127.0.0.1, 255.0.0.0, 0.0.0.0", lines)
            f.Close()

            sim.StandardInput.WriteLine("show")
            Dim kept As New List(Of String)
            Do
                Dim s As String = sim.StandardOutput.ReadLine()
                If s Is Nothing OrElse s = "ok" Then Exit Do
                kept.Add(s)
            Loop
            Assert.Contains("netmanager T 7F000001FFFFFF007F0000FE", kept)
        Finally
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
            SaveSetting(App, "Settings", "IPConfigLAN", oldLan)
            SaveSetting(App, "Settings", "Language", oldLang)
        End Try
    End Sub

    ''' <summary>
    ''' On a PC with several network adapters (the chosen local address in LocalHostIP2) the search
    ''' and the program frame both leave from the chosen address. A relay on the broadcast port notes
    ''' each frame's sender and passes the frames to and from the stand-in on UDP 19002; the module,
    ''' found at 127.0.0.1, is given 127.0.0.4, where nothing answers the login.
    ''' </summary>
    <Fact>
    Public Sub ProgramFrameLeavesFromTheChosenLocalAddress()
        Dim oldLan As String = GetSetting(App, "Settings", "IPConfigLAN", "0")
        SaveSetting(App, "Settings", "IPConfigLAN", "1")
        Dim sim As Process = StartSim("/nm=C012AB34CD /tcp=0 /thk=0 /udp=19002")
        Dim relay As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 19001))
        Dim senders As New List(Of String)
        Dim th As New Threading.Thread(Sub()
                                           Dim client As Net.IPEndPoint = Nothing
                                           Try
                                               Do
                                                   Dim from As New Net.IPEndPoint(Net.IPAddress.Any, 0)
                                                   Dim b() As Byte = relay.Receive(from)
                                                   If from.Port = 19002 Then
                                                       relay.Send(b, b.Length, client)
                                                   Else
                                                       client = from
                                                       SyncLock senders : senders.Add(from.Address.ToString()) : End SyncLock
                                                       relay.Send(b, b.Length, "127.0.0.1", 19002)
                                                   End If
                                               Loop
                                           Catch ex As Exception
                                           End Try
                                       End Sub) With {.IsBackground = True}
        th.Start()
        Try
            Assert.Equal("ready", sim.StandardOutput.ReadLine())
            Assert.True(CBool(LoadLg.GetMethod("LoadLanguage").Invoke(Nothing, New Object() {"UK"})))
            Dim f As New IPConfigF
            f.Show()
            ' This machine's name gives one address, so the second address (127.0.0.2) is set as
            ' cbLocalIP_SelectedIndexChanged sets the chosen one when there are several.
            CType(GetType(IPConfigF).Assembly.GetType("ZalriTia.DALBEVIO1").GetField("xSock1").GetValue(Nothing), skwsock4.xsock).LocalHostIP2 = "127.0.0.2"
            ' the program reply was taken: the login to the new address follows
            Dim log As String = String.Join(vbLf, GiveAddress(f, "127.0.0.4"))
            Assert.Contains("-> 127.0.0.4:19000 - (TCP: Login)", log)
            f.Close()
            SyncLock senders
                Assert.Equal(New String() {"127.0.0.2", "127.0.0.2"}, senders.ToArray())
            End SyncLock
        Finally
            relay.Close()
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
            SaveSetting(App, "Settings", "IPConfigLAN", oldLan)
        End Try
    End Sub

End Class
