' Runs the log and timer window of one line process: a rich text box shows timestamped, colored
' messages that are also written to a log file, and a status strip shows counts and clock. Load
' restores the window geometry and creates the UDP and TCP sockets and the serial object. Shown
' then defers InitProgram to Timer4; a service with no desktop runs InitProgram directly from Load
' instead. InitProgram connects to the database, reads configuration, sets up device I/O and runs
' the startup online commands, then starts Timer2 for housekeeping and Timer1 for the main loop.
' Timer2 raises shared flags such as Counter5, Counter60 and SendDateTime for the main loop to act
' on. Closing takes two steps: the first request only sets CancelProgram, Timer1 then calls
' Application.Exit, and that second close runs the shutdown.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports skwsock4
Imports skwcomm4
Friend Class onlineF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Registry keys for the window position and size; FormClosing stores the values through
    ''' CTwipsX/CTwipsY and Load reads them back through CPixelsX/CPixelsY.
    ''' </summary>
    Private Const ONL_LEFT As String = "onlineF_Left"
    Private Const ONL_TOP As String = "onlineF_Top"
    Private Const ONL_WIDTH As String = "onlineF_Width"
    Private Const ONL_HEIGHT As String = "onlineF_Height"
    '
    Private Const WM_CLOSE As Integer = &H10
    ''' <summary>
    ''' Window messages and the system command that WndProc watches for a logoff and for a close
    ''' from the system menu.
    ''' </summary>
    Private Const WM_QUERYENDSESSION As Integer = &H11
    Private Const WM_ENDSESSION As Integer = &H16
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_CLOSE As Integer = &HF060
    '
    Private FrmMousePtr As Integer
    ''' <summary>
    ''' Read in InitProgram from the line ini (default 20, kept within 5..60). Timer2 divides the
    ''' number of counted devices by it to decide how many minute changes pass between two
    ''' Counter60xxx requests.
    ''' </summary>
    Private x60DeviceCount As Integer 'Anzahl Arbeitsplätze welche pro Minute NTX-Bereich bereit stehen..
    '
    Private InitDone As Boolean
    ''' <summary>
    ''' Set on a plain F10 key-down, so the key-up handler only acts when the key went down in this
    ''' form.
    ''' </summary>
    Private GotF10Down As Boolean
    '
    Private IsUserLogoff As Boolean
    ''' <summary>
    ''' Marks a close started by the user (system menu close, or Alt+F4 on WINDOWS_8). FormClosing
    ''' reads and clears it to tell such a close from other closes.
    ''' </summary>
    Private IsUserClose As Boolean
    '
    Private FormMoved As Boolean
    ''' <summary>
    ''' Guards against re-entering a tick handler, since both handlers pump messages with DoEvents;
    ''' Timer1 also skips its work while Timer2Busy is set.
    ''' </summary>
    Private Timer1Busy As Boolean
    Private Timer2Busy As Boolean
    '
    Private LocalHostIP2Shown As Boolean
    '
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_QUERYENDSESSION
                ' Int32.MinValue is the high bit of LParam, the logoff flag, so only a logoff
                ' whose LParam has no other bits set counts as a user logoff.
                IsUserLogoff = (m.LParam.ToInt32 = Int32.MinValue)
                If IsUserLogoff Then
                    If RUN_SERVICE Then
                        If WindowState <> FormWindowState.Minimized Then
                            WindowState = FormWindowState.Minimized
                        End If
                        ' As a service, the form answers the query itself and skips the base
                        ' handler, so the logoff does not close the process; the window is only
                        ' minimized.
                        m.Result = New IntPtr(1)
                        Exit Sub
                    End If
                End If
            Case WM_ENDSESSION
                ' The end-session message that follows a logoff clears the flag. As a service it
                ' is swallowed as well, so the process keeps running.
                If IsUserLogoff Then
                    IsUserLogoff = False
                    If RUN_SERVICE Then
                        m.Result = New IntPtr(1)
                        Exit Sub
                    End If
                End If
            Case WM_SYSCOMMAND
                If m.WParam.ToInt32 = SC_CLOSE Then
                    ' On WINDOWS_8 the close counts only when LParam is nonzero; there, Alt+F4 is
                    ' caught in the KeyDown handler instead.
                    If WINDOWS_8 Then
                        If m.LParam.ToInt32 <> 0 Then IsUserClose = True
                    Else
                        IsUserClose = True
                    End If
                End If
        End Select
        ' Messages that were not answered above, including every close command, still reach the
        ' base form.
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Maps VB6 mouse-pointer numbers to cursors: 0 is the default cursor, 11 the wait cursor and
    ''' 13 the app-starting cursor. Any other value raises error 5.
    ''' </summary>
    Private Property xMousePointer() As Integer
        Get
            xMousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0 'Standart
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'kleine Sanduhr
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'kleiner Pfeil mit Sanduhr
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    Public Function BuildLineString(ByVal s As String) As String
        ' Builds a dash line at least as wide as s when drawn in txt1's font. It starts from 20
        ' dashes and adds one dash at a time, so a short s still gives 20 dashes.
        Dim Breite As Integer = TextWidth(txt1, s)
        Dim sRet As String = StringS("-", 20)
        Do While TextWidth(txt1, sRet) < Breite
            sRet = sRet & "-"
        Loop
        BuildLineString = sRet
    End Function
    '
    Private Sub SetFormToVisible()
        ' Brings the window back from the tray or from minimized and puts it in the foreground.
        ' The tray icon click reaches this through Timer3.
        Me.Visible = True
        WindowState = FormWindowState.Normal
        Dim retval As Integer = SetForegroundWindow(Me.Handle.ToInt32)
    End Sub
    '
    Private Sub DeleteIcon()
        ' The icon is hidden before Dispose so it leaves the notification area at once.
        NotifyIcon1.Visible = False
        NotifyIcon1.Dispose()
    End Sub
    '
    Private Sub NotifyIcon()
        With NotifyIcon1
            ' Only called for a service. DesktopOk records whether a taskbar exists, and Load uses
            ' it to choose between a visible window and a hidden start.
            .Icon = Me.Icon
            .Text = " " & AppTitle & " "
            .Visible = True
        End With
        DesktopOk = Service1.TaskbarExists
    End Sub
    '
    Private Sub Load_TextRTF()
        ' Errors are ignored, so a missing or unreadable log file just leaves the text box empty.
        On Error Resume Next
        txt1.LoadFile(OnlineLogFile, RichTextBoxStreamType.RichText)
        On Error GoTo 0
    End Sub
    Private Sub Save_TextRTF()
        On Error Resume Next
        txt1.SaveFile(OnlineLogFile, RichTextBoxStreamType.RichText)
        On Error GoTo 0
    End Sub
    '
    Public Function DoTextList() As Boolean
        ' Writes the oldest queued message, one per call, and marks it with " (x)" as delayed. The
        ' item data holds the color in its first two digits and the flags in its last two; for
        ' example 1203 gives color 12, debug and write-anyway. Or 16 sets the replay marker so
        ' AddToText will not queue it again. The function returns True only when the message was
        ' written and removed from the list.
        With lstAddToText
            If .Items.Count Then
                Dim s As String = VB6.GetItemString(lstAddToText, 0) & " (x)"
                Dim number As String = str0(VB6.GetItemData(lstAddToText, 0), 4)
                Dim SelCol As Integer = valI(VB.Left(number, 2)) Or 16
                Dim QueueFlags As Integer = valI(VB.Right(number, 2))
                Dim IsDebugMsg As Boolean = ((QueueFlags And 2) = 2)
                Dim WriteAnyWay As Boolean = ((QueueFlags And 1) = 1)
                If AddToText(s, SelCol, IsDebugMsg, WriteAnyWay) Then
                    .Items.RemoveAt(0) : DoTextList = True
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' SelCol values above 15 mark a replay from DoTextList: the low four bits are the color and
    ''' the message is never queued. A direct call that arrives while another message is being
    ''' written (re-entered through DoEvents) is put in lstAddToText and returns False. A replay
    ''' that arrives then is dropped for now, so it stays at the head of the list. The function
    ''' returns True only when the message was written.
    ''' </summary>
    Public Function AddToText(ByVal msg As String, ByVal SelCol As Integer, Optional ByVal IsDebugMsg As Boolean = False, Optional ByVal WriteAnyWay As Boolean = False) As Boolean
        Static AddToTextBusy As Boolean
        Dim IsQueueMsg As Boolean
        If SelCol > 15 Then
            SelCol = SelCol And 15
        Else
            IsQueueMsg = True
        End If
        '
        If AddToTextBusy Then
            If IsQueueMsg Then
                ' The flags are packed as WriteAnyWay + 2*IsDebugMsg; CInt(True) is -1, so
                ' Math.Abs turns each flag into 0 or 1.
                lstAddToText.Items.Add(New VB6.ListBoxItem(msg, _
                    str0(SelCol, 2) & str0(Math.Abs(CInt(WriteAnyWay)) + 2 * Math.Abs(CInt(IsDebugMsg)), 2)))
            End If
        Else
            AddToTextBusy = True
            AddToText1(msg, SelCol, IsDebugMsg, WriteAnyWay)
            AddToTextBusy = False : AddToText = True
        End If
    End Function
    Private Sub AddToText1(ByVal msg As String, ByVal SelCol As Integer, ByVal IsDebugMsg As Boolean, ByVal WriteAnyWay As Boolean)
        ' Debug messages are dropped unless DebugOn is set.
        If IsDebugMsg Then
            If Not DebugOn Then Exit Sub
        End If
        '
        Dim SpacePosition As Integer
        Dim OnlineTime As String
        Dim s As String
        '
        Dim TextLen As Integer = Len(txt1.Text)
        ' Once the text passes 60000 characters, everything up to the first line feed at or after
        ' character 6000 is cut, so the newest text stays. If there is no such line feed, the box
        ' is cleared. The box is hidden and made writable only while it is cut.
        If TextLen > 60000 Then
            txt1.Visible = False
            txt1.ReadOnly = False
            s = txt1.Text
            ' InStr is 1-based, so using its result as the selection length removes the line feed
            ' too.
            SpacePosition = InStr(6000, s, vbLf, CompareMethod.Text)
            If SpacePosition > 0 Then
                txt1.SelectionStart = 0
                txt1.SelectionLength = SpacePosition
                txt1.SelectedText = ""
            Else
                txt1.Text = ""
            End If
            TextLen = Len(txt1.Text)
            txt1.SelectionStart = TextLen
            txt1.ReadOnly = True
            txt1.Visible = True : s = ""
        End If
        '
        If msg = "" Then Exit Sub
        '
        Dim WriteLineLog As Boolean
        ' A message that starts with a tab is written as it is, in one color, with no time prefix.
        If Mid(msg, 1, 1) = vbTab Then
            s = msg & vbCrLf
            WriteLineLog = True
        Else
            OnlineTime = VB6.Format(Now, "hh:MM:ss")
            ' A leading zero of the hour becomes a space, for example 09:15:30 becomes " 9:15:30".
            ' This keeps the prefix at a fixed width: one space plus eight time characters makes
            ' nine.
            If Mid(OnlineTime, 1, 1) = "0" Then
                Mid$(OnlineTime, 1, 1) = " "
            End If
            s = " " & OnlineTime & " - " & msg & vbCrLf
        End If
        '
        Dim Success As Boolean
        Dim XLogFile As String : XLogFile = ""
        ' The log file is written first. The loop runs a second time only when that write reports
        ' failure; it then appends XLogFile as a tab line in color 12.
        Success = WriteLineLogFile(s, XLogFile, WriteAnyWay)
        Do
            '
            '---->
            If WriteLineLog Then
                txt1.SelectionStart = TextLen
                ' QBColor gives an OLE color from the 16-color palette, and FromOle turns it into
                ' a Color for the selection.
                txt1.SelectionColor = System.Drawing.ColorTranslator.FromOle(QBColor(SelCol))
                txt1.SelectedText = s
            Else
                txt1.SelectionStart = TextLen
                txt1.SelectionColor = System.Drawing.ColorTranslator.FromOle(QBColor(5))
                ' The first nine characters (the space and the time) are drawn in color 5. The
                ' text from character 10 on, starting with " - ", is drawn in the message color.
                txt1.SelectedText = Mid(s, 1, 9)
                txt1.SelectionStart = TextLen + 9
                txt1.SelectionColor = System.Drawing.ColorTranslator.FromOle(QBColor(SelCol))
                Try
                    txt1.SelectedText = Mid$(s, 10)
                Catch ex As IndexOutOfRangeException When ex.TargetSite.Name = "UpdateCaret"
                    ' Mono's RichTextBox has put the text in and failed only in its caret update
                    ' (at some word-wrap positions): the caret to the end, scrolled and drawn.
                    txt1.SelectionStart = Len(txt1.Text) : txt1.ScrollToCaret() : txt1.Invalidate()
                End Try
            End If
            '<----
            '
            If Success Then Exit Do
            ' Setting Success here makes the second pass the last one.
            Success = True
            s = vbTab & XLogFile & vbCrLf
            TextLen = Len(txt1.Text)
            WriteLineLog = True : SelCol = 12
        Loop
    End Sub
    '
    Private Sub NotifyIcon1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.Click
        ' The restore runs from Timer3 10 ms later, not inside the tray click handler.
        Timer3.Interval = 10 : Timer3.Enabled = True
    End Sub
    '
    Private Sub onlineF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        ' InitDone makes initialization run once. Load also sets it when it runs InitProgram
        ' itself for a service with no desktop.
        If InitDone Then Exit Sub
        InitDone = True
        ' Timer4 starts InitProgram 100 ms after the form is first shown.
        Timer4.Interval = 100 : Timer4.Enabled = True
    End Sub
    Private Function InitProgram() As Boolean
        ' Each step must succeed before the next one runs; any failure returns False, and Timer4
        ' then ends the application. Timer2 and Timer1 are started only at the end.
        Dim i As Integer
        Dim Err1 As Boolean
        Dim Success As Boolean
        Dim v_j As String
        Dim s As String
        Dim lgz As String
        '
        If xWAIT_Server > 0 Then
            ' An optional start delay of xWAIT_Server seconds, shown as a dash line that grows by
            ' one dash each second.
            For i = 1 To xWAIT_Server
                AddToText(vbTab & StringS("-", i), 2, False)
                pause(1000)
            Next i
        End If
        '
        DB_ConName = "LineCon" & xLineNr
        ' IsFirstDbConnect is True only during this first connect; the reconnect in Timer1 runs
        ' with it False.
        IsFirstDbConnect = True
        Success = ConnectAsELSline(DB_ConName)
        IsFirstDbConnect = False
        If Not Success Then
            HLI = Nothing : Exit Function
        End If
        '
        IsRuntimeEngine = CheckForRuntime()
        '
        If Not Get_ELS_Config() Then Exit Function
        '
        v_j = using2S("V#.#", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        If My.Application.Info.Version.Revision > 0 Then v_j = v_j & " " & UCase("r") & My.Application.Info.Version.Revision
        s = ""
        ' When more than one database flag is set, the last matching line decides the label.
        If USE_ODBC Then s = "ODBC - "
        If USE_MSSQL Then s = "MSSQL - "
        If USE_FBSQL Then s = "FBSQL - "
        If AddTimeout2 > 0 Then s = s & using1I("(#ms) - ", AddTimeout2)
        If SendAliveNone Then
            s = s & "(!Alive) - "
        ElseIf SendAliveAll Then
            s = s & "(Alive*) - "
        End If
        ' The retry count appears in the title only when it differs from 4.
        If MaxDialogRetry <> 4 Then s = s & using1I("(#x) - ", MaxDialogRetry)
        ' SendDeviceAnz is set to zero when the TCP/IP access ini check fails.
        If SendDeviceAnz > 0 Then If Not Check_TcpIpOnAccess_IniFile() Then SendDeviceAnz = 0
        If RUN_SERVICE Then s = s & "SERVICE - "
        Me.Text = AppTitle & " - " & v_j & " - " & s & KUNDEN_NAME
        Read_Lines(False, Err1)
        If Err1 Then Exit Function
        '
        If xLineCount > 1 Then
            Me.Text = "[" & xLineNr & "] " & Me.Text
            WriteIniString(LINE_Inifile, "Settings", "MultiLine", "1")
        Else
            If SearchIniString(LINE_Inifile, "Settings", "MultiLine", "") <> "" Then
                WriteIniString(LINE_Inifile, "Settings", "MultiLine", "0")
            End If
        End If
        If Not Check_PSrvPortDb() Then Exit Function
        '
        If DebugOn Then Me.Text = Me.Text & " (DEBUG)"
        '
        i = StringToInt(Read_VarConfig("S3", Err1), 0, 0, 7) : If Err1 Then Exit Function
        MASTERCARD_INSERT_OK = (i And 1) = 1
        MASTERCARD_DELETE_1_OK = (i And 2) = 2
        MASTERCARD_DELETE_ALL_OK = (i And 4) = 4
        '
        karte = Read_VarConfig("C1", Err1) : If Err1 Then Exit Function
        ' An empty card label falls back to a language text chosen by the device families in use;
        ' the reader label falls back the same way.
        If karte = "" Then
            If XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES Then
                karte = lg(171)
            ElseIf XXX_BUT_DEVICES Then
                karte = lg(172)
            Else
                karte = lg(001)
            End If
        End If
        '
        leser = Read_VarConfig("C2", Err1) : If Err1 Then Exit Function
        If leser = "" Then leser = lg(002)
        '
        s = Read_VarConfig("C8", Err1) : If Err1 Then Exit Function
        FENVOLIO_VERSION = StrEqual(s, "FENVOLIO")
        '
        Success = Get_DB_I8_VERSION(Err1)
        If Not Success Or Err1 Then Exit Function
        '
        lgz = Read_VarConfig("S4", Err1) : If Err1 Then Exit Function
        If lgz = "" Then
            ' An empty S4 gives language 1, and a value of 7 is also treated as empty.
            xLG_DB = 1
        Else
            xLG_DB = StringToInt(lgz, 1, 1, 7)
            If xLG_DB = 7 Then lgz = "" : xLG_DB = 1
        End If
        '
        If Not Create_DalbeVio() Then Exit Function
        ' The device I/O object must exist (Create_DalbeVio) before its serial object, limits and
        ' port settings are set below.
        dalbevio.CommObject = xcomm1
        ' For these two installation numbers the card number maximum is raised to 32000.
        Select Case ANLAGEN_NR
            Case 1527, 7417
                dalbevio.Max_Ptg_CardNr = 32000
        End Select
        '
        xxCOM(1) = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "Handheld_ComPort", "@"), 1, 1, 8) 'PTG HandHeld..
        xxCOM(2) = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "DeviceXX_ComPort", "@"), 1, 1, 8) 'alle anderen Arbeitsplätze..
        xxCOM(3) = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "Mod_ISDN_ComPort", "@"), 1, 1, 8) 'ELS-ISDN-RUFER..
        '
        If Not Get_ThisLineNr() Then Exit Function
        ' xcomm1 uses the port read for all other workplaces (xxCOM(2)). This is set after
        ' Get_ThisLineNr succeeds.
        xcomm1.CommPort = xxCOM(2)
        '
        s = SearchIniString(LINE_Inifile, "Settings", "OEM_ComSettings", "9600,e,8,1")
        dalbevio.OEM_ComSettings = s
        '
        s = SearchIniString(LINE_Inifile, "Settings", "BUT_ComSettings", "9600,e,8,1")
        dalbevio.BUT_ComSettings = s
        '
        s = SearchIniString(LINE_Inifile, "Settings", "KDS_ComSettings", "4800,n,8,1")
        dalbevio.KDS_ComSettings = s
        '
        s = SearchIniString(LINE_Inifile, "Settings", "PTG_ComSettings", "4800,n,8,1")
        dalbevio.PTG_ComSettings = s
        dalbevio.PTG_CustomData = valHexStrI(PTG_CUSTOM_DATA)
        '
        s = SearchIniString(LINE_Inifile, "Settings", "ACM_ComSettings", "9600,e,8,1")
        dalbevio.ACM_ComSettings = s
        '
        s = SearchIniString(ELS4_Inifile, "Settings", "PRO_ComSettings", "9600,e,8,1")
        dalbevio.PRO_ComSettings = s
        DC.ACM_MBUS_Is9600 = StrEqual(s, "9600,e,8,1")
        '
        If Not Check_IPAddr2() Then Exit Function
        s = xsockUDP.LocalHostIP2
        ' LocalHostIP2Shown stops Timer2 from adding the address to the title a second time after
        ' a network change.
        If s <> "" Then Me.Text = Me.Text & " - IP: " & s : LocalHostIP2Shown = True
        '
        If Not Read_EventDesc() Then Exit Function
        If Not Fill_ZZoneMinuten(-1) Then Exit Function
        If Not Read_ZEBucDesc() Then Exit Function
        '
        If Not Execute_OnlineCmd("", "", "XX", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "ZZ", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "TU", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "RL", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "R1", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "R2", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "UM", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "ED", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "SI", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "SF", 0, 0, "") Then Exit Function
        If Not Execute_OnlineCmd("", "", "RD", 0, 0, "") Then Exit Function
        x60DeviceCount = StringToInt(SearchIniString(LINE_Inifile, "Settings", "x60DeviceCount", "@"), 20, 5, 60)
        Call Get_LastEventDeleteDateAndMore(Err1) : If Err1 Then Exit Function
        '
        AddToText(vbTab & using1I(lg(003), xcomm1.CommPort), 2, False)
        If WaitNextDialog > 0 Then AddToText(vbTab & using1I("WaitNextDialog = #", WaitNextDialog), 2, False)
        '
        If Me.WindowState = FormWindowState.Minimized Then
            If Not RUN_SERVICE Then
                If hForeGroundWindow Then
                    SetForegroundWindow(hForeGroundWindow)
                End If
            End If
        End If
        '
        If DebugOn Then
            ' In debug mode status panel 8 shows busy and timeout counts, starting at zero.
            stb2.Items(8).Visible = True
            stb2.Items(8).Text = " Busy: 0 - Timeout: 0 "
        End If
        '
        Call Check_StammAreaDuration(True)
        ' Timer2 starts first, and this loop pumps messages until Timer2's first minute change
        ' sets xActualDate, or until a cancel. Only then does Timer1 start the main loop, with a 1
        ' ms interval.
        Timer2.Interval = 1000 : Timer2.Enabled = True
        Do While xActualDate = 0
            DoEvents(True)
            If CancelProgram Then Exit Do
        Loop
        Timer1.Interval = 1 : Timer1.Enabled = True
        '
        InitProgram = True
    End Function
    '
    Private Sub onlineF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        With eventArgs
            ' F10 counts only without Shift, Ctrl or Alt; on WINDOWS_8 a plain Alt+F4 marks a user
            ' close, which the system-menu check in WndProc does not catch there.
            If Not (.Shift Or .Control Or .Alt) Then
                If .KeyCode = Keys.F10 Then GotF10Down = True
            End If
            If WINDOWS_8 Then
                If .Alt And Not (.Shift Or .Control) Then
                    If .KeyCode = Keys.F4 Then IsUserClose = True
                End If
            End If
        End With
    End Sub
    Private Sub onlineF_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        With eventArgs
            If Not (.Shift Or .Control Or .Alt) Then
                If .KeyCode = Keys.F10 Then
                    If GotF10Down Then
                        GotF10Down = False
                        ' On F10 release, Timer1 work is held for 4000 ms, the log is saved, and
                        ' CaptLineExefile is started on the log file. Shell waits up to 2000 ms
                        ' for it to finish.
                        MoveTimer(4000, 1) : FormMoved = True
                        System.Windows.Forms.Application.DoEvents()
                        Save_TextRTF()
                        On Error GoTo L1
                        Call Shell(CaptLineExefile & " " & OnlineLogFile, AppWinStyle.NormalFocus, True, 2000)
                        ' FormMoved is cleared only when Shell returns normally. After a start
                        ' error it stays set, and Timer1 waits out the 4000 ms.
                        FormMoved = False
                    End If
                End If
            End If
        End With
