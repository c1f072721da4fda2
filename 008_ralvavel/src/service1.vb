' Decides from the command line and an ini setting whether this program installs, uninstalls, runs
' as, or starts a Windows service. CheckMyService is the entry point. It builds the service and
' display names from the line number, then tests the switches in a fixed order: install,
' uninstall, run, -hv, and last the service name stored in the ini file. The helper functions call
' the service wrappers, or ServiceController for the existence check, and turn failure codes into
' system message text through Get_ApiErrMsg. CheckMyService returns True when normal start-up
' should go on. It returns False after an install, uninstall or start request, and also when
' running as a service fails.
Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft
Imports System.IO

Imports System.ServiceProcess

Module SERVICE1
	'---------------------------------------------------------------------------------------
	' Module : Service1.bas
	'
	' Description: code to implement service functionality
	'---------------------------------------------------------------------------------------
	
	
	
	Public MyServiceName As String
	''' <summary>
	''' Set True only in RunMyService, before the service dispatcher is entered.
	''' </summary>
	Public RUN_SERVICE As Boolean
	Public DesktopOk As Boolean
	''' <summary>
	''' Filled by CheckMyService, so InstallMyService sees a display name only after that call.
	''' </summary>
	Dim DisplayName As String
	
	'*************************************************************************
	Function TaskbarExists() As Boolean
		' Purpose    : Returns if the TaskBar Exists.
		'              This is important because if the taskbar doesn't exist,
		'              and SystemParametersInfo's SPI_SETWORKAREA is performed,
		'              windows 95 GPFs shortly thereafter.
		Dim APPBARDATA As APPBARDATA 'dummy var
		Dim lRet As Integer
		
		' The shell call needs cbSize set to the structure size; a return of 1 means a taskbar
		' position was reported.
		APPBARDATA.cbSize = Len(APPBARDATA)
		lRet = SHAppBarMessage(ABM_GETTASKBARPOS, APPBARDATA)
		TaskbarExists = (lRet = 1)
	End Function
	
	'*************************************************************************
	Private Function IsWinNT() As Boolean
		Dim OS As System.PlatformID
		
		OS = System.Environment.OSVersion.Platform
		Select Case OS
			Case System.PlatformID.Win32NT
				IsWinNT = True
			Case Else
				IsWinNT = False
		End Select
	End Function
	
	'*************************************************************************
	Private Function LoggedUser() As String
		Dim rc As Integer
		Dim Username As New VB6.FixedLengthString(256)
		Dim l_size As Integer
		
		Username.Value = StringC(Chr(0), 256)
		l_size = Len(Username.Value)
		' The buffer of 256 null characters passes its capacity in l_size; a name such as "Admin"
		' comes back with l_size 6 and yields "admin".
		rc = GetUserName(Username.Value, l_size)
		' ---------------------- l_size: no of characters incl chr(0)
		If rc = 1 Then
			If l_size > 1 Then
				LoggedUser = LCase(Left(Username.Value, l_size - 1))
			Else
				LoggedUser = ""
			End If
		Else
			LoggedUser = ""
		End If
	End Function
	
	'*************************************************************************
	Private Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
		Dim s As String
		Dim retval As Integer
		Dim s2 As String
		s = Space(512)
		' FormatMessage returns the number of characters written, and 0 on failure, which leaves
		' only the code line.
		retval = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, ErrCode, 0, s, Len(s), 0)
		s2 = Left(s, retval)
		' The system text usually ends in CR LF, which is cut so the message lines up.
		If Right(s2, 2) = vbCrLf Then
			s = Left(s2, retval - 2)
		Else
			s = s2
		End If
		s2 = lg(26) & ": " & ErrCode
		Get_ApiErrMsg = Format2(s2, s)
	End Function
	
	'*************************************************************************
	Private Function SP_FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
		' if installed --> obj.ServiceName = ServiceName
        Dim ServiceController1 As ServiceProcess.ServiceController

		On Error GoTo Err_Handler
        ServiceController1 = New ServiceProcess.ServiceController(ServiceName)
		' Status is a ServiceControllerStatus whose members start at 1 (Stopped), so an installed
		' service always gives a nonzero result; if the service is missing, reading it raises an
		' error and the result stays 0.
		If ServiceController1.ServiceName <> "" Then
			SP_FindInstalledService = ServiceController1.Status
		End If
Err_Ende: 
        If Not ServiceController1 Is Nothing Then ServiceController1.Dispose()
        ServiceController1 = Nothing
		Exit Function
