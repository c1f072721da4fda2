Imports System.IO
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The port server's window (pservtcpF) as its start loads it: what MainInit sets (the texts of
''' ralvavel.lg, the title, the folder, no log file as the shipped elbemex.ini has it), then the form
''' run on a desktop.
''' </summary>
Public Class PortServerWindowTests

    ''' <summary>
    ''' Runs the window as the program starts it (the texts loaded, the title of line 99, a folder, no log
    ''' file) and hands the loaded form to look on its own thread.
    ''' </summary>
    Private Shared Sub RunWindow(ByVal look As Action(Of Form))
        Dim asm As Assembly = Assembly.Load("ralvavel")
        Dim m As Type = asm.GetType("ralvavel.PSRVTCP1")
        ' once a process: a second load reports each text as doubled
        If CStr(CType(m.GetField("lg").GetValue(Nothing), Array).GetValue(1)) = "" Then
            Assert.True(CBool(asm.GetType("ralvavel.LOAD_LG").GetMethod("LoadTextFile").Invoke(Nothing, New Object() {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ralvavel.lg"), "GR", 45})))
        End If
        m.GetField("AppTitle").SetValue(Nothing, "ELS4 PSRV99")     ' the title of line 99, whose settings go afterwards
        m.GetField("AppDir").SetValue(Nothing, Path.GetTempPath())
        m.GetField("DisableLogFile").SetValue(Nothing, True)
        Dim ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    Dim f As Form = CType(Activator.CreateInstance(asm.GetType("ralvavel.pservtcpF"), True), Form)
                                    Dim tm As New System.Windows.Forms.Timer With {.Interval = 200}
                                    AddHandler tm.Tick, Sub()
                                                            tm.Stop()
                                                            Try
                                                                look(f)
                                                            Catch e As Exception
                                                                ex = e
                                                            End Try
                                                            Application.ExitThread()
                                                        End Sub
                                    tm.Start()
                                    Application.Run(f)
                                Catch e As Exception
                                    ex = e
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Dim ended As Boolean = t.Join(60000)
        Try
            DeleteSetting("ELS4 PSRV99")
        Catch e As ArgumentException
        End Try
        Assert.True(ended, "pservtcpF hangs")
        If ex IsNot Nothing Then Throw New Exception("pservtcpF failed", ex)
    End Sub

    Private Shared Function StatusPanel(ByVal f As Form, ByVal i As Integer) As ToolStripItem
        Return CType(f.Controls.Find("stb1", True)(0), StatusStrip).Items(i)
    End Function

    ''' <summary>
    ''' The status panel that shows the program's version ("V n.n") names it as the version of
    ''' the port server (lg 6); it read "Status von". The tooltip of the total of stored events (lg 10)
    ''' names that total.
    ''' </summary>
    <Fact>
    Public Sub VersionPanelIsNamedAsTheVersion()
        Dim txt As String = Nothing, tip As String = Nothing, stored As String = Nothing
        RunWindow(Sub(f)
                      txt = StatusPanel(f, 3).Text
                      tip = StatusPanel(f, 3).ToolTipText
                      stored = CType(f.Controls.Find("stb2", True)(0), StatusStrip).Items(3).ToolTipText
                  End Sub)
        Assert.StartsWith("V ", txt)
        Assert.Equal("Version von ELS4 PSRV99", tip)
        ' the lower strip's fourth panel counts every event stored (TcpEvent1Ptr.count), not those
        ' waiting in the buffer (the sixth panel's); its tooltip read "Events im Puffer"
        Assert.Equal("Gespeicherte Events seit Anlage des Eventpuffers", stored)
    End Sub

    ''' <summary>
    ''' The listener's start shows this computer's name in the first status panel. Mono's
    ''' Dns.GetHostEntry("") gives no host name, so the panel read "PC: " alone. The three panels beside
    ''' it (IP, port, version) show too; Mono's layout of the strip docked at the top put them into the
    ''' overflow, out of sight.
    ''' </summary>
    <Fact>
    Public Sub ListenerStartShowsTheComputersName()
        Dim txt As String = Nothing
        Dim placed As New List(Of String)
        RunWindow(Sub(f)
                      ' InitProgram's listener on a free port of the machine's first address, then
                      ' stopped as Timer1 stops it
                      Assembly.Load("ralvavel").GetType("ralvavel.PSRVTCP1").GetField("xPortNr").SetValue(Nothing, 0)
                      Dim running As FieldInfo = f.GetType().GetField("ListenerRunning", BindingFlags.NonPublic Or BindingFlags.Instance)
                      Dim started As Object = f.GetType().GetMethod("StartListener", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                      Assert.True(CBool(started), "StartListener")
                      Do
                          Thread.Sleep(50)
                      Loop Until CBool(running.GetValue(f))
                      f.GetType().GetField("StopListenerRequest", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, True)
                      Do While CBool(running.GetValue(f))
                          Thread.Sleep(50)
                      Loop
                      txt = StatusPanel(f, 0).Text
                      ' the IP, port and version panels beside it in the window of its default width
                      For i As Integer = 1 To 3
                          placed.Add(StatusPanel(f, i).Text & " " & StatusPanel(f, i).Placement.ToString())
                      Next
                  End Sub)
        Assert.Equal("PC: " & Net.Dns.GetHostName(), txt)
        Assert.All(placed, Sub(p) Assert.EndsWith(" Main", p))
        Assert.StartsWith("IP: ", placed(0))
    End Sub

    ''' <summary>
    ''' The device list read at the start (CheckPSrvFileDat) names its counts in the lower status
    ''' strip as it counts them: the devices that send to the port server and, of those, the active
    ''' ones (lg 18); it read "Geräte: 2 - davon mit Portserver: 1" for a line of three devices, two
    ''' of them with the port server.
    ''' </summary>
    <Fact>
    Public Sub DeviceListNamesThePortServerDevicesAndTheActiveOnes()
        Dim dir As String = IO.Path.Combine(Path.GetTempPath(), "ralvavel-dx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim dx As New List(Of Byte)
        dx.AddRange(PortServerTests.DxRecord(&H32, &H1234, "127.0.0.5"))
        dx.AddRange(PortServerTests.DxRecord(&H34, &H1235, "127.0.0.6", active:=0))
        dx.AddRange(PortServerTests.DxRecord(&H32, &H1236, "127.0.0.7", portServer:=0))
        dx.AddRange(PortServerTests.DxRecord(0, 0, ""))
        File.WriteAllBytes(Path.Combine(dir, "psrv-dx99.dat"), dx.ToArray())
        Dim txt As String = Nothing
        Try
            RunWindow(Sub(f)
                          Dim asm As Assembly = f.GetType().Assembly
                          Dim m As Type = asm.GetType("ralvavel.PSRVTCP1")
                          m.GetField("AppDir").SetValue(Nothing, dir & Path.DirectorySeparatorChar)
                          m.GetField("xLineNr").SetValue(Nothing, 99)
                          Assert.True(CBool(m.GetMethod("CheckPSrvFileDat").Invoke(Nothing, Nothing)))
                          ' the module writes into the program's form, My.Forms' pservtcpF of this thread
                          Dim forms As Object = asm.GetType("ralvavel.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                          Dim main As Form = CType(forms.GetType().GetProperty("pservtcpF").GetValue(forms), Form)
                          txt = CType(main.Controls.Find("stb2", True)(0), StatusStrip).Items(4).Text
                          main.Dispose()
                      End Sub)
        Finally
            Directory.Delete(dir, True)
        End Try
        Assert.Equal("Geräte mit Portserver: 2 - davon aktiv: 1", txt)
    End Sub

    ''' <summary>
    ''' A log line whose wrapped last row is shorter than its coloured time (here an accept error of the
    ''' listener and the English note of a new event buffer, at the window's default size) is written in
    ''' full; Mono's RichTextBox threw IndexOutOfRangeException from its caret update out of AddToText
    ''' with the box focused (the window's main control, as it starts), and the wrapped tail was not drawn.
    ''' </summary>
    <Fact>
    Public Sub WrappedLogLineIsWritten()
        Dim lines() As String = {"Fehler beim Datenempfang (0x2728 (10024)) - Too many open files",
                                 "Event buffer ""/opt/els4/ELS4/psrv-ev99.dat"" was created anew."}
        Dim txt As String = Nothing
        RunWindow(Sub(f)
                      Dim box As RichTextBox = CType(f.Controls.Find("txt1", True)(0), RichTextBox)
                      For Each l As String In lines
                          f.GetType().GetMethod("AddToText").Invoke(f, New Object() {l, 12})
                      Next
                      txt = box.Text
                  End Sub)
        Assert.All(lines, Sub(l) Assert.Contains(" - " & l & vbCrLf, txt))
    End Sub

End Class