L0:     Exit Sub
' Reports the start error with its number and description, then resumes at the exit label.
L1:     Dim s As String = using2S("Error #Fehler#, Starting program=", Err.Number, CaptLineExefile) & vbCrLf
        s = s & "(" & Err.Description & ")"
        MsgBox1(s, MsgBoxStyle.Exclamation, "") : Resume L0
    End Sub
    '
    Private Sub onlineF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = AppTitle
        Me.BackColor = txt1.BackColor
        txt1.Dock = System.Windows.Forms.DockStyle.Fill
        '
        Me.Left = CPixelsX(GetSetting(AppTitle, "Settings", ONL_LEFT, CStr(1000)))
        Me.Top = CPixelsY(GetSetting(AppTitle, "Settings", ONL_TOP, CStr(1000)))
        Me.Width = CPixelsX(GetSetting(AppTitle, "Settings", ONL_WIDTH, CStr(6500)))
        Me.Height = CPixelsY(GetSetting(AppTitle, "Settings", ONL_HEIGHT, CStr(4000)))
        If Me.Left > ScreenWidth Then Me.Left = 0
        If Me.Top > ScreenHeight Then Me.Top = 0
        If Me.Width > ScreenWidth Then Me.Width = ScreenWidth
        If Me.Height > ScreenHeight Then Me.Height = ScreenHeight
        '
        If Me.Left < 0 Then Me.Left = 0
        If Me.Top < 0 Then Me.Top = 0
        If Me.Width < 160 Then Me.Width = 579
        If Me.Height < 80 Then Me.Height = 363
        '
        Load_TextRTF()
        '
        AddToText(StringS("-", 70), 0, False)
        AddToText(DateGR() & " - " & lg(005), 0, False)
        Dim i As Integer
        With stb2
            .Items(1).AutoSize = True
            ' Panels 3 to 9 start hidden and blank; panel 9 then gets its text for later use.
            For i = 3 To 9
                .Items(i).Text = " "
                .Items(i).Visible = False
                .Items(i).AutoSize = True
            Next i
            .Items(9).Text = " " & lg(182) & " "
            .ShowItemToolTips = True
        End With
        ' The running flag is reset to "0" near the end of the shutdown in FormClosing.
        Call SaveSetting(AppTitle, "Settings", "onlineF_Running", "1")
        '
        xsockUDP = New xsock : xsockUDP.xProtocol = xsock.ProtocolEnum.UDP_V40
        xsockTCP(0) = New xsock : xsockTCP(0).xProtocol = xsock.ProtocolEnum.TCP_V40
        For i = 1 To 31 : xsockTCP(i) = Nothing : Next i
        xcomm1 = New xcomm
        '
        xsockUDP.ConnectTimeout = 5
        xsockUDP.ReceiveTimeout = 5
        xsockTCP(0).ConnectTimeout = 5
        xsockTCP(0).ReceiveTimeout = 5
        '
        If RUN_SERVICE Then
            Call NotifyIcon()
            If Not DesktopOk Then
                InitDone = True
                If Not InitProgram() Then Application.Exit() : Exit Sub
                WindowState = FormWindowState.Minimized : Me.Visible = False
                Exit Sub
            End If
        End If
        ' FormClosing always writes 0 back to this key.
        Dim SaveWindowState As System.Windows.Forms.FormWindowState = CFormWindowState(GetSetting(AppTitle, "Settings", "onlineF_WindowState", CStr(0)))
        WindowState = SaveWindowState
    End Sub
    Private Sub onlineF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim IsWmClose As Boolean
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Dim p_CP As Integer
        Dim p_X As Integer
        Dim s As String
        Dim lgz As String
        '
        If IsUserClose Then
            IsUserClose = False : IsWmClose = True
        End If
        '
        Select Case UnloadMode
            Case System.Windows.Forms.CloseReason.UserClosing
                ' Outside debug mode, a user close from the system menu or Alt+F4 only logs a
                ' message and is canceled; the program keeps running.
                If Not DebugOn Then
                    If IsWmClose Then
                        AddToText(lg(006), 9, False)
                        AddToText(using1S(lg(007), AppTitle), 3, False)
                        eventArgs.Cancel = True : Exit Sub
                    End If
                End If
        End Select
        ' Any close not started by Application.Exit is canceled. The first one also sets the
        ' cancel flags for the program, the database layer and the device I/O. Timer1 then sees
        ' CancelProgram and calls Application.Exit, which comes back here to run the shutdown
        ' below.
        If UnloadMode <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
            If Not CancelProgram Then
                AddToText(lg(006), 9, False)
                CancelProgram = True : DC_CancelRequest = True : dalbevio.Cancel_Request = True
            End If
            eventArgs.Cancel = True : Exit Sub
        End If
        '
        xMousePointer = 13
        ' Each timer is disabled, then a 200 ms pause lets a tick that is still running finish
        ' before devices and the database are closed.
        If Timer1.Enabled Then Timer1.Enabled = False : pause(200)
        If Timer2.Enabled Then Timer2.Enabled = False : pause(200)
        '
        If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
            Call Stop_PassControl(False)
        End If
        If CommitRequired Then Commit()
        ' After the disconnect, messages are pumped until the 1000 ms xTimer1 period has passed;
        ' on WINDOWS_8 this wait is skipped.
        Call xTimer1(1000, 1)
        DisconnectELSline(DB_ConName)
        If WINDOWS_8 Then GoTo L2
