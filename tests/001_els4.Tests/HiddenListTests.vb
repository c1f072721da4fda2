Imports System.Threading
Imports els4

' The main window with its second list hidden (Ansicht > Liste anzeigen off, saved as
' els4F_lv2_Ok = 0): a person selected in the first list opens with Bearbeiten > Ändern; its
' Ansicht menu shows the list mode it opened with checked.
Public Class HiddenListTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestStammNr As Integer = 9929

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    <Fact>
    Public Sub PersonOpensWithEditWhileTheSecondListIsHidden()
        LoginWithConfig(fx)
        Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, LetzteAenderung_von) values (?, '01', '01', ?, ?, ?, 0, 'DBA')",
             TestStammNr, "7E992901", "Listtest", "Hanna")
        ' the user's setting, put back as it was found ("?": none saved)
        Dim was As String = GetSetting(ELS_4.AppTitle, "Settings", "els4F_lv2_Ok", "?")
        SaveSetting(ELS_4.AppTitle, "Settings", "els4F_lv2_Ok", "0")
        Dim hidden As Boolean, opened As String = Nothing
        Try
            RunOnSta(
                Sub()
                    ' Personen > Person, the person selected in the first list
                    Dim m As els4F = EditPersonFromMainList(TestStammNr, Sub(f)
                                                                             opened = f.txtEdit(1).Text
                                                                             f.Unload()
                                                                         End Sub)
                    hidden = Not m.mView_lv2Visible.Checked
                End Sub)
        Finally
            If was = "?" Then DeleteSetting(ELS_4.AppTitle, "Settings", "els4F_lv2_Ok") Else SaveSetting(ELS_4.AppTitle, "Settings", "els4F_lv2_Ok", was)
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        End Try
        Assert.True(hidden)
        Assert.True(opened = "Listtest", "no person dialog" & vbLf & LastMessage())
    End Sub

    ' The list mode saved as Details (els4F_lv1_ListMode 3) came back with its toolbar button
    ' checked but no Ansicht item checked, until another mode was chosen.
    <Fact>
    Public Sub AnsichtChecksTheListModeTheWindowOpensWith()
        LoginWithConfig(fx)
        Dim was As String = GetSetting(ELS_4.AppTitle, "Settings", "els4F_lv1_ListMode", "?")
        SaveSetting(ELS_4.AppTitle, "Settings", "els4F_lv1_ListMode", "3")
        Dim details As Boolean
        Try
            RunOnSta(Sub() details = MainWindow().mView_ListMode(3).Checked)
        Finally
            If was = "?" Then DeleteSetting(ELS_4.AppTitle, "Settings", "els4F_lv1_ListMode") Else SaveSetting(ELS_4.AppTitle, "Settings", "els4F_lv1_ListMode", was)
        End Try
        Assert.True(details, LastMessage())
    End Sub
End Class
