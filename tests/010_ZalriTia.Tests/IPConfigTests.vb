''' <summary>
''' ZalriTia's IP configuration window over LAN, started as the program starts it: the language
''' file loaded first (LOAD_LG, as My.Application's Startup does), then IPConfigF.
''' </summary>
<Collection("devsim UDP 19001")>
Public Class IPConfigTests

    Private Const App As String = "SolnoRio-IPConfig"
    Private Shared ReadOnly LoadLg As Type = GetType(IPConfigF).Assembly.GetType("ZalriTia.LOAD_LG")

    Private Shared Function LG(ByVal n As Integer) As String
        Return CStr(CType(LoadLg.GetField("LG").GetValue(Nothing), Array).GetValue(n))
    End Function

    <Fact>
    Public Sub BroadcastSearchWithNoModuleEndsWithNothingFound()
        Dim oldLan As String = GetSetting(App, "Settings", "IPConfigLAN", "0")
        Dim oldLang As String = GetSetting(App, "Settings", "Language", "GR")
        SaveSetting(App, "Settings", "IPConfigLAN", "1")
        ' the broadcast goes to this machine (setting of the skwsock4 stand-in), not onto the LAN
        Environment.SetEnvironmentVariable("SKWSOCK4_BROADCAST", "127.0.0.1")
        SaveSetting(App, "Settings", "Language", "UK")
        Try
            Assert.True(CBool(LoadLg.GetMethod("LoadLanguage").Invoke(Nothing, New Object() {"UK"})))
            Dim f As New IPConfigF
            f.Show()
            Assert.Equal("OK", f.cmdOk.Text)
            Assert.Equal("IP address :", f.lblIPAddr.Text)
            f.txtIPAddr.Text = "127.0.0.1"
            ' A module that answers (a device stand-in of another test on this machine) would open
            ' the selection; it is cancelled so that the test fails instead of waiting.
            Dim t As New Timer With {.Interval = 500}
            AddHandler t.Tick, Sub()
                                   For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If w.Modal Then w.Close()
                                   Next
                               End Sub
            t.Start()
            f.cmdOk.PerformClick()
            t.Stop()
            Dim lines As New List(Of String)
            For i As Integer = 0 To f.lstInfo.ListCount - 1
                lines.Add(f.lstInfo.List(i))
            Next
            Assert.Contains("Broadcast: Virgin ?", lines(0))
            Assert.Contains(LG(10), lines)
            f.Close()
        Finally
            SaveSetting(App, "Settings", "IPConfigLAN", oldLan)
            SaveSetting(App, "Settings", "Language", oldLang)
        End Try
    End Sub

End Class