L1:     If Not xTimer1(0, 2) Then System.Windows.Forms.Application.DoEvents() : GoTo L1
L2:     If xcomm1.PortOpen Then xcomm1.PortOpen = False
        '
        CloseSockets()
        ' The geometry is saved only in the normal state, so a minimized or maximized size never
        ' replaces it.
        If Me.WindowState = FormWindowState.Normal Then
            SaveSetting(AppTitle, "Settings", ONL_LEFT, CStr(CTwipsX(Me.Left)))
            SaveSetting(AppTitle, "Settings", ONL_TOP, CStr(CTwipsY(Me.Top)))
            SaveSetting(AppTitle, "Settings", ONL_WIDTH, CStr(CTwipsX(Me.Width)))
            SaveSetting(AppTitle, "Settings", ONL_HEIGHT, CStr(CTwipsY(Me.Height)))
        End If
        SaveSetting(AppTitle, "Settings", "onlineF_WindowState", CStr(0))
        SaveSetting(AppTitle, "Settings", "onlineF_Running", "0")
        '
        If DebugOn Then
            AddToText(Trim(stb2.Items(7).Text), 0, False)
            AddToText(Trim(stb2.Items(8).Text), 0, False)
        End If
        '
        If EXTERN_KOMGEH Then Call AppendLogZutritt()
        '
        If AreaCtrl_AreaCount > 0 Then
            ' For each of the four area panels (items 3 to 6), a Tag of "1" is saved as 1 and
            ' anything else as 0. This happens only when panel 3 has a Tag.
            If CStr(stb2.Items(3).Tag) <> "" Then
                For p_X = 1 To 4
                    s = using1I("Area#TriggerPersons", p_X)
                    If CStr(stb2.Items(2 + p_X).Tag) = "1" Then
                        lgz = "1"
                    Else
                        lgz = "0"
                    End If
                    Call SaveSetting(AppTitle, "Settings", s, lgz)
                Next p_X
            End If
        End If
        '
        If RUN_SERVICE Then
            ' Only service states 3 and 4 get handling here. The loop then polls for up to 20 s:
            ' state 3 is reported through ServiceStateStopOk, and state 1 ends the loop after a
            ' further 200 ms.
            p_CP = CurrentServiceState()
            Select Case p_CP
                Case 3, 4
                Case Else : GoTo L90
            End Select
            If p_CP = 3 Then
                ServiceStateStopOk()
            Else
                ServiceHandler(129)
            End If
            Call xTimer1(20000, 1)
            Do While Not xTimer1(0, 2)
                System.Windows.Forms.Application.DoEvents()
                p_CP = CurrentServiceState()
                If p_CP = 3 Then
                    ServiceStateStopOk()
                ElseIf p_CP = 1 Then
                    Call xTimer1(200, 1)
                    Do While Not xTimer1(0, 2)
                        System.Windows.Forms.Application.DoEvents()
                    Loop
                    Exit Do
                End If
            Loop
        End If
