Imports System.Drawing
Imports System.Threading
Imports els4

' The jobs of the Konfiguration menu that gave a wrong result in use: the device dialog's event
' settings and its colours, a group chosen in the list of Konfiguration > Gruppen, the question
' before a holiday calendar is deleted.
Public Class KonfigMenuTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestDeviceNr As Integer = 19525
    Private Const TestGruppenNr As Integer = 95
    Private Const TestKalenderNr As Integer = 95

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>Login and what els4F_Shown reads after its licence checks.</summary>
    Private Sub Login()
        LoginForJobs(fx)
    End Sub

    <Fact>
    Public Sub DeviceDialogOkKeepsTheStoredEventSettings()
        Login()
        Exec("delete from quadalin.Devices where DeviceNr=?", TestDeviceNr)
        Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, DX_S0, DX_S1, DX_I1, DX_I2, DX_I3, Status, ZE_Buchung, SP_EreigLogs, SP_Ereignis, LetzteAenderung_von, MandantNr) values (?, '32', ?, '0', 'Ereignistest', 0, 1000, 1, 0, 0, -256, 0, 0, 1, 0, ?, ?, 'DBA', 0)",
             TestDeviceNr, "0000B955", New String("1"c, 16), New String("1"c, 256))
        Dim DbError As Boolean, listed, checkedOnes As Integer, stored As String, statusBack As Color
        Try
            ' Konfiguration > Geräte, the device opened with Ändern, its name changed, OK
            RunOnSta(Sub()
                         ' the main window, in whose lists OK shows the changed device
                         Dim m As els4F = MainWindow()
                         m.Select_tv1("tvlv-geraet_X1", False, False)
                         Application.DoEvents()
                         Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                         ELS_4.deviceF_loaded = False               ' this thread's dialog is a new one
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    listed = f.lstSpEreig.Items.Count
                                                                    checkedOnes = f.lstSpEreig.CheckedItems.Count
                                                                    statusBack = f.cbAK.BackColor
                                                                    f.txtEdit(1).Text = "Ereignistest 2"
                                                                    f.cmdOk.PerformClick()
                                                                End Sub)
                         DEVICE1.Edit_Device(TestDeviceNr)
                         f.Dispose()
                     End Sub)
            stored = ELS_4.Get_Field("quadalin.Devices", "SP_Ereignis", "where DeviceNr=" & TestDeviceNr, DbError)
        Finally
            Exec("delete from quadalin.Device_History where DeviceNr=?", TestDeviceNr)
            Exec("delete from quadalin.Devices where DeviceNr=?", TestDeviceNr)
        End Try
        ' every event the device may log shows checked, as stored, and OK keeps them
        Assert.True(listed > 0)
        Assert.Equal(listed, checkedOnes)
        Assert.Equal(New String("1"c, 256), stored)
        ' the status list of an editable device on the window colour (not OLE's black &H80000005)
        Assert.Equal(SystemColors.Window, statusBack)
    End Sub

    <Fact>
    Public Sub GroupChosenInTheListOpensWithEdit()
        Login()
        Exec("delete from quadalin.Gruppen where GruppenNr=?", TestGruppenNr)
        Exec("insert into quadalin.Gruppen (GruppenNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Listgruppe', 'DBA', 1)", TestGruppenNr)
        Dim opened As String = Nothing
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Gruppen, the group clicked in the list, Bearbeiten > Ändern
                         EditGroupFromMainList("Listgruppe", Sub(f)
                                                                 opened = f.txtEdit(1).Text
                                                                 f.Unload()
                                                             End Sub)
                     End Sub)
        Finally
            Exec("delete from quadalin.Gruppen where GruppenNr=?", TestGruppenNr)
        End Try
        Assert.True(opened = "Listgruppe", "no group dialog: " & LastMessage())
    End Sub

    <Fact>
    Public Sub HolidayCalendarDeleteAsksToDelete()
        Login()
        Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        Exec("insert into quadalin.FTagKalender (FTagKalenderNr, Beschreibung, LetzteAenderung_von, MandantNr) values (?, 'Löschprobe', 'DBA', 0)", TestKalenderNr)
        Dim asked As String = "", before As Integer = LastMessage().Length
        Try
            RunOnSta(Sub()
                         ' Konfiguration > Feiertage, the calendar clicked in the list, Bearbeiten > Löschen
                         Dim m As els4F = ShowMainList("tvlv-ftagkl", "Löschprobe")
                         m.mEdit_EditMode_Delete.PerformClick()
                         ' the question goes to els4.err in the unattended mode, which answers it Ok (not Yes)
                         PumpUntil(Function()
                                       asked = LastMessage().Substring(before)
                                       Return asked.Contains("Löschprobe")
                                   End Function, 20)
                     End Sub)
        Finally
            Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        End Try
        Assert.Contains("Feiertagskalender Löschprobe wirklich löschen?", asked)
    End Sub

    ''' <summary>
    ''' Konfiguration's device items name the lists they open (the tree's device nodes): without the line
    ''' option the second reads "Inaktive Geräte (ohne Bereich)" as its node; it read "Offline-Geräte (ohne
    ''' Bereich)" (els4.lg 1026 and 1028, the menu's forms of 1025 and 1027, were exchanged).
    ''' </summary>
    <Fact>
    Public Sub DeviceItemsNameTheirTreeNodes()
        Login()
        Dim items As New List(Of String), nodes As New List(Of String)
        RunOnSta(Sub()
                     Dim m As els4F = MainWindow()
                     PumpUntil(Function() m.mConfig_Device_X0.Text <> "", 20)
                     items.AddRange({m.mConfig_Device_X1.Text.Replace("&", ""), m.mConfig_Device_X0.Text.Replace("&", "")})
                     nodes.AddRange({m.tv1.FindNode("tvlv-geraet_X1").Text, m.tv1.FindNode("tvlv-geraet_X0").Text})
                 End Sub)
        Assert.False(ELS_4.ELSLINE_ONLINE2)
        Assert.Equal(nodes, items)
        Assert.Equal("Inaktive Geräte (ohne Bereich)", items(1))
    End Sub

    ''' <summary>
    ''' Konfiguration > Handhelds, Bearbeiten > Neu: the device types offered name the reader at the
    ''' ACM door (31) "ACM (...)", as the note beside LG(1549) words it; it read "Gerätetyp (...)".
    ''' </summary>
    <Fact>
    Public Sub NewHandheldOffersTheAcmReaderByName()
        Login()
        Dim row As String = Nothing
        RunOnSta(Sub()
                     Dim m As els4F = MainWindow()
                     m.Select_tv1("tvlv-hheld", False, False)
                     ELS_4.selectF_loaded = False                ' this thread's selection is a new one
                     Dim s As selectF = Global.els4.My.MyProject.Forms.selectF
                     AddHandler s.Shown, Sub() s.BeginInvoke(Sub()
                                                                For Each it As ListViewItem In s.lvSelect.ListItems
                                                                    If it.Name = "gtyp-31" Then row = it.Text
                                                                Next
                                                                s.cmdEsc.PerformClick()
                                                            End Sub)
                     m.mEdit_EditMode_New.PerformClick()
                     PumpUntil(Function() row IsNot Nothing, 20)
                     s.Dispose()                                 ' the cancelled selection stays loaded in the program
                 End Sub)
        Assert.Equal("ACM (" & DEVICE1.xDeviceTypen(&H31) & ")", row)
    End Sub
End Class
