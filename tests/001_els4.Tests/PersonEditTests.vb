Imports System.Threading
Imports els4

' A person edited from the main window's list (Bearbeiten > Ändern): after OK the list shows the
' saved name. The label between the validity's start and end fits its text (it showed 'Gült').
' Kopieren offers the person's data first (ChooseCopy's first entry, the name, fields, card number,
' validity and remark Einfügen writes; it read 'Personentyp ändern'). The group lists head the group's
' number apart from its code (both read 'Gruppe'). A double-click on the transponder's label opens its
' history with the transponder named above the list (the line stayed empty). The journal keeps the
' whole change, a long remark and the card number after it (it was cut at 250 characters).
Public Class PersonEditTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestStammNr As Integer = 9931

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    <Fact>
    Public Sub EditedNameShowsInTheMainList()
        LoginWithConfig(fx)
        Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, Gueltig_von, Gueltig_bis, LetzteAenderung_von) values (?, '01', '01', ?, ?, ?, 0, ?, ?, 'DBA')",
             TestStammNr, "7E993101", "Editprobe", "Hanna", New Date(2020, 1, 1), New Date(2099, 12, 31, 23, 59, 0))
        Dim saved As String = Nothing, listed As String = Nothing, bis As String = Nothing, bisCut As Boolean = True, copied As String = Nothing, grpNr As String = Nothing, histInfo As String = Nothing, journal As String = Nothing
        Try
            RunOnSta(
                Sub()
                    Dim m As els4F = EditPersonFromMainList(TestStammNr, Sub(f)
                                                                             bis = f.lblEdit(8).Text
                                                                             grpNr = f._lvGroup_0.Columns(1).Text
                                                                             Dim h As xxxhistoryF = Global.els4.My.MyProject.Forms.xxxhistoryF
                                                                             AddHandler h.Shown, Sub() h.BeginInvoke(Sub()
                                                                                                                         histInfo = h.lblInfo.Text
                                                                                                                         h.cmdEsc.PerformClick()
                                                                                                                     End Sub)
                                                                             GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.lblEdit(5), New Object() {EventArgs.Empty})
                                                                             bisCut = TextRenderer.MeasureText(bis, f.lblEdit(8).Font, Size.Empty, TextFormatFlags.NoPadding).Width > f.lblEdit(8).Width
                                                                             Dim tm As System.Windows.Forms.Timer = AnswerMessageBoxes(Function(t) DialogResult.Cancel,
                                                                                 Sub(w)
                                                                                     Dim c As listselF = TryCast(w, listselF)
                                                                                     If c Is Nothing OrElse copied IsNot Nothing Then Return
                                                                                     copied = CStr(c.lstSelect.Items(0))
                                                                                     c.cmdEsc.PerformClick()
                                                                                 End Sub)
                                                                             f.cmdCopy.PerformClick()
                                                                             tm.Stop()
                                                                             f.txtEdit(1).Text = "Neuname"
                                                                             f.txtBemerk.Text = New String("x"c, 240)
                                                                             f.txtEdit(6).Text = "993101"
                                                                             f.cmdOk.PerformClick()
                                                                             saved = CStr(f.Tag)
                                                                             If saved <> "ok" Then f.Unload()
                                                                         End Sub)
                    Application.DoEvents()
                    For Each it As ListViewItem In m.lv1.ListItems
                        If it.Name.EndsWith("_" & TestStammNr) Then listed = it.Text
                    Next
                End Sub)
            Dim DbError As Boolean
            journal = ELS_4.Get_Field("quadalin.Journal", "Vorgang", "where Vorgang like '%Editprobe, Hanna [[]Person: " & TestStammNr & "]%'", DbError, False)
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Editprobe, Hanna [[]Person: " & TestStammNr & "]%")
        End Try
        Assert.True(saved = "ok", "not saved" & vbLf & LastMessage())
        Assert.EndsWith(" -> 993101", journal)
        Assert.Equal("Neuname, Hanna", listed)
        Assert.False(bisCut, bis)
        Assert.Equal("Personendaten", copied)
        Assert.Equal("Gruppen-Nr", grpNr)
        Assert.StartsWith("Transponder : 01.7E993101", histInfo)
    End Sub
End Class
