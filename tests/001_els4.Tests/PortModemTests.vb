Imports System.IO
Imports els4

' Geräte-Kommunikation's modem dial-in (Connect_Modem, as Bearbeiten > Verbinden runs it on a
' modem row, and its hang-up), tried behind the demo licence.
Public Class PortModemTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>
    ''' A modem without a telephone number is not dialled: the message says the number is missing
    ''' (els4.lg 0837, also dalbevio's -20, a dial without a number), not to check the modem and
    ''' the line.
    ''' </summary>
    <Fact>
    Public Sub ModemWithoutNumberSaysSo()
        LoginForJobs(fx)
        Const nr As Integer = 10972
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'0A','00000097',null,null,null,'Modem ohne Nummer',0,0,1,0,0,0,null,null,0,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Dim msg As String
        Dim was As Boolean = ELS_4.AUTO_DB_BACKUP
        Try
            File.Delete(ELS_4.AppDir & "els4.err")
            ELS_4.AUTO_DB_BACKUP = True
            MODEM1.Connect_Modem(nr)
            msg = LastMessage()
        Finally
            ELS_4.AUTO_DB_BACKUP = was
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        Assert.Contains("Modem ohne Nummer" & vbCrLf & " -> Keine Telefonnummer angegeben.", msg)
    End Sub

    ''' <summary>
    ''' The hang-up (command "%", as modemconnectF's Schliessen sends it) of a modem that does not
    ''' answer +++ and ATH (dalbevio's -23; a pseudo-terminal nobody reads) says that the modem does
    ''' not hang up (els4.lg 0835), not that the line is busy.
    ''' </summary>
    <Fact>
    Public Sub ModemThatDoesNotHangUpSaysSo()
        LoginForJobs(fx)
        Dim psi As New ProcessStartInfo("python3", "-c ""import pty,os,time,sys; m,s=pty.openpty(); print(os.ttyname(s)); sys.stdout.flush(); time.sleep(90)""")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Dim line As Process = Process.Start(psi)
        Const nr As Integer = 10973
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'0A','00000098',null,null,null,'Modem stumm',0,0,1,0,0,0,null,null,0,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Dim msg As String, info As String = ""
        Dim was As Boolean = ELS_4.AUTO_DB_BACKUP
        Try
            ELS_4.WriteIniString(ELS_4.ELS4_Inifile, "Settings", "COM7", line.StandardOutput.ReadLine())
            DC.xxCOM(3) = 7                             ' Mod_ISDN_ComPort
            File.Delete(ELS_4.AppDir & "els4.err")
            ELS_4.AUTO_DB_BACKUP = True
            Dim m As New CONSTS.ModemType
            m.Initialize()
            Assert.True(MODEM1.Prepare_Modem(m, nr, True))
            Assert.False(DC.Send_DalbeVio("", "", "0A", "00000098", "Modem stumm", "%", 0, 0, False, info))
            MODEM1.Redo_Comm(m)
            msg = LastMessage()
        Finally
            ELS_4.AUTO_DB_BACKUP = was
            ELS_4.WriteIniString(ELS_4.ELS4_Inifile, "Settings", "COM7", "")
            line.Kill()
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        Assert.Equal("Das Modem legt nicht auf.", info)
        Assert.Contains("Modem stumm" & vbCrLf & vbCrLf & "Das Modem legt nicht auf.", msg)
    End Sub
End Class
