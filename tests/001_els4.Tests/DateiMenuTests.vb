Imports System.Threading
Imports els4

' Jobs of the Datei menu as its items run them: Sprache (languageF) and Eigenschaften > Mehr >
' battery depassivation of the PRO devices (BatteryDepassivF), on the database of scripts/els-db.sh.
Public Class DateiMenuTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ' The dialog left undisposed after Datei > Sprache was finalized at the program's end, when
    ' the main window it belonged to was gone, and ended the program with an unhandled exception.
    <Fact>
    Public Sub LanguageDialogIsUnloadedAfterTheMenuItem()
        LoginAsDba(fx)
        Dim dlg As languageF = Nothing
        RunOnSta(Sub()
                     Dim m As els4F = MainWindow()
                     dlg = Global.els4.My.MyProject.Forms.languageF
                     AddHandler dlg.Shown, Sub() dlg.BeginInvoke(Sub() dlg.cmdEsc.PerformClick())
                     m.mFile_Language.PerformClick()
                 End Sub)
        Assert.NotNull(dlg)
        Assert.True(dlg.IsDisposed, "languageF still loaded" & vbLf & LastMessage())
    End Sub

    ' Datei > Anmelden shows the login window again (loginF.Visible = True): each showing counts
    ' its own three tries. Two failed tries before the first login left the count at 2, and the
    ' first failed try of the re-login ended the program as 'dreimal fehlgeschlagen'.
    <Fact>
    Public Sub ReLoginCountsItsOwnThreeTries()
        LoginAsDba(fx)
        Dim before As Integer = Len(LastMessage())
        RunOnSta(Sub()
                     Dim f As New loginF
                     f.Show()
                     Application.DoEvents()
                     For Each pw As String In {"falsch", "falsch", "", "falsch"}
                         If pw = "" Then f.Visible = False : f.Visible = True : Continue For
                         f.txtUsername.Text = "dba"
                         f.txtPassword.Text = pw
                         f.cmdLogin.PerformClick()
                     Next
                     f.Dispose()
                 End Sub)
        Assert.DoesNotContain(ELS_4.LG(1), Mid(LastMessage(), before + 1))
    End Sub

    ' The device list's line in the status bar, which Datei > Drucken prints as the list's title
    ' (Last_Edit), is worded as the first-commit note beside LG(289) words it.
    <Fact>
    Public Sub DeviceListTitleIsWordedAsItsNote()
        LoginForJobs(fx)
        Dim s As String = Nothing
        RunOnSta(Sub()
                     Dim m As els4F = MainWindow()
                     m.Select_tv1("tvlv-geraet_X1", False, False)
                     s = m.sb2.Items(0).Text
                 End Sub)
        Assert.Equal("Es wurden alle Geräte angezeigt.", s)
    End Sub

    ' The heading named the PRO device type in place of its "#", not after it.
    <Fact>
    Public Sub BatteryDialogNamesTheDeviceTypeInItsHeading()
        LoginAsDba(fx)
        Assert.True(DEVICE1.Get_Device_Typen(), "Get_Device_Typen" & vbLf & LastMessage())
        Dim info As String = Nothing
        RunOnSta(Sub()
                     Dim f As New BatteryDepassivF
                     f.LoadForm()
                     info = f.lblInfo.Text
                     f.Dispose()
                 End Sub)
        Assert.Contains(DEVICE1.xDeviceTypen(73), info)
        Assert.DoesNotContain("#", info)
    End Sub

    ' The sets the dialog stored (C6) are what the PRO device pages send (deviceF, SPS1) after a
    ' new start, before the dialog is opened again; the start left them empty.
    <Fact>
    Public Sub BatterySetsStoredAreLoadedAtTheStart()
        LoginAsDba(fx)
        Dim DbError As Boolean
        Dim stored As String = ELS_4.Read_VarConfig(CONSTS.BATTERY_DEPASSIV_PARAMS, DbError)
        Dim sets As String = "0010000000A10010000000A20010000000A30010000000A4"
        Try
            Assert.True(ELS_4.Write_VarConfig(CONSTS.BATTERY_DEPASSIV_PARAMS, ELS4_FCT.AddHk(sets)), LastMessage())
            ELS_4.BattDepassivParams4 = ""
            RunOnSta(Sub() MainWindow())
            Assert.Equal(sets, ELS_4.BattDepassivParams4)
        Finally
            ELS_4.Write_VarConfig(CONSTS.BATTERY_DEPASSIV_PARAMS, ELS4_FCT.AddHk(stored))
        End Try
    End Sub
End Class