L90:
        Call Stop_els4db()
        AddToText(DateGR() & " - " & lg(008), 0, False)
        '
        Save_TextRTF()
        dalbevio = Nothing : xMousePointer = 0
        ' A service removes its tray icon and ends the process at once with ExitProcess(0).
        If RUN_SERVICE Then DeleteIcon() : ExitProcess(0)
    End Sub
    '
    Private Sub onlineF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        ' Remembers the last state. When the window comes back from minimized, the caret is moved
        ' to the end of the log while the box is hidden. A service hides the form completely when
        ' it is minimized.
        Static WindowStx As System.Windows.Forms.FormWindowState
        Select Case Me.WindowState
            Case FormWindowState.Minimized
                If RUN_SERVICE Then Me.Visible = False
                WindowStx = FormWindowState.Minimized
            Case FormWindowState.Maximized
                WindowStx = FormWindowState.Maximized
            Case Else
                If WindowStx = FormWindowState.Minimized Then
                    With txt1
                        .Visible = False
                        .SelectionStart = 0
                        .SelectionStart = Len(.Text)
                        .Visible = True
                    End With
                End If
                WindowStx = FormWindowState.Normal
        End Select
    End Sub
    '
    Private Sub txt1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txt1.KeyDown
        With eventArgs
            If .Control Then
                ' Ctrl+A, Ctrl+E and Ctrl+R are swallowed in the log box, which keeps the
                ' select-all and paragraph-alignment shortcuts from acting on it.
                If .KeyCode = Keys.A Or .KeyCode = Keys.E Or .KeyCode = Keys.R Then
                    .Handled = True
                End If
            End If
        End With
    End Sub
    '
    Private Sub stb2_PanelDblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _stb2_Panel4.DoubleClick, _
        _stb2_Panel5.DoubleClick, _stb2_Panel6.DoubleClick, _stb2_Panel7.DoubleClick
        Dim Index As Integer = 0
        Dim eventSender2 As System.Windows.Forms.ToolStripStatusLabel = _
        CType(eventSender, System.Windows.Forms.ToolStripStatusLabel)
        ' Panels 4 to 7 map to status items 3 to 6. A numeric panel text sets ShowAreaTrspListIdx
        ' to 1..4, and any other text gives a beep.
        Select Case eventSender2.Name
            Case _stb2_Panel4.Name 'case 3
                Index = 3
            Case _stb2_Panel5.Name 'case 4
                Index = 4
            Case _stb2_Panel6.Name 'case 5
                Index = 5
            Case _stb2_Panel7.Name 'case 6
                Index = 6
            Case Else : GoTo L0
        End Select
        If IsNumeric(stb2.Items(Index).Text) Then
            ShowAreaTrspListIdx = Index - 2
        Else
            Beep()
        End If
