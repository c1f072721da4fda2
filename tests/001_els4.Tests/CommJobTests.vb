Imports els4

' Geräte-Kommunikation behind the demo licence (which disables its menus): Daten schreiben for
' the devices chosen in its selection and the event history's delete, run as the menu items run
' them after the check.
Public Class CommJobTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    ''' <summary>
    ''' Daten schreiben with the line's online mode (licence option 2, set as Get_ELS_Config sets
    ''' it): a door device chosen in the selection is programmed by its line, and the user is asked
    ''' first whether to program the devices named (the answer No ends it, as els4.err answers).
    ''' </summary>
    <Fact>
    Public Sub WriteDataOnlineAsksToProgramTheChosenDevices()
        LoginForJobs(fx)
        Assert.True(ELS_4.DEMO_VERSION)
        Dim sNr As String = "7E23" & Now.ToString("mmss")
        Dim nr As Integer
        Assert.True(DEVICE1.Insert_Device_Dummy("32", sNr, "Onlinetest", 1, "DBA", 0, 0, nr, True), LastMessage())
        Dim before As Integer = Len(LastMessage())
        Try
            ELS_4.ELSLINE_ONLINE2 = True
            RunOnSta(Sub()
                         Dim s As selectF = ChooseInSelect("D-32-" & nr)
                         DEVICE1.Execute_Progdev()
                         s.Dispose()
                     End Sub)
        Finally
            ELS_4.ELSLINE_ONLINE2 = False
            Exec("delete from quadalin.Device_History where DeviceTypSNr=?", "32" & sNr)
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        ' the message between els4.err's dated line and its closing line
        Dim asked As String = Mid(LastMessage(), before + 1).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)(1)
        Assert.Contains("Onlinetest", asked)
        Assert.DoesNotContain("Mandant", asked)
        Assert.EndsWith("?", asked)
    End Sub

    ''' <summary>
    ''' Ereignis-Historie (RunHistory), Abbrechen in its search, then Datei > Löschen with an event of
    ''' three years ago in the database, its info kept for its door as an event read keeps it
    ''' (Ereignis_Info_Devices): the first question asks whether to delete the events before the
    ''' cut-off date, the second asks again; both answered Yes, the event and its info are gone.
    ''' Needs the schema's cascade from Ereignis_Infos to Ereignis_Info_Devices (without it the
    ''' info's delete is refused with -198 and all is rolled back).
    ''' </summary>
    <Fact>
    Public Sub HistoryDeleteAsksToDeleteTheOldEvents()
        LoginForJobs(fx)
        Const Info As String = "Loeschtest 9952"
        Exec("delete from quadalin.Ereignisse where EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where EreignisInfo=?)", Info)
        Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        Exec("insert into quadalin.Ereignis_Infos (EreignisDatum, StammNr, KartenNr, EreignisInfo, MandantNr) values (now() - interval '3 years', 0, '', ?, 0)", Info)
        Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, EreignisLogNr, DeviceNr, DeviceDesc, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), now() - interval '3 years', 128, 1, 0, 'Loeschtest', 0, max(EreignisInfoNr), 0, 0 from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        Dim door As Integer = DeviceRow("12", "0000E952", "Loeschtest Tuer")
        Exec("insert into quadalin.Ereignis_Info_Devices select max(EreignisInfoNr), ? from quadalin.Ereignis_Infos where EreignisInfo=?", door, Info)
        Dim asked As New List(Of String)
        Dim DbError As Boolean
        Dim kept As Integer
        Dim cutoffBefore As String = ELS_4.Get_Field("quadalin.ELS_VarConfig", "D1", "", DbError)
        Dim lastCmd As Integer = CInt(Val(ELS_4.Get_Field("quadalin.OnlineCmd", "max(LfdNr)", "", DbError)))
        Try
            Dim delete As Action(Of historyF) = Sub(h)
                                                    ELS_4.AUTO_DB_BACKUP = False    ' the delete's questions are shown and answered
                                                    Dim tm As System.Windows.Forms.Timer = AnswerMessageBoxes(Function(text)
                                                                                                                  asked.Add(text)
                                                                                                                  Return DialogResult.Yes
                                                                                                              End Function)
                                                    h.mFile_Delete_Click(h.mFile_Delete, EventArgs.Empty)
                                                    tm.Stop()
                                                End Sub
            RunOnSta(Sub() RunHistory(Sub(s) s.cmdEsc.PerformClick(), delete))
        Finally
            ELS_4.AUTO_DB_BACKUP = True
            kept = ELS_4.Get_Count("quadalin.Ereignis_Infos", "where EreignisInfo='" & Info & "'", 0, DbError)
            Exec("delete from quadalin.Ereignisse where EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where EreignisInfo=?)", Info)
            Exec("delete from quadalin.Ereignis_Info_Devices where DeviceNr=?", door)
            Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
            Exec("update quadalin.ELS_VarConfig set D1=?", If(cutoffBefore = "", CObj(DBNull.Value), cutoffBefore))
            Exec("delete from quadalin.OnlineCmd where Kommando='ED' and LfdNr>?", lastCmd)
        End Try
        Assert.True(kept = 0, String.Join(vbLf, asked))
        Assert.True(asked.Count = 3, String.Join(vbLf, asked))
        Dim cutoff As String = Mid(asked(0), InStr(asked(0), "1."), 10)
        ' the delete of the events before the first of a month, and the question before it is done
        Assert.True(asked(0).EndsWith("?") AndAlso asked(1).EndsWith("?") AndAlso asked(1).Contains(cutoff), String.Join(vbLf, asked))
    End Sub

    ''' <summary>
    ''' Ereignis-Historie (RunHistory), OK in its search, then a double-click on the event of a
    ''' person whose transponder is no longer the person's: the message names the person's number.
    ''' </summary>
    <Fact>
    Public Sub HistoryDoubleClickNamesThePersonNotFound()
        LoginForJobs(fx)
        Const Info As String = "Personentest 9953"
        Exec("delete from quadalin.Ereignisse where EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where EreignisInfo=?)", Info)
        Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        Exec("insert into quadalin.Ereignis_Infos (EreignisDatum, StammNr, KartenNr, EreignisInfo, MandantNr) values (now(), 9953, '9953', ?, 0)", Info)
        Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, EreignisLogNr, DeviceNr, DeviceDesc, StammNr, TransponderTyp, TransponderSNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), now(), 128, 1, 0, 'Personentest', 9953, '01', '7E995300', max(EreignisInfoNr), 0, 0 from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        Dim before As Integer = Len(LastMessage())
        Dim clicked As Boolean
        Try
            RunOnSta(Sub() RunHistory(Sub(s) s.cmdOk.PerformClick(),
                                      Sub(h)
                                          For Each it As ListViewItem In h.lvHistory.Items
                                              If it.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(si) si.Text = Info) Then
                                                  it.Selected = True : it.Focused = True
                                                  GetType(historyF).GetMethod("lvHistory_DblClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(h, Nothing)
                                                  clicked = True
                                                  Exit For
                                              End If
                                          Next
                                      End Sub))
        Finally
            Exec("delete from quadalin.Ereignisse where EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where EreignisInfo=?)", Info)
            Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        End Try
        Assert.True(clicked)
        ' the message between els4.err's dated line and its closing line
        Dim said() As String = Mid(LastMessage(), before + 1).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.True(said.Length > 2, String.Join(vbLf, said))
        Assert.Equal(ELS_4.LG(643), said(1))
        Assert.Equal("Person 9953", said(2))
    End Sub

    ''' <summary>
    ''' Ereignis-Historie's search without the device families that hide its second sort option (as
    ''' the licence and els4.ini leave them): one device chosen, the second option lists the
    ''' device's system events (numbers below 128), the third its person events, each by number.
    ''' </summary>
    <Fact>
    Public Sub HistorySortOptionsNameTheEventsTheyList()
        LoginForJobs(fx)
        Dim flags() As Boolean = {ELS_4.XXX_V10_DEVICES, ELS_4.XXX_OEM_DEVICES, ELS_4.XXX_BUT_DEVICES, ELS_4.XXX_PTG_DEVICES, ELS_4.XXX_ACM_DEVICES, ELS_4.XXX_PRO_DEVICES}
        Dim texts(2) As String
        Dim noFamilies As EventHandler = Sub()
                                             ELS_4.XXX_V10_DEVICES = False : ELS_4.XXX_OEM_DEVICES = False : ELS_4.XXX_BUT_DEVICES = False
                                             ELS_4.XXX_PTG_DEVICES = False : ELS_4.XXX_ACM_DEVICES = False : ELS_4.XXX_PRO_DEVICES = False
                                         End Sub
        Try
            ' the main window's Shown reads the licence's families; they are cleared after it
            RunOnSta(Sub()
                         AddHandler Global.els4.My.MyProject.Forms.els4F.Shown, noFamilies
                         RunHistory(Sub(s)
                                        For i As Integer = 0 To 2
                                            texts(i) = s.optSort(i).Text
                                        Next
                                        s.cmdEsc.PerformClick()
                                    End Sub,
                                    Sub(h)
                                    End Sub)
                     End Sub)
        Finally
            ELS_4.XXX_V10_DEVICES = flags(0) : ELS_4.XXX_OEM_DEVICES = flags(1) : ELS_4.XXX_BUT_DEVICES = flags(2)
            ELS_4.XXX_PTG_DEVICES = flags(3) : ELS_4.XXX_ACM_DEVICES = flags(4) : ELS_4.XXX_PRO_DEVICES = flags(5)
        End Try
        Assert.Equal(ELS_4.LG(641) & " - Systemereignisse", texts(1))
        Assert.Equal(ELS_4.LG(641) & " - Personenereignisse", texts(2))
    End Sub

    ''' <summary>
    ''' Ereignis-Historie's search: a single event chosen (the first one after the event groups, then
    ''' the second), then an event info clicked: the choice goes back to all events for either,
    ''' however many event groups the operator's rights and the licence list.
    ''' </summary>
    <Fact>
    Public Sub HistoryInfoClickResetsAnySingleEvent()
        LoginForJobs(fx)
        Const Info As String = "Gruppentest 9741"
        Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        Exec("insert into quadalin.Ereignis_Infos (EreignisDatum, StammNr, KartenNr, EreignisInfo, MandantNr) values (now(), 0, '', ?, 0)", Info)
        Dim after As New List(Of Integer)
        Try
            RunOnSta(Sub() RunHistory(Sub(s)
                                          Dim first As Integer = Enumerable.Range(0, s.cbEreignisNr.Items.Count).First(Function(i) s.cbEreignisNr.ItemData(i) >= 0)
                                          For Each k As Integer In {first, first + 1}
                                              s.cbEreignisNr.ListIndex = k
                                              For Each it As ListViewItem In s.lvEreignisInfo.ListItems
                                                  it.Selected = (it.Text = Info)
                                              Next
                                              s.lvEreignisInfo.DoClick()
                                              after.Add(s.cbEreignisNr.ListIndex)
                                          Next
                                          s.cmdEsc.PerformClick()
                                      End Sub,
                                      Sub(h)
                                      End Sub))
        Finally
            Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        End Try
        Assert.Equal({0, 0}, after)
    End Sub

    ''' <summary>
    ''' Transponder-Rechte of one ELS-P door (type 15), a card holder chosen and its context menu's
    ''' Berechtigungen (Alarmrelais - Sonderfunktion): output 1 ticked and OK, then the window
    ''' tells how many entries were changed, as Rechte bearbeiten does. The menu opens at the first
    ''' right click on the row, which the list's click sets (Mono asks for the menu before the
    ''' click; it opened only at the second).
    ''' </summary>
    <Fact>
    Public Sub ShowCardsOutputRightsTellWhatChanged()
        LoginForJobs(fx)
        Dim nr As Integer = DeviceRow("15", "7E970027", "Sbitstest")
        Exec("delete from quadalin.Device_Rechte where StammNr=9741")
        Exec("delete from quadalin.Stamms where StammNr=9741")
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, ST_S1, ST_I1, ST_I2, MandantNr, LetzteAenderung_von) values (9741, '01', '01', '7E970041', '9741', 'Sbitstest', 'Sina', 0, ?, ?, 0, 0, 0, 0, 'DBA')", Today.AddDays(-1), Today.AddYears(1))
        Exec("insert into quadalin.Device_Rechte (StammNr, DeviceNr, LetzteAenderung_von) values (9741, ?, 'DBA')", nr)
        Dim before As Integer = Len(LastMessage())
        Dim sbits As String = "", opened As Boolean
        Try
            RunOnSta(Sub()
                         MainWindow()
                         ELS_4.cardshowF_loaded = False
                         Dim c As cardshowF = Global.els4.My.MyProject.Forms.cardshowF
                         DEVICE1.Execute_ShowCardsX(CStr(nr), False, 0, True)
                         PumpUntil(Function() c.lvCardShow.ListItems.Count > 0, 20)
                         AddHandler c.cmsGrants.Opening, Sub() opened = True
                         ' a right click on the row as Mono delivers it: the mouse down, the row
                         ' selected, then the context menu's message with the point on the screen
                         Dim lv As ListView = c.lvCardShow
                         Dim at As Point = lv.Items(0).Bounds.Location + New Size(5, 5), p As Point = lv.PointToScreen(at)
                         Dim bf As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                         GetType(Control).GetMethod("OnMouseDown", bf).Invoke(lv, {New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0)})
                         lv.Items(0).Selected = True
                         GetType(Control).GetMethod("WndProc", bf).Invoke(lv, {Message.Create(lv.Handle, &H7B, lv.Handle, New IntPtr(p.Y << 16 Or p.X))})
                         c.cmsGrants.Close()
                         Dim g As grantsbitsF = Global.els4.My.MyProject.Forms.grantsbitsF
                         AddHandler g.Shown, Sub() g.BeginInvoke(Sub()
                                                                     g.lstOutputs.SetItemChecked(0, True)
                                                                     g.cmdOk.PerformClick()
                                                                 End Sub)
                         c.cmsGrants_SBits_Click(c.cmsGrants_SBits, EventArgs.Empty)
                         PumpUntil(Function() ELS_4.Get_Field("quadalin.Device_Rechte", "sBytes", "where StammNr=9741", False) <> "", 20)
                         PumpUntil(Function() False, 1)
                         sbits = ELS_4.Get_Field("quadalin.Device_Rechte", "sBytes", "where StammNr=9741", False)
                         c.Unload()
                         Application.DoEvents()
                     End Sub)
        Finally
            Exec("delete from quadalin.Device_Rechte where StammNr=9741")
            Exec("delete from quadalin.Stamm_History where StammNr=9741")
            Exec("delete from quadalin.Stamms where StammNr=9741")
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Sbitstest%")
        End Try
        Assert.True(opened, "rights menu not opened")
        Assert.NotEqual("", sbits)
        Dim said As String = Mid(LastMessage(), before + 1)
        Assert.True(said.Contains(ELS_4.LG(1081)), said)
    End Sub
End Class
