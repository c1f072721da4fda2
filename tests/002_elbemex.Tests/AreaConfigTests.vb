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
    ''' LineTest.RunAreaConfig for line 15: when the login stands, the line's readers and a person
    ''' inside area 1 with its limit of 60 minutes (01:00), as the line server keeps it; removed
    ''' again when work(f) is done with the form.
    ''' </summary>
    Private Sub RunAreaConfig(ByVal work As Func(Of areaconfigF, Boolean))
        Dim made As Boolean = True
        LineTest.RunAreaConfig(LineNr, Ini,
                               Sub()
                                   For Each c As String In CleanUp
                                       WSQLLINE.SQL_ExecSqlStatement(c, 100, False, True)
                                   Next
                                   For Each n As Integer In {91501, 91502}
                                       made = made And WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & n & ",'32','00" & n & "0',null,'127.0.0.1','1','Tuer " & n & "'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True)
                                   Next
                                   made = made And WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Stamm_OtherData values(991501,1,60,null,now(*),'91501',null,now(*),'DBA',0)", 0, False, True)
                               End Sub,
                               Function(f)
                                   If Not work(f) Then Return False
                                   For Each c As String In CleanUp
                                       WSQLLINE.SQL_ExecSqlStatement(c, 100, False, True)
                                   Next
                                   Return True
                               End Function)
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
    ''' The time frame's first option saves the area without a stay limit (TimeDuration -2, the
    ''' time field locked) and is captioned so; the second takes the limit as hh:mm, where 00:00
    ''' is refused. They read 'Stunden' / 'Minuten' and '(0 = keine Prüfung)'.
    ''' </summary>
    <Fact>
    Public Sub TimeOptionsSayWhatTheySave()
        Dim captions As String = Nothing, saved As String = Nothing
        RunAreaConfig(Function(f)
                          captions = f._optTime_0.Text & "|" & f._optTime_1.Text & "|" & f.lblTimeInfo.Text
                          f.frmTime.Controls.OfType(Of RadioButton)().First(Function(o) o.Text = "keine Prüfung").Checked = True
                          f.cmdOk.PerformClick()
                          saved = ONLINE1.SearchIniString(ONLINE1.LINE_Inifile, "AREA_01", "TimeDuration", "")
                          Return True
                      End Function)
        Assert.Equal("keine Prüfung|Aufenthaltsdauer prüfen|(hh:mm)", captions)
        Assert.Equal("-2", saved)
    End Sub

    ''' <summary>
    ''' The reader lists' second column holds each reader's device number (DeviceNr, what the ini's
    ''' InDeviceID/OutDeviceID keep) and is headed so (elbemex.lg 0091, also the line log's
    ''' '[Geräte-Nr.: n]' for a reader without reader number, as 001 words it); it read 'Leser-Nr.'.
    ''' </summary>
    <Fact>
    Public Sub ReaderListsHeadTheDeviceNumbers()
        Dim shown As String = Nothing
        RunAreaConfig(Function(f)
                          shown = f.lv1.ColumnHeaders(1).Text & "|" & f.lv1.ListItems(0).SubItems(1).Text
                          Return True
                      End Function)
        Assert.Equal("Geräte-Nr.|91501", shown)
    End Sub

    ''' <summary>
    ''' The stay list (Aufenthalt ...) opens modally; its Datei > Schließen (and Esc) give the area
    ''' configuration back. It only hid itself, which ends a modal dialog under Windows but not
    ''' under Mono: cmdShow never returned and the configuration stayed disabled ("areaconfigF
    ''' hangs"). Its headings name the card number, the time of the stay (elbemex.lg 0177, which
    ''' read 'Uhrzeit' over a duration) and the entry time that stand below them.
    ''' </summary>
    <Fact>
    Public Sub StayListClosesBackToTheAreaConfiguration()
        Dim stay As Form = Nothing, back As Boolean, headings As String = Nothing
        RunAreaConfig(Function(f)
                          ' a timer of its own works the stay list while cmdShow waits for it
                          Dim closer As New System.Windows.Forms.Timer With {.Interval = 200}
                          AddHandler closer.Tick, Sub()
                                                      If stay IsNot Nothing Then Exit Sub
                                                      stay = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(w) w.GetType().Name = "aufenthaltF" AndAlso w.Visible)
                                                      If stay Is Nothing Then Exit Sub
                                                      headings = String.Join("|", CType(stay, aufenthaltF).lvStamms.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text.Trim()))
                                                      CType(stay, aufenthaltF).mFile_Exit.PerformClick()
                                                  End Sub
                          closer.Start()
                          f.cmdShow.PerformClick()
                          closer.Stop()
                          back = stay IsNot Nothing
                          Return True
                      End Function)
        Assert.True(back)
        Assert.Equal({"Nummer", "Zeit (Aufenthalt)", "Eintritt"}, headings.Split("|"c).Skip(2).Take(3).ToArray())
    End Sub

    ''' <summary>
    ''' Area 1 deleted with Löschen (the question answered Yes) while area 2 stays: the line server
    ''' skips the deleted area ('+++') and has no trigger for it. It kept a trigger of 0 persons, so
    ''' its recount logged ' - Trigger(+): Personenanzahl' (and wrote event 230) for an area that
    ''' no longer exists.
    ''' </summary>
    <Fact>
    Public Sub DeletedAreaRaisesNoTriggerOnTheLine()
        Const Line As Integer = 17
        Dim areas As String = Nothing
        Dim clean() As String = {"delete from quadalin.OnlineStat where DeviceNr in (12101,12102,12103)", "delete from quadalin.Devices where DeviceNr in (12101,12102,12103)"}
        LineTest.RunAreaConfig(Line, "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=Haus" & vbCrLf & "[AREA_01]" & vbCrLf & "AreaDescription=Lager" & vbCrLf & "InDeviceID=12101" & vbCrLf & "OutDeviceID=12102" & vbCrLf & "TimeDuration=0100" & vbCrLf &
                               "[AREA_02]" & vbCrLf & "AreaDescription=Buero" & vbCrLf & "InDeviceID=12103" & vbCrLf & "OutDeviceID=12102" & vbCrLf & "TimeDuration=0100" & vbCrLf & "TriggerPersons=-1" & vbCrLf,
                               Sub()
                                   ExecAll(clean)
                                   For Each n As Integer In {12101, 12102, 12103}
                                       WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & n & ",'32','00" & n & "0',null,'127.0.0.1','1','Tuer " & n & "'," & Line & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,0,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True)
                                   Next
                               End Sub,
                               Function(f)
                                   ' the question "Bereich 1 (Lager) löschen?" answered Yes
                                   Dim yes As New System.Windows.Forms.Timer With {.Interval = 200}
                                   AddHandler yes.Tick, Sub()
                                                            For Each w As Form In Application.OpenForms.Cast(Of Form)().Where(Function(b) b.GetType().Name = "MessageBoxForm").ToList()
                                                                w.DialogResult = DialogResult.Yes
                                                            Next
                                                        End Sub
                                   yes.Start()
                                   f.cmdDel.PerformClick()
                                   yes.Stop()
                                   areas = "[AREA_XX]" & IO.File.ReadAllText(ONLINE1.LINE_Inifile).Split({"[AREA_XX]"}, StringSplitOptions.None).Last()
                                   Return True
                               End Function)
        Dim dir As String = SeedTests.StartLine(Line, areas)
        Dim log As String = Nothing
        Try
            ' the line's log from here on (another test's trigger may stand in it)
            elbemex.My.MyProject.Forms.onlineF.txt1.Clear()
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD")
            DEVICE2.Check_StammAreaDuration(False)
            log = elbemex.My.MyProject.Forms.onlineF.txt1.Text
        Finally
            ExecAll(clean)
            SeedTests.StopLine(Line, dir)
        End Try
        Assert.Contains("AreaDescription=""+++""", areas)
        Assert.Contains("Buero - ", log)
        Assert.DoesNotContain("Trigger(+)", log)
    End Sub

End Class
