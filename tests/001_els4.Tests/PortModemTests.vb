Imports els4

' Geräte-Kommunikation's modem dial-in (Connect_Modem, as Bearbeiten > Verbinden runs it on a
' modem row), a modem's settings from its device dialog and Schnittstelle einstellen (comportF),
' tried behind the demo licence.
Public Class PortModemTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>
    ''' A modem without a telephone number is not dialled: the message says the number is missing
    ''' (els4.lg 0837, also dalbevio's -20, a dial without a number), not to check the modem and
    ''' the line, under a heading that says there is no connection (0833).
    ''' </summary>
    <Fact>
    Public Sub ModemWithoutNumberSaysSo()
        LoginForJobs(fx)
        Const nr As Integer = 10972
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'0A','00000097',null,null,null,'Modem ohne Nummer',0,0,1,0,0,0,null,null,0,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Dim before As Integer = LastMessage().Length
        Try
            MODEM1.Connect_Modem(nr)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        Assert.Contains("Modem ohne Nummer" & vbCrLf & " -> Keine Telefonnummer angegeben.", Mid(LastMessage(), before + 1))
        ' the heading of Connect_Modem's refusals (0833, also dalbevio's -21/-22) says there is no
        ' connection, not that the modem does not answer: it was not dialled
        Assert.Contains("Keine Verbindung über das Modem." & vbCrLf & vbCrLf & "Modem: Modem ohne Nummer", Mid(LastMessage(), before + 1))
    End Sub

    ''' <summary>
    ''' The device dialog of a modem offers its settings (els4.lg 0819) on the button that opens
    ''' them, and they name the dial prefix and the telephone number stored for it (0824, 0825:
    ''' DX_C1, DX_C2) as such. The dialog shows when the modem's devices were last programmed
    ''' (DX_T2, read from VDevices by its place); it stayed empty.
    ''' </summary>
    <Fact>
    Public Sub ModemSettingsNameThePrefixAndTheNumber()
        LoginForJobs(fx)
        Const nr As Integer = 10973
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'0A','00000098',null,null,null,'Modem mit Nummer',0,0,1,0,0,0,null,null,0,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Exec("update quadalin.Devices set DX_C1='at x3 dt 0,,,', DX_C2='0301234567', DX_T2='2026-03-04 05:06:07' where DeviceNr=?", nr)
        Dim button As String = Nothing, fields As String = Nothing, programmed As String = Nothing
        Try
            RunOnSta(Sub()
                         Dim m As modemparaF = Global.els4.My.MyProject.Forms.modemparaF
                         AddHandler m.Shown, Sub() m.BeginInvoke(Sub()
                                                                     fields = m.lblPara(0).Text & " " & m.txtPara(0).Text & " | " & m.lblPara(1).Text & " " & m.txtPara(1).Text
                                                                     m.cmdEsc.PerformClick()
                                                                 End Sub)
                         EditDevice(nr, Sub(f)
                                            button = f.cmdGetVersion.Text
                                            programmed = f.txtEdit(4).Text
                                            ' what the button runs for a modem (deviceF.cmdGetVersion_Click)
                                            m.Tag = CStr(nr)
                                            m.ShowDialog()
                                            m.Unload()
                                        End Sub)
                     End Sub)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
        End Try
        Assert.Equal("&Modem-Einstellungen", button)
        Assert.Equal("Wählpräfix : at x3 dt 0,,, | Telefonnummer : 0301234567", fields)
        Assert.Contains("04.03.2026", programmed)
    End Sub

    ''' <summary>
    ''' A modem's telephone number changed in its settings and confirmed with OK: the journal names
    ''' the old and the new number as typed; the new one came in the quotes of the SQL.
    ''' </summary>
    <Fact>
    Public Sub ModemNumberChangeIsJournalledAsTyped()
        LoginForJobs(fx)
        Const nr As Integer = 5173
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'0A','00005173',null,null,null,'Modem 5173',0,0,1,0,0,0,null,null,0,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Exec("update quadalin.Devices set DX_C1='at x3 dt 0,,,', DX_C2='0301234567' where DeviceNr=?", nr)
        Dim journal As String = Nothing, DbError As Boolean
        Try
            RunOnSta(Sub()
                         Dim m As modemparaF = Global.els4.My.MyProject.Forms.modemparaF
                         AddHandler m.Shown, Sub() m.BeginInvoke(Sub()
                                                                     m.txtPara(1).Text = "0307654321"
                                                                     m.cmdOK.PerformClick()
                                                                 End Sub)
                         EditDevice(nr, Sub(f)
                                            m.Tag = CStr(nr)
                                            m.ShowDialog()
                                            m.Unload()
                                        End Sub)
                     End Sub)
            journal = ELS_4.Get_Field("quadalin.Journal", "Vorgang", "where Vorgang like '%Modem 5173%'", DbError)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Modem 5173%")
        End Try
        Assert.Contains("0301234567 -> 0307654321", journal)
    End Sub

    ''' <summary>
    ''' Schnittstelle einstellen names its three port groups after what each port serves, as the
    ''' third is named Modem: the handheld's port (Handheld_ComPort, els4.lg 0561, which also heads
    ''' the handheld choice and names the handheld in the device dialog and the settings) and the
    ''' devices' port (DeviceXX_ComPort, 0560); they read 'Schnittstelle' and 'Schnittstelle 2'.
    ''' The IR dongle list's first entry stores 0, no IR dongle (no IR burst; a PRO device's data
    ''' is refused 'nicht verfügbar' without one): 1178 read 'IR-Dongle'.
    ''' </summary>
    <Fact>
    Public Sub PortDialogNamesThePortsByWhatTheyServe()
        LoginForJobs(fx)
        Dim groups As String = Nothing, dongle As String = Nothing
        RunOnSta(Sub()
                     Dim c As comportF = Global.els4.My.MyProject.Forms.comportF
                     AddHandler c.Shown, Sub() c.BeginInvoke(Sub()
                                                                 groups = c.frmCom1.Text & " | " & c.frmCom2.Text & " | " & c.frmCom3.Text
                                                                 dongle = CStr(c.cbIRDongle1.Items(0))
                                                                 c.cmdEsc.PerformClick()
                                                             End Sub)
                     ' Geräte-Kommunikation > Schnittstelle einstellen (els4F.6.vb)
                     Dim f As New els4F
                     GetType(els4F).GetMethod("mDalbeVio_SetPort_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {Nothing, EventArgs.Empty})
                 End Sub)
        Assert.Equal("Handheld | Geräte | Modem", groups)
        Assert.Equal("Kein IR-Dongle", dongle)
    End Sub
End Class
