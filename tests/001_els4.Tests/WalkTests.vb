Imports System.Threading
Imports els4

' Jobs walked through as a user does them that gave a wrong result: an area assigned to a group in
' Konfiguration > Gruppen gives the group's members their rights on the area's devices; the
' journal (Journal > Anzeigen) filtered by the operator chosen in its search dialog; the companion
' programs' menu items set apart by their separators.
Public Class WalkTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestGruppenNr As Integer = 96
    Private Const TestAreaNr As Integer = 19546
    Private Const TestDeviceNr As Integer = 19547
    Private Const TestStammNr As Integer = 4146
    Private Const TestZoneNr As Integer = 31

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    Private Shared Sub CleanGroup()
        DeleteTestGroup(TestGruppenNr, TestStammNr, TestZoneNr, "Walkzone", {TestAreaNr}, TestDeviceNr)
    End Sub

    <Fact>
    Public Sub AreaAssignedToAGroupGivesItsMembersRightsOnTheAreasDevices()
        LoginWithConfig(fx)
        CleanGroup()
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Walkzone', 'DBA', 0) on conflict do nothing", TestZoneNr)
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, 'FF', '00004146', '0', 'Walkbereich', 0, 0, 1, 1, 0, 'DBA', 0)", TestAreaNr)
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, '32', '0000B946', '0', 'Walktür', 0, 1000, 1, 1, 0, 'DBA', 0)", TestDeviceNr)
        Exec("insert into quadalin.Device_Zuordnung (HandheldNr, DeviceNr, LetzteAenderung_von) values (?, ?, 'DBA')", TestAreaNr, TestDeviceNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, Gueltig_von, Gueltig_bis, MandantNr, LetzteAenderung_von) values (?, '01', '01', '7E994146', '4146', 'Walker', 'Wilma', ?, ?, 0, 'DBA')",
             TestStammNr, Now.AddDays(-1), Now.AddYears(1))
        Exec("insert into quadalin.Gruppen (GruppenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Walkgruppe', 'DBA', 1)", TestGruppenNr)
        Exec("insert into quadalin.Gruppen_Zuordnung (StammNr, GruppenNr, LetzteAenderung_von, MandantNr) values (?, ?, 'DBA', 1)", TestStammNr, TestGruppenNr)
        Dim DbError As Boolean, zone As String, moved As Boolean, shown As String = ""
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Gruppen, the group clicked in the list, Bearbeiten > Ändern;
                         ' the area and a time zone chosen, Zuordnen, OK
                         EditGroupFromMainList("Walkgruppe", Sub(f)
                                                                 For Each it As ListViewItem In f.lvGpDevices(0).Items
                                                                     If it.Text = "Walkbereich" Then it.Selected = True : moved = True
                                                                 Next
                                                                 For Each it As ListViewItem In f.lvZeitzonen.Items
                                                                     If it.SubItems(1).Text = CStr(TestZoneNr) Then it.Selected = True
                                                                 Next
                                                                 f.cmdDevZuo(0).PerformClick()
                                                                 shown = f.lvZeitzonen.Items.Count & " time zones, " & f.lvGpDevices(1).Items.Count & " assigned"
                                                                 f.cmdOk.PerformClick()
                                                             End Sub)
                     End Sub)
            zone = ELS_4.Get_Field("quadalin.Device_Rechte", "ZeitzonenNr", "where StammNr=" & TestStammNr & " and DeviceNr=" & TestDeviceNr, DbError)
        Finally
            CleanGroup()
        End Try
        Assert.True(moved, "no area in the group dialog: " & LastMessage())
        ' the member may pass the area's door in the group's time zone
        Assert.True(CStr(TestZoneNr) = zone, "zone '" & zone & "', the dialog showed " & shown & vbLf & LastMessage())
    End Sub

    <Fact>
    Public Sub JournalListsTheEntriesOfTheOperatorChosen()
        LoginWithConfig(fx)
        ' an entry of DBA and one of another operator (other tests may have emptied the journal)
        For Each op As String In {"DBA", "WALKTEST"}
            Exec("insert into quadalin.Journal (Datum, SQL_Aktion, Vorgang, Bediener, MandantNr) values (?, 'U', 'Walktest', ?, 0)", Now, op)
        Next
        Dim title As String = "", others As Integer = -1
        Try
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         Dim s As search1F = Global.els4.My.MyProject.Forms.search1F
                         Dim j As journalF = Global.els4.My.MyProject.Forms.journalF
                         ELS_4.search1F_loaded = False              ' this thread's dialogs are new ones
                         ELS_4.journalF_loaded = False
                         ' Journal > Anzeigen: in its search dialog the operator DBA chosen, OK
                         Dim cancel As Boolean
                         AddHandler s.Shown, Sub() s.BeginInvoke(Sub()
                                                                    For i As Integer = 0 To s.cbBediener.ListCount - 1
                                                                        If s.cbBediener.List(i) = "DBA" Then s.cbBediener.ListIndex = i
                                                                    Next
                                                                    If cancel Then s.cbAktion.SelectedIndex = 4 : s.cmdEsc.PerformClick() Else s.cmdOk.PerformClick()
                                                                End Sub)
                         m.mJournal_Anzeigen.PerformClick()
                         PumpUntil(Function() j.lvJournal.ListItems.Count > 0, 20)
                         ' Suchen > Erweiterte Suche, the action Bemerkung chosen, Abbrechen, then Ansicht >
                         ' Aktualisieren: the list keeps operator and action (it showed all operators)
                         cancel = True
                         j.mSearch_Search_Click(j.mSearch_Search, EventArgs.Empty)
                         j.mView_Refresh_Click(j.mView_Refresh, EventArgs.Empty)
                         title = j.lblTitle.Text
                         others = 0
                         For Each it As ListViewItem In j.lvJournal.ListItems
                             If it.SubItems(2).Text <> "DBA" Then others += 1
                         Next
                         j.Unload()
                         s.Unload()
                     End Sub)
        Finally
            Exec("delete from quadalin.Journal where Vorgang='Walktest'")
        End Try
        Assert.EndsWith(":DBA ...", title)
        Assert.Equal(0, others)
    End Sub

    ' With the licence's line option, the companion programs found beside els4 (Kommen/Gehen and
    ' Alarm) appear in the Personen and Geräte-Kommunikation menus, each set apart by its separator
    ' (Display_LineAndAufenthalt, as els4F_Shown runs it).
    <Fact>
    Public Sub CompanionProgramsAreSetApartInTheirMenus()
        LoginForJobs(fx)
        Dim files() As String = {ELS_4.AppDir & "els4-komgeh.exe", ELS_4.AppDir & "els4-alarm.exe"}
        Dim x2, x6 As Boolean
        Try
            For Each f As String In files
                IO.File.WriteAllText(f, "")
            Next
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         ELS_4.ELSLINE_ONLINE2 = True            ' after Get_ELS_Config, as the option sets it
                         GetType(els4F).GetMethod("Display_LineAndAufenthalt", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m, Nothing)
                         Assert.True(m.mStamm_KomGeh.Available And m.mDalbeVio_Alarm.Available)
                         x2 = m.mStamm_x2.Available
                         x6 = m.mDalbeVio_x6.Available
                     End Sub)
        Finally
            ELS_4.ELSLINE_ONLINE2 = False
            For Each f As String In files
                IO.File.Delete(f)
            Next
        End Try
        Assert.True(x2, "Personen: no separator before Kommen/Gehen")
        Assert.True(x6, "Geräte-Kommunikation: no separator before Alarm")
    End Sub
End Class