L0:     '
    End Sub
    '
    Private Function MoveTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        ' Mode 1 records the start tick and the delay. Mode 2 returns True once the delay has
        ' passed, or when the tick count is below the start (wrapped). It then sets the delay to
        ' 0, so later checks return True at once. Example: start at 1000 with 400, a check at 1300
        ' is False and a check at 1400 is True.
        Static MoveTimerTicks As Integer
        Static MoveTimerRejectTime As Integer
        Dim tix As Integer
        '
        Select Case mode
            Case 1 'start
                MoveTimerTicks = Get_TickCount()
                MoveTimerRejectTime = msec
            Case 2 'check
                tix = Get_TickCount()
                If MoveTimerTicks > tix Then
                    MoveTimerRejectTime = 0 : MoveTimer = True
                ElseIf tix - MoveTimerTicks >= MoveTimerRejectTime Then
                    MoveTimerRejectTime = 0 : MoveTimer = True
                End If
        End Select
    End Function
    Private Sub onlineF_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        ' Each move restarts the 400 ms delay, so Timer1 resumes only after moving stops.
        MoveTimer(400, 1) : FormMoved = True
    End Sub
    '
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Static Timer1Ticks1 As Integer
        Static Timer1Ticks2 As Integer
        ' The busy flag is cleared at L2, so every early exit after this point jumps there; the
        ' cancel branch is the one exit that leaves it set.
        If Timer1Busy Then Exit Sub Else Timer1Busy = True
        If CancelProgram Then
            Timer1.Enabled = False : Timer2.Enabled = False
            Application.Exit() : Exit Sub
        End If
        If FormMoved Then
            If Not MoveTimer(0, 2) Then GoTo L2
            FormMoved = False
        End If
        If Timer2Busy Then GoTo L2
        '
        If SuspendTimer1 Then
            Timer1Ticks1 = Timer1Ticks1 + 1
            If Timer1Ticks1 < SuspendTimer1 Then System.Windows.Forms.Application.DoEvents() : GoTo L2
            SuspendTimer1 = 0 : Timer1Ticks1 = 0
        End If
        ' Ticks alternate: the first of each pair runs the main loop and the second only pumps
        ' messages.
        Timer1Ticks2 = Timer1Ticks2 + 1
        If Timer1Ticks2 > 1 Then
            Timer1Ticks2 = 0 : System.Windows.Forms.Application.DoEvents()
        Else
            ' With the connection lost, pass control stops and the code loops: it waits 60 s, then
            ' tries to reconnect. This repeats until the connection is back or a cancel arrives. A
            ' successful reconnect re-runs RD and asks for a Counter60xxx pass.
            If Not ELSlineConnected Then Call Stop_PassControl(False)
            GoTo L1
