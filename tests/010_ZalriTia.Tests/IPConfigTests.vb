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

    ''' <summary>
    ''' Logdatei öffnen offers the day's log in a file dialog (the folder SolnoRio-IPLogData beside the
    ''' program) and opens the log chosen there in the editor; an earlier day's log chosen opened the
    ''' day's file instead.
    ''' </summary>
    <Fact>
    Public Sub OpenLogFileOpensTheLogChosenInTheDialog()
        Dim dir As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(IPConfigF).Assembly.Location), "SolnoRio-IPLogData")
        Dim ds As String = DateString
        Dim today As String = IO.Path.Combine(dir, "SolnoRio-" & Mid(ds, 7, 4) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 4, 2) & ".txt")
        Dim hadToday As Boolean = IO.File.Exists(today)
        Dim chosen As String = IO.Path.Combine(dir, "SolnoRio-2000-01-01.txt")
        IO.Directory.CreateDirectory(dir)
        IO.File.WriteAllText(chosen, "[127.0.0.1] [255.255.255.0] [0.0.0.0]" & vbCrLf)
        Dim editor As Process = Nothing
        Try
            Assert.True(CBool(LoadLg.GetMethod("LoadLanguage").Invoke(Nothing, New Object() {"GR"})))
            Dim f As New IPConfigF
            f.Show()
            ' the file dialog answered as a user picks the earlier log: its name typed, Open clicked
            Dim t As New Timer With {.Interval = 500}
            AddHandler t.Tick, Sub()
                                   For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not w.Modal OrElse w.AcceptButton Is Nothing Then Continue For
                                       t.Stop()
                                       w.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = IO.Path.GetFileName(today)).Text = IO.Path.GetFileName(chosen)
                                       CType(w.AcceptButton, Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            CType(f.Controls.Find("cmdOpenLogFile", True)(0), Button).PerformClick()
            t.Stop()
            f.Close()
            ' the editor started (stubs/notepad as notepad.exe) with the file chosen
            For i As Integer = 1 To 40
                editor = Process.GetProcesses().FirstOrDefault(Function(p)
                                                                   Try
                                                                       Dim c As String = IO.File.ReadAllText("/proc/" & p.Id & "/cmdline")
                                                                       Return c.Contains("notepad.exe") AndAlso c.Contains(IO.Path.GetDirectoryName(dir))
                                                                   Catch ex As Exception
                                                                       Return False
                                                                   End Try
                                                               End Function)
                If editor IsNot Nothing Then Exit For
                Threading.Thread.Sleep(250)
            Next
            Assert.NotNull(editor)
            Dim cmd As String = IO.File.ReadAllText("/proc/" & editor.Id & "/cmdline").Replace(vbNullChar, " ")
            Assert.Contains("SolnoRio-2000-01-01.txt", cmd)
        Finally
            If editor IsNot Nothing AndAlso Not editor.HasExited Then editor.Kill()
            IO.File.Delete(chosen)
            If Not hadToday Then IO.File.Delete(today)
        End Try
    End Sub

End Class
