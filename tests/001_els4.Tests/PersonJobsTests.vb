Imports System.IO
Imports System.Threading
Imports els4

' The person jobs of els4 as their buttons run them: a photo too large to store as it is, stored
' from the person dialog (the form letter and the badge are printed in PrintTests).
Public Class PersonJobsTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    Private Sub Login()
        LoginAsDba(fx)
        Assert.True(ELS_4.Get_ELS_Config(), "Get_ELS_Config" & vbLf & LastMessage())
    End Sub

    Private Shared Sub AddPerson(ByVal StammNr As Integer, ByVal Name As String)
        Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, Gueltig_von, Gueltig_bis, LetzteAenderung_von, ST_S1, gesperrt) values (?, '01', '01', ?, ?, 'Berta', 0, ?, ?, 'DBA', 1, 0)",
             StammNr, "7E99" & StammNr, Name, New Date(2020, 1, 1), New Date(2099, 12, 31, 23, 59, 0))
        ELS_4.stamm.StammTyp.Value = "01"
    End Sub

    <Fact>
    Public Sub LargePhotoIsStoredAsShown()
        Const StammNr As Integer = 9964
        Login()
        AddPerson(StammNr, "Fotoprobe")
        ' a photo file over the 32 KB that the person's picture row takes, as the file dialog picks it
        Dim photo As String = Path.Combine(Path.GetTempPath(), "wc-fotoprobe.png")
        Using bmp As New Bitmap(300, 300)
            Dim rnd As New Random(7)
            For x As Integer = 0 To 299
                For y As Integer = 0 To 299
                    bmp.SetPixel(x, y, Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256)))
                Next
            Next
            bmp.Save(photo, Imaging.ImageFormat.Png)
        End Using
        Dim saved As String = Nothing, DbError As Boolean
        ' the file the dialog renders the photo into, left from no earlier run
        File.Delete(Replace(ELS_4.AppDir & ELS_4.TS_SESSION_ID & "PicData1.$$$", "\", "/"))
        Try
            RunOnSta(Sub()
                         ' the picture as the person dialog takes it from the file dialog, then OK
                         EditPersonFromMainList(StammNr, Sub(f)
                                                             Assert.True(STAMM1.Load_Picture(f.picTemp, f.picUser, photo, False))
                                                             f.picUser.Visible = True : f.picUser.Tag = photo
                                                             f.cmdOk.PerformClick()
                                                             saved = CStr(f.Tag)
                                                             If saved <> "ok" Then f.Unload()
                                                         End Sub)
                     End Sub)
            Assert.True(saved = "ok", "not saved" & vbLf & LastMessage())
            ' stored as the dialog shows it, not as an empty picture
            Assert.True(ELS_4.Get_Count("quadalin.Stamm_PicData", "where StammNr=" & StammNr & " and picfile_len > 0", 0, DbError) = 1, LastMessage())
        Finally
            Exec("delete from quadalin.Stamm_PicData where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%[Person: " & StammNr & "]%")
            File.Delete(photo)
        End Try
    End Sub
End Class
