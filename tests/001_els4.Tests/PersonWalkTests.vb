Imports System.IO
Imports System.Threading
Imports els4

' The person jobs walked from the main window: Personen > Suchen, Bearbeiten > Ändern of several persons.
Public Class PersonWalkTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>
    ''' Personen > Suchen, "Suchen in: Personalnummer" and a number with a wildcard (998%): the
    ''' search dialog lists the persons, as SQL Anywhere takes LIKE on the integer StammNr, instead
    ''' of the database's error on "StammNr like '998%'". Two found and none chosen yet, its button
    ''' reads Suchen (and searches again); it kept "Übernehmen", as the list's code that takes the
    ''' selection away gave no ClickX (skctrl4 ctrl_lst).
    ''' </summary>
    <Fact>
    Public Sub PersonnelNumberWithWildcardIsFound()
        Const StammNr As Integer = 9983
        LoginWithConfig(fx)
        For Each nr As Integer In {StammNr, 9986}
            Exec("delete from quadalin.Stamms where StammNr=?", nr)
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, Gueltig_von, Gueltig_bis, LetzteAenderung_von, ST_S1, gesperrt) values (?, '01', '01', ?, 'Suchprobe', 'Ida', 0, ?, ?, 'DBA', 1, 0)",
                 nr, "7E99" & nr, New Date(2020, 1, 1), New Date(2099, 12, 31, 23, 59, 0))
        Next
        Dim found As New List(Of String), chosen As Integer, caption As String = Nothing
        Try
            File.Delete(ELS_4.AppDir & "els4.err")
            RunOnSta(Sub()
                         Dim m As els4F = ShowPersonList()
                         ELS_4.searchstammF_loaded = False
                         Dim s As searchstammF = Global.els4.My.MyProject.Forms.searchstammF
                         AddHandler s.Shown, Sub() s.BeginInvoke(Sub()
                                                                     s.cb1.ListIndex = 2        ' Personalnummer
                                                                     s.txt1(0).Text = "998%"
                                                                     s.cmdOk.PerformClick()
                                                                     For Each it As Object In s.lstFound.Items
                                                                         found.Add(it.ToString())
                                                                     Next
                                                                     chosen = s.lstFound.SelectedItems.Count
                                                                     caption = s.cmdOk.Text
                                                                     s.cmdEsc.PerformClick()
                                                                 End Sub)
                         m.mStamm_Search.PerformClick()
                     End Sub)
        Finally
            Exec("delete from quadalin.Stamms where StammNr in (?, 9986)", StammNr)
        End Try
        Assert.True(found.Contains(StammNr & " - Suchprobe, Ida"), String.Join(vbLf, found) & vbLf & LastMessage())
        Assert.Equal(2, found.Count)
        Assert.Equal(0, chosen)
        Assert.Equal(ELS_4.LG(583), caption)
    End Sub

    ''' <summary>
    ''' Two persons selected in the main list and Bearbeiten > Ändern: the options dialog's first
    ''' option opens the rights editor of the selected persons (granteditF, "Rechte bearbeiten: ..."),
    ''' and its text says so; it read "Gruppe entfernen"; its line asks for the devices and a time zone
    ''' (it told of a double-click on a time zone, which does nothing there). Vornamen ändern journals each person's new
    ''' first name as such; it journaled "Idaneu entfernt".
    ''' </summary>
    <Fact>
    Public Sub OptionsForSeveralPersonsSayWhatTheyDo()
        LoginWithConfig(fx)
        Dim nrs() As Integer = {9984, 9985}
        For Each nr As Integer In nrs
            Exec("delete from quadalin.Stamms where StammNr=?", nr)
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, Gueltig_von, Gueltig_bis, LetzteAenderung_von, ST_S1, gesperrt) values (?, '01', '01', ?, 'Optionprobe', 'Ida', 0, ?, ?, 'DBA', 1, 0)",
                 nr, "7E99" & nr, New Date(2020, 1, 1), New Date(2099, 12, 31, 23, 59, 0))
        Next
        Dim door As Integer = DeviceRow("32", "0000E984", "Optiontuer")
        Dim opt As String = Nothing, editor As String = Nothing, journaled As String = Nothing, info As String = Nothing
        Try
            RunOnSta(Sub()
                         Dim m As els4F = ShowPersonList()
                         For Each it As ListViewItem In m.lv1.ListItems
                             If nrs.Any(Function(nr) it.Name.EndsWith("_" & nr)) Then it.Selected = True
                         Next
                         m.lv1.DoClick()
                         Dim o As optionstammF = Global.els4.My.MyProject.Forms.optionstammF
                         Dim g As granteditF = Global.els4.My.MyProject.Forms.granteditF
                         AddHandler g.Shown, Sub() g.BeginInvoke(Sub()
                                                                     editor = g.Text
                                                                     info = g.lblInfo.Text
                                                                     g.cmdEsc.PerformClick()
                                                                 End Sub)
                         AddHandler o.Shown, Sub() o.BeginInvoke(Sub()
                                                                     opt = o.optStamm(0).Text
                                                                     o.optStamm(0).Checked = True
                                                                     o.cmdOk.PerformClick()
                                                                     o.optStamm(5).Checked = True
                                                                     o.txtEdit.Text = "Idaneu"
                                                                     ELS_4.AUTO_DB_BACKUP = False        ' the question is shown and answered Yes
                                                                     Dim tm As System.Windows.Forms.Timer = AnswerMessageBoxes(Function(t) DialogResult.Yes)
                                                                     o.cmdOk.PerformClick()
                                                                     tm.Stop()
                                                                     ELS_4.AUTO_DB_BACKUP = True
                                                                     o.cmdEsc.PerformClick()
                                                                 End Sub)
                         m.mEdit_EditMode_Edit.PerformClick()
                         PumpUntil(Function() editor IsNot Nothing AndAlso Not o.Visible, 30)
                     End Sub)
            Dim DbError As Boolean
            journaled = ELS_4.Get_Field("quadalin.Journal", "Vorgang", "where Vorgang like '%Optionprobe%Idaneu'", DbError, False)
        Finally
            ELS_4.AUTO_DB_BACKUP = True
            For Each nr As Integer In nrs
                Exec("delete from quadalin.Stamm_History where StammNr=?", nr)
                Exec("delete from quadalin.Stamms where StammNr=?", nr)
            Next
            Exec("delete from quadalin.Devices where DeviceNr=?", door)
            Exec("delete from quadalin.Device_History where DeviceNr=?", door)
            Exec("delete from quadalin.Journal where Vorgang like ? or Vorgang like ?", "%Optiontuer%", "%Optionprobe%")
        End Try
        Assert.True(editor IsNot Nothing, opt & vbLf & LastMessage())
        Assert.StartsWith(opt & ":", editor)
        Assert.Equal("Bitte die Geräte und eine Zeitzone auswählen.", info)
        Assert.EndsWith(" : Vorname: Idaneu", journaled)
    End Sub
End Class
