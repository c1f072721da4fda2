Imports elbemex

' The line server's jobs behind its licence check (the demo licence makes the program stop in
' InitProgram). The test prepares what MainInit and InitProgram set before and after the check,
' with the program's own routines, on the database of scripts/els-db.sh, then lets the main loop
' (ONLINE1.DoMainLoop) poll and work the OnlineCmd queue.
Public Class LineServerTests

    Private Shared Function Rows(ByVal xtable As String, ByVal xwhere As String) As Integer
        Dim DbError As Boolean
        Rows = ONLINE1.Get_Count(xtable, xwhere, 0, DbError)
        Assert.False(DbError, "Get_Count " & WSQLLINE.LastSqlError & vbLf & elbemex.My.MyProject.Forms.onlineF.txt1.Text)
    End Function

    <Fact>
    Public Sub TimeZoneCommandIsTakenFromTheQueueAndWorked()
        ' MainInit, before the licence check, and InitProgram's login as the line server's user, for
        ' a line of its own, so other tests' queue rows stay apart; then what follows the licence check
        Dim dir As String = OpenLine(7)
        Try
            Dim err1 As Boolean
            Assert.True(WSQLLINE.Get_DB_I8_VERSION(err1), "WSQLLINE.Get_DB_I8_VERSION")
            ONLINE1.xLG_DB = 1                  ' InitProgram: VarConfig S4 empty
            Assert.True(HISTORY.Read_EventDesc(), "HISTORY.Read_EventDesc")
            Assert.True(ONLINE1.Create_DalbeVio(), "ONLINE1.Create_DalbeVio")
            Assert.True(KDS_MIO.Fill_ZZoneMinuten(-1), "KDS_MIO.Fill_ZZoneMinuten")
            ' InitProgram's last command reads the line's devices (none on line 7, whatever another test read)
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD")

            ' the row 001 writes when a time zone is saved (Send_OnlineCmd "ZE", zeitzoneF)
            WSQLLINE.SQL_ExecSqlStatement("delete from quadalin.OnlineCmd where LineNr=7", 100, False, True)
            Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.OnlineCmd values(null,3,7,now(*),'ZE',0,0,'5')", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Assert.Equal(1, Rows("quadalin.OnlineCmd", "where LineNr=7 and Kommando='ZE'"))

            ' the main loop: the first pass finds no devices, the next polls the queue
            ONLINE1.Counter5 = True
            For i As Integer = 1 To 5
                ONLINE1.DoMainLoop()
            Next
            Assert.Equal(0, Rows("quadalin.OnlineCmd", "where LineNr=7"))
            Assert.Equal(0, Rows("quadalin.OnlineCmd_Failed", "where Kommando='ZE' and Parameter='5'"))
        Finally
            CloseLine(7, dir)
        End Try
    End Sub

    ''' <summary>
    ''' The log window at its default size (onlineF_Load, no size stored), shown and focused as the
    ''' line server runs it: booking lines that wrap at any place are logged and the line goes on
    ''' (Mono's RichTextBox failed in its caret update after putting some of them in).
    ''' </summary>
    <Fact>
    Public Sub BookingLinesAreLoggedAtTheWindowsDefaultSize()
        Dim dir As String = LineFolder(96)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        ' InitProgram (its login and licence check) is not this test's: as if onlineF_Shown had started it
        GetType(onlineF).GetField("InitDone", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, True)
        Try
            f.Show()
            System.Windows.Forms.Application.DoEvents()
            f.txt1.Focus()
            For n As Integer = 1 To 70
                Dim s As String = "Tür 1 [Geräte-Nr.: 1] - Transponder --> OK Relais 1 [Kommen] - " & Left("Mustermann-Lüdenscheid, Maximilian Alexander Johannes Friedrich Wilhelm", n) & " [Stamm-Nr.: 1]"
                f.AddToText(s, 10)
                Assert.Contains(s, f.txt1.Text)
            Next
        Finally
            f.Hide()
            DeleteSetting(ONLINE1.AppTitle)
            System.IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' MainInit's check for a running line server and Start_RALVAVEL's for the line's port server
    ''' look for the window "ELS4 LINE" / "ELS4 PSRV" and the line's number: line 12's is not line 1's.
    ''' </summary>
    <Fact>
    Public Sub LineTwelvesWindowIsNotLineOnes()
        Using f As New System.Windows.Forms.Form With {.Text = "[12] ELS4 PSRV12"}
            f.Show()
            System.Windows.Forms.Application.DoEvents()
            Dim hwnd As Integer
            Assert.True(ONLINE1.FindWindowByEnum("ELS4 PSRV12", hwnd))
            Assert.False(ONLINE1.FindWindowByEnum("ELS4 PSRV1", hwnd))
        End Using
    End Sub

End Class