Err_Handler: 
		ErrCode = Err.Number
		' VB error 5 is replaced by system code 1060 so that Get_ApiErrMsg shows that code's
		' system text.
		If ErrCode = 5 Then
			ErrCode = 1060 ' 1063 -> 1060
		End If
		Resume Err_Ende
	End Function
	
	'*************************************************************************
    Private Function ServiceExists(ByVal ServiceName As String, ByVal DoErrMsg As Boolean) As Boolean
        Dim retval As Integer
        Dim ErrCode As Integer
        Dim Msg As String

        retval = SP_FindInstalledService(ServiceName, ErrCode)
        ' A nonzero status means the service is installed; ErrCode is set only on the error path.
        If retval Then
            ServiceExists = True
        Else
            If DoErrMsg Then
                Msg = "Find Service: """ & ServiceName & """" & vbCrLf
                Msg = Msg & Get_ApiErrMsg(ErrCode)
                MsgBoxDbg(Msg, MsgBoxStyle.Exclamation, "")
            End If
        End If
    End Function

	'*************************************************************************
	Private Function RunMyService(ByVal ServiceName As String, ByVal DoErrMsg As Boolean) As Boolean
		Dim retval As Integer
		Dim ErrCode As Integer
		Dim Msg As String
		
		RUN_SERVICE = True
		DesktopOk = TaskbarExists
		retval = RunTheService(0, ServiceName, ErrCode)
		If retval Then
			' fünf Sekunden warten
			xTimer1(5 * 1000, 1)
			' Checks CurrentServiceState every 100 ms and returns True once it reports
			' SERVICE_RUNNING; the loop ends when the timer armed above reports expiry.
			Do While Not (xTimer1(0, 2))
				pause(100)
				retval = CurrentServiceState
				If retval = SERVICE_RUNNING Then
					RunMyService = True
					Exit Function
				End If
			Loop 
			' A timeout is reported with system code 1063, because the start call itself did not
			' fail.
			If DoErrMsg Then
				Msg = "Run Service: """ & ServiceName & """" & vbCrLf
				Msg = Msg & Get_ApiErrMsg(1063)
				MsgBoxDbg(Msg, MsgBoxStyle.Exclamation, "")
			End If
		Else
			If DoErrMsg Then
				Msg = "Run Service: """ & ServiceName & """" & vbCrLf
				Msg = Msg & Get_ApiErrMsg(ErrCode)
				MsgBoxDbg(Msg, MsgBoxStyle.Exclamation, "")
			End If
		End If
		
	End Function
	'*************************************************************************
	Private Function StartMyService(ByVal DoErrMsg As Boolean) As Boolean
		Dim retval As Integer
		Dim ErrCode As Integer
		Dim Msg As String
		
		retval = StartInstalledService(MyServiceName, ErrCode)
		If retval Then
			StartMyService = True
		Else
			If DoErrMsg Then
				Msg = "Start Service: """ & MyServiceName & """" & vbCrLf
				Msg = Msg & Get_ApiErrMsg(ErrCode)
				MsgBoxDbg(Msg, MsgBoxStyle.Exclamation, "")
			End If
		End If
	End Function
	'*************************************************************************
	Private Function InstallMyService(ByVal LineServiceName As String) As Boolean
		
		Dim retval As Integer
		Dim Path As String
		Dim ErrCode As Integer
		Dim Msg As String
		
		' The service command line carries /runservice, so the service control manager relaunches
		' this exe through the /RUNSERVICE branch of CheckMyService.
		Path = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe /runservice"
		' DEPENDENCY !!!
        LineServiceName = LineServiceName & vbNullChar & vbNullChar
        retval = InstallService(MyServiceName, DisplayName, Path, LineServiceName, ErrCode)
        Msg = "Install Service: """ & MyServiceName & """" & vbCrLf
		Msg = Msg & Get_ApiErrMsg(ErrCode)
		' The message is built from ErrCode whether or not the install worked; a result of 1 means
		' success.
		If retval = 1 Then
			MsgBox1(Msg, MsgBoxStyle.Information, "")
			InstallMyService = True
		Else
			MsgBoxDbg(Msg, MsgBoxStyle.Exclamation, "")
		End If
	End Function
	'*************************************************************************
	Private Sub UninstallMyService()
		Dim retval As Integer
		Dim ErrCode As Integer
		Dim Msg As String
		
		retval = UnInstallService(MyServiceName, ErrCode)
		Msg = "Uninstall Service: """ & MyServiceName & """" & vbCrLf
		Msg = Msg & Get_ApiErrMsg(ErrCode)
		
		If retval = 1 Then
			MsgBox1(Msg, MsgBoxStyle.Information, "")
		Else
			MsgBoxDbg(Msg, MsgBoxStyle.Exclamation, "")
		End If
	End Sub
	
	'*************************************************************************
	Public Function CheckMyService(ByVal para As String) As Boolean
		Dim xx, yy As Integer
		Dim ServiceName As String
		
		' Outside NT-family systems, or in debug mode, all service handling is skipped and
		' start-up goes on.
		If Not (IsWinNT()) Or DO_DEBUGMODE Then
			CheckMyService = True
		Else
			MyServiceName = UsingX.Using1I("ralvavel#svc", xLineNr)
			DisplayName = UsingX.Using1I("Contoso ELS PSRV# Service", xLineNr)
			' Without vbntsvc.dll in the application folder no service switch is looked at.
			If Not (FileExists(AppDir & "vbntsvc.dll", True)) Then
				CheckMyService = True
			Else
				'   /INSTALL service for this exe/dll
				xx = InStr(1, para, " /INSTALLSERVICE ")
				'   /RUNSERVICE and install line service
				If xx > 0 Then
					' Installing needs the line service to exist already, because it becomes the
					' dependency; the name goes into the ini only on success, and the function
					' returns False either way.
					ServiceName = UsingX.Using1I("elbemex#svc", xLineNr)
					If ServiceExists(ServiceName, True) Then
						If InstallMyService(ServiceName) Then
							WriteIniString(PSRV_IniFile, "Settings", "ServiceName", MyServiceName)
						End If
					End If
					GoTo Exit_Ende
				End If
				'   /DEINSTALL service for this exe/dll
				yy = InStr(1, para, " /UNINSTALLSERVICE ")
				' Every switch is matched with a space on each side, so para must be padded, e.g.
				' " /UNINSTALLSERVICE ".
				If yy > 0 Then
					If ServiceExists(MyServiceName, True) Then
						UninstallMyService()
						MyServiceName = ""
						' Writing the now empty name clears the ini setting, so a later plain
						' start does not try to start the removed service.
						WriteIniString(PSRV_IniFile, "Settings", "ServiceName", MyServiceName)
					End If
					GoTo Exit_Ende
				End If
				' /RUNSERVICE
				xx = InStr(1, para, " /RUNSERVICE ")
				If xx > 0 Then
					' Check
					If Not (ServiceExists(MyServiceName, True)) Then
						GoTo Exit_Ende
					End If
					WriteIniString(PSRV_IniFile, "Settings", "ServiceName", MyServiceName)
					If RunMyService(MyServiceName, True) Then
						' Window state 1 is stored only when the service reached the running state
						' within five seconds.
						SaveSetting(AppTitle, "Settings", "pservtcpF_WindowState", CStr(1))
						CheckMyService = True
					End If
					GoTo Exit_Ende
				End If
				
				xx = InStr(1, Command(), "-hv") 'TASK_MANAGER_BAT
				' "-hv" must open the command line; the name runs from the fourth character to the
				' next " /", e.g. "-hvabc /x" gives yy 7 and Mid(…, 4, 3) = "abc".
				If xx = 1 Then
					yy = InStr(xx + 4, Command(), " /")
					If yy = 0 Then
						MyServiceName = RTrim(Mid(Command(), xx + 3))
					Else
						MyServiceName = RTrim(Mid(Command(), xx + 3, yy - (xx + 3)))
					End If
					
					If Not (ServiceExists(MyServiceName, True)) Then
						GoTo Exit_Ende
					End If
					WriteIniString(PSRV_IniFile, "Settings", "ServiceName", MyServiceName)
					If RunMyService(MyServiceName, True) Then
						SaveSetting(AppTitle, "Settings", "pservtcpF_WindowState", CStr(1))
						CheckMyService = True
					End If
					GoTo Exit_Ende
				End If
				
				' /START_SERVICE
				MyServiceName = SearchIniString(PSRV_IniFile, "Settings", "ServiceName", "")
				If MyServiceName <> "" Then
					If ServiceExists(MyServiceName, True) Then
						AppTitle = "RALVAVEL-SERVICE"
						StartMyService(True)
						' After a start request the function returns False.
						GoTo Exit_Ende
					Else
						' A stored name whose service no longer exists is cleared from the ini,
						' and normal start-up goes on.
						MyServiceName = ""
						WriteIniString(PSRV_IniFile, "Settings", "ServiceName", MyServiceName)
					End If
				End If
				CheckMyService = True
			End If
		End If
' Every GoTo lands here, so CheckMyService stays False unless a branch set it to True before
' jumping.
Exit_Ende: 
	End Function
End Module
