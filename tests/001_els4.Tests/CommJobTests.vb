Imports els4

' Geräte-Kommunikation behind the demo licence (which disables its menus): Daten schreiben for
' the devices chosen in its selection, run as the menu item runs it after the check.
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
                         ELS_4.selectF_loaded = False           ' this thread's dialog is a new one
                         Dim s As selectF = Global.els4.My.MyProject.Forms.selectF
                         AddHandler s.Shown, Sub() s.BeginInvoke(Sub()
                                                                    For Each it As ListViewItem In s.lvSelect.ListItems
                                                                        it.Selected = (it.Name = "D-32-" & nr)
                                                                    Next
                                                                    s.cmdOK.PerformClick()
                                                                End Sub)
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
End Class
