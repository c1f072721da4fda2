Imports System.Data.Odbc
Imports System.IO
Imports els4

' What the master-data dialogs of els4 read, as they read it, on the database of
' scripts/els-db.sh: stammF's row of VStamms by position, deviceF's holiday-calendar list,
' propertiesF's person types and journalF's list.
Public Class FormTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestStammNr As Integer = 9901

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    <Fact>
    Public Sub StammFReadsThePersonRowByPosition()
        LoginAsDba(fx)
        Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, LetzteAenderung_von) values (?, '01', '01', ?, ?, ?, 0, 'DBA')",
             TestStammNr, "7E990199", "Formtest", "Anna")
        Try
            ' stammF's update path (stammF.6.vb): select * from VStamms into ar(1..39)
            Dim A(1, 39) As String
            Dim nRead As Integer, more As Boolean
            Assert.True(ReadXRowsXFields("quadalin.VStamms", "*", STAMM1.WhereStammNr(TestStammNr), "", 39, 1, A, 100, nRead, more, 0, 0), LastMessage())
            Assert.Equal(1, nRead)
            Assert.Equal("01", A(1, 2))
            Assert.Equal("Person", A(1, 3))
            Assert.Equal("01", A(1, 4))
            Assert.Equal("7E990199", A(1, 5))
            Assert.Equal("Formtest", A(1, 8))
            Assert.Equal("Anna", A(1, 9))
            Assert.Equal("DBA", A(1, 38))
            Assert.Equal("0", A(1, 39))
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        End Try
    End Sub

    ' The person dialog as Edit_Stamm opens it: its field arrays indexed as the designer built
    ' them, their events routed to stammF's handlers, and the key check of a validity field. The
    ' FF box (DBA, licensed) sets the person's transponder type to FF (TTYP_UNDEFINIERT) on save;
    ' it read "Rechte auf FF setzen".
    <Fact>
    Public Sub PersonDialogFillsItsFieldArraysAndChecksTheirKeys()
        LoginAsDba(fx)
        Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, LetzteAenderung_von) values (?, '01', '01', ?, ?, ?, 0, 'DBA')",
             TestStammNr, "7E990198", "Formtest", "Anna")
        Dim name As String = Nothing, letter As Boolean, digit As Boolean, badge As Boolean = True, ff As String = Nothing
        Try
            Dim t As New Threading.Thread(
                Sub()
                    Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
                    ELS_4.stammF_loaded = False                 ' this thread's dialog is a new one
                    AddHandler f.Shown, Sub() f.BeginInvoke(
                        Sub()
                            name = If(f.txtEdit(1) Is f._txtEdit_1, f.txtEdit(1).Text, "")
                            ff = f.chkSetToFF.Text
                            Dim key As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                            Dim a As New KeyPressEventArgs("a"c), d As New KeyPressEventArgs("5"c)
                            key.Invoke(f.txtEdit(8), {a})
                            key.Invoke(f.txtEdit(8), {d})
                            letter = Not a.Handled
                            digit = Not d.Handled
                            f.cmdBadge.Enabled = True
                            f.txtEdit(2).Text = "Berta"
                            badge = f.cmdBadge.Enabled
                            f.Unload()
                        End Sub)
                    STAMM1.Edit_Stamm(TestStammNr, "01", False)
                End Sub)
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.IsBackground = True
            t.Start()
            Assert.True(t.Join(60000), "stammF hangs" & vbLf & LastMessage())
            Assert.Equal("Formtest", name)
            Assert.False(letter)
            Assert.True(digit)
            ' txtEdit_TextChanged disables the print buttons until the record is saved
            Assert.False(badge)
            Assert.Equal("Transponder auf FF setzen", ff)
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        End Try
    End Sub

    <Fact>
    Public Sub ListsOfTheDialogsHoldWhatTheirCallersSelect()
        LoginAsDba(fx)
        ' deviceF selects the device's calendar, 0 for a new area, in this list
        Dim cb As New ComboBox
        Assert.True(FEIERTAG1.Get_FTagKalender_cb(cb), LastMessage())
        Assert.True(cb.Items.Count > 0)
        Assert.Equal(0, Compatibility.VB6.GetItemData(cb, 0))
        ' propertiesF shows a type as defined when xFeld(typ, 0) holds its name
        Dim found As Boolean
        Assert.True(STAMM1.Get_Stamm_Typen(found), LastMessage())
        Assert.True(found)
        Assert.Equal("Person", ELS_4.xFeld(1, 0))
        Assert.Equal("", ELS_4.xFeld(2, 0))
    End Sub

    <Fact>
    Public Sub JournalListShowsTheTextAndFiltersOnTheAction()
        LoginAsDba(fx)
        Assert.True(DATABASE.Write_Journal("O", "FormTests", "", "Journaltext", "DBA", 0, True), LastMessage())
        Try
            ' the columns USER1.Get_Journal_lv1 reads and filters on
            Dim DbError As Boolean
            Dim s As String = ELS_4.Get_Field("quadalin.Journal", "Vorgang", "where SQL_Aktion='O' and Vorgang like '%(FormTests)%'", DbError)
            Assert.False(DbError, LastMessage())
            Assert.EndsWith("(FormTests) : Journaltext", s)
        Finally
            Exec("delete from quadalin.Journal where Vorgang like ?", "%(FormTests)%")
        End Try
    End Sub
End Class
