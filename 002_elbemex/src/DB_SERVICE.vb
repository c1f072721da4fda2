Option Strict Off
Option Explicit On
Module DB_SERVICE
	
	'  SQL Anywhere Service Name:
	Const SQLANY_DEFAULT_SERVICENAME As String = "SQLANYs_els4dbsvc"
	
	Public ASANYServiceFound As Boolean ' global
	Dim ASANYServiceName As String ' global
	''' <summary>
	''' Any platform other than Win32NT returns False, which makes the service check do nothing.
	''' </summary>
	Private Function IsWinNT() As Boolean
		Select Case System.Environment.OSVersion.Platform
			Case System.PlatformID.Win32NT
				IsWinNT = True
		End Select
	End Function
	
	' @ Win95/98: immer ERROR_SERVICE_DOES_NOT_EXIST
	' @ WinNT: Highest Service State @Caller
	' Analog der Windows_API Win32::Service->Sp_display_state()
	Public Function SP_FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
		' Returns the service status as a number, or 0 when the service is missing or cannot be
		' read. ErrCode is written only on failure.
		Dim svc As ServiceProcess.ServiceController
		On Error GoTo L1
		svc = New ServiceProcess.ServiceController(ServiceName)
		If svc.ServiceName <> "" Then SP_FindInstalledService = svc.Status
L0: 
		If Not svc Is Nothing Then svc.Dispose()
		svc = Nothing
		Exit Function
L1: 
		ErrCode = Err.Number
		' Error 5 is reported as 1060, the Windows code for a service that does not exist.
		If ErrCode = 5 Then ErrCode = 1060
		Resume L0
	End Function
	
	' Diese Prozedur sucht nach einem installierten DB_Service.
	' Falls nur in den '#Defines#' definiert, kann gesucht werden
	' Als Umgebungsabhaengiger TextBlock:
	' Die Gefundenen Services werden entsprechend #DbService# geaendert und entsprechende Warnings
	' DbService:
	Public Sub Check_ASANYservice(ByRef DbServiceStatus As Integer)
		Dim SvcState, SvcRetCode As Integer
		Dim DisableService, SrvcName As String
		ASANYServiceFound = False
		' DbServiceStatus stays 0 unless the service is running or a start was issued.
		' DisableService=1 also leaves ASANYServiceFound False.
		DbServiceStatus = 0
		If Not IsWinNT() Then
			Exit Sub
		End If
		DisableService = ONLINE1.SearchIniString(ONLINE1.ELS4_Inifile, "Settings", "DisableService", "0")
		If DisableService = "1" Then Exit Sub
		ASANYServiceName = ONLINE1.SearchIniString(ONLINE1.ELS4_Inifile, "Settings", "ServiceName", "ASANYs_els4dbsvc")
		SvcState = SP_FindInstalledService(ASANYServiceName, SvcRetCode)
		' The SQL Anywhere name is tried only when the configured name is the built-in default and
		' no service was found under it.
		If SvcState = 0 Then
			If ASANYServiceName = "ASANYs_els4dbsvc" Then
				ASANYServiceName = SQLANY_DEFAULT_SERVICENAME
				SvcState = SP_FindInstalledService(ASANYServiceName, SvcRetCode)
			End If
		End If
		If SvcState = 0 Then Exit Sub
		ASANYServiceFound = True
		' 4 is Running and 1 is Stopped. Paused or pending states mark the service as found but
		' leave DbServiceStatus 0.
		If SvcState = 4 Then
			DbServiceStatus = ServiceProcess.ServiceControllerStatus.Running
			Exit Sub
		End If
		If SvcState = 1 Then
			SvcState = DECLARES.StartInstalledService(ASANYServiceName, SvcRetCode)
			' A nonzero result counts as a started service.
			If SvcState <> 0 Then
				' warten bis sich der Service "Checkpointed":
				ONLINE1.pause(5000)
				DbServiceStatus = ServiceProcess.ServiceControllerStatus.StartPending
			Else
				SrvcName = "Start Service: """ & ASANYServiceName & """" & vbCrLf
				SrvcName = SrvcName & SERVICE1.Get_ApiErrMsg(SvcRetCode)
				ONLINE1.MsgBoxDbg(SrvcName, MsgBoxStyle.Exclamation)
			End If
		End If
	End Sub
	
End Module
