Imports els4

' Konfiguration > Feiertage, a calendar's school holidays (Ferien) as the walk of the time zones,
' areas and calendars found them wrong: the clash with a stored period was named in the raw
' timestamps of the table, and a period lying inside a stored one was stored beside it while
' one overlapping the stored one's start was refused as already there.
Public Class ZoneAreaTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestKalenderNr As Integer = 95

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    <Fact>
    Public Sub SchoolHolidaysClashNamesTheStoredPeriodAsDates()
        LoginWithConfig(fx)
        Dim y As Integer = Today.Year + 1
        Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        Exec("insert into quadalin.FTagKalender values (?, 'Ferienprobe', '', '', '', '', '', '', '', '', now(), 'DBA', 0)", TestKalenderNr)
        Exec("insert into quadalin.Ferientage values (null, 'Ostern', ?, ?, ?, now(), 'DBA', 0)", DateSerial(y, 3, 22), DateSerial(y, 4, 2), TestKalenderNr)
        Dim ran As Boolean
        Try
            IO.File.Delete(ELS_4.AppDir & "els4.err")
            RunOnSta(Sub()
                         ' the calendar dialog's Ferien > Neu: ferienF with the calendar number in Tag
                         Dim f As ferienF = Global.els4.My.MyProject.Forms.ferienF
                         ELS_4.ferienF_loaded = False
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    ' a period within the stored one
                                                                    f.txtEdit(1).Text = Format(DateSerial(y, 3, 25), "dd.MM.yyyy")
                                                                    f.txtEdit(2).Text = Format(DateSerial(y, 3, 30), "dd.MM.yyyy")
                                                                    f.txtEdit(3).Text = "Probe"
                                                                    f.cmdOk.PerformClick()
                                                                    f.cmdEsc.PerformClick()
                                                                    ran = True
                                                                End Sub)
                         f.Tag = CStr(TestKalenderNr)
                         f.ShowDialog()
                         f.Dispose()
                     End Sub)
            Assert.True(ran)
            Assert.Contains("22.03." & y & " - 02.04." & y, LastMessage())
            ' nothing stored beside it
            Dim DbError As Boolean
            Assert.Equal(1, ELS_4.Get_Count("quadalin.Ferientage", "where FTagKalenderNr=" & TestKalenderNr, 0, DbError))
        Finally
            Exec("delete from quadalin.FTagKalender where FTagKalenderNr=?", TestKalenderNr)
        End Try
    End Sub

End Class
