Imports els4

' The device dialog (Konfiguration > Geräte / Aktive Geräte, a double click on a device row runs
' Edit_Device) walked as a user reads it, behind the demo licence.
Public Class DeviceDialogTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>
    ''' The heading of a device opened for editing tells so (els4.lg 200, as 998 does for an area
    ''' or a modem); it read "… wird geschrieben …" while nothing was written. The SPS page names
    ''' the unit of its four times (els4.lg 0225 beside each field, 24 pixels wide) whole; it read
    ''' "Seku".
    ''' </summary>
    <Fact>
    Public Sub EditedDeviceIsHeadedAsEdited()
        LoginForJobs(fx)
        Dim nr As Integer
        Assert.True(DEVICE1.Insert_Device_Dummy("32", "0000B013", "W13 Dialog", 1, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
        Dim heading As String = Nothing
        Dim cut As New List(Of String)
        Try
            RunOnSta(Sub() EditDevice(nr, Sub(f)
                                              heading = f.lblAction.Text
                                              For i As Integer = 25 To 28
                                                  Dim l As Label = f.lblEdit(i)
                                                  If l.Text = "" OrElse TextRenderer.MeasureText(l.Text, l.Font, Size.Empty, TextFormatFlags.NoPadding).Width > l.Width Then cut.Add(i & ": " & l.Text)
                                              Next
                                          End Sub))
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
        End Try
        Assert.Equal("W13 Dialog bearbeiten", heading)
        Assert.Empty(cut)
    End Sub

    ''' <summary>
    ''' A Butler radio reader's (16) first two boxes on its Butler page are its two modes, one or
    ''' the other (chkOnlineCardread_CheckStateChanged: "BUT Teleterm Index=0 Button Index=1"; Send
    ''' writes them as mode 2 and 1 at address 57); they read "Leser aktiv" / "Ausgänge aktiv", and
    ''' ticking the second unticked the first. The page is shown with the licence's database option
    ''' (ELSDB_ONLINE1).
    ''' </summary>
    <Fact>
    Public Sub ButlerReaderNamesItsTwoModes()
        LoginForJobs(fx)
        Dim nr As Integer
        Assert.True(DEVICE1.Insert_Device_Dummy("16", "0000B016", "W10 Butler", 1, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
        Dim boxes As String = Nothing, online As Boolean = ELS_4.ELSDB_ONLINE1
        Try
            ELS_4.ELSDB_ONLINE1 = True          ' as Get_ELS_Config sets it without the demo licence
            RunOnSta(Sub() EditDevice(nr, Sub(f) boxes = f.chkOnlineCardread(0).Text & "|" & f.chkOnlineCardread(1).Text))
        Finally
            ELS_4.ELSDB_ONLINE1 = online
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
        End Try
        Assert.Equal("Teleterm|Button", boxes)
    End Sub

    ''' <summary>
    ''' The configuration page of a Pro cylinder shows the times its row keeps: DX_S4 and DX_I4 are
    ''' numbers whose hex digits hold them (as Config_PRO_IO sends them: hex0 of 4 and 8 places),
    ''' here 1283 = &amp;H0503 (Ablauf 5, Expertensperre 3) and 50661890 = &amp;H03050A02 (Pulssperre 5);
    ''' the page read the decimal digits as hex (18, 131, 102).
    ''' </summary>
    <Fact>
    Public Sub ProCylinderPageShowsItsStoredTimes()
        LoginForJobs(fx)
        Const nr As Integer = 10815
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'41','0000EA06',null,'127.0.0.1','1','R2 PRO',0,1000,1,0,0,0,null,1283,0,0,0,50661890,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Dim shown As String() = Nothing
        Try
            RunOnSta(Sub() EditDevice(nr, Sub(f) shown = {f.txtEdit(8).Text, f.txtEdit(12).Text, f.txtEdit(9).Text}))
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        Assert.Equal({"5", "3", "5"}, shown)
    End Sub

    ''' <summary>
    ''' An ACM V3 door whose event mode the line server found set (SP_EreigLogs' 16th place: F the
    ''' event mode, 0 the edge mode; its mark is shown in these two modes only) names the mode on
    ''' its mark: the edge mode read "Konfiguriert (nein)".
    ''' </summary>
    <Fact>
    Public Sub EventModeMarkNamesTheMode()
        LoginForJobs(fx)
        Const nr As Integer = 11605
        Dim tips As New List(Of String)
        Try
            For Each flag As String In {"F", "0"}
                Exec("delete from quadalin.Devices where DeviceNr=?", nr)
                Exec("insert into quadalin.Devices values(?,'3F','00011605',null,'127.0.0.1','1','h6 Modus',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,?,repeat('1',256),now(),'DBA',0)", nr, "111111111111111" & flag)
                RunOnSta(Sub() EditDevice(nr, Sub(f) tips.Add(If(f.picSF.Visible, Trim(f.ToolTip1.GetToolTip(f.picSF)), "-"))))
            Next
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        Assert.Equal({"Konfiguriert (EV-Modus)", "Konfiguriert (Edge-Modus)"}, tips)
    End Sub

    ''' <summary>
    ''' With the licence's line option (ELSLINE_ONLINE2, set as Get_ELS_Config sets it) a Pro RF
    ''' cylinder's "Verbindung testen / Batterie ?" shows the battery the line server keeps (OnlineStat:
    ''' state and level packed in the first byte, here state 2 at 79 %, shown at its fixed step); the
    ''' button showed nothing (the line takes no "Q" from the dialog) and the text read "Leser 2".
    ''' </summary>
    <Fact>
    Public Sub ProRfCylinderConnectionTestShowsTheBattery()
        LoginForJobs(fx)
        Const nr As Integer = 16310
        Exec("delete from quadalin.OnlineStat where DeviceNr=?", nr)
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'4B','000163B0',null,'127.0.0.1','1','k3 RF',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        Exec("insert into quadalin.OnlineStat values(?,now(),'B2FF',null)", nr)
        Dim shown As String = Nothing
        ELS_4.ELSLINE_ONLINE2 = True
        Try
            RunOnSta(Sub() EditDevice(nr, Sub(f)
                                              ' the demo licence keeps the button disabled (Buttons_Enable): run what it runs
                                              GetType(deviceF).GetMethod("cmdGetVersion_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdGetVersion, EventArgs.Empty})
                                              shown = f.cmdGetVersion.Text & "|" & f.lblEdit(5).Text & "|" & f.lblEdit(6).Text & "|" & f.txtEdit(4).Text
                                          End Sub))
        Finally
            ELS_4.ELSLINE_ONLINE2 = False
            Exec("delete from quadalin.OnlineStat where DeviceNr=?", nr)
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        End Try
        ' the bar: 6 of its 64 strokes (state 2 shows 10 %)
        Assert.Equal("&Verbindung testen / Batterie ?|Batterie :|Batteriestatus 2|" & New String("|"c, 6), shown)
    End Sub

End Class
