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
End Class
