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

    <Fact>
    Public Sub SearchSetIPAndReadBack_OnAFreshModule()
        Dim oldLan As String = GetSetting(App, "Settings", "IPConfigLAN", "0")
        Dim oldLang As String = GetSetting(App, "Settings", "Language", "GR")
        SaveSetting(App, "Settings", "IPConfigLAN", "1")
        SaveSetting(App, "Settings", "Language", "UK")
        Environment.SetEnvironmentVariable("SKWSOCK4_BROADCAST", "127.0.0.1")
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(FreshModuleTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ /nm=C012AB34CD /tcp=0")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Try
            Assert.Equal("ready", sim.StandardOutput.ReadLine())
            Assert.True(CBool(LoadLg.GetMethod("LoadLanguage").Invoke(Nothing, New Object() {"UK"})))
            Dim f As New IPConfigF
            f.Show()
            f.txtIPAddr.Text = "127.0.0.1"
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

End Class
