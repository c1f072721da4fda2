Imports els4

' Konfiguration > Feiertage, a calendar's school holidays (Ferien) as the walk of the time zones,
' areas and calendars found them wrong: the clash with a stored period was named in the raw
' timestamps of the table, and a period lying inside a stored one was stored beside it while
' one overlapping the stored one's start was refused as already there. Konfiguration > Bereiche:
' a door assigned on an area's Geräte tab was added to the list of the areas.
' Konfiguration > Zeitzonen: a zone still in use, which the database keeps, was said not to be found.
' Konfiguration > Linien: line 1, which is never deleted, was said to be still in use.
' Several doors of an area deleted at once stopped on a line numbered above the count of lines, and
' a line made in Konfiguration > Linien was left out of the program's lines until the next start.
' A line of ACM doors listed none of its readers to assign in the line dialog, whose tip promised a
' double-click.
Public Class ZoneAreaTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestKalenderNr As Integer = 95
    Private Const TestAreaNr As Integer = 19561
    Private Const TestDoorNr As Integer = 19562
    Private Const TestZoneNr As Integer = 46
    Private Const TestStammNr As Integer = 4862

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    <Fact>
    Public Sub SchoolHolidaysClashNamesTheStoredPeriodAsDates()
        LoginWithConfig(fx)
        Dim y As Integer = Today.Year + 1
        Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        Exec("insert into quadalin.FTagKalender values (?, 'Ferienprobe', '', '', '', '', '', '', '', '', now(), 'DBA', 0)", TestKalenderNr)
        Exec("insert into quadalin.Ferientage values (null, 'Ostern', ?, ?, ?, now(), 'DBA', 0)", DateSerial(y, 3, 22), DateSerial(y, 4, 2), TestKalenderNr)
        Dim ran As Boolean
        Try
            IO.File.Delete(ELS_4.AppDir & "els4.err")
            RunOnSta(Sub()
                         ' the calendar dialog's Ferien > Neu: ferienF with the calendar number in Tag
                         Dim f As ferienF = Global.els4.My.MyProject.Forms.ferienF
                         ELS_4.ferienF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    ' a period within the stored one
                                                                    f.txtEdit(1).Text = Format(DateSerial(y, 3, 25), "dd.MM.yyyy")
                                                                    f.txtEdit(2).Text = Format(DateSerial(y, 3, 30), "dd.MM.yyyy")
                                                                    f.txtEdit(3).Text = "Probe"
                                                                    f.cmdOk.PerformClick()
                                                                    f.cmdEsc.PerformClick()
                                                                    ran = True
                                                                End Sub)
                         f.Tag = CStr(TestKalenderNr)
                         f.ShowDialog()
                         f.Dispose()
                     End Sub)
            Assert.True(ran)
            Assert.Contains("22.03." & y & " - 02.04." & y, LastMessage())
            ' nothing stored beside it
            Dim DbError As Boolean
            Assert.Equal(1, ELS_4.Get_Count("quadalin.Ferientage", "where FTagKalenderNr=" & TestKalenderNr, 0, DbError))
        Finally
            Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        End Try
    End Sub

    ''' <summary>
    ''' Konfiguration > Bereiche, an area opened and a door assigned on its Geräte tab (Einfg in its
    ''' list, the door chosen in the selection, OK, the question answered Yes): the main list still
    ''' shows the areas only.
    ''' </summary>
    <Fact>
    Public Sub DoorAssignedToAnAreaStaysOutOfTheAreaList()
        LoginForJobs(fx)
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.Device_Zuordnung where HandheldNr=? or DeviceNr=?", TestAreaNr, TestDoorNr)
                                  Exec("delete from quadalin.Device_History where DeviceNr in (?, ?)", TestAreaNr, TestDoorNr)
                                  Exec("delete from quadalin.Devices where DeviceNr in (?, ?)", TestAreaNr, TestDoorNr)
                              End Sub
        clean()
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, 'FF', '00001956', '0', 'Listbereich', 0, 0, 1, 1, 0, 'DBA', 0)", TestAreaNr)
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, '32', '0000B956', '0', 'Listtür', 0, 1000, 1, 1, 0, 'DBA', 0)", TestDoorNr)
        Dim assigned As String = "", listed As New List(Of String)
        Try
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         m.Select_tv1("tvlv-area", False, False)
                         Dim s As selectF = ChooseInSelect("D-32-" & TestDoorNr)
                         Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                         ELS_4.deviceF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    ' Einfg in the list of the Geräte tab; its question is shown and answered Yes
                                                                    ELS_4.AUTO_DB_BACKUP = False
                                                                    Dim tm As System.Windows.Forms.Timer = AnswerMessageBoxes(Function(text) DialogResult.Yes)
                                                                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.lstDevice, {New KeyEventArgs(Keys.Insert)})
                                                                    tm.Stop()
                                                                    ELS_4.AUTO_DB_BACKUP = True
                                                                    If f.lstDevice.ListCount > 0 Then assigned = f.lstDevice.List(0)
                                                                    f.cmdEsc.PerformClick()
                                                                End Sub)
                         DEVICE1.Edit_Device(TestAreaNr)
                         For Each lv As skctrl4.ctrl_lv In {m.lv1, m.lv2}         ' the upper and the lower list
                             For Each it As ListViewItem In lv.ListItems
                                 listed.Add(lv.Name & " " & it.Text)
                             Next
                         Next
                         f.Dispose()
                         s.Dispose()
                     End Sub)
        Finally
            ELS_4.AUTO_DB_BACKUP = True
            clean()
        End Try
        Assert.True(assigned.StartsWith("Listtür"), "not assigned: " & assigned & vbLf & LastMessage())
        Assert.Equal(2, listed.Where(Function(t) t.EndsWith(" Listbereich")).Count())
        Assert.DoesNotContain(listed, Function(t) t.EndsWith(" Listtür"))
    End Sub

    ''' <summary>
    ''' Konfiguration > Zeitzonen, Bearbeiten > Löschen of a zone that a person's access right still
    ''' names (ZEITZONE1.Delete_Zeitzone, as the deletion of several zones runs it): the database
    ''' refuses the delete and the message says the zone is still in use.
    ''' </summary>
    <Fact>
    Public Sub TimeZoneStillInUseIsKeptAndSaysSo()
        LoginWithConfig(fx)
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.Device_Rechte where StammNr=? and DeviceNr=?", TestStammNr, TestDoorNr)
                                  Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=? and Beschreibung='Löschprobe'", TestZoneNr)
                              End Sub
        clean()
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Löschprobe', 'DBA', 0)", TestZoneNr)
        Exec("insert into quadalin.Device_Rechte (StammNr, DeviceNr, ZeitzonenNr, LetzteAenderung_von) values (?, ?, ?, 'DBA')", TestStammNr, TestDoorNr, TestZoneNr)
        Dim DbError As Boolean
        Try
            IO.File.Delete(ELS_4.AppDir & "els4.err")
            Assert.False(ZEITZONE1.Delete_Zeitzone("Z-" & TestZoneNr, False, True))
            Assert.Equal(1, ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=" & TestZoneNr, 0, DbError))
            Assert.Contains("Zeitzone " & TestZoneNr & " (Löschprobe) wird noch verwendet", LastMessage())
        Finally
            clean()
        End Try
    End Sub

    ''' <summary>
    ''' Konfiguration > Linien, Bearbeiten > Löschen of line 1 (LINE1.Delete_Line, as the deletion of
    ''' the chosen lines runs it): line 1 is kept, as it always is, and the message says it cannot be
    ''' deleted; it said the line was still in use, also of a line 1 without devices.
    ''' </summary>
    <Fact>
    Public Sub LineOneIsKeptAndSaysWhy()
        LoginWithConfig(fx)
        Dim DbError As Boolean
        IO.File.Delete(ELS_4.AppDir & "els4.err")
        Assert.False(LINE1.Delete_Line("LINE-001", True, True))
        Assert.Equal(1, ELS_4.Get_Count("quadalin.Lines", "where LineNr=1", 0, DbError))
        Assert.Contains("Linie 1 ist fest vorgegeben und kann nicht gelöscht werden.", LastMessage())
    End Sub

    ''' <summary>
    ''' Bearbeiten > Löschen of line 91 with a reader on it (LINE1.Delete_Line): the database refuses
    ''' the delete (-198), the line stays and the message says it is in use; empty, it is deleted.
    ''' </summary>
    <Fact>
    Public Sub LineWithDevicesIsKeptAndSaysSo()
        LoginWithConfig(fx)
        Dim DbError As Boolean
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.Devices where DeviceNr=19563")
                                  Exec("delete from quadalin.Lines where LineNr=91")
                              End Sub
        clean()
        Exec("insert into quadalin.Lines (LineNr, PC_Name, Beschreibung, LetzteAenderung_von, MandantNr) values (91, 'h66pc', 'Löschlinie', 'DBA', 0)")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (19563, '32', '00019563', '0', 'Linienleser', 91, 1000, 1, 1, 0, 'DBA', 0)")
        Try
            Assert.False(LINE1.Delete_Line("LINE-091", False, True))
            Assert.Equal(1, ELS_4.Get_Count("quadalin.Lines", "where LineNr=91", 0, DbError))
            Assert.Contains("Linie 91 (Löschlinie) wird noch verwendet", LastMessage())
            Exec("delete from quadalin.Devices where DeviceNr=19563")
            Assert.True(LINE1.Delete_Line("LINE-091", False, True))
            Assert.Equal(0, ELS_4.Get_Count("quadalin.Lines", "where LineNr=91", 0, DbError))
        Finally
            clean()
        End Try
    End Sub

    ''' <summary>
    ''' Konfiguration > Bereiche, an area's two doors on online line 92 (beside line 1) selected and
    ''' Bearbeiten > Löschen answered OK: both are deleted and line 92 is told (RD). The delete
    ''' flagged the lines by number in an array as long as the count of lines, so a line numbered
    ''' above that count stopped it with "Index was outside the bounds of the array".
    ''' </summary>
    <Fact>
    Public Sub AreaDoorsOfAHighLineAreDeletedTogether()
        Dim messages As New List(Of String)
        Assert.True(DeleteAreaDoorsOfLine92(messages, Sub()
                                                          Exec("insert into quadalin.Lines (LineNr, PC_Name, Beschreibung, LetzteAenderung_von, MandantNr) values (92, 'w1-test', 'Hochlinie', 'DBA', 0)")
                                                          LINE1.Read_Lines()      ' as the start reads the lines
                                                      End Sub), String.Join(vbLf, messages))
    End Sub

    ''' <summary>
    ''' Konfiguration > Linien, Neu: line 92 made in the line dialog (OK, the copy question answered
    ''' OK, not Yes); then its two doors deleted from their area (as above): line 92 is told (RD).
    ''' The program's lines stayed as read at the start, so Start, Stop and the commands to all lines
    ''' left out a line made since.
    ''' </summary>
    <Fact>
    Public Sub NewLineIsToldOfItsDeletedDoors()
        Dim messages As New List(Of String)
        Assert.True(DeleteAreaDoorsOfLine92(messages, Sub()
                                                          LINE1.Read_Lines()      ' as the start reads the lines
                                                          Dim l As lineF = Global.els4.My.MyProject.Forms.lineF
                                                          AddHandler l.Shown, Sub() l.BeginInvoke(Sub()
                                                                                                     l.txtDesc.Text = "Hochlinie"
                                                                                                     l.txtPC.Text = "w1-test"
                                                                                                     l.cmdOk.PerformClick()
                                                                                                 End Sub)
                                                          l.Tag = "insert"
                                                          l.UsedLineNr = 92
                                                          l.ShowDialog()
                                                          l.Unload()
                                                      End Sub), String.Join(vbLf, messages))
    End Sub

    ''' <summary>
    ''' The network module's port server for a device on no line (device dialog > IP > NetManager,
    ''' conf_ipF, with the line option as the licence sets it): the line whose port server is this
    ''' PC's chosen address gives it, also where the lines' numbers leave gaps; it took the lines'
    ''' places 1, 2 ... as their numbers, and so line 1's port.
    ''' </summary>
    <Fact>
    Public Sub DeviceOnNoLineGetsThePortServerOfItsAddress()
        LoginForJobs(fx)
        Exec("delete from quadalin.Lines where LineNr=96")
        Exec("insert into quadalin.Lines (LineNr, PC_Name, Beschreibung, LX_C2, LX_I2, LetzteAenderung_von, MandantNr) values (96, ?, 'Portlinie', '127.0.0.1', 4796, 'DBA', 0)", ELS_4.PC_NAME)
        Dim online As Boolean = ELS_4.ELSLINE_ONLINE2, ip As String = DC.xSock1.LocalHostIP2, PSrvIP As String = "", PSrvPort As Integer, DbError As Boolean
        Try
            ELS_4.ELSLINE_ONLINE2 = True
            DC.xSock1.LocalHostIP2 = "127.0.0.1"
            LINE1.Read_Lines()
            Assert.True(LINE1.Get_LineIPData(0, 0, PSrvIP, PSrvPort, DbError), LastMessage())
        Finally
            ELS_4.ELSLINE_ONLINE2 = online
            DC.xSock1.LocalHostIP2 = ip
            Exec("delete from quadalin.Lines where LineNr=96")
            LINE1.Read_Lines()
        End Try
        Assert.Equal(4796, PSrvPort)
    End Sub

    ''' <summary>
    ''' Area 10908 with doors 10906 and 10907 on line 92, the main window (online, as the licence
    ''' sets it) and addLine run in it; then the doors selected in the area's list and Bearbeiten >
    ''' Löschen, each question answered OK. True when both doors are gone and line 92 got its RD.
    ''' </summary>
    Private Function DeleteAreaDoorsOfLine92(ByVal messages As List(Of String), ByVal addLine As Action) As Boolean
        LoginForJobs(fx)
        Const area As Integer = 10908, line As Integer = 92
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.OnlineCmd where LineNr=?", line)
                                  Exec("delete from quadalin.Device_Zuordnung where HandheldNr=?", area)
                                  Exec("delete from quadalin.Device_History where DeviceNr between ? and ?", 10906, area)
                                  Exec("delete from quadalin.Devices where DeviceNr between ? and ?", 10906, area)
                                  Exec("delete from quadalin.Lines where LineNr=?", line)
                                  Exec("delete from quadalin.Journal where Vorgang like ? or Vorgang like ?", "%Hochtür%", "%Hochlinie%")
                              End Sub
        clean()
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, 'FF', '00010908', '0', 'Hochbereich', 0, 0, 1, 1, 0, 'DBA', 0)", area)
        For Each d As Integer In {10906, 10907}
            Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, '32', ?, '0', ?, ?, 1000, 1, 1, 0, 'DBA', 0)", d, "000" & d, "Hochtür " & d, line)
            Exec("insert into quadalin.Device_Zuordnung (HandheldNr, DeviceNr, LetzteAenderung_von) values (?, ?, 'DBA')", area, d)
        Next
        Dim online As Boolean = ELS_4.ELSLINE_ONLINE2, DbError, done As Boolean
        Try
            ELS_4.AUTO_DB_BACKUP = False                ' the questions are shown and answered OK
            RunOnSta(messages, DialogResult.OK, Sub()
                                                    Dim m As els4F = MainWindow()
                                                    ELS_4.ELSLINE_ONLINE2 = True        ' as Get_ELS_Config sets it from the licence
                                                    addLine()
                                                    m.Select_tv1("tvlv-area", False, True)
                                                    m.Select_tv1("tvlv-area_FF_" & area, False, False)
                                                    For Each it As ListViewItem In m.lv2.ListItems
                                                        it.Selected = True
                                                    Next
                                                    m.lv2.DoClick()
                                                    m.mEdit_EditMode_Delete.PerformClick()
                                                    PumpUntil(Function() messages.Any(Function(t) t.Contains("Geräte aus")), 20)
                                                End Sub)
            done = ELS_4.Get_Count("quadalin.Devices", "where DeviceNr in (10906, 10907)", 0, DbError) = 0 AndAlso
                   ELS_4.Get_Count("quadalin.OnlineCmd", "where Kommando='RD' and LineNr=" & line & " and DeviceNr=0", 0, DbError) = 1
        Finally
            ELS_4.AUTO_DB_BACKUP = True
            ELS_4.ELSLINE_ONLINE2 = online
            LINE1.Read_Lines()
            clean()
        End Try
        Return done
    End Function

    ''' <summary>
    ''' Konfiguration > Bereiche, an area clicked in the tree: the title over its doors is worded as
    ''' the note beside LG(1031) words it; it read "Alle Geräte im Bereich: Bereich: ...".
    ''' </summary>
    <Fact>
    Public Sub AreaDoorListIsTitledAsWorded()
        LoginForJobs(fx)
        Exec("delete from quadalin.Devices where DeviceNr=10903")
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (10903, 'FF', '00010903', '0', 'Titelbereich', 0, 0, 1, 1, 0, 'DBA', 0)")
        Dim title As String = Nothing
        Try
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         m.Select_tv1("tvlv-area", False, True)
                         m.Select_tv1("tvlv-area_FF_10903", False, False)
                         title = m.lblTitle.Text
                     End Sub)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=10903")
        End Try
        Assert.Equal("Alle Geräte, die für den Bereich 'Bereich: Titelbereich' freigegeben sind", title)
    End Sub

    ''' <summary>
    ''' Konfiguration > Linien, a line opened (Ändern) and "Leser der Linie zuordnen ...": a line of
    ''' ACM doors (32) lists them, as the line server (002) takes them for its pass control on a line
    ''' without a PTG reader (18), and a line of PTG readers lists those; the line dialog always asked
    ''' for PTG readers, so the ACM line's list stayed empty. The tip over the list of the assigned
    ''' readers names its right-click menu; it promised a double-click that opens nothing. The two
    ''' boxes name the bits of Lines.LX_I1 that 002's PTG_ACM_RDR reads: 1 pass control on/off, 2 a
    ''' refused card re-registered (they read "Rechte übernehmen" / "Leser ummelden").
    ''' </summary>
    <Fact>
    Public Sub LineReadersAreListedByTheKindOfTheLineAndTheirMenuNamed()
        LoginForJobs(fx)
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.Devices where DeviceNr between 11710 and 11712")
                                  Exec("delete from quadalin.Lines where LineNr in (15, 16)")
                              End Sub
        clean()
        For Each ln As Integer In {15, 16}
            Exec("insert into quadalin.Lines (LineNr, PC_Name, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'h7pc', 'Leserlinie', 'DBA', 0)", ln)
        Next
        For Each d As Object() In {New Object() {11710, "32", 15}, New Object() {11711, "32", 15}, New Object() {11712, "18", 16}}
            Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LeserNr, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, ?, ?, '0', 'Leserprobe', '1', ?, 1000, 1, 1, 0, 'DBA', 0)", d(0), d(1), "000" & CStr(d(0)), d(2))
        Next
        Dim listed As New List(Of String), tip As String = "", boxes As String = "", online As Boolean = ELS_4.ELSLINE_ONLINE2
        Try
            RunOnSta(Sub()
                         ELS_4.ELSLINE_ONLINE2 = True        ' as Get_ELS_Config sets it from the licence
                         For Each ln As Integer In {15, 16}
                             Dim l As lineF = Global.els4.My.MyProject.Forms.lineF
                             Dim u As ummeldF = Global.els4.My.MyProject.Forms.ummeldF
                             Dim onReaders As EventHandler = Sub() u.BeginInvoke(Sub()
                                                                                     listed.Add(String.Join(",", u.lvLeser.ListItems.Cast(Of ListViewItem).Select(Function(it) it.SubItems(1).Text)))
                                                                                     If ln = 15 Then tip = u.ToolTip1.GetToolTip(u.lvLeserZuo) : boxes = u.chkUM(0).Text & "|" & u.chkUM(1).Text
                                                                                     u.cmdEsc.PerformClick()
                                                                                 End Sub)
                             Dim onLineShown As EventHandler = Sub() l.BeginInvoke(Sub()
                                                                                  l.cmdReader.PerformClick()
                                                                                  l.cmdEsc.PerformClick()
                                                                              End Sub)
                             AddHandler u.Shown, onReaders
                             AddHandler l.Shown, onLineShown
                             l.Tag = "update"
                             l.UsedLineNr = ln
                             l.ShowDialog()
                             RemoveHandler u.Shown, onReaders
                             RemoveHandler l.Shown, onLineShown
                             l.Unload()
                         Next
                     End Sub)
        Finally
            ELS_4.ELSLINE_ONLINE2 = online
            clean()
        End Try
        Assert.Equal({"11710,11711", "11712"}, listed.ToArray())
        Assert.Equal("Rechte Maustaste: Geräte hinzufügen oder entfernen", tip)
        Assert.Equal("Bei Verweigerung ummelden|Passkontrolle", boxes)
    End Sub
End Class
