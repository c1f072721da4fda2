Imports System.IO
Imports System.Threading
Imports els4

' The six languages of Datei > Sprache: the text files load in each language as MainInit loads
' them (LOAD_LG.LoadTextFile, every number once), and the dialog (languageF) writes the program
' language to els4.ini and applies the section of lg_xx.upd for the database language, recording
' it in S4 of ELS_VarConfig.
Public Class LanguageTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Shared ReadOnly Sections() As String = {"GR", "UK", "NL", "FR", "SP", "IT"}

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    <Fact>
    Public Sub EverySectionHoldsEveryNumberOfGR()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        Dim src As String = ELS_4.AppDir & "..\..\..\..\"
        ' the texts of 002 (ONLINE1.MAX_SZ) and 008 (PSRVTCP1.MAX_SZ) in the same format, and
        ' els4.lg as shipped beside els4.exe
        Dim files() As String = {src & "002_elbemex\src\elbemex.lg", src & "008_ralvavel\src\ralvavel.lg", ELS_4.AppDir & "els4.lg"}
        Dim counts() As Integer = {326, 45, ELS_4.MAX_SZ}
        Dim saved() As String = CType(ELS_4.LG.Clone(), String())
        Try
            For i As Integer = 0 To files.Length - 1
                For Each s As String In Sections
                    Array.Clear(ELS_4.LG, 0, ELS_4.LG.Length)
                    Dim before As Integer = Len(LastMessage())
                    Assert.True(LOAD_LG.LoadTextFile(files(i), s, counts(i)), files(i) & " [" & s & "]" & vbLf & Mid(LastMessage(), before + 1))
                Next
            Next
        Finally
            Array.Copy(saved, ELS_4.LG, saved.Length)
        End Try
    End Sub

    ''' <summary>Shows languageF as Datei > Sprache does and confirms it with program language lg.</summary>
    Private Shared Sub ChooseLanguage(ByVal lg As Integer)
        RunOnSta(Sub()
                     Dim f As languageF = Global.els4.My.MyProject.Forms.languageF
                     ' choosing the program language preselects the same database language
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                 f.optLgPG(lg - 1).Checked = True
                                                                 f.cmdOk.PerformClick()
                                                             End Sub)
                     f.ShowDialog()
                     f.Unload()
                 End Sub)
    End Sub

    <Fact>
    Public Sub SwitchWritesTheSettingAndAppliesTheDatabaseSection()
        Dim DbError As Boolean
        LoginAsDba(fx)
        Dim ini As String = File.ReadAllText(ELS_4.ELS4_Inifile)
        ' as els4F_Shown leaves them on the seeded database: German program and database texts
        ELS_4.xLG_PG = 1
        ELS_4.xLG_DB = 1
        Try
            ChooseLanguage(2)
            Assert.Equal("UK", ELS_4.SearchIniString(ELS_4.ELS4_Inifile, "Settings", "Language", ""))
            Assert.Equal(2, ELS_4.xLG_DB)
            Assert.Equal("2", ELS_4.Read_VarConfig("S4", DbError))
            Assert.Equal("Area", ELS_4.Get_Field("quadalin.Device_Typen", "Beschreibung", "where DeviceTyp='FF'", DbError, False))
            Assert.Equal("Type 0C", ELS_4.Get_Field("quadalin.Device_Typen", "Beschreibung", "where DeviceTyp='0C'", DbError, False))
            ChooseLanguage(1)
            Assert.Equal("GR", ELS_4.SearchIniString(ELS_4.ELS4_Inifile, "Settings", "Language", ""))
            Assert.Equal("1", ELS_4.Read_VarConfig("S4", DbError))
            Assert.Equal("Bereich", ELS_4.Get_Field("quadalin.Device_Typen", "Beschreibung", "where DeviceTyp='FF'", DbError, False))
            Assert.False(DbError, LastMessage())
        Finally
            File.WriteAllText(ELS_4.ELS4_Inifile, ini)
            If ELS_4.xLG_DB <> 1 Then
                ELS_4.xLG_DB = 1
                ELS_4.Update_LGTables()
            End If
            ELS_4.xLG_PG = 1
        End Try
    End Sub
End Class
