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
    ''' The status panel that shows the program's version ("V n.n") names it as the version of
    ''' the port server (lg 6); it read "Status von".
    ''' </summary>
    <Fact>
    Public Sub VersionPanelIsNamedAsTheVersion()
        Dim asm As Assembly = Assembly.Load("ralvavel")
        Assert.True(CBool(asm.GetType("ralvavel.LOAD_LG").GetMethod("LoadTextFile").Invoke(Nothing, New Object() {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ralvavel.lg"), "GR", 45})))
        Dim m As Type = asm.GetType("ralvavel.PSRVTCP1")
        m.GetField("AppTitle").SetValue(Nothing, "ELS4 PSRV99")     ' the title of line 99, whose settings go afterwards
        m.GetField("AppDir").SetValue(Nothing, Path.GetTempPath())
        m.GetField("DisableLogFile").SetValue(Nothing, True)
        Dim txt As String = Nothing, tip As String = Nothing
        Dim ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    Dim f As Form = CType(Activator.CreateInstance(asm.GetType("ralvavel.pservtcpF"), True), Form)
                                    Dim tm As New System.Windows.Forms.Timer With {.Interval = 200}
                                    AddHandler tm.Tick, Sub()
                                                            tm.Stop()
                                                            Dim stb1 As StatusStrip = CType(f.Controls.Find("stb1", True)(0), StatusStrip)
                                                            txt = stb1.Items(3).Text
                                                            tip = stb1.Items(3).ToolTipText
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
        Assert.StartsWith("V ", txt)
        Assert.Equal("Version von ELS4 PSRV99", tip)
    End Sub

End Class
