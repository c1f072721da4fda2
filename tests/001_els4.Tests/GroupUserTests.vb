Imports System.Threading
Imports els4

' Konfiguration > Gruppen and Konfiguration > Bediener as a user reads them: the group dialog's
' heading over the areas not in the group and what its buttons ask for when nothing is chosen, the
' question before a group is deleted, the operator dialog's right of the access events and the
' label of its client list, and an operator's own new password left the main window disabled.
Public Class GroupUserTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestGruppenNr As Integer = 9715
    Private Const TestZoneNr As Integer = 45
    Private Const AreaA As Integer = 19855, AreaB As Integer = 19856, DoorA As Integer = 19857, DoorB As Integer = 19858
    Private Const TestStammNr As Integer = 4857

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    Private Shared Sub Clean()
        DeleteTestGroup(TestGruppenNr, TestStammNr, TestZoneNr, "Gruppentestzone", {AreaA, AreaB}, DoorA, DoorB)
    End Sub

    ''' <summary>
    ''' The group Gruppentest holding area A (with doors A and B in it) in the test zone, area B
    ''' beside it, and the person Gruppentest, Gina as the group's member.
    ''' </summary>
    Private Shared Sub MakeGroup()
        Clean()
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Gruppentestzone', 'DBA', 0) on conflict do nothing", TestZoneNr)
        For Each d In {New Object() {AreaA, "FF", "00004855", "Gruppentest A"}, New Object() {AreaB, "FF", "00004856", "Gruppentest B"},
                       New Object() {DoorA, "32", "0000B857", "Gruppentür A"}, New Object() {DoorB, "32", "0000B858", "Gruppentür B"}}
            Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, ?, ?, '0', '0', ?, 0, 1000, 1, 1, 0, 'DBA', 0)", d(0), d(1), d(2), d(3))
        Next
        Exec("insert into quadalin.Device_Zuordnung (HandheldNr, DeviceNr, LetzteAenderung_von) values (?, ?, 'DBA'), (?, ?, 'DBA')", AreaA, DoorA, AreaA, DoorB)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, Gueltig_von, Gueltig_bis, MandantNr, LetzteAenderung_von) values (?, '01', '01', '7E994857', '4857', 'Gruppentest', 'Gina', ?, ?, 0, 'DBA')",
             TestStammNr, Now.AddDays(-1), Now.AddYears(1))
        Exec("insert into quadalin.Gruppen (GruppenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Gruppentest', 'DBA', 1)", TestGruppenNr)
        Exec("insert into quadalin.Device_GpZuordnung values (?, ?, ?, now(), 'DBA', 1)", TestGruppenNr, AreaA, TestZoneNr)
        Exec("insert into quadalin.Gruppen_Zuordnung (StammNr, GruppenNr, LetzteAenderung_von, MandantNr) values (?, ?, 'DBA', 1)", TestStammNr, TestGruppenNr)
    End Sub

    ''' <summary>What the program wrote to els4.err (its messages in the unattended mode) since the length given.</summary>
    Private Shared Function MessageSince(ByRef before As Integer) As String
        Dim all As String = LastMessage()
        MessageSince = Mid(all, before + 1)
        before = all.Length
    End Function

    <Fact>
    Public Sub GroupDialogNamesTheAreasOfferedAndWhatItsButtonsNeedChosen()
        LoginWithConfig(fx)
        MakeGroup()
        Dim heading As String = Nothing, asked As New List(Of String)
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Gruppen, the group clicked in the list, Bearbeiten > Ändern
                         EditGroupFromMainList("Gruppentest", Sub(f)
                                                                  Dim before As Integer = LastMessage().Length
                                                                  heading = f.lblEdit(3).Text
                                                                  For Each lv As ListView In {f.lvGpDevices(0), f.lvGpDevices(1), f.lvZeitzonen}
                                                                      For Each it As ListViewItem In lv.Items
                                                                          it.Selected = False
                                                                      Next
                                                                  Next
                                                                  ' Zuordnen with no area chosen, then with area B but no time zone
                                                                  f.cmdDevZuo(0).PerformClick()
                                                                  asked.Add(MessageSince(before))
                                                                  For Each it As ListViewItem In f.lvGpDevices(0).Items
                                                                      it.Selected = (it.Name = "DXNR-" & AreaB)
                                                                  Next
                                                                  f.cmdDevZuo(0).PerformClick()
                                                                  asked.Add(MessageSince(before))
                                                                  For Each it As ListViewItem In f.lvGpDevices(0).Items
                                                                      it.Selected = False
                                                                  Next
                                                                  ' Entfernen and the time zone's Zuordnen with no area of the group chosen
                                                                  f.cmdDevZuo(1).PerformClick()
                                                                  asked.Add(MessageSince(before))
                                                                  f.cmdZzoneZuo.PerformClick()
                                                                  asked.Add(MessageSince(before))
                                                                  f.cmdEsc.PerformClick()
                                                              End Sub)
                     End Sub)
        Finally
            Clean()
        End Try
        Assert.True(asked.Count = 4, "no group dialog: " & LastMessage())
        ' the list right of the group's areas holds the areas not in the group
        Assert.Equal("Verfügbare Bereiche", heading)
        Assert.Contains("Bitte zuerst auswählen, was zugeordnet werden soll.", asked(0))
        Assert.Contains("Bitte zuerst eine Zeitzone auswählen.", asked(1))
        Assert.Contains("Bitte zuerst auswählen, was entfernt werden soll.", asked(2))
        Assert.Contains("Bitte zuerst einen Bereich der Gruppe auswählen.", asked(3))
    End Sub

    <Fact>
    Public Sub GroupDeleteQuestionCountsTheAccessRightsThatGoWithIt()
        LoginWithConfig(fx)
        MakeGroup()
        Dim question As String = Nothing, kept As Boolean
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Gruppen, the group clicked in the list, Bearbeiten > Löschen
                         Dim m As els4F = ShowMainList("tvlv-gruppe", "Gruppentest")
                         Dim before As Integer = LastMessage().Length
                         m.mEdit_EditMode_Delete.PerformClick()
                         PumpUntil(Function() LastMessage().Length > before, 20)
                         question = MessageSince(before)
                     End Sub)
            ' the question is answered with OK, not Yes: the group stays
            Dim DbError As Boolean
            kept = ELS_4.Get_Count("quadalin.Gruppen", "where GruppenNr=" & TestGruppenNr, 0, DbError) = 1
        Finally
            Clean()
        End Try
        Assert.True(kept, "group deleted")
        ' one member, whose rights on the two doors of the group's area go with the group
        Assert.Contains("Gruppe Gruppentest [Gruppen-Nr: " & TestGruppenNr & "] wirklich löschen?", question)
        Assert.Contains("Zutrittsrechte, die mit gelöscht werden: 2", question)
    End Sub

    <Fact>
    Public Sub OperatorDialogNamesTheAccessEventsRightAndTheClientList()
        LoginWithConfig(fx)
        Dim rightText As String = Nothing, clientLabel As String = Nothing, clientTab As String = Nothing
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Bediener, Bearbeiten > Neu (behind the licence's count of
                         ' operators, a free number chosen) in the client version
                         MainWindow()
                         ELS_4.ShowMandant = True
                         NewOperator(Sub(f)
                                         rightText = f.chkDevice(6).Text
                                         clientLabel = f.lblEdit(5).Text
                                         clientTab = f._TabX_TabMandant.Text
                                     End Sub)
                     End Sub)
        Finally
            ELS_4.ShowMandant = False
        End Try
        ' right 26, under Ereignis-Historie, shows the persons' access events there
        Assert.Equal("Zutrittsereignisse", rightText)
        ' the label of the client list on the client tab
        Assert.Equal(clientTab & " :", clientLabel)
    End Sub

    ''' <summary>
    ''' Konfiguration > Bediener > Neu in the client version: a client chosen in the combo of the
    ''' client tab is the one checked in the list that then shows (the list's Tag is the client's
    ''' number, which was compared with the combo's index, so a client numbered other than its
    ''' place checked none).
    ''' </summary>
    <Fact>
    Public Sub NewOperatorTakesTheClientChosen()
        LoginWithConfig(fx)
        Exec("delete from quadalin.Mandanten where MandantNr in (9840, 9841)")
        Exec("insert into quadalin.Mandanten values (9840, 'Bedienertest A', now(), 'DBA'), (9841, 'Bedienertest B', now(), 'DBA')")
        Dim chosen As String = Nothing, checkedTags As New List(Of String)
        Dim maxMandant As Integer = ELS_4.MAX_MANDANT
        Try
            RunOnSta(Sub()
                         MainWindow()
                         ELS_4.MAX_MANDANT = 10 : ELS_4.MANDANTEN_VERSION = True : ELS_4.ShowMandant = True
                         NewOperator(Sub(f)
                                         For i As Integer = 0 To f.cbMandant.ListCount - 1
                                             If f.cbMandant.ItemData(i) = 9841 Then f.cbMandant.SelectedIndex = i : chosen = f.cbMandant.List(i)
                                         Next
                                         For Each it As ListViewItem In f.lvMndtZuo.Items
                                             If it.Checked Then checkedTags.Add(CStr(it.Tag))
                                         Next
                                     End Sub)
                     End Sub)
        Finally
            ELS_4.ShowMandant = False : ELS_4.MANDANTEN_VERSION = False : ELS_4.MAX_MANDANT = maxMandant
            Exec("delete from quadalin.Mandanten where MandantNr in (9840, 9841)")
        End Try
        Assert.Contains("Bedienertest B", chosen)
        Assert.Equal({"9841"}, checkedTags)
    End Sub

    <Fact>
    Public Sub DeviceDroppedOnAGroupTakesTheTimeZoneChosen()
        LoginWithConfig(fx)
        Const GruppenNr As Integer = 978, Door As Integer = 10911, ZoneA As Integer = 29, ZoneB As Integer = 30
        Dim clean = Sub()
                        Exec("delete from quadalin.Device_GpZuordnung where GruppenNr=?", GruppenNr)
                        Exec("delete from quadalin.Gruppen where GruppenNr=?", GruppenNr)
                        Exec("delete from quadalin.Devices where DeviceNr=?", Door)
                        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr in (?, ?) and Beschreibung like 'W2 Zone _'", ZoneA, ZoneB)
                    End Sub
        clean()
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'W2 Zone A', 'DBA', 0), (?, 'W2 Zone B', 'DBA', 0)", ZoneA, ZoneB)
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, '32', '0000A911', '0', '0', 'W2 Tür B', 0, 1000, 1, 1, 0, 'DBA', 0)", Door)
        Exec("insert into quadalin.Gruppen (GruppenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'W2 Gruppe C', 'DBA', 0)", GruppenNr)
        Dim offered As Boolean, zone As String = Nothing, asked As String = Nothing
        Try
            RunOnSta(Sub()
                         ' the door dragged from the device list onto the group in the tree, zone A
                         ' chosen in the dialog, OK
                         Dim m As els4F = MainWindow()
                         ELS_4.stammF_loaded = False                 ' no person dialog opened on this thread
                         m.tv1.FindNode("tvlv-gruppe").Expand()
                         Dim node As TreeNode = m.tv1.FindNode("tvlv-gruppe_" & GruppenNr)
                         node.EnsureVisible()
                         Dim d As gruppezuoF = Global.els4.My.MyProject.Forms.gruppezuoF
                         AddHandler d.Shown, Sub() d.BeginInvoke(Sub()
                                                                    asked = d.lblInfo(0).Text
                                                                    For Each it As ListViewItem In d.lvZeitzonen.Items
                                                                        it.Selected = (CStr(it.Tag) = CStr(ZoneA))
                                                                        offered = offered Or it.Selected
                                                                    Next
                                                                    d.cmdOk.PerformClick()
                                                                End Sub)
                         DropOnNode(m.tv1, node, "tvlv-geraet_X1_32_" & Door)
                         d.Dispose()
                     End Sub)
            Dim DbError As Boolean
            zone = ELS_4.Get_Field("quadalin.Device_GpZuordnung", "ZeitzonenNr", "where GruppenNr=" & GruppenNr & " and DeviceNr=" & Door, DbError)
        Finally
            clean()
        End Try
        Assert.True(offered, "time zone not offered")
        Assert.Equal(CStr(ZoneA), zone)
        ' the dialog asks about the door and the group it was dropped on
        Assert.Contains("W2 Tür B", asked)
        Assert.Contains("W2 Gruppe C", asked)
    End Sub

    ''' <summary>The key dropped on node of the tree tv, through the tree's drop handler (xdotool
    ''' cannot start a drag under Mono).</summary>
    Private Shared Sub DropOnNode(ByVal tv As Control, ByVal node As TreeNode, ByVal key As String)
        Dim keys As New Specialized.StringCollection
        keys.Add(key)
        Dim data As New DataObject
        data.SetFileDropList(keys)
        Dim p As Point = tv.PointToScreen(New Point(node.Bounds.X + 5, node.Bounds.Y + node.Bounds.Height \ 2))
        GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tv,
            New Object() {New DragEventArgs(data, 0, p.X, p.Y, DragDropEffects.Move Or DragDropEffects.Copy, DragDropEffects.Move)})
    End Sub

    <Fact>
    Public Sub PersonDroppedOnAGroupJoinsItWithOk()
        LoginWithConfig(fx)
        Const GruppenNr As Integer = 201, StammNr As Integer = 8450, Door As Integer = 11800, Area As Integer = 11801
        Dim clean = Sub() DeleteTestGroup(GruppenNr, StammNr, TestZoneNr, "Gruppentestzone", {Area}, Door)
        clean()
        For Each d In {New Object() {Area, "FF", "00011801", "H8 Bereich"}, New Object() {Door, "32", "0000B800", "H8 Tür"}}
            Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, ZE_Buchung, LetzteAenderung_von, MandantNr) values (?, ?, ?, '0', '0', ?, 0, 1000, 1, 1, 0, 'DBA', 0)", d(0), d(1), d(2), d(3))
        Next
        Exec("insert into quadalin.Device_Zuordnung (HandheldNr, DeviceNr, LetzteAenderung_von) values (?, ?, 'DBA')", Area, Door)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, Gueltig_von, Gueltig_bis, MandantNr, LetzteAenderung_von) values (?, '01', '01', '7E984501', '8450', 'H8test', 'Hana', ?, ?, 0, 'DBA')",
             StammNr, Now.AddDays(-1), Now.AddYears(1))
        Exec("insert into quadalin.Gruppen (GruppenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'H8 Gruppe', 'DBA', 0)", GruppenNr)
        Exec("insert into quadalin.Zeitzonen (ZeitzonenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Gruppentestzone', 'DBA', 0) on conflict do nothing", TestZoneNr)
        Exec("insert into quadalin.Device_GpZuordnung values (?, ?, ?, now(), 'DBA', 0)", GruppenNr, Area, TestZoneNr)
        Dim listed As New List(Of String), member As String = Nothing, right As String = Nothing
        Try
            RunOnSta(Sub()
                         ' the person chosen in the person list and dragged onto the group in the
                         ' tree: the group rights dialog lists that group, OK
                         Dim m As els4F = ShowPersonList()
                         For Each it As ListViewItem In m.lv1.ListItems
                             If it.Name.EndsWith("_" & StammNr) Then it.Selected = True : it.Focused = True
                         Next
                         m.lv1.DoClick()
                         m.tv1.FindNode("tvlv-gruppe").Expand()
                         Dim node As TreeNode = m.tv1.FindNode("tvlv-gruppe_" & GruppenNr)
                         node.EnsureVisible()
                         Dim d As grantgroupF = Global.els4.My.MyProject.Forms.grantgroupF
                         AddHandler d.Shown, Sub() d.BeginInvoke(Sub()
                                                                    listed.AddRange(d.lstGroups.Items.Cast(Of Object)().Select(Function(o) o.ToString()))
                                                                    d.cmdOk.PerformClick()
                                                                End Sub)
                         DropOnNode(m.tv1, node, "tvlv-trspndr_01_" & StammNr)
                         d.Dispose()
                     End Sub)
            Dim DbError As Boolean
            member = ELS_4.Get_Field("quadalin.Gruppen_Zuordnung", "GruppenNr", "where StammNr=" & StammNr, DbError)
            right = ELS_4.Get_Field("quadalin.Device_Rechte", "DeviceNr", "where StammNr=" & StammNr, DbError)
        Finally
            clean()
        End Try
        Assert.Single(listed)
        Assert.Contains("H8 Gruppe", listed(0))
        ' the person joined the group and got its door
        Assert.Equal(CStr(GruppenNr), member)
        Assert.Equal(CStr(Door), right)
    End Sub

    <Fact>
    Public Sub OpenCloseAllOpensTheRightsThenClosesThem()
        LoginWithConfig(fx)
        Dim caption As String = Nothing, opened As New List(Of Boolean), closed As New List(Of Boolean)
        RunOnSta(Sub()
                     ' Konfiguration > Bediener, Bearbeiten > Neu, 'Alle öffnen/schließen' clicked twice
                     MainWindow()
                     NewOperator(Sub(f)
                                     Dim rights = Function() Enumerable.Range(0, 7).Select(Function(k) f.chkDevice(CShort(k)).Checked).Concat(
                                                                 {f.tb0.Items(0), f.tb2.Items(2), f.tb4.Items(4)}.Select(Function(b) CType(b, ToolStripButton).Checked)).ToList()
                                     caption = f.cmdSetAll.Text
                                     f.cmdSetAll.PerformClick()
                                     opened.AddRange(rights())
                                     f.cmdSetAll.PerformClick()
                                     closed.AddRange(rights())
                                 End Sub)
                 End Sub)
        Assert.Equal("Alle öffnen/schließen", caption)
        Assert.True(opened.Count > 0 AndAlso opened.All(Function(c) c), "not all opened")
        Assert.True(closed.All(Function(c) Not c), "not all closed")
    End Sub

    ''' <summary>
    ''' Konfiguration > Bediener, Ändern of the operator's own row with the view right alone on
    ''' operators (1): a new password typed and OK changes it and ends the dialog; the main window
    ''' takes input again. The dialog was hidden, which under Mono left the main window disabled.
    ''' </summary>
    <Fact>
    Public Sub OwnPasswordChangedWithTheViewRightGivesTheMainWindowBack()
        LoginWithConfig(fx)
        Exec("delete from quadalin.Users where UserNr=63")
        Exec("insert into quadalin.Users values (63, 'K2PWTEST', 'Kennworttest', ?, now(), 'DBA', 1)", New String("A"c, 60))
        Dim right As Integer = USER1.ZUGRIFFSRECHT(3), enabled As Boolean, result As DialogResult
        Try
            ELS_4.bediener = "K2PWTEST"                 ' the operator edits his own row
            USER1.ZUGRIFFSRECHT(3) = 1
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         Dim f As userF = Global.els4.My.MyProject.Forms.userF
                         ELS_4.userF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    f.txtEdit(3).Text = "k2pw1" : f.txtEdit(4).Text = "k2pw1"
                                                                    f.cmdOk.PerformClick()
                                                                    If f.Visible AndAlso f.DialogResult = DialogResult.None Then f.cmdEsc.PerformClick()
                                                                End Sub)
                         ELS_4.xxuser.UserNr = 63
                         f.Tag = "update"
                         result = f.ShowDialog()
                         PumpUntil(Function() m.Enabled, 5)
                         enabled = m.Enabled
                         f.Dispose()
                     End Sub)
        Finally
            ELS_4.bediener = "DBA"
            USER1.ZUGRIFFSRECHT(3) = right
            Exec("delete from quadalin.Users where UserNr=63")
            Exec("select sa.sa_revoke_connect('K2PWTEST')")
        End Try
        Assert.Equal(DialogResult.Cancel, result)
        Assert.True(enabled, "main window left disabled" & vbLf & LastMessage())
    End Sub

    ''' <summary>
    ''' Konfiguration > Bediener, Bearbeiten > Neu (behind the licence's count of operators, a free
    ''' number chosen): onShown runs in the shown dialog, which is then left with Zurück.
    ''' </summary>
    Private Shared Sub NewOperator(ByVal onShown As Action(Of userF))
        Dim f As userF = Global.els4.My.MyProject.Forms.userF
        ELS_4.userF_loaded = False                  ' this thread's dialog is a new one
        AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                   onShown(f)
                                                   f.cmdEsc.PerformClick()
                                               End Sub)
        ELS_4.xxuser.UserNr = 99
        ELS_4.xxuser.UserDesc.Value = ""
        ELS_4.xxuser.Username.Value = ""
        ELS_4.xxuser.UserAccess.Value = New String("@"c, 60)
        f.Tag = "insert"
        f.ShowDialog()
        f.Dispose()
    End Sub
End Class
