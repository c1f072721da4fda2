Imports System.IO
Imports System.Threading
Imports els4

' The person jobs of els4 as their buttons run them: a photo too large to store as it is, stored
' from the person dialog, a file that is no picture chosen there, and a new person of a transponder type other than 01 (the form letter
' and the badge are printed in PrintTests); a right given to a blocked person with the line online.
Public Class PersonJobsTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    Private Shared Sub AddPerson(ByVal StammNr As Integer, ByVal Name As String)
        Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, Gueltig_von, Gueltig_bis, LetzteAenderung_von, ST_S1, gesperrt) values (?, '01', '01', ?, ?, 'Berta', 0, ?, ?, 'DBA', 1, 0)",
             StammNr, "7E99" & StammNr, Name, New Date(2020, 1, 1), New Date(2099, 12, 31, 23, 59, 0))
        ELS_4.stamm.StammTyp.Value = "01"
    End Sub

    ''' <summary>
    ''' Person dialog: a photo file over the 32 KB that the picture row takes is stored as shown; one
    ''' of exactly 32768 bytes fills the row's eight chunks and is stored whole (the save counted a
    ''' ninth chunk and failed).
    ''' </summary>
    <Theory>
    <InlineData(9964, 300, 0)>
    <InlineData(6164, 60, 32768)>
    Public Sub LargePhotoIsStoredAsShown(StammNr As Integer, side As Integer, fileLen As Integer)
        LoginWithConfig(fx)
        AddPerson(StammNr, "Fotoprobe")
        ' a photo file as the file dialog picks it
        Dim photo As String = Path.Combine(Path.GetTempPath(), "wc-fotoprobe.png")
        Using bmp As New Bitmap(side, side)
            Dim rnd As New Random(7)
            For x As Integer = 0 To side - 1
                For y As Integer = 0 To side - 1
                    bmp.SetPixel(x, y, Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256)))
                Next
            Next
            bmp.Save(photo, Imaging.ImageFormat.Png)
        End Using
        ' bytes after the PNG's end, so that the file is fileLen bytes long
        If fileLen > 0 Then
            Using fs As New FileStream(photo, FileMode.Append)
                fs.Write(New Byte(CInt(fileLen - fs.Length) - 1) {}, 0, CInt(fileLen - fs.Length))
            End Using
        End If
        Dim saved As String = Nothing, DbError As Boolean
        ' the file the dialog renders the photo into, left from no earlier run
        File.Delete(Replace(ELS_4.AppDir & ELS_4.TS_SESSION_ID & "PicData1.$$$", "\", "/"))
        Try
            RunOnSta(Sub()
                         ' the picture as the person dialog takes it from the file dialog, then OK
                         EditPersonFromMainList(StammNr, Sub(f)
                                                             Assert.True(STAMM1.Load_Picture(f.picTemp, f.picUser, photo, False))
                                                             f.picUser.Visible = True : f.picUser.Tag = photo
                                                             f.cmdOk.PerformClick()
                                                             saved = CStr(f.Tag)
                                                             If saved <> "ok" Then f.Unload()
                                                         End Sub)
                     End Sub)
            Assert.True(saved = "ok", "not saved" & vbLf & LastMessage())
            ' stored as the dialog shows it, not as an empty picture
            Assert.True(ELS_4.Get_Count("quadalin.Stamm_PicData", "where StammNr=" & StammNr & " and picfile_len > 0", 0, DbError) = 1, LastMessage())
        Finally
            Exec("delete from quadalin.Stamm_PicData where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%[[]Person: " & StammNr & "]%")
            File.Delete(photo)
        End Try
    End Sub

    ''' <summary>
    ''' Person dialog, Bild ...: a file that is no picture, chosen in the file dialog, is told as a
    ''' picture that could not be loaded; it was told as data that could not be saved.
    ''' </summary>
    <Fact>
    Public Sub UnreadablePhotoIsToldAsNotLoaded()
        Const StammNr As Integer = 9765
        LoginWithConfig(fx)
        AddPerson(StammNr, "Fotofehler")
        Exec("update quadalin.Stamms set TransponderSNr='7E969765' where StammNr=?", StammNr)
        Dim bad As String = Path.Combine(Path.GetTempPath(), "w5-kein-bild.png")
        File.WriteAllText(bad, "kein Bild")
        Dim dlg As OpenFileDialog = Nothing, before As Integer = Len(LastMessage())
        Try
            RunOnSta(New List(Of String), DialogResult.OK,
                     Sub() EditPersonFromMainList(StammNr, Sub(f)
                                                              dlg = f.cDlg1Open
                                                              PumpUntil(Function() f.cmdPicUser.Visible, 10)   ' shown by the dialog's timer
                                                              f.cmdPicUser.PerformClick()
                                                              f.Unload()
                                                          End Sub),
                     Sub(w) If dlg IsNot Nothing AndAlso w.GetType().Name = "DialogForm" Then AnswerFileDialog(dlg, bad))
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            File.Delete(bad)
        End Try
        Assert.Contains("Das Bild konnte nicht geladen werden.", Mid(LastMessage(), before + 1))
    End Sub

    ''' <summary>
    ''' Personen > Person, Bearbeiten > Neu: the new-person dialog offers the transponder types of
    ''' quadalin.Transponder_Typen that the licence allows (the demo licence allows Hitag S, 0C);
    ''' Hitag S chosen, its serial entered and a name given in the person dialog, OK stores the
    ''' person with type 0C, its transponder mode in ST_S1 and its index in ST_S2; the dialog's
    ''' heading asks for the data (it asked to hold the transponder to a reader, which nothing
    ''' reads here). Neu with the same tag again asks whether to take over the person holding it
    ''' (Yes opens that person; it said 'Die Daten werden übernommen.' in the Yes/No box). The demo licence
    ''' row allows no person (its Max_Personen 0) and no transponder mode: tried behind that check
    ''' with a licence's count of persons and the intelligent mode, as Get_ELS_Config sets them.
    ''' </summary>
    <Fact>
    Public Sub NewHitagSPersonIsMadeInTheNewPersonDialog()
        Const Snr As String = "5A5A0C39"
        LoginWithConfig(fx)
        Dim offered As New List(Of String), DbError, done As Boolean, heading As String = Nothing, again As String = Nothing
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.Journal where Vorgang like ?", "%Hitagneu%")
                                  Exec("delete from quadalin.Stamm_History where TransponderTypSNr=?", "0C" & Snr)
                                  Exec("delete from quadalin.Stamms where TransponderTyp='0C' and TransponderSNr=?", Snr)
                              End Sub
        clean()
        Try
            RunOnSta(Sub()
                         Dim m As els4F = ShowPersonList()
                         ELS_4.MAX_PERSON = 1000                ' after the main window's start read the licence row
                         ELS_4.PRO_TRSMODE_INTELLIGENT = True
                         ELS_4.selectF_loaded = False                ' this thread's selection is a new one
                         Dim s As selectF = Global.els4.My.MyProject.Forms.selectF
                         AddHandler s.Shown, Sub() s.BeginInvoke(Sub()
                                                                     For Each it As ListViewItem In s.lvSelect.ListItems
                                                                         offered.Add(it.SubItems(1).Text & " " & it.Text)
                                                                         it.Selected = (it.SubItems(1).Text = STAMM1.TTYP_HITAG_S)
                                                                     Next
                                                                     If offered.Any(Function(o) o.StartsWith(STAMM1.TTYP_HITAG_S)) Then s.cmdOK.PerformClick() Else s.cmdEsc.PerformClick() : done = True
                                                                 End Sub)
                         Dim t As transpondernrF = Global.els4.My.MyProject.Forms.transpondernrF
                         AddHandler t.Shown, Sub() t.BeginInvoke(Sub()
                                                                     t.txtTrspNr.Text = Snr
                                                                     t.cmdOK.PerformClick()
                                                                 End Sub)
                         Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
                         ELS_4.stammF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     heading = f.lblAction.Text
                                                                     f.txtEdit(1).Text = "Hitagneu"
                                                                     f.cmdOk.PerformClick()
                                                                     If CStr(f.Tag) <> "ok" Then f.Unload()
                                                                     done = True
                                                                 End Sub)
                         ' the menu item's job runs on the main window's timer
                         m.mEdit_EditMode_New.PerformClick()
                         PumpUntil(Function() done, 30)
                         File.Delete(ELS_4.AppDir & "els4.err")
                         m.mEdit_EditMode_New.PerformClick()
                         PumpUntil(Function() LastMessage().Contains(Snr), 30)
                         again = LastMessage()
                     End Sub)
            Assert.True(ELS_4.Get_Count("quadalin.Stamms", "where TransponderTyp='0C' and TransponderSNr='" & Snr & "' and Name='Hitagneu'", 0, DbError) = 1,
                        String.Join(vbLf, offered) & vbLf & LastMessage())
            ' the mode (1, intelligent) and the index (-1) where the program reads them
            Dim row As String = "where TransponderTyp='0C' and TransponderSNr='" & Snr & "'"
            Assert.Equal("1", ELS_4.Get_Field("quadalin.Stamms", "ST_S1", row, DbError, False))
            Assert.Equal("-1", ELS_4.Get_Field("quadalin.Stamms", "ST_S2", row, DbError, False))
            Assert.Equal("Bitte die Daten eingeben.", heading)
            Assert.Contains("Die vorhandenen Daten übernehmen?", again)
        Finally
            ELS_4.MAX_PERSON = 0
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            clean()
        End Try
    End Sub

    ''' <summary>
    ''' Bearbeiten > Neu with the Butler transponder type chosen (offered where the licence has Butler
    ''' devices, XXX_BUT_DEVICES, set here as Get_ELS_Config sets it): refused, as no Butler transponder
    ''' is made by hand, and told so; it said 'Keine Person ausgewählt.'.
    ''' </summary>
    <Fact>
    Public Sub ButlerTransponderIsRefusedAsSuch()
        LoginWithConfig(fx)
        Dim before As Integer = Len(LastMessage()), done As Boolean
        Try
            RunOnSta(Sub()
                         Dim m As els4F = ShowPersonList()
                         ELS_4.MAX_PERSON = 1000                ' after the main window's start read the licence row
                         ELS_4.XXX_BUT_DEVICES = True
                         Dim s As selectF = ChooseInSelect("ttyp-" & STAMM1.TTYP_BUTLER)
                         AddHandler s.FormClosed, Sub() done = True
                         m.mEdit_EditMode_New.PerformClick()
                         PumpUntil(Function() done, 30)
                         s.Dispose()                                 ' the program keeps the selection loaded
                     End Sub)
        Finally
            ELS_4.MAX_PERSON = 0
            ELS_4.XXX_BUT_DEVICES = False
        End Try
        Assert.Contains("Butler-Transponder können hier nicht angelegt werden.", Mid(LastMessage(), before + 1))
    End Sub

    ''' <summary>
    ''' Person dialog of a blocked person with the line online (licence option 2, tried behind the
    ''' demo licence with ELSLINE_ONLINE2 set as Get_ELS_Config sets it): a door on a line given in
    ''' Transponder-Rechte with a time zone, OK. The line gets ZU "00" for the door, the card with
    ''' time zone 0, as the line's repeat of a failed ZU sends a person not valid; it got the time
    ''' zone, and the line wrote the blocked card into the door with it, so it opened the door.
    ''' </summary>
    <Fact>
    Public Sub BlockedPersonsNewRightGoesToTheLineWithoutTimeZone()
        Const StammNr As Integer = 9977
        LoginWithConfig(fx)
        AddPerson(StammNr, "Sperrprobe")
        Exec("update quadalin.Stamms set gesperrt=1 where StammNr=?", StammNr)
        Dim door As Integer = DeviceRow("32", "000077C7", "Sperrtuer")
        Exec("update quadalin.Devices set LineNr=1 where DeviceNr=?", door)
        Dim DbError As Boolean, sent As String = Nothing, assigned As String = Nothing
        If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0 Then
            Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), "Insert_Zeitzone_Dummy" & vbLf & LastMessage())
        End If
        Try
            RunOnSta(Sub()
                         ' Transponder-Rechte: the door and time zone 1 selected, Zuordnen, OK
                         EditPersonFromMainList(StammNr, Sub(f)
                                                             ' the main window's start has read the licence row
                                                             ELS_4.ELSLINE_ONLINE2 = True
                                                             LINE1.Read_Lines()
                                                             f.TabStamm.SelectedTab = f._TabStamm_TabPage2
                                                             For Each it As ListViewItem In f.lvRechte.ListItems
                                                                 it.Selected = (it.SubItems(1).Text = CStr(door))
                                                             Next
                                                             For Each it As ListViewItem In f.lvZzone.ListItems
                                                                 it.Selected = (it.SubItems(1).Text = "1")
                                                             Next
                                                             f.cmdZzoneZuo.PerformClick()
                                                             f.cmdOk.PerformClick()
                                                             If CStr(f.Tag) <> "ok" Then f.Unload()
                                                         End Sub)
                     End Sub)
            assigned = ELS_4.Get_Field("quadalin.Device_Rechte", "ZeitzonenNr", "where StammNr=" & StammNr & " and DeviceNr=" & door, DbError)
            sent = ELS_4.Get_Field("quadalin.OnlineCmd", "Parameter", "where Kommando='ZU' and LineNr=1 and DeviceNr=" & door & " and StammNr=" & StammNr, DbError)
        Finally
            ELS_4.ELSLINE_ONLINE2 = False
            LINE1.Read_Lines()
            Exec("delete from quadalin.OnlineCmd where DeviceNr=?", door)
            Exec("delete from quadalin.Device_Rechte where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamm_History where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%[[]Person: " & StammNr & "]%")
            Exec("update quadalin.Devices set LineNr=0 where DeviceNr=?", door)
        End Try
        Assert.True(assigned = "1", "right '" & assigned & "'" & vbLf & LastMessage())
        Assert.Equal("00", sent)
    End Sub

    ''' <summary>
    ''' Person dialog, Gültigkeit X ... (shown where the database is marked FENVOLIO, set here as
    ''' the start sets it), Neu, the arrow key Down in the day of the start offered after the
    ''' person's end of validity, OK: the start stops at that end (Mono's picker threw past its
    ''' MinDate, which ended els4), and the period is stored and listed. It was refused with 'Das
    ''' Datum ... liegt in der Vergangenheit.'.
    ''' </summary>
    <Fact>
    Public Sub NewValidityPeriodAfterTheEndIsTaken()
        Const StammNr As Integer = 8301
        LoginWithConfig(fx)
        Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, Gueltig_von, Gueltig_bis, LetzteAenderung_von, ST_S1, gesperrt) values (?, '01', '01', ?, 'Gueltigprobe', 'Berta', 0, ?, ?, 'DBA', 1, 0)",
             StammNr, "7E998301", Today.AddDays(-1), Today.AddDays(2))
        ELS_4.stamm.StammTyp.Value = "01"
        Dim before As Integer = Len(LastMessage()), listed As Integer = -1, DbError As Boolean, von As String = ""
        Try
            RunOnSta(New List(Of String), DialogResult.OK,
                     Sub()
                         MainWindow()
                         ELS_4.FENVOLIO_VERSION = True          ' after the main window's start read the marker
                         EditPersonFromMainList(StammNr, Sub(f)
                                                             f.cmdGUX.PerformClick()
                                                             f.Unload()
                                                         End Sub)
                     End Sub,
                     Sub(w)
                         ' Neu in the list, OK in the period dialog (Abbrechen if it stays), then the list read and closed
                         If TypeOf w Is gueltigx2F Then
                             Dim d As gueltigx2F = CType(w, gueltigx2F)
                             If d.Tag Is Nothing Then
                                 d.Tag = "ok"
                                 d.BeginInvoke(Sub()
                                                   ' the cursor put in the day of the start (a click on it), then Down
                                                   d.dtVon.Select()
                                                   Try
                                                       GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.dtVon, {New MouseEventArgs(MouseButtons.Left, 1, 6, 6, 0)})
                                                       GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.dtVon, {New KeyEventArgs(Keys.Down)})
                                                       von = d.dtVon.Value.ToString("yyyy-MM-dd HH:mm")
                                                   Catch ex As Exception
                                                       von = ex.GetBaseException().Message
                                                   End Try
                                                   d.cmdOk.PerformClick()
                                               End Sub)
                             Else
                                 d.BeginInvoke(Sub() d.cmdEsc.PerformClick())
                             End If
                         ElseIf TypeOf w Is gueltigxF Then
                             Dim g As gueltigxF = CType(w, gueltigxF)
                             If g.cmdNew.Tag Is Nothing Then
                                 g.cmdNew.Tag = "1" : g.BeginInvoke(Sub() g.cmdNew.PerformClick())
                             ElseIf Not Application.OpenForms.OfType(Of gueltigx2F)().Any() Then
                                 listed = g.lvGUX.Count : g.BeginInvoke(Sub() g.cmdEsc.PerformClick())
                             End If
                         End If
                     End Sub)
            Assert.Equal(Today.AddDays(2).ToString("yyyy-MM-dd HH:mm"), von)
            Assert.True(ELS_4.Get_Count("quadalin.Stamm_GueltigX", "where StammNr=" & StammNr, 0, DbError) = 1, Mid(LastMessage(), before + 1))
            Assert.Equal(1, listed)
            ' its check of the start counts whole minutes: a start 50 seconds ago is now, not past
            Assert.Equal(0, DATABASE.SelectMinutesToNow(Now.AddSeconds(-50).ToString("yyyy-MM-dd HH:mm:ss"), DbError))
        Finally
            ELS_4.FENVOLIO_VERSION = False
            Exec("delete from quadalin.Stamm_GueltigX where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%[[]Person: " & StammNr & "]%")
        End Try
    End Sub

    ''' <summary>
    ''' Personen > Person, two persons of no client (MandantNr 0) chosen in the second list and
    ''' Bearbeiten > Löschen while a client is chosen: each is passed over, as a client may not
    ''' delete them, and the job ends with both kept; the first one passed over was fetched again
    ''' and again, and the window hung.
    ''' </summary>
    <Fact>
    Public Sub DeletingPersonsOfNoClientWhileAClientIsChosenKeepsThemAndEnds()
        LoginWithConfig(fx)
        AddPerson(3181, "Loeschprobe")
        AddPerson(3182, "Loeschprobe")
        Dim asked As String = Nothing, DbError As Boolean
        Try
            RunOnSta(Sub()
                         Dim m As els4F = ShowPersonList()
                         For Each it As ListViewItem In m.lv2.ListItems
                             it.Selected = it.Name.EndsWith("-3181") OrElse it.Name.EndsWith("-3182")
                         Next
                         m.lv2.DoClick()
                         ELS_4.mandant.MandantNr = 1 : ELS_4.mandant.MandantSel = True
                         Dim before As Integer = LastMessage().Length
                         m.mEdit_EditMode_Delete.PerformClick()
                         PumpUntil(Function() LastMessage().Length > before, 20)
                         asked = Mid(LastMessage(), before + 1)
                     End Sub)
            Assert.Contains("Loeschprobe", asked)
            Assert.True(ELS_4.Get_Count("quadalin.Stamms", "where StammNr in (3181,3182)", 0, DbError) = 2, "deleted" & vbLf & LastMessage())
        Finally
            ELS_4.mandant.MandantSel = False : ELS_4.mandant.MandantNr = 0
            Exec("delete from quadalin.Stamms where StammNr in (3181,3182)")
        End Try
    End Sub
End Class
