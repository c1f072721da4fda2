Imports els4

' Geräte-Kommunikation's modem dial-in (Connect_Modem, as Bearbeiten > Verbinden runs it on a
' modem row), tried behind the demo licence.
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
        Dim before As Integer = LastMessage().Length
        Try
            MODEM1.Connect_Modem(nr)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        Assert.Contains("Modem ohne Nummer" & vbCrLf & " -> Keine Telefonnummer angegeben.", Mid(LastMessage(), before + 1))
    End Sub
End Class