L0:         stb2.Items(0).Text = lg(009)
            Call xTimer2(60000, 1)
            Do While Not xTimer2(0, 2)
                If CancelProgram Then GoTo L2
                DoEvents(True)
            Loop
            If Not ConnectAsELSline(DB_ConName) Then
                HLI = Nothing
            Else
                stb2.Items(0).Text = ""
                If Execute_OnlineCmd("", "", "RD", 0, 0, "") Then Counter5 = False : Counter60xxx = True
            End If
L1:         If Not ELSlineConnected Then GoTo L0
            DoMainLoop()
        End If
L2:     Timer1Busy = False
    End Sub
    Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick
        Static MyCounterArr(11) As Integer
        Static xTimeMinutes2 As String = ""
        Static MyCounter As Integer
        Static MyCounter2 As Integer
        Static MyCounter60Idx As Integer
        Static CheckTheklaBusy As Boolean
        Dim PerIdx As Integer
        Dim TimeMinutes1 As String
        Dim aX As Integer
        Dim tX As Integer
        Dim lZS As String
        Dim AktX2 As Integer
        Dim Ret2 As String
        Dim s As String
        '
        If Timer2Busy Then Exit Sub
        Timer2Busy = True
        ' A service that is no longer in state 4 starts the program's shutdown.
        If RUN_SERVICE Then
            If CurrentServiceState() <> 4 Then
                AddToText(lg(006), 9, False) : CancelProgram = True
            End If
        End If
        If CancelProgram Then Timer2.Enabled = False : GoTo L10
        stb2.Items(1).Text = " " & TagDatumZeit(True) & " "
        ' TCP_CloseCounter counts seconds down and sets DoCloseSockets when it reaches zero.
        If TCP_CloseCounter > 0 Then
            TCP_CloseCounter = TCP_CloseCounter - 1
            If TCP_CloseCounter = 0 Then DoCloseSockets = True
        End If
        '
        Ret2 = VB.Right(TimeString, 2)
        PerIdx = CInt(Ret2) \ 5
        If MyCounterArr(PerIdx) = 0 Then
            System.Array.Clear(MyCounterArr, 0, MyCounterArr.Length)
            MyCounterArr(PerIdx) = 1
        Else
            Counter1 = True : GoTo L10
        End If
        If PassDeniedCntAll Then
            ' The denied-pass counters reset 10 s and 60 s after their last recorded time.
            If TagesSekDiff(PassDeniedSekAll) > 10 Then PassDeniedCntAll = 0
        End If
        If PassDeniedCntX Then
            If TagesSekDiff(PassDeniedSekX) > 60 Then PassDeniedCntX = 0
        End If
        TimeMinutes1 = TagDatumZeit(False)
        ' This runs on a minute change. On the first change xTimeMinutes2 is still empty, so AktX2
        ' is -1 and none of the per-minute flags are set.
        If TimeMinutes1 <> xTimeMinutes2 Then
            CheckLogFile = True
            xActualDate = DateToLong()
            If xTimeMinutes2 = "" Then
                AktX2 = -1
            Else
                AktX2 = CInt(VB.Right(xTimeMinutes2, 2))
                Counter60 = True
                ' MyCounter is the device count from the previous pass. Example: 45 counted
                ' devices with x60DeviceCount 20 give tX = 2, so Counter60xxx is set on every
                ' third minute change.
                tX = MyCounter \ x60DeviceCount
                MyCounter60Idx = MyCounter60Idx + 1
                If MyCounter60Idx > tX Then Counter60xxx = True : MyCounter60Idx = 0
                Counter60kds = True : Counter60_UM = True
                ' Start_RALVAVEL is called only after two minute changes in a row pass without
                ' PServEventsDone. After a start, the next minute clears the flag and the count
                ' begins again.
                If FirstPSrvStartDone Then
                    If PServEventsDone Then
                        PServEventsDone = False : CheckTheklaBusy = False
                    Else
                        If Not CheckTheklaBusy Then
                            CheckTheklaBusy = True
                        Else
                            Call Start_RALVAVEL() : PServEventsDone = True : CheckTheklaBusy = False
                        End If
                    End If
                End If
                ' The last five characters are the HH:MM of the new minute and are compared with
                ' the configured export and battery-check times.
                If VB.Right(TimeMinutes1, 5) = EvtAutoTime Then Call Start_EVT4EXPORT()
                If DebugOn Then Call SetProBatteryCheckTime()
                If VB.Right(TimeMinutes1, 5) = ProBatteryCheckTime Then Call ClearProBatteryStatusFlag()
            End If
            '
            xTimeMinutes2 = TimeMinutes1
            ' aX is the new minute. On a full hour, the date and time are sent at 04, 12 and 20
            ' o'clock, and midnight also resets the daily summer-time flags.
            aX = CInt(VB.Right(xTimeMinutes2, 2))
            ' ----------------------------------------------------------------
            Select Case VB.Right(xTimeMinutes2, 2)
                Case "00"
                    Select Case VB.Right(xTimeMinutes2, 5)
                        Case "04:00", "12:00", "20:00"
                            SendDateTime = True
                    End Select
                    If VB.Right(xTimeMinutes2, 5) = "00:00" Then
                        AddToText(DateGR() & " - " & lg(010), 3, False)
                        TagesWechselKds = True
                        LastSundayInMarch = False
                        LastSundayInOctober = False
                        SummertimeSwitchedOn = False
                        SummertimeSwitchedOff = False
                        RunningHour2A = False
                        RunningHour2B = False
                        SZInfoMessageDone = False
                        LineStartedInHour2 = False
                    End If
                    If AUSSENSTELLEN Then CheckAutoDial = True
                    If EXTERN_KOMGEH Then CheckAppendZLog = True
                Case Else
                    ' The previous minute should be one less than the current one (59 before 00).
                    ' If it is not, the clock jumped, and with active devices the date and time
                    ' are sent. Example: previous 14, current 16 gives an expected 15, so the time
                    ' is sent.
                    If aX = 0 Then
                        aX = 59
                    Else
                        aX = aX - 1
                    End If
                    If AktX2 <> -1 Then
                        If aX <> AktX2 Then
                            If ActiveDevices > 0 Then
                                SendDateTime = True : TagesWechselKds = True
                            End If
                        End If
                    End If
                    ' -------------------------
                    Select Case VB.Right(xTimeMinutes2, 2)
                        Case "15" : CheckTheklaAlive = True
                        Case "30" : If EXTERN_KOMGEH Then CheckAppendZLog = True
                        Case "45" : CheckTheklaAlive = True
                    End Select
                    ' -------------------------
            End Select
            ' ----------------------------------------------------------------
            Call SaveSetting(AppTitle, "Settings", "onlineF_Running_1", DateTimeToDB())
        End If
        If RUN_SERVICE Then DesktopOk = Service1.TaskbarExists()
        If Not ELSlineConnected Then GoTo L9
        Dim Active4 As Integer = 0
        For PerIdx = 1 To ActiveDevices
            With xDevice(PerIdx)
                ' Statuses above 1 count down by one each pass. While ProgIsActive they stop at 2.
                ' Otherwise a device that reaches 1 is logged as offline and gets OfflineStatus
                ' -2.
                If .OnlineStatus > 1 Then
                    If ProgIsActive Then
                        If .OnlineStatus - 1 > 1 Then .OnlineStatus = .OnlineStatus - 1
                    Else
                        .OnlineStatus = .OnlineStatus - 1
                        If .OnlineStatus = 1 Then
                            Ret2 = LeserNameX(xDevice(PerIdx))
                            lZS = using1S(lg(011), Ret2)
                            AddToText(lZS, 2, False)
                            xDevice(PerIdx).OfflineStatus = -2
                        End If
                    End If
                End If
                ' Active4 counts devices whose status is 1 or at most -1. The status panel text
                ' changes only when this count or ActiveDevices changes.
                If .OnlineStatus <= -1 Then
                    incrI(Active4, 1)
                ElseIf .OnlineStatus = 1 Then
                    incrI(Active4, 1)
                End If
            End With
        Next PerIdx
        If (Active4 <> MyCounter) Or (ActiveDevices <> MyCounter2) Then
            stb2.Items(0).Text = using2I(lg(012), ActiveDevices, Active4)
        End If
        MyCounter = Active4
        MyCounter2 = ActiveDevices
        '
        If NetworkStateChanged Then
            ' Network change messages are logged only when UDP devices are configured. The local
            ' IP is added to the title once it becomes known.
            If Udp2DeviceCnt > 0 Or Udp3DeviceCnt > 0 Then
                If NetworkAvailable Then
                    Ret2 = lg(277) & " ..." : AddToText(Ret2, 9, False)
                Else
                    Ret2 = lg(278) : AddToText(Ret2, 12, False)
                End If
            End If
            If NetworkAvailable Then
                Call Check_IPAddr2()
                If Not LocalHostIP2Shown Then
                    s = xsockUDP.LocalHostIP2
                    If s <> "" Then Me.Text = Me.Text & " - IP: " & s : LocalHostIP2Shown = True
                End If
            End If
            NetworkStateChanged = False
        End If
' Counter5 is set once per five-second pass, even without a connection, unless DisableNextCounter5
' suppresses one pass.
L9:     If DisableNextCounter5 Then
            DisableNextCounter5 = False
        Else
            Counter5 = True
        End If
L10:    Timer2Busy = False
    End Sub
    '
    Private Sub Timer3_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer3.Tick
        ' A one-shot timer: it disables itself and restores the window.
        Timer3.Enabled = False : SetFormToVisible()
    End Sub
    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        ' A one-shot init: the wait cursor is shown during InitProgram. After a failure the form
        ' waits 2 s and ends the application.
        Timer4.Enabled = False : xMousePointer = 11
        If Not InitProgram() Then pause(2000) : Application.Exit() : GoTo L9
L9:     xMousePointer = 0
    End Sub
End Class
