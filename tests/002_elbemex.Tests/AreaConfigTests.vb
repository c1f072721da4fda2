Imports System.IO
Imports System.Threading
Imports elbemex

' The line server's area configuration (elbemex.exe /AREACONFIG /LINE:15) as a user works it:
' the login answered with the seeded operator; the line's two readers and area 1 (in 91501, out
' 91502, 01:00) are made when the login stands, before areaconfigF_Load reads them.
Public Class AreaConfigTests

    Private Const LineNr As Integer = 15
    Private Const Ini As String = "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=""Haus""" & vbCrLf &
        "[AREA_01]" & vbCrLf & "AreaDescription=""Lager""" & vbCrLf & "InDeviceID=91501" & vbCrLf & "OutDeviceID=91502" & vbCrLf &
        "AlarmDoubleAccess=0" & vbCrLf & "AlarmTimeOver=1" & vbCrLf & "AlarmIfTriggered=0" & vbCrLf & "AlarmDoubleAccessTZone=0" & vbCrLf &
        "AlarmTimeOverTZone=0" & vbCrLf & "AlarmIfTriggeredTZone=0" & vbCrLf & "TimeDuration=0100" & vbCrLf & "TriggerPersons=-1" & vbCrLf
    Private ReadOnly CleanUp() As String = {"delete from quadalin.Stamm_OtherData where StammNr=991501", "delete from quadalin.Devices where DeviceNr in (91501,91502)"}

    ''' <summary>
    ''' Opens areaconfigF on a thread of its own and calls work(f) on each tick of a timer once
    ''' the first area is shown; work returns True when it is done with the form.
    ''' </summary>
    Private Sub RunAreaConfig(ByVal work As Func(Of areaconfigF, Boolean))
        Dim dir As String = LineFolder(LineNr, Ini)
        ONLINE1.DoAreaConfig = True
        ' MainInit's caption for /AREACONFIG (the line window's would be "ELS4 LINE15")
        ONLINE1.AppTitle = FUNCTIONS.Format2(ONLINE1.lg(180), ONLINE1.lg(198)) & " - LINE" & LineNr
        ONLINE1.DB_SERV = "els4db"
        ONLINE1.DB_START = "els4db:els4"
        Dim d As String = "", r As Integer
        Assert.True(ONLINE1.InitOemAndAnsi(d, r), "ONLINE1.InitOemAndAnsi")
        Assert.True(ONLINE1.Start_els4db(), "ONLINE1.Start_els4db")
        Dim ex As Exception = Nothing
        Dim made As Boolean = True
        Dim t As New Thread(Sub()
                                Try
                                    Dim f As New areaconfigF
                                    Dim tm As New System.Windows.Forms.Timer With {.Interval = 200}
                                    AddHandler tm.Tick, Sub()
                                                            For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                                If w.GetType().Name <> "loginF" Then Continue For
                                                                w.Controls.OfType(Of TextBox)()(0).Text = "DBA"
                                                                w.Controls.OfType(Of TextBox)()(1).Text = "SQL"
                                                                w.Controls.OfType(Of Button)()(0).PerformClick()
                                                                ' the login stands: the line's readers and a person inside area 1 with
                                                                ' its limit of 60 minutes (01:00), as the line server keeps it
                                                                For Each c As String In CleanUp
                                                                    WSQLLINE.SQL_ExecSqlStatement(c, 100, False, True)
                                                                Next
                                                                For Each n As Integer In {91501, 91502}
                                                                    made = made And WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & n & ",'32','00" & n & "0',null,'127.0.0.1','1','Tuer " & n & "'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True)
                                                                Next
                                                                made = made And WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Stamm_OtherData values(991501,1,60,'91501',null,now(*),now(*),'DBA',0)", 0, False, True)
                                                            Next
                                                            If Not f.Visible OrElse f.cbArea.SelectedIndex <> 0 Then Exit Sub
                                                            If work(f) Then
                                                                tm.Stop()
                                                                For Each c As String In CleanUp
                                                                    WSQLLINE.SQL_ExecSqlStatement(c, 100, False, True)
                                                                Next
                                                                f.Close()
                                                            End If
                                                        End Sub
                                    tm.Start()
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
        Assert.True(made, "the line's readers and the person inside")
    End Sub

    ''' <summary>
    ''' Saving a new stay limit of 01:30 sets the limit of the persons inside the area to 90
    ''' minutes, the unit in which the line server keeps and compares it (DEVICE2). The save gave
    ''' them the hhmm digits, 130.
    ''' </summary>
    <Fact>
    Public Sub SavedStayLimitReachesPersonsInsideInMinutes()
        Dim limit As String = Nothing
        RunAreaConfig(Function(f)
                          f.txtTime.Text = "01:30"
                          f.cmdOk.PerformClick()
                          Dim err As Boolean
                          limit = ONLINE1.Get_Field("quadalin.Stamm_OtherData", "STOD_I2", "where StammNr=991501", err)
                          Return True
                      End Function)
        Assert.Equal("90", limit)
    End Sub

    ''' <summary>
    ''' The stay list (Aufenthalt ...) opens modally; its Datei > Schließen (and Esc) give the area
    ''' configuration back. It only hid itself, which ends a modal dialog under Windows but not
    ''' under Mono: cmdShow never returned and the configuration stayed disabled ("areaconfigF
    ''' hangs").
    ''' </summary>
    <Fact>
    Public Sub StayListClosesBackToTheAreaConfiguration()
        Dim stay As Form = Nothing, back As Boolean
        RunAreaConfig(Function(f)
                          ' a timer of its own works the stay list while cmdShow waits for it
                          Dim closer As New System.Windows.Forms.Timer With {.Interval = 200}
                          AddHandler closer.Tick, Sub()
                                                      If stay IsNot Nothing Then Exit Sub
                                                      stay = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(w) w.GetType().Name = "aufenthaltF" AndAlso w.Visible)
                                                      If stay IsNot Nothing Then CType(stay, aufenthaltF).mFile_Exit.PerformClick()
                                                  End Sub
                          closer.Start()
                          f.cmdShow.PerformClick()
                          closer.Stop()
                          back = stay IsNot Nothing
                          Return True
                      End Function)
        Assert.True(back)
    End Sub

End Class
