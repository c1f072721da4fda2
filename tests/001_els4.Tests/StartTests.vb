Imports System.Data.Odbc
Imports System.IO
Imports System.Threading
Imports els4

' The start of els4 as My.Application runs it (ELS_4.MainInit with els4.ini, els4.lg and
' OEMANSI.DAT beside the exe), the login of loginF (ConnectAsUser under a connection name of
' its own) and the jobs els4F_Shown runs after it, on the database of scripts/els-db.sh
' (DSN els4db-els4, operator DBA with password SQL).
' What the tests of els4 share: the program's last message (els4.err, where MsgBox1 writes
' while AUTO_DB_BACKUP is set), a statement run as DBA on the database of scripts/els-db.sh, the
' login as DBA, a job run on an STA thread of its own, a person or a group opened from the main list,
' a test group deleted, the event history run and the upgrade dialog tried.
Public Module Els4Test
    Public Function LastMessage() As String
        Dim f As String = ELS_4.AppDir & "els4.err"
        If Not File.Exists(f) Then Return ""
        Return File.ReadAllText(f)
    End Function

    Public Sub Exec(ByVal q As String, ByVal ParamArray p() As Object)
        Using cn As New OdbcConnection("DSN=els4db-els4;UID=dba;PWD=SQL")
            cn.Open()
            Using c As New OdbcCommand(q, cn)
                For Each v As Object In p
                    c.Parameters.AddWithValue("p", v)
                Next
                c.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>DBA logs in, as loginF does after MainInit.</summary>
    Public Sub LoginAsDba(ByVal fx As StartFixture)
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        Dim locked As Boolean
        ELS_4.bediener = "DBA"
        DATABASE.DisconnectUser()
        DATABASE.UserConnName = DATABASE.ConnectionName()
        Assert.True(DATABASE.ConnectAsUser("DBA", "SQL", 0, locked), "ConnectAsUser " & DATABASE.LastSqlError & vbLf & LastMessage())
    End Sub

    ''' <summary>LoginAsDba and the licence row read (Get_ELS_Config), as els4F_Shown reads it.</summary>
    Friend Sub LoginWithConfig(ByVal fx As StartFixture)
        LoginAsDba(fx)
        Assert.True(ELS_4.Get_ELS_Config(), "Get_ELS_Config" & vbLf & LastMessage())
    End Sub

    ''' <summary>
    ''' LoginWithConfig and what els4F_Shown reads after its licence checks: the event texts, the
    ''' device types and the device communication's driver.
    ''' </summary>
    Friend Sub LoginForJobs(ByVal fx As StartFixture)
        LoginWithConfig(fx)
        ELS_4.xLG_DB = 1                                ' S4 of ELS_VarConfig, seeded 1
        Assert.True(HISTORY1.Read_EventDesc(), "Read_EventDesc" & vbLf & LastMessage())
        Assert.True(DEVICE1.Get_Device_Typen(), "Get_Device_Typen" & vbLf & LastMessage())
        If DC.dalbevio Is Nothing Then Assert.True(DC.Create_DalbeVio())
        DC.dalbevio.CommObject = DC.xComm1
        DC.dalbevio.SockObject = DC.xSock1
    End Sub

    ''' <summary>Starts devsim with args; with a pseudo-terminal its path is returned in pty.</summary>
    Public Function StartSim(ByVal args As String, ByRef pty As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(New Uri(GetType(StartFixture).Assembly.CodeBase).LocalPath), "devsim.exe") & """ " & args)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Dim s As String = sim.StandardOutput.ReadLine()
        If s IsNot Nothing AndAlso s.StartsWith("pty ") Then pty = Mid(s, 5) : s = sim.StandardOutput.ReadLine()
        Assert.Equal("ready", s)
        Return sim
    End Function

    Public Sub StopSim(ByVal sim As Process)
        sim.StandardInput.WriteLine("quit")
        If Not sim.WaitForExit(5000) Then sim.Kill()
    End Sub

    ''' <summary>A line to devsim's console ("show" unless given) and what it prints up to its "ok".</summary>
    Public Function Show(ByVal sim As Process, Optional ByVal line As String = "show") As List(Of String)
        Dim r As New List(Of String)
        sim.StandardInput.WriteLine(line)
        Do
            Dim s As String = sim.StandardOutput.ReadLine()
            If s Is Nothing OrElse s = "ok" Then Exit Do
            r.Add(s)
        Loop
        Return r
    End Function

    ''' <summary>A file dialog (Mono's, shown) answered as a user answers it: the file typed in, then
    ''' its button (open/save, or cancelButton) clicked.</summary>
    Friend Sub AnswerFileDialog(ByVal d As FileDialog, ByVal file As String, Optional ByVal button As String = "openSaveButton")
        Dim bf As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        CType(GetType(FileDialog).GetField("fileNameComboBox", bf).GetValue(d), ComboBox).Text = file
        CType(GetType(FileDialog).GetField(button, bf).GetValue(d), Button).PerformClick()
    End Sub

    ''' <summary>The selection dialog (selectF, a new one on this thread) answered, when shown, with the item of that key chosen.</summary>
    Friend Function ChooseInSelect(ByVal key As String) As selectF
        ELS_4.selectF_loaded = False
        Dim s As selectF = Global.els4.My.MyProject.Forms.selectF
        AddHandler s.Shown, Sub() s.BeginInvoke(Sub()
                                                   For Each it As ListViewItem In s.lvSelect.ListItems
                                                       it.Selected = (it.Name = key)
                                                   Next
                                                   s.cmdOK.PerformClick()
                                               End Sub)
        Return s
    End Function

    ''' <summary>A device row as the new-device path inserts it, made once and kept.</summary>
    Public Function DeviceRow(ByVal typ As String, ByVal snr As String, ByVal desc As String, Optional ByVal status As Integer = 1) As Integer
        Dim DbError As Boolean
        Dim nr As Integer = CInt(Val(ELS_4.Get_Field("quadalin.Devices", "DeviceNr", "where DeviceTyp='" & typ & "' and DeviceSerienNr='" & snr & "'", DbError)))
        If nr = 0 Then Assert.True(DEVICE1.Insert_Device_Dummy(typ, snr, desc, status, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
        Return nr
    End Function

        ''' <summary>
    ''' RunOnSta with each message box the job shows read into messages and answered with answer;
    ''' other forms go to other.
    ''' </summary>
    Public Sub RunOnSta(ByVal messages As List(Of String), ByVal answer As DialogResult, ByVal job As ThreadStart, Optional ByVal other As Action(Of Form) = Nothing)
        RunOnSta(Sub()
                     Dim tm As System.Windows.Forms.Timer = AnswerMessageBoxes(Function(text)
                                                                                   messages.Add(text)
                                                                                   Return answer
                                                                               End Function, other)
                     Try
                         job()
                     Finally
                         tm.Stop()
                     End Try
                 End Sub)
    End Sub

    ''' <summary>Runs a job that shows (modal) forms on an STA thread of its own.</summary>
    Public Sub RunOnSta(ByVal job As ThreadStart)
        Dim ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    job()
                                Catch e As Exception
                                    ex = e
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Assert.True(t.Join(120000), "job hangs" & vbLf & LastMessage())
        If ex IsNot Nothing Then Throw New Exception("job failed", ex)
    End Sub

    ''' <summary>The main window opened on this thread (a new one), as loginF shows it after the login.</summary>
    Friend Function MainWindow() As els4F
        Dim m As els4F = Global.els4.My.MyProject.Forms.els4F
        ELS_4.els4F_loaded = False
        m.Show()
        Application.DoEvents()
        Return m
    End Function

    ''' <summary>The main window (MainWindow), the tree's node clicked and the row of rowText clicked in its first list.</summary>
    Friend Function ShowMainList(ByVal node As String, ByVal rowText As String) As els4F
        Dim m As els4F = MainWindow()
        m.tv1.NodeSelect(m.tv1.FindNode(node))
        m.tv1.DoClick()
        For Each it As ListViewItem In m.lv1.ListItems
            If it.Text = rowText Then it.Selected = True : it.Focused = True
        Next
        m.lv1.DoClick()
        Return m
    End Function

    ''' <summary>The main window (MainWindow) and Personen > Person clicked.</summary>
    Friend Function ShowPersonList() As els4F
        Dim m As els4F = MainWindow()
        m.tv1.FindNode("tvlv-trspndr").Expand()
        m.tv1.NodeSelect(m.tv1.FindNode("tvlv-trspndr_01"))
        m.tv1.DoClick()
        Return m
    End Function

    ''' <summary>
    ''' The person list (ShowPersonList), the person StammNr selected in the first list and
    ''' Bearbeiten > Ändern; onShown runs in the person dialog as it shows, and the window is
    ''' returned after it ran (or 30 s).
    ''' </summary>
    Friend Function EditPersonFromMainList(ByVal StammNr As Integer, ByVal onShown As Action(Of stammF)) As els4F
        Dim m As els4F = ShowPersonList()
        For Each it As ListViewItem In m.lv1.ListItems
            If it.Name.EndsWith("_" & StammNr) Then it.Selected = True : it.Focused = True
        Next
        m.lv1.DoClick()
        Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
        ELS_4.stammF_loaded = False
        EditInMainWindow(m, f, onShown, 30)
        Return m
    End Function

    ''' <summary>
    ''' Bearbeiten > Ändern in the main window m; onShown runs in the dialog f as it shows, and this
    ''' returns after it ran (or the seconds).
    ''' </summary>
    Private Sub EditInMainWindow(Of T As Form)(ByVal m As els4F, ByVal f As T, ByVal onShown As Action(Of T), ByVal seconds As Integer)
        Dim ran As Boolean
        AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                    onShown(f)
                                                    ran = True
                                                End Sub)
        m.mEdit_EditMode_Edit.PerformClick()
        PumpUntil(Function() ran, seconds)
    End Sub

    ''' <summary>
    ''' The group groupName clicked in Konfiguration > Gruppen (ShowMainList) and Bearbeiten > Ändern;
    ''' onShown runs in the group dialog as it shows, and the dialog is gone after it ran (or 20 s).
    ''' </summary>
    Friend Sub EditGroupFromMainList(ByVal groupName As String, ByVal onShown As Action(Of gruppeF))
        Dim m As els4F = ShowMainList("tvlv-gruppe", groupName)
        Dim f As gruppeF = Global.els4.My.MyProject.Forms.gruppeF
        ELS_4.gruppeF_loaded = False                ' this thread's dialog is a new one
        ELS_4.stammF_loaded = False                 ' and so is the person dialog whose lists gruppeF_Load copies
        EditInMainWindow(m, f, onShown, 20)
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Deletes a test group with its member's rights, its areas with the doors in them, its member
    ''' and its time zone (of the zone's text).
    ''' </summary>
    Friend Sub DeleteTestGroup(ByVal GruppenNr As Integer, ByVal StammNr As Integer, ByVal ZoneNr As Integer, ByVal zoneText As String,
                               ByVal areas() As Integer, ByVal ParamArray doors() As Integer)
        Exec("delete from quadalin.Device_Rechte where StammNr=?", StammNr)
        Exec("delete from quadalin.Gruppen_Zuordnung where GruppenNr=?", GruppenNr)
        Exec("delete from quadalin.Device_GpZuordnung where GruppenNr=?", GruppenNr)
        Exec("delete from quadalin.Gruppen where GruppenNr=?", GruppenNr)
        For Each a As Integer In areas
            Exec("delete from quadalin.Device_Zuordnung where HandheldNr=?", a)
        Next
        For Each d As Integer In areas.Concat(doors)
            Exec("delete from quadalin.Devices where DeviceNr=?", d)
        Next
        Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=? and Beschreibung=?", ZoneNr, zoneText)
    End Sub

    ''' <summary>
    ''' Journal > Ereignis-Historie (els4F.6.vb) over a new main window (MainWindow): onSearch runs in
    ''' its search dialog as it shows, onShown in the history a second after it shows; then the
    ''' history unloads, and this thread's window is gone with it, whatever its Unload left.
    ''' </summary>
    Friend Sub RunHistory(ByVal onSearch As Action(Of searchF), ByVal onShown As Action(Of historyF))
        Try
            MainWindow()
            HISTORY1.historyFX(0) = New historyF()
            Dim h As historyF = HISTORY1.historyFX(0)
            Dim s As searchF = Global.els4.My.MyProject.Forms.searchF
            ELS_4.searchF_loaded = False                ' this thread's search is a new one
            AddHandler s.Shown, Sub() s.BeginInvoke(Sub() onSearch(s))
            Dim w As New System.Windows.Forms.Timer With {.Interval = 1000}
            AddHandler w.Tick, Sub()
                                   w.Stop()
                                   onShown(h)
                                   h.Unload()
                               End Sub
            AddHandler h.Shown, Sub() w.Start()
            HISTORY1.xLfdNr = -1
            h.Tag = "0"
            Application.Run(h)
        Finally
            HISTORY1.historyFX_loaded(0) = False
            HISTORY1.historyFX(0) = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Konfiguration > Upgrade (upgradeF) with a serial and a name typed in, OK, then Abbrechen; the
    ''' label of the serial's field is returned.
    ''' </summary>
    Friend Function TryUpgrade(ByVal serial As String, ByVal name As String) As String
        Dim label As String = Nothing
        RunOnSta(Sub()
                     Dim f As New upgradeF
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                 label = f.lblUpg(0).Text
                                                                 f.txtUpg(0).Text = serial
                                                                 f.txtUpg(1).Text = name
                                                                 f.cmdOk.PerformClick()
                                                                 f.cmdEsc.PerformClick()
                                                             End Sub)
                     f.ShowDialog()
                     f.Dispose()
                 End Sub)
        Return label
    End Function

    ''' <summary>
    ''' Starts a timer of this thread that answers each message box shown (Mono's MessageBoxForm)
    ''' with answer of its text, every 300 ms; each other open form goes to other.
    ''' </summary>
    Friend Function AnswerMessageBoxes(ByVal answer As Func(Of String, DialogResult), Optional ByVal other As Action(Of Form) = Nothing) As System.Windows.Forms.Timer
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler tm.Tick, Sub()
                                For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                    If w.GetType().Name = "MessageBoxForm" Then
                                        w.DialogResult = answer(CStr(w.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(w)))
                                    ElseIf other IsNot Nothing Then
                                        other(w)
                                    End If
                                Next
                            End Sub
        tm.Start()
        Return tm
    End Function

    ''' <summary>Runs this thread's messages until done() or the seconds have passed.</summary>
    Friend Sub PumpUntil(ByVal done As Func(Of Boolean), ByVal seconds As Integer)
        Dim until As Date = Now.AddSeconds(seconds)
        Do While Not done() AndAlso Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' The device dialog of device nr, opened as a double click on its row opens it (Edit_Device,
    ''' a new dialog on this thread): onShown runs in it as it shows, then it is closed.
    ''' </summary>
    Friend Sub EditDevice(ByVal nr As Integer, ByVal onShown As Action(Of deviceF))
        ELS_4.deviceF_loaded = False
        Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
        AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                   onShown(f)
                                                   f.Unload()
                                               End Sub)
        DEVICE1.Edit_Device(nr)
    End Sub
End Module

Public Class StartFixture
    Public ReadOnly Started As Boolean
    ' MainInit runs once a process, as in the program; the fixture of each test class shares it.
    Private Shared StartedOnce As Boolean?

    Public Sub New()
        If StartedOnce.HasValue Then Started = StartedOnce.Value : Return
        ' MainInit shows its splash form and, on a failure, a message box; it runs on an STA
        ' thread of its own so that a message box fails the test instead of blocking the run.
        Dim ok As Boolean
        Dim t As New Thread(Sub() ok = ELS_4.MainInit("/NOCHECK"))
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Started = t.Join(120000) AndAlso ok
        StartedOnce = Started
        ' from here on the program's messages go to els4.err instead of a dialog
        ELS_4.AUTO_DB_BACKUP = True
    End Sub
End Class

Public Class StartTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    <Fact>
    Public Sub StartReadsItsFilesAndFindsTheDatabase()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        ' every text of [GR] and the server of els4.ini
        For n As Integer = 1 To ELS_4.MAX_SZ
            Assert.False(String.IsNullOrEmpty(ELS_4.LG(n)), "LG(" & n & ")")
        Next
        Assert.Equal("els4db:els4", ELS_4.DB_START)
        Assert.True(DATABASE.USE_ODBC)
        Assert.False(DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL)
        ' the Excel probe answers through the Excel stand-in beside the exe
        Assert.True(ELS_4.ExcelAvailable)
    End Sub

    <Fact>
    Public Sub SeededOperatorLogsInAndTheMainWindowJobsRun()
        LoginAsDba(fx)
        Dim DbError As Boolean
        Assert.Equal("DBA", UCase(ELS_4.Get_Field("", "user_name()", "", DbError)))
        Assert.False(DbError)
        ' els4F_Shown: licence (demo serial 0-0-0), lines, the tables of the program
        Assert.True(ELS_4.Get_ELS_Config(), "Get_ELS_Config" & vbLf & LastMessage())
        Assert.True(ELS_4.DEMO_VERSION)
        Assert.True(LINE1.Read_Lines(), "Read_Lines" & vbLf & LastMessage())
        Assert.True(ELS_4.Check_DatabaseTables(), "Check_DatabaseTables" & vbLf & LastMessage())
        Assert.True(DATABASE.Get_DB_I8_VERSION(), "Get_DB_I8_VERSION" & vbLf & LastMessage())
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAsInvalidLogin()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        Dim refused As Boolean
        DATABASE.DisconnectUser()
        DATABASE.UserConnName = DATABASE.ConnectionName()
        ' loginF counts a failed try by LastSqlError -103; els4F's re-login passes -103 to ignore
        Assert.False(DATABASE.ConnectAsUser("DBA", "falsch", DATABASE.IGNORE_INVALID_LOGIN, refused))
        Assert.True(refused, "err " & DATABASE.LastSqlError & vbLf & LastMessage())
        Assert.Equal(-103, DATABASE.LastSqlError)
    End Sub

    <Fact>
    Public Sub JournalEntryIsWrittenWithTheOperatorName()
        LoginAsDba(fx)
        Dim DbError As Boolean
        Dim before As Integer = ELS_4.Get_Count("quadalin.Journal", "where Bediener='DBA'", 0, DbError)
        Assert.True(DATABASE.Write_Journal("U", ELS_4.LG(119), "7", "Test", "DBA", 0, True), "Write_Journal" & vbLf & LastMessage())
        Assert.Equal(before + 1, ELS_4.Get_Count("quadalin.Journal", "where Bediener='DBA'", 0, DbError))
        ' MandantNr below 0 writes nothing
        Assert.True(DATABASE.Write_Journal("U", ELS_4.LG(119), "7", "Test", "DBA", -1, True))
        Assert.Equal(before + 1, ELS_4.Get_Count("quadalin.Journal", "where Bediener='DBA'", 0, DbError))
    End Sub
End Class
