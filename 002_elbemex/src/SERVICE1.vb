''' <summary>
''' Decides at startup whether the program installs or removes itself as a Windows service, runs as
''' that service, hands off to an installed one, or simply continues. CheckMyService is the entry
''' point. It fills the module's service name, display name and database service name, then picks a
''' path from switches in the parameter string, a leading -hv on the command line, or the
''' ServiceName stored in the line INI file. The helper functions wrap the service API and report
''' failures through Get_ApiErrMsg. The stored ServiceName is rewritten after install, run and
''' uninstall, so the next start finds it.
''' </summary>
Module SERVICE1
    Public MyServiceName As String
    Public RUN_SERVICE As Boolean

    Private ASANYServiceName As String
    Private DisplayName As String

    ''' <summary>
    ''' Returns True only when the SQLstart command of the server section named by
    ''' Settings/SQLservername contains $(CLIENT), compared case-insensitively; a missing server
    ''' name or command leaves the default False.
    ''' </summary>
    Private Function SqlStartAsClient() As Boolean
        Dim sqlstart As String, xp As Integer, w As String
        w = SearchIniString(ELS4_Inifile, "Settings", "SQLservername", "")
        If w = "" Then Exit Function
        sqlstart = SearchIniString(ELS4_Inifile, w, "SQLstart", "")
        If sqlstart = "" Then Exit Function

        xp = InStr(1, sqlstart, "$(CLIENT)", CompareMethod.Text)
        SqlStartAsClient = xp > 0
    End Function

    ''' <summary>
    ''' A return of 1 from the taskbar-position query is taken as a taskbar being present; cbSize
    ''' must be filled before the call.
    ''' </summary>
    Public Function TaskbarExists() As Boolean
        Dim abd As APPBARDATA, ret As Integer
        abd.cbSize = Len(abd)
        ret = SHAppBarMessage(ABM_GETTASKBARPOS, abd)
        TaskbarExists = (ret = 1)
    End Function

    Private Function IsWinNT() As Boolean
        Dim v As PlatformID
        v = Environment.OSVersion.Platform
        IsWinNT = (v = PlatformID.Win32NT)
    End Function

    ''' <summary>
    ''' GetUserName sets Bufferlen to the name length including its terminating null, hence
    ''' Bufferlen - 1: for "Admin" Bufferlen becomes 6 and the result is "admin". A failed call or
    ''' an empty name gives "".
    ''' </summary>
    Private Function LoggedUser() As String
        Dim ReturnValue As Integer, UserName As New Compatibility.VB6.FixedLengthString(256)
        Dim Bufferlen As Integer
        UserName.Value = New String(vbNullChar, 256)
        Bufferlen = Len(UserName.Value)
        ReturnValue = GetUserName(UserName.Value, Bufferlen)
        If ReturnValue = 1 Then
            If Bufferlen > 1 Then
                LoggedUser = LCase(Left$(UserName.Value, Bufferlen - 1))
                Exit Function
            End If
        End If
        LoggedUser = ""
    End Function

    ''' <summary>
    ''' FormatMessage returns the count of characters written into the 512-space buffer; only those
    ''' are kept, a trailing CR/LF is cut, and the system text goes to Format2 with the lg(145)
    ''' caption and the code.
    ''' </summary>
    Public Function Get_ApiErrMsg(ErrCode As Integer) As String
        Dim Buf As String, n As Integer, s As String, txt As String
        Buf = Space(512)
        n = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, ErrCode, 0, Buf, Len(Buf), 0)
        s = Left$(Buf, n)
        If Right$(s, 2) = vbCrLf Then
            Buf = Left$(s, n - 2)
        Else
            Buf = s
        End If
        s = lg(145) & ": " & ErrCode
        txt = Format2(s, Buf)
        Get_ApiErrMsg = txt
    End Function

    ''' <summary>
    ''' With DoErrMsg, a missing service also shows the API error text in a debug message box.
    ''' </summary>
    Private Function ServiceExists(ServiceName As String, DoErrMsg As Boolean) As Boolean
        Dim retval As Integer, errcode As Integer, restxt As String
        retval = SP_FindInstalledService(ServiceName, errcode)
        If retval Then
            ServiceExists = True
        Else
            If DoErrMsg Then
                restxt = "Find Service: """ & ServiceName & """" & vbCrLf
                restxt = restxt & Get_ApiErrMsg(errcode)
                MsgBoxDbg(restxt, MsgBoxStyle.Exclamation)
            End If
        End If
    End Function

    ''' <summary>
    ''' RUN_SERVICE and DesktopOk are set before RunTheService is called; a zero return from it
    ''' fails at once and reports errcode.
    ''' </summary>
    Private Function RunMyService(ServiceName As String, DoErrMsg As Boolean) As Boolean
        Dim stp As Integer, errcode As Integer, retval As Integer, restxt As String
        RUN_SERVICE = True
        DesktopOk = TaskbarExists()
        stp = RunTheService(0, ServiceName, errcode)
        If stp = 0 Then
            If DoErrMsg Then
                restxt = "Run Service: """ & ServiceName & """" & vbCrLf
                restxt = restxt & Get_ApiErrMsg(errcode)
                MsgBoxDbg(restxt, MsgBoxStyle.Exclamation)
            End If
            Exit Function
        End If

        ' After a successful start call, the service state is checked every 100 until xTimer1,
        ' armed with 5000, reports expiry; reaching SERVICE_RUNNING returns True.
        xTimer1(5000, 1)
        Do Until xTimer1(0, 2)
            pause(100)
            retval = CurrentServiceState()
            If retval = SERVICE_RUNNING Then
                RunMyService = True
                Exit Function
            End If
        Loop

        ' Running out of time without SERVICE_RUNNING reports the system text for code 1063 and
        ' returns False.
        If DoErrMsg Then
            restxt = "Run Service: """ & ServiceName & """" & vbCrLf
            restxt = restxt & Get_ApiErrMsg(1063)
            MsgBoxDbg(restxt, MsgBoxStyle.Exclamation)
        End If
    End Function

    Private Function StartMyService(DoErrMsg As Boolean) As Boolean
        Dim retval As Integer, errcode As Integer, restxt As String
        retval = StartInstalledService(MyServiceName, errcode)
        If retval Then
            StartMyService = True
        Else
            If DoErrMsg Then
                restxt = "Start Service: """ & MyServiceName & """" & vbCrLf
                restxt = restxt & Get_ApiErrMsg(errcode)
                MsgBoxDbg(restxt, MsgBoxStyle.Exclamation)
            End If
        End If
    End Function

    ''' <summary>
    ''' Registers this executable with the /runservice switch as the service program. slainfo holds
    ''' ASANYServiceName followed by two nulls, the layout of a Win32 multi-string list. The result
    ''' text is built from errcode in both outcomes; success shows it as information, failure as a
    ''' debug exclamation.
    ''' </summary>
    Private Function InstallMyService() As Boolean
        Dim slainfo As String, lpBinaryPathName As String, restxt As String
        Dim errcode As Integer, retval As Integer
        lpBinaryPathName = AppDir & My.Application.Info.AssemblyName & ".exe /runservice"
        slainfo = ASANYServiceName & vbNullChar & vbNullChar
        retval = InstallService(MyServiceName, DisplayName, lpBinaryPathName, slainfo, errcode)
        restxt = "Install Service: """ & MyServiceName & """" & vbCrLf
        restxt = restxt & Get_ApiErrMsg(errcode)
        If retval = 1 Then
            MsgBox1(restxt, MsgBoxStyle.Information, "")
            InstallMyService = True
        Else
            MsgBoxDbg(restxt, MsgBoxStyle.Exclamation)
        End If
    End Function

    ''' <summary>
    ''' As with install, the message is shown on success too, as information when retval is 1.
    ''' </summary>
    Private Sub UninstallMyService()
        Dim retval As Integer, errcode As Integer, restxt As String
        retval = UnInstallService(MyServiceName, errcode)
        restxt = "Uninstall Service: """ & MyServiceName & """" & vbCrLf
        restxt = restxt & Get_ApiErrMsg(errcode)
        If retval = 1 Then
            MsgBox1(restxt, MsgBoxStyle.Information, "")
        Else
            MsgBoxDbg(restxt, MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' On a non-NT platform or with DebugOn nothing is checked and True is returned. The install,
    ''' uninstall and hand-off paths return False; the run paths return True only once the service
    ''' is running.
    ''' </summary>
    Public Function CheckMyService(para As String) As Boolean
        Dim xp As Integer
        If Not IsWinNT() Or DebugOn Then
            CheckMyService = True
            Exit Function
        End If

        ' The service and display names come from templates combined with xLineNr by USING1I, so
        ' they follow the configured line number.
        ASANYServiceName = SearchIniString(ELS4_Inifile, "Settings", "ServiceName", "ASANYs_els4dbsvc")
        MyServiceName = USING1I("elbemex#svc", xLineNr)
        DisplayName = USING1I("DOM ELS LINE# Service", xLineNr)

        Dim vbntsvcdll As String
        vbntsvcdll = AppDir & "vbntsvc.dll"
        ' Without vbntsvc.dll in AppDir, all service handling is skipped and True is returned.
        If Not FileExists(vbntsvcdll, True) Then
            CheckMyService = True
            Exit Function
        End If

        ' Switches are found with a blank on each side, so para must surround them with spaces.
        xp = InStr(1, para, " /INSTALLSERVICE ")
        If xp > 0 Then
            ' Installs only if the database service exists, or if SQL starts as a client, in which
            ' case the database service name is cleared first; otherwise nothing is installed. The
            ' INI name is written only after a successful install.
            If ServiceExists(ASANYServiceName, True) Then
                If InstallMyService() Then
                    WriteIniString(LINE_Inifile, "Settings", "ServiceName", MyServiceName)
                End If
            ElseIf SqlStartAsClient() Then
                ASANYServiceName = ""
                If InstallMyService() Then
                    WriteIniString(LINE_Inifile, "Settings", "ServiceName", MyServiceName)
                End If
            End If
            Exit Function
        End If

        ' After removal the stored name is cleared, so a later normal start does not try to start
        ' the service.
        xp = InStr(1, para, " /UNINSTALLSERVICE ")
        If xp > 0 Then
            If ServiceExists(MyServiceName, True) Then
                UninstallMyService()
                MyServiceName = ""
                WriteIniString(LINE_Inifile, "Settings", "ServiceName", MyServiceName)
            End If
            Exit Function
        End If
        ' /RUNSERVICE ELBEMEX1SVC
        xp = InStr(1, para, " /RUNSERVICE ")
        If xp > 0 Then
            If Not ServiceExists(MyServiceName, True) Then Exit Function
            WriteIniString(LINE_Inifile, "Settings", "ServiceName", MyServiceName)
            If RunMyService(MyServiceName, True) Then
                SaveSetting(AppTitle, "Settings", "onlineF_WindowState", 1)
                CheckMyService = True
            End If
            Exit Function
        End If

        ' -hv must begin the raw command line. The name is the text after it, up to the first " /"
        ' found from the fifth character, right-trimmed. For "-hvSVC1 /X", px is 8 and Mid$ takes
        ' 4 characters from position 4, giving "SVC1".
        xp = InStr(1, Command(), "-hv")
        If xp = 1 Then
            Dim px As Integer
            px = InStr(xp + 4, Command(), " /")
            If px = 0 Then
                MyServiceName = RTrim$(Mid$(Command(), xp + 3))
            Else
                MyServiceName = RTrim$(Mid$(Command(), xp + 3, px - (xp + 3)))
            End If
            If Not ServiceExists(MyServiceName, True) Then Exit Function
            WriteIniString(LINE_Inifile, "Settings", "ServiceName", MyServiceName)
            If RunMyService(MyServiceName, True) Then
                SaveSetting(AppTitle, "Settings", "onlineF_WindowState", 1)
                CheckMyService = True
            End If
            Exit Function
        End If

        ' Normal start: an installed stored service gets the -SERVICE title and is started,
        ' returning False. A stored name that no longer exists is erased from the INI and startup
        ' continues with True.
        MyServiceName = SearchIniString(LINE_Inifile, "Settings", "ServiceName", "")
        If MyServiceName <> "" Then
            If ServiceExists(MyServiceName, True) Then
                AppTitle = "ELBEMEX" & "-SERVICE"
                StartMyService(True)
                Exit Function
            Else
                MyServiceName = ""
                WriteIniString(LINE_Inifile, "Settings", "ServiceName", MyServiceName)
            End If
        End If
        CheckMyService = True
    End Function

End Module
