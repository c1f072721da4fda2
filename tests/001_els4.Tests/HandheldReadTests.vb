Imports System.IO
Imports System.Threading
Imports els4

' Reading through a handheld, behind the demo licence (which disables the device menus):
' Geräte-Kommunikation > Transponder lesen (carddevF) and Ereignisse lesen (eventF) of a handheld
' of type 04 that the handheld transfer (Datenübertragung > Daten schreiben, as
' DeviceJobs2Tests.HandheldTransferWritesIntoTheHandheld runs it) gave the card of a person for a
' door of type 12, against the device stand-in (stubs/devsim) playing the handheld on a
' pseudo-terminal (COM7 of the els4.ini beside the program). Message boxes are answered Yes.
Public Class HandheldReadTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private ReadOnly Messages As New List(Of String)
    Private Sim As Process
    Private StammNr, Door As Integer

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>A job with modal forms on an STA thread; device choices take all devices offered.</summary>
    Private Sub RunOnSta(ByVal job As ThreadStart)
        ELS_4.AUTO_DB_BACKUP = False
        Try
            Els4Test.RunOnSta(Messages, DialogResult.Yes, job, Sub(w)
                                                                   If TypeOf w Is handheldF AndAlso CStr(w.Tag) = "done" Then
                                                                       CType(w, handheldF).cmdEsc.PerformClick()
                                                                   ElseIf TypeOf w Is lvselF Then
                                                                       Dim l As lvselF = CType(w, lvselF)
                                                                       Messages.Add("lvselF " & l.lvSelect.ListItems.Count)
                                                                       l.cmdSetAll.PerformClick() : l.cmdOk.PerformClick()
                                                                   End If
                                                               End Sub)
        Finally
            ELS_4.AUTO_DB_BACKUP = True
        End Try
    End Sub

    ''' <summary>
    ''' The handheld (its row number returned), an area with the door (offline) and a person with
    ''' a right (time zone 1) on the door, and the handheld transfer of the area's data into it.
    ''' </summary>
    Private Function Transfer() As Integer
        LoginForJobs(fx)
        Assert.True(ELS_4.DEMO_VERSION)
        Dim pty As String = ""
        Sim = StartSim("/dev=040000A049 /tcp=0 /thk=0 /udp=0 /pty", pty)
        ELS_4.WriteIniString(ELS_4.ELS4_Inifile, "Settings", "COM7", pty)
        DC.xxCOM(1) = 7
        Dim hh As Integer = DeviceRow("04", "0000A049", "Hhlesen Handheld")
        Dim area As Integer = DeviceRow("FF", "0000A149", "Hhlesen Bereich")
        Door = DeviceRow("12", "0000A249", "Hhlesen Tür", 0)
        Dim DbError, ins, upd As Boolean
        If ELS_4.Get_Count("quadalin.Device_Zuordnung", "where HandheldNr=" & area & " and DeviceNr=" & Door, 0, DbError) = 0 Then
            Assert.True(DEVICE1.Insert_Device_Zuordnung(area, Door, "DBA", 0, True, 0, 0), LastMessage())
        End If
        ' the door's event filter lets every event through
        Assert.True(DEVICE1.Update_DeviceFeldX("12", Door, "SP_EreigLogs", New String("1"c, 16), "SP", "DBA", True), LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX("12", Door, "SP_Ereignis", New String("1"c, 256), "SP", "DBA", True), LastMessage())
        If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0 Then
            Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), LastMessage())
        End If
        Assert.True(STAMM1.Insert_Stamm_Dummy(-1, "01", "01", "7D80A249", "Hhlesen", "Hugo", "", "", "", "", "DBA", 0, StammNr, True), LastMessage())
        Assert.True(STAMM1.Insert_Device_Rechte(StammNr, Door, 1, "DBA", 0, False, True, False, True, ins, upd), LastMessage())
        RunOnSta(Sub()
                     Dim p As progselF = Global.els4.My.MyProject.Forms.progselF
                     AddHandler p.Shown, Sub() p.BeginInvoke(Sub() p.cmdOk.PerformClick())
                     DEVICE1.Execute_Progdev(CStr(hh), "04", "Hhlesen Handheld")
                 End Sub)
        Assert.Contains("cards 120000A249017D80A24901", Show(Sim))
        Messages.Clear()
        Return hh
    End Function

    Private Sub CleanUp()
        If Sim IsNot Nothing Then
            StopSim(Sim)
        End If
        DC.CloseComm(DC.xComm1)
        Exec("delete from quadalin.Ereignisse where DeviceTyp='12' and DeviceSerienNr='0000A249'")
        Exec("delete from quadalin.Ereignis_Info_Devices where DeviceNr=?", Door)
        If StammNr > 0 Then
            Exec("delete from quadalin.Ereignis_Infos where StammNr=? and EreignisInfoNr not in (select EreignisInfoNr from quadalin.Ereignis_Info_Devices)", StammNr)
            Exec("delete from quadalin.Device_Rechte where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamm_History where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        End If
        Exec("delete from quadalin.Device_Zuordnung where HandheldNr in (select DeviceNr from quadalin.Devices where DeviceTyp='FF' and DeviceSerienNr='0000A149')")
        Exec("delete from quadalin.Device_History where DeviceTypSNr in ('FF0000A149', '120000A249', '040000A049')")
        Exec("delete from quadalin.Devices where DeviceTyp='FF' and DeviceSerienNr='0000A149' or DeviceTyp='12' and DeviceSerienNr='0000A249' or DeviceTyp='04' and DeviceSerienNr='0000A049'")
        Exec("delete from quadalin.Journal where Vorgang like '%Hhlesen%'")
    End Sub

    ''' <summary>
    ''' Transponder lesen on the handheld: the door it carries is offered, its card read back
    ''' (listed with the time zone it holds, the person's right on the door) and the right kept.
    ''' </summary>
    <Fact>
    Public Sub CardsAreReadBackThroughTheHandheld()
        Dim listed As New List(Of String)
        Dim zone As String = ""
        Try
            Dim hh As Integer = Transfer()
            RunOnSta(Sub()
                         DEVICE1.Execute_CarddevX(CStr(hh))
                         With Global.els4.My.MyProject.Forms.cardreadF.lvCardread
                             For i As Integer = 0 To .ListItems.Count - 1
                                 listed.Add(.ListItems(i).Name & " " & CStr(.ListItems(i).Tag))
                             Next
                         End With
                     End Sub)
            Dim DbError As Boolean
            zone = ELS_4.Get_Field("quadalin.Device_Rechte", "ZeitzonenNr", "where StammNr=" & StammNr & " and DeviceNr=" & Door, DbError)
        Finally
            CleanUp()
        End Try
        Dim info As String = String.Join(vbLf, listed.Concat(Messages)) & vbLf & LastMessage()
        Assert.True(Messages.Contains("lvselF 1"), info)
        Assert.True(listed.SequenceEqual({"T-01.7D80A249." & Door & " 1"}), info)
        Assert.Equal("1", zone)
    End Sub

    ''' <summary>
    ''' Ereignisse lesen on the handheld after the person's card was shown at the door it carries:
    ''' the door is offered, the event stored with the person, and a second read offers no door
    ''' (the events read were cleared in the handheld).
    ''' </summary>
    <Fact>
    Public Sub EventsAreReadThroughTheHandheldOnce()
        Dim stored, again As Integer
        Dim offered As String = ""
        Try
            Dim hh As Integer = Transfer()
            Show(Sim, "card 017D80A249")
            Dim DbError As Boolean
            RunOnSta(Sub()
                         DEVICE1.Read_Events(CStr(hh))
                         If HISTORY1.historyFX_loaded(1) Then
                             HISTORY1.historyFX(1).Dispose()
                             HISTORY1.historyFX_loaded(1) = False
                         End If
                     End Sub)
            stored = ELS_4.Get_Count("quadalin.Ereignisse", "where DeviceNr=" & Door & " and StammNr=" & StammNr & " and EreignisNr=128", 0, DbError)
            offered = String.Join("|", Messages)
            Messages.Clear()
            RunOnSta(Sub() DEVICE1.Read_Events(CStr(hh)))
            again = ELS_4.Get_Count("quadalin.Ereignisse", "where DeviceNr=" & Door, 0, DbError)
        Finally
            CleanUp()
        End Try
        Dim info As String = offered & vbLf & String.Join(vbLf, Messages) & vbLf & LastMessage()
        Assert.True(offered.Contains("lvselF 1") AndAlso offered.Contains(ELS_4.LG(624)), info)
        Assert.True(stored = 1, info)
        Assert.True(again = 1, info)
        Assert.True(Messages.Contains("lvselF 0"), info)
    End Sub

    ''' <summary>
    ''' The summary of an event read that gets the card's event of the last read again (the door
    ''' keeps no seconds, so shown in the same minute it is the same event) and a new one: two
    ''' events read, one already saved, one new saved.
    ''' </summary>
    <Fact>
    Public Sub EventReadSummaryTellsReadAlreadySavedAndNew()
        Dim minute As Integer
        Try
            Dim hh As Integer = Transfer()
            ' the handheld's clock, set by the transfer, may lag a second behind
            Do Until Now.Second >= 5 AndAlso Now.Second <= 30 : Thread.Sleep(500) : Loop
            minute = Now.Minute
            Dim read As ThreadStart = Sub()
                                          DEVICE1.Read_Events(CStr(hh))
                                          If HISTORY1.historyFX_loaded(1) Then
                                              HISTORY1.historyFX(1).Dispose()
                                              HISTORY1.historyFX_loaded(1) = False
                                          End If
                                      End Sub
            Show(Sim, "card 017D80A249")
            RunOnSta(read)
            Show(Sim, "card 017D80A249")
            Show(Sim, "card 017D80A249 129")
            If Now.Minute <> minute Then minute = -1
            Messages.Clear()
            RunOnSta(read)
        Finally
            CleanUp()
        End Try
        Dim info As String = String.Join(vbLf, Messages) & vbLf & LastMessage()
        Assert.True(minute >= 0, info)
        Assert.True(Messages.Contains("2 Ereignisse wurden gelesen." & vbCrLf & "Ein Ereignis war schon gespeichert oder wurde gefiltert." & vbCrLf &
                                      "Ein neues Ereignis wurde gespeichert."), info)
    End Sub

End Class
