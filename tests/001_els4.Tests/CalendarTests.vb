Imports System.Data.Odbc
Imports System.Threading
Imports els4

' The time zone, holiday and summer time dialogs of the Konfiguration menu that gave a wrong
' result in use: a click into an empty time field took the time of the row above, a holiday
' deleted in its calendar stayed in the table for every other connection, a time zone opened
' for editing left its 'Geändert am/von' empty and opened editable for the view right alone, and
' the summer time dialog's notes beside the dates were cut off after '(Beginn der' and named a date
' and time where only a date is typed, and a summer time changed while its period was unselected in
' the upper list ended the program, as did a time zone renamed so; a holiday unselected again in the
' upper list (Ctrl+click) stayed chosen below, so Ändern opened the calendar numbered as the holiday.
Public Class CalendarTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestZoneNr As Integer = 28
    Private Const TestKalenderNr As Integer = 96
    Private Const ViewZoneNr As Integer = 64
    Private Const ViewKalenderNr As Integer = 93

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>Rows of quadalin.Feiertage as another connection sees them.</summary>
    Private Shared Function StoredHolidays(ByVal desc As String) As Integer
        Using cn As New OdbcConnection("DSN=els4db-els4;UID=dba;PWD=SQL")
            cn.Open()
            Using c As New OdbcCommand("select count(*) from quadalin.Feiertage where FTagKalenderNr=? and Beschreibung=?", cn)
                c.Parameters.AddWithValue("p", TestKalenderNr)
                c.Parameters.AddWithValue("p", desc)
                Return CInt(c.ExecuteScalar())
            End Using
        End Using
    End Function

    <Fact>
    Public Sub ClickIntoAnEmptyTimeFieldLeavesItEmpty()
        LoginAsDba(fx)
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=?", TestZoneNr)
        ' Monday 08:00-12:00, every other field empty
        Exec("insert into quadalin.Zeitzonen values (?, 'Klickprobe', ?, ?, '2026-03-04 05:06:07', 'Walker', 0)", TestZoneNr, "08001200" & New String("0"c, 160), New String("0"c, 96))
        Dim clicked As String = Nothing, tabbed As String = Nothing, changed As String = Nothing
        Try
            RunOnSta(Sub()
                         Dim f As zeitzoneF = Global.els4.My.MyProject.Forms.zeitzoneF
                         ELS_4.zeitzoneF_loaded = False             ' this thread's dialog is a new one
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    ' Tuesday's first field clicked: WM_LBUTTONDOWN and WM_LBUTTONUP
                                                                    ' through the box's WndProc, as the platform delivers a click
                                                                    Dim tb As TextBox = f.intv(7)
                                                                    Dim wndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                                    wndProc.Invoke(tb, New Object() {Message.Create(tb.Handle, &H201, New IntPtr(1), New IntPtr(&H50005))})
                                                                    wndProc.Invoke(tb, New Object() {Message.Create(tb.Handle, &H202, IntPtr.Zero, New IntPtr(&H50005))})
                                                                    Application.DoEvents()
                                                                    clicked = tb.Text
                                                                    ' Tuesday's second field reached with the keyboard takes Monday's
                                                                    f.intv(8).Focus()
                                                                    Application.DoEvents()
                                                                    tabbed = f.intv(8).Text
                                                                    changed = f.lblLastChanged.Text
                                                                    f.cmdEsc.PerformClick()
                                                                End Sub)
                         ZEITZONE1.Edit_Zeitzone(TestZoneNr)
                         f.Dispose()
                     End Sub)
        Finally
            Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=?", TestZoneNr)
        End Try
        Assert.Equal("", clicked)
        Assert.Equal("1200", tabbed)
        ' when and by whom the zone was last changed
        Assert.Equal("04.03.2026 05:06" & vbCrLf & "Walker", changed)
    End Sub

    ''' <summary>
    ''' Konfiguration > Zeitzonen, Ändern by an operator with the view right alone on time zones
    ''' (1): the zone opens read-only (description, times, 'Alle Intervalle löschen' and OK), as the
    ''' dialog's FormClosing undoes it; it opened editable, and OK ended in the database's refusal.
    ''' </summary>
    <Fact>
    Public Sub TimeZoneOpensReadOnlyWithTheViewRightAlone()
        LoginAsDba(fx)
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=?", ViewZoneNr)
        Exec("insert into quadalin.Zeitzonen values (?, 'Ansichtprobe', ?, ?, now(), 'DBA', 0)", ViewZoneNr, "08001700" & New String("0"c, 160), New String("0"c, 96))
        Dim right As Integer = USER1.ZUGRIFFSRECHT(1)
        Dim editable As New List(Of String)
        Try
            USER1.ZUGRIFFSRECHT(1) = 1                  ' as Get_ELS_Config reads an operator's "A"
            RunOnSta(Sub()
                         Dim f As zeitzoneF = Global.els4.My.MyProject.Forms.zeitzoneF
                         ELS_4.zeitzoneF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    For Each c As Control In New Control() {f.txtEdit(1), f.intv(1), f.intv(42), f.cmdDelIntv, f.cmdOk}
                                                                        If c.Enabled Then editable.Add(c.Name)
                                                                    Next
                                                                    f.cmdEsc.PerformClick()
                                                                End Sub)
                         ZEITZONE1.Edit_Zeitzone(ViewZoneNr)
                         f.Dispose()
                     End Sub)
        Finally
            USER1.ZUGRIFFSRECHT(1) = right
            Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=?", ViewZoneNr)
        End Try
        Assert.Empty(editable)
    End Sub

    ''' <summary>
    ''' Konfiguration > Feiertage, a calendar whose holidays were never chosen (FeiertageOk empty, as
    ''' the database sets up its calendars) opened with the view right alone on holidays
    ''' (ZUGRIFFSRECHT(4) = 1): OK stays off as in every read-only dialog, and Fertig asks nothing.
    ''' OK was on, and Fertig asked to save what the operator may not write.
    ''' </summary>
    <Fact>
    Public Sub NeverSavedCalendarOpensReadOnlyWithTheViewRightAlone()
        LoginAsDba(fx)
        Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", ViewKalenderNr)
        Exec("insert into quadalin.FTagKalender values (?, 'Ansichtkalender', '', '', '', '', '', '', '', '', now(), 'DBA', 0)", ViewKalenderNr)
        Dim right As Integer = USER1.ZUGRIFFSRECHT(4), okEnabled As Boolean = True
        Dim asked As New List(Of String)
        Try
            USER1.ZUGRIFFSRECHT(4) = 1
            RunOnSta(asked, DialogResult.No, Sub()
                                                  Dim f As ftagkalenderF = Global.els4.My.MyProject.Forms.ftagkalenderF
                                                  AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                                             okEnabled = f.cmdOk.Enabled
                                                                                             f.cmdEsc.PerformClick()
                                                                                         End Sub)
                                                  ELS_4.SelectedKey = "FTKL-" & ViewKalenderNr
                                                  Handle_FTagKalender(Nothing, Nothing, Nothing, 1)
                                              End Sub)
        Finally
            USER1.ZUGRIFFSRECHT(4) = right
            Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", ViewKalenderNr)
        End Try
        Assert.False(okEnabled, "OK on")
        Assert.Empty(asked)
    End Sub

    <Fact>
    Public Sub HolidayDeletedInItsCalendarLeavesTheTable()
        LoginWithConfig(fx)
        Exec("delete from quadalin.Feiertage where FTagKalenderNr=?", TestKalenderNr)
        Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        ' a calendar with New Year's Day, stored as the dialog stores it, and a one-off day next year
        Exec("insert into quadalin.FTagKalender values (?, 'Löschtage', 'Neujahr', '', '', '', '1', '0101', '0', '1', now(), 'DBA', 0)", TestKalenderNr)
        For y As Integer = Today.Year To Today.Year + 2
            If DateSerial(y, 1, 1) >= Today Then Exec("insert into quadalin.Feiertage values (null, 'Neujahr', ?, ?, 1, now(), 'DBA', 0)", DateSerial(y, 1, 1), TestKalenderNr)
        Next
        Exec("insert into quadalin.Feiertage values (null, 'Probetag', ?, ?, 0, now(), 'DBA', 0)", DateSerial(Today.Year + 1, 1, 20), TestKalenderNr)
        Dim listed, ran As Boolean
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Feiertage, the calendar clicked in the list, Bearbeiten > Ändern
                         Dim m As els4F = ShowMainList("tvlv-ftagkl", "Löschtage")
                         Dim f As ftagkalenderF = Global.els4.My.MyProject.Forms.ftagkalenderF
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    ' the one-off day selected, Löschen, the question answered Yes
                                                                    For Each it As ListViewItem In f.lvFTag.Items
                                                                        If it.Text = "Probetag" Then it.Selected = True : it.Focused = True : listed = True
                                                                    Next
                                                                    f.cmdDelete.PerformClick()
                                                                    f.cmdEsc.PerformClick()
                                                                    ran = True
                                                                End Sub)
                         ' the unattended mode of a remote start answers the question Yes
                         ELS_4.AUTO_DB_BACKUP = False
                         ELS_4.IsRemoteApplication = True : ELS_4.DO_SILENTMODE = True
                         m.mEdit_EditMode_Edit.PerformClick()
                         PumpUntil(Function() ran, 20)
                     End Sub)
            Assert.True(listed, "the day is not in the dialog: " & LastMessage())
            Assert.Equal(0, StoredHolidays("Probetag"))
        Finally
            ELS_4.IsRemoteApplication = False : ELS_4.DO_SILENTMODE = False
            ELS_4.AUTO_DB_BACKUP = True
            DATABASE.Rollback()                                 ' a delete left open would hold the rows
            Exec("delete from quadalin.Feiertage where FTagKalenderNr=?", TestKalenderNr)
            Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        End Try
    End Sub

    <Fact>
    Public Sub HolidayDeletedInTheMainListSaysWhereHolidaysAreDeleted()
        LoginWithConfig(fx)
        Const KalenderNr As Integer = 92
        CalendarWithHoliday(KalenderNr, "W2 Listentag", DateSerial(Today.Year + 1, 1, 21))
        Dim said As String = Nothing, kept As Integer
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Feiertage, the calendar opened in the tree, its holiday
                         ' clicked in the list, Bearbeiten > Löschen
                         Dim m As els4F = MainWindow()
                         m.tv1.FindNode("tvlv-ftagkl").Expand()
                         m.tv1.NodeSelect(m.tv1.FindNode("tvlv-ftagkl_" & KalenderNr))
                         m.tv1.DoClick()
                         For Each it As ListViewItem In m.lv1.ListItems
                             it.Selected = True : it.Focused = True
                         Next
                         m.lv1.DoClick()
                         Dim before As Integer = LastMessage().Length
                         m.mEdit_EditMode_Delete.PerformClick()
                         PumpUntil(Function() LastMessage().Length > before, 20)
                         said = Mid(LastMessage(), before + 1)
                     End Sub)
            Dim DbError As Boolean
            kept = ELS_4.Get_Count("quadalin.Feiertage", "where FTagKalenderNr=" & KalenderNr, 0, DbError)
        Finally
            Exec("delete from quadalin.Feiertage where FTagKalenderNr=?", KalenderNr)
            Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", KalenderNr)
        End Try
        ' nothing is deleted here: the holiday stays, and the message says where it is deleted
        Assert.Equal(1, kept)
        Assert.Contains("Feiertage werden im Feiertagskalender gelöscht", said)
    End Sub

    ''' <summary>
    ''' Konfiguration > Feiertage, a calendar opened in the tree, its holiday clicked in the upper
    ''' list and unselected again there with a Ctrl+click, Bearbeiten > Ändern: the lower list kept
    ''' the holiday chosen, and the calendar numbered as the holiday opened, not the one in the tree.
    ''' </summary>
    <Fact>
    Public Sub HolidayUnselectedAboveEditsTheCalendarInTheTree()
        LoginWithConfig(fx)
        Const KalenderNr As Integer = 90
        CalendarWithHoliday(KalenderNr, "W1 Klicktag", DateSerial(Today.Year + 1, 1, 22))
        Dim opened As String = Nothing
        Try
            RunOnSta(New List(Of String), DialogResult.No,
                     Sub()
                         Dim m As els4F = MainWindow()
                         m.tv1.FindNode("tvlv-ftagkl").Expand()
                         m.tv1.NodeSelect(m.tv1.FindNode("tvlv-ftagkl_" & KalenderNr))
                         m.tv1.DoClick()
                         ' the holiday clicked, then Ctrl+clicked, as Mono delivers a click: the
                         ' mouse down on the row, the row (un)selected, the click
                         Dim it As ListViewItem = m.lv1.ListItems(0), at As Point = it.Bounds.Location + New Size(5, 5)
                         For Each sel As Boolean In {True, False}
                             GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m.lv1, {New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0)})
                             it.Selected = sel
                             m.lv1.DoClick()
                         Next
                         Dim f As ftagkalenderF = Global.els4.My.MyProject.Forms.ftagkalenderF
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    opened = f.txtEdit(0).Text
                                                                    f.cmdEsc.PerformClick()
                                                                End Sub)
                         m.mEdit_EditMode_Edit.PerformClick()
                         PumpUntil(Function() opened IsNot Nothing, 20)
                     End Sub)
        Finally
            Exec("delete from quadalin.Feiertage where FTagKalenderNr=?", KalenderNr)
            Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", KalenderNr)
        End Try
        Assert.Equal(CStr(KalenderNr), opened)
    End Sub

    <Fact>
    Public Sub SummerTimeDialogNamesTheHoursItStoresInFull()
        LoginAsDba(fx)
        Dim notes() As String = Nothing
        Dim cut As New List(Of String)
        RunOnSta(Sub()
                     ' Konfiguration > Sommerzeit, Bearbeiten > Neu, as Handle_Sommerzeit opens it
                     Dim f As sommerzeitF = Global.els4.My.MyProject.Forms.sommerzeitF
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                notes = New String() {f.lblEdit(3).Text, f.lblEdit(4).Text}
                                                                For i As Short = 3 To 4
                                                                    If TextRenderer.MeasureText(f.lblEdit(i).Text, f.lblEdit(i).Font).Width > f.lblEdit(i).Width Then cut.Add(f.lblEdit(i).Text)
                                                                Next
                                                                f.cmdEsc.PerformClick()
                                                            End Sub)
                     f.Tag = "insert"
                     f.ShowDialog()
                     f.Dispose()
                 End Sub)
        ' the dialog stores the start at 02:00 and the end at 03:00 of the dates typed
        Assert.Contains("02:00", notes(0))
        Assert.Contains("03:00", notes(1))
        Assert.Empty(cut)
    End Sub

    ''' <summary>
    ''' Konfiguration > Sommerzeit: the period chosen in the lower list and unselected in the upper
    ''' one (Ctrl+click there), Bearbeiten > Ändern, the end changed, OK: the row was written, then
    ''' the dialog took the upper list's selected item (Nothing) to show the new dates, and the
    ''' program ended. Konfiguration > Zeitzonen, a zone renamed so, ended it the same way.
    ''' </summary>
    <Fact>
    Public Sub SummerTimeAndZoneChangedWhileUnselectedAboveShowTheChange()
        LoginWithConfig(fx)
        Dim y As Integer = Today.Year + 3
        Exec("insert into quadalin.Sommerzeit values (?, ?, now(), 'DBA', 0)", New Date(y, 3, 26, 2, 0, 0), New Date(y, 10, 29, 3, 0, 0))
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=?", TestZoneNr)
        Exec("insert into quadalin.Zeitzonen values (?, 'Umbenennprobe', ?, ?, now(), 'DBA', 0)", TestZoneNr, "08001200" & New String("0"c, 160), New String("0"c, 96))
        Try
            Assert.Equal("28.10." & y, EditWhileUnselectedAbove(Function() Global.els4.My.MyProject.Forms.sommerzeitF, "tvlv-szeit", "",
                                                                Sub(f) f.txtEdit(2).Text = "28.10." & y, Function(m) m.lv1.ListItems.Item("tvlv-szeit_1").SubItems(1).Text))
            ELS_4.zeitzoneF_loaded = False             ' this thread's dialog is a new one
            Assert.Contains("Umbenannt", EditWhileUnselectedAbove(Function() Global.els4.My.MyProject.Forms.zeitzoneF, "tvlv-zzone", "Z-0" & TestZoneNr,
                                                                  Sub(f) f.txtEdit(1).Text = "Umbenannt", Function(m) m.lv1.ListItems.Item("tvlv-zzone_" & TestZoneNr).Text))
        Finally
            Exec("delete from quadalin.Sommerzeit where EinDatum=?", New Date(y, 3, 26, 2, 0, 0))
            Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=?", TestZoneNr)
        End Try
    End Sub

    ' Calendar nr (named as its holiday, with an e) holding the one holiday named name on day.
    Private Shared Sub CalendarWithHoliday(ByVal nr As Integer, ByVal name As String, ByVal day As Date)
        Exec("delete from quadalin.Feiertage where FTagKalenderNr=?", nr)
        Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", nr)
        Exec("insert into quadalin.FTagKalender values (?, ?, '', '', '', '', '', '', '', '', now(), 'DBA', 0)", nr, name & "e")
        Exec("insert into quadalin.Feiertage values (null, ?, ?, ?, 0, now(), 'DBA', 0)", name, day, nr)
    End Sub

    ''' <summary>
    ''' The tree's node chosen, the lower list's item named item (every item where "") selected and
    ''' the upper list's items unselected, Bearbeiten > Ändern, the dialog filled in, OK: what read
    ''' gives of the main window then, or the dialog's exception.
    ''' </summary>
    Private Function EditWhileUnselectedAbove(Of D As Form)(ByVal dialog As Func(Of D), ByVal node As String, ByVal item As String, ByVal fill As Action(Of D), ByVal read As Func(Of els4F, String)) As String
        Dim shown As String = Nothing
        RunOnSta(Sub()
                     Dim m As els4F = MainWindow()
                     m.tv1.NodeSelect(m.tv1.FindNode(node))
                     m.tv1.DoClick()
                     For Each it As ListViewItem In m.lv2.ListItems
                         If item = "" OrElse it.Name = item Then it.Selected = True : it.Focused = True
                     Next
                     m.lv2.DoClick()
                     For Each it As ListViewItem In m.lv1.ListItems
                         it.Selected = False
                     Next
                     m.lv1.DoClick()
                     Dim f As D = dialog()
                     Dim ran As Boolean
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                fill(f)
                                                                Try
                                                                    CType(CallByName(f, "cmdOk", CallType.Get), Button).PerformClick()
                                                                    shown = read(m)
                                                                Catch e As Exception
                                                                    shown = e.ToString()
                                                                End Try
                                                                ran = True
                                                            End Sub)
                     m.mEdit_EditMode_Edit.PerformClick()
                     PumpUntil(Function() ran, 30)
                     f.Dispose()
                 End Sub)
        Return shown
    End Function
End Class
