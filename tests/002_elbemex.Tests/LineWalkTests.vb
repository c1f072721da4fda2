Imports System.Drawing
Imports elbemex

' The line server's area configuration (elbemex.exe /AREACONFIG) as a user opens it: the login
' answered with the seeded operator, areaconfigF loaded on the database of scripts/els-db.sh.
Public Class LineWalkTests

    ''' <summary>
    ''' The dialog's frames take the control colour. ColorTranslator.FromOle(&amp;H8000000F) gave
    ''' it under Windows only; Mono turns the system colour into near-black, so the frames
    ''' showed black with their texts unreadable.
    ''' </summary>
    <Fact>
    Public Sub AreaConfigurationFramesShowTheControlColour()
        Dim frames As New List(Of Color)
        ' elbemex.exe /AREACONFIG /LINE:12; the frames once Load has selected the first area
        RunAreaConfig(12, "", Nothing, Function(f)
                                           frames.AddRange({f.frmXX.BackColor, f.frmAlarm.BackColor, f.frmTime.BackColor, f.frmCount.BackColor, f.frmButtons.BackColor})
                                           Return True
                                       End Function)
        Assert.Equal({SystemColors.Control, SystemColors.Control, SystemColors.Control, SystemColors.Control, SystemColors.Control}, frames)
    End Sub

    ''' <summary>
    ''' A double-click on an area's count in the line window's status bar writes the list of the
    ''' persons inside (AUFENTHALT1.TXT), headed with the long date, and opens it in Notepad. The
    ''' Compatibility stand-in's Format read "Long Date" as a custom pattern ("Lo0A.D. 16aAe"); the
    ''' editor's stand-in (stubs/notepad) was not built beside the line server ("Fehler 53 beim
    ''' Starten von Notepad.exe").
    ''' </summary>
    <Fact>
    Public Sub AreaListIsHeadedWithTheLongDate()
        Const LineNr As Integer = 13, DevNr As Integer = 11510
        Dim dir As String = SeedTests.StartLine(LineNr, "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=Haus" & vbCrLf & "[AREA_01]" & vbCrLf & "AreaDescription=Labor13" & vbCrLf & "InDeviceID=" & DevNr & vbCrLf & "TimeDuration=0100" & vbCrLf)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.OnlineStat where DeviceNr=" & DevNr, "delete from quadalin.Devices where DeviceNr=" & DevNr}
        Dim editor As Process = Nothing
        Try
            ExecAll(clean)
            Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & DevNr & ",'32','0000B5BA',null,'127.0.0.1','1','h5 Labor'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            DEVICE2.Check_StammAreaDuration(False)
            ' the count of area 1 double-clicked; the main loop writes the list (a failure box is
            ' left out, as for a service)
            SERVICE1.RUN_SERVICE = True
            ONLINE1.DesktopOk = False
            GetType(onlineF).GetMethod("stb2_PanelDblClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.stb2.Items(3), EventArgs.Empty})
            ONLINE1.DoMainLoop()
            Assert.StartsWith("  " & Today.ToString("D") & " - ", IO.File.ReadAllLines(IO.Path.Combine(dir, "AUFENTHALT1.TXT"))(2))
            ' and opened in the editor (stubs/notepad, Notepad.exe beside the line server)
            editor = Process.GetProcesses().FirstOrDefault(Function(p)
                                                               Try
                                                                   Dim c As String = IO.File.ReadAllText("/proc/" & p.Id & "/cmdline")
                                                                   Return c.Contains("Notepad.exe") AndAlso c.Contains(dir) AndAlso c.Contains("AUFENTHALT1.TXT")
                                                               Catch ex As Exception
                                                                   Return False
                                                               End Try
                                                           End Function)
            Assert.NotNull(editor)
        Finally
            If editor IsNot Nothing Then editor.Kill()
            SERVICE1.RUN_SERVICE = False
            ExecAll(clean)
            SeedTests.StopLine(LineNr, dir)
        End Try
    End Sub

    ''' <summary>
    ''' At midnight the line window's one-second timer marks the day change in the log with the
    ''' date and lg(10) (the line keeps running: the day's flags are reset). lg(10) read
    ''' "Lineserver wird wegen Dienststatus beendet". The test's local time is set to 00:00 by a
    ''' time zone of its own (a TZif file with the offset that makes it midnight now).
    ''' </summary>
    <Fact>
    Public Sub MidnightIsLoggedAsTheDayChange()
        Dim dir As String = OpenLine(13)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim tz As String = IO.Path.Combine(dir, "midnight.tz")
        Try
            Do While Date.UtcNow.Second > 45
                Threading.Thread.Sleep(1000)
            Loop
            Dim m As Integer = -(Date.UtcNow.Hour * 60 + Date.UtcNow.Minute)
            If m < -720 Then m += 1440
            ' TZif version 1: no transitions, one local time type (offset in seconds), "XXX"
            Dim b As New List(Of Byte)(Global.System.Text.Encoding.ASCII.GetBytes("TZif"))
            b.AddRange(New Byte(15) {})
            For Each n As Integer In {0, 0, 0, 0, 1, 4, m * 60}
                b.AddRange(BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(n)))
            Next
            b.AddRange({0, 0, 88, 88, 88, 0})
            IO.File.WriteAllBytes(tz, b.ToArray())
            Environment.SetEnvironmentVariable("TZ", tz)
            TimeZoneInfo.ClearCachedData()
            Assert.Equal("00:00", Format(Now, "HH:mm"))
            ' InitProgram's minute count for the timer; two ticks 5 s apart (one in a new 5-second slot)
            GetType(onlineF).GetField("x60DeviceCount", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, 20)
            f.txt1.Clear()
            For i As Integer = 1 To 2
                GetType(onlineF).GetMethod("Timer2_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.Timer2, EventArgs.Empty})
                If i = 1 Then Threading.Thread.Sleep(5000)
            Next
            Assert.Contains(ONLINE1.DateGR() & " - Tageswechsel", f.txt1.Text)
        Finally
            Environment.SetEnvironmentVariable("TZ", Nothing)
            TimeZoneInfo.ClearCachedData()
            CloseLine(13, dir)
        End Try
    End Sub

End Class
