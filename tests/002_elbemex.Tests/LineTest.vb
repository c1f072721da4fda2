Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports elbemex

' The line server's folder for the tests, as a line's start finds it.
Friend Module LineTest

    ''' <summary>
    ''' A folder of its own with the line server's files (elbemex.ini with the lines of ini after
    ''' it) and an els4.ini that reaches the database through ODBC as a client (nothing to start);
    ''' MainInit's names for line LineNr there, and the texts loaded (once a process: a second load
    ''' reports each one as doubled). Returns the folder.
    ''' </summary>
    Function LineFolder(ByVal LineNr As Integer, Optional ByVal ini As String = "") As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "elbemex-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each n As String In New String() {"elbemex.ini", "elbemex.lg", "OEMANSI.DAT"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, n), Path.Combine(dir, n))
        Next
        If ini <> "" Then File.AppendAllText(Path.Combine(dir, "elbemex.ini"), vbCrLf & ini)
        File.WriteAllText(Path.Combine(dir, "els4.ini"), "[Settings]" & vbCrLf & "SQLservername=els4db" & vbCrLf & "[els4db]" & vbCrLf & "SQLstart=$(ODBC) $(CLIENT)" & vbCrLf)
        ONLINE1.AppDir = dir & "\"
        ONLINE1.ELS4_Inifile = ONLINE1.AppDir & "els4.ini"
        ONLINE1.LINE_Inifile = ONLINE1.AppDir & "elbemex.ini"
        ONLINE1.xLineNr = LineNr
        ONLINE1.AppTitle = "ELS4 LINE" & LineNr
        ONLINE1.OnlineLogXFile = ""                  ' the line's log (Els-Line-Log-...) in this folder
        ' the time recording's record and files (zutritt.log, zutrittx.log)
        ONLINE1.komgehRec.Initialize()
        ONLINE1.komgehRec.tserv = "1"c
        ONLINE1.komgehRec.sep0 = "|"c : ONLINE1.komgehRec.sep1 = "|"c : ONLINE1.komgehRec.sep2 = "|"c
        ONLINE1.komgehRec.sep3 = "|"c : ONLINE1.komgehRec.sep4 = "|"c : ONLINE1.komgehRec.sep5 = "|"c
        ONLINE1.komgehRec.CrLf.Value = vbCrLf
        HISTORY.ZUTRITT_LOGFILE = ONLINE1.AppDir & "zutritt.log"
        HISTORY.ZUTRITT_X_LOGFILE = ONLINE1.AppDir & "zutrittx.log"
        If ONLINE1.lg(1) = "" Then Assert.True(LoadTextFile(ONLINE1.AppDir & "elbemex.lg", "GR", ONLINE1.MAX_SZ), "LoadTextFile")
        Return dir
    End Function

    ''' <summary>The device stand-in (devsim.exe beside the tests) with the devices of devs (/dev=...),
    ''' ready on TCP port port of 127.0.0.1, or when it is 0 on a free one, which it gives in port;
    ''' its NetManager on TCP port thk (0: none).</summary>
    Function StartSim(ByVal devs As String, ByRef port As Integer, Optional ByVal thk As Integer = 0) As Process
        If port = 0 Then
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            port = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
        End If
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devsim.exe") & """ " & devs & " /tcp=" & port & " /thk=" & thk & " /udp=0")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Assert.Equal("ready", sim.StandardOutput.ReadLine())
        Return sim
    End Function

    ''' <summary>Each statement of rows run on the line's connection, a failed one left as it is.</summary>
    Sub ExecAll(ByVal rows() As String)
        For Each q As String In rows
            WSQLLINE.SQL_ExecSqlStatement(q, 100, False, True)
        Next
    End Sub

    ''' <summary>devsim ended with its console's quit (killed after 5 s).</summary>
    Sub StopSim(ByVal sim As Process)
        sim.StandardInput.WriteLine("quit")
        If Not sim.WaitForExit(5000) Then sim.Kill()
    End Sub

    ''' <summary>The line's main loop, every 100 ms, while busy holds, for at most seconds.</summary>
    Sub RunLineWhile(ByVal seconds As Integer, ByVal busy As Func(Of Boolean))
        Dim t As Date = Now
        Do While (Now - t).TotalSeconds < seconds AndAlso busy()
            ONLINE1.DoMainLoop()
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' MainInit of line LineNr in a LineFolder(LineNr, ini), before the licence check: the line
    ''' log beside its AppDir, DebugOn (DoMainLoop hands errors to its caller instead of End), the
    ''' database and the command tables; then InitProgram's login as the line server's user on the
    ''' connection "LineCon" &amp; LineNr. Returns the folder for CloseLine.
    ''' </summary>
    Function OpenLine(ByVal LineNr As Integer, Optional ByVal ini As String = "") As String
        Dim dir As String = LineFolder(LineNr, ini)
        ONLINE1.DebugOn = True
        ONLINE1.DB_SERV = "els4db"
        ONLINE1.DB_START = "els4db:els4"
        ONLINE1.TBL_KOMMANDO = ONLINE1.lg(21)
        ONLINE1.TBL_ONLINE_CMD = ONLINE1.lg(21)
        Dim d As String = "", r As Integer
        Assert.True(ONLINE1.InitOemAndAnsi(d, r), "ONLINE1.InitOemAndAnsi")
        Assert.True(ONLINE1.Start_els4db(), "ONLINE1.Start_els4db")
        Assert.True(WSQLLINE.ConnectAsELSline("LineCon" & LineNr), "WSQLLINE.ConnectAsELSline")
        Return dir
    End Function

    ''' <summary>The line server's user logged out of OpenLine's connection and its folder dir removed.</summary>
    Sub CloseLine(ByVal LineNr As Integer, ByVal dir As String)
        WSQLLINE.DisconnectELSline("LineCon" & LineNr)
        Try
            Directory.Delete(dir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' The line server's area configuration, elbemex.exe /AREACONFIG /LINE:LineNr with the lines
    ''' of ini after elbemex.ini: MainInit, then areaconfigF on a thread of its own. A timer
    ''' answers the login with the seeded operator and calls loggedIn (if any) when it has; once
    ''' Load has selected the first area it calls work(f) on each tick. work returns True when it
    ''' is done with the form, which is closed then.
    ''' </summary>
    Sub RunAreaConfig(ByVal LineNr As Integer, ByVal ini As String, ByVal loggedIn As Action, ByVal work As Func(Of areaconfigF, Boolean))
        Dim dir As String = LineFolder(LineNr, ini)
        ONLINE1.DoAreaConfig = True
        ' MainInit's caption for /AREACONFIG (the line window's would be "ELS4 LINE" & LineNr)
        ONLINE1.AppTitle = FUNCTIONS.Format2(ONLINE1.lg(180), ONLINE1.lg(198)) & " - LINE" & LineNr
        ONLINE1.DB_SERV = "els4db"
        ONLINE1.DB_START = "els4db:els4"
        Dim d As String = "", r As Integer
        Assert.True(ONLINE1.InitOemAndAnsi(d, r), "ONLINE1.InitOemAndAnsi")
        Assert.True(ONLINE1.Start_els4db(), "ONLINE1.Start_els4db")
        Dim ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    Dim f As New areaconfigF
                                    Dim tm As New System.Windows.Forms.Timer With {.Interval = 200}
                                    AddHandler tm.Tick, Sub()
                                                            For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                                If w.GetType().Name <> "loginF" Then Continue For
                                                                ' user, password, Anmelden
                                                                w.Controls.OfType(Of TextBox)()(0).Text = "DBA"
                                                                w.Controls.OfType(Of TextBox)()(1).Text = "SQL"
                                                                w.Controls.OfType(Of Button)()(0).PerformClick()
                                                                If loggedIn IsNot Nothing Then loggedIn()
                                                            Next
                                                            If Not f.Visible OrElse f.cbArea.SelectedIndex <> 0 Then Exit Sub
                                                            If work(f) Then
                                                                tm.Stop()
                                                                f.Close()
                                                            End If
                                                        End Sub
                                    tm.Start()
                                    ' the program's main form under /AREACONFIG
                                    Application.Run(f)
                                    tm.Stop()
                                Catch e As Exception
                                    ex = e
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        Try
            t.Start()
            Assert.True(t.Join(120000), "areaconfigF hangs")
        Finally
            ONLINE1.DoAreaConfig = False
            Try
                Directory.Delete(dir, True)
            Catch e As IOException
            End Try
        End Try
        If ex IsNot Nothing Then Throw New Exception("areaconfigF failed", ex)
    End Sub
End Module
