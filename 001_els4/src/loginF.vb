''' <summary>
''' Login window that checks the user name, validates the ODBC data sources when USE_MSSQL is set,
''' and connects through ConnectAsUser. UnloadMode records how the form is being left: Load sets
''' ulLoading, each showing sets ulUser, a successful login sets ulOk and Unload sets ulUnload, and
''' FormClosing only lets a close through once the mode is no longer ulUser. After a success the
''' form hides and els4Timer shows els4F a tick later. Cancelling or repeated failure goes through
''' Unload, whose ExitTimer then closes the form or ends the application.
''' </summary>
Friend Class loginF
	Inherits System.Windows.Forms.Form
	Private UnloadMode As CONSTS.UnloadModeEnum = UnloadModeEnum.ulUser
	''' <summary>
	''' Counts logins that failed with LastSqlError -103 since the last showing; the third such
	''' failure ends the session.
	''' </summary>
	Private xTry As Integer
    ''' <summary>
    ''' Set by the first showing that prefills the user name, and required by VisibleChanged before
    ''' it reruns the Shown setup.
    ''' </summary>
    Private InitDone As Boolean
	
	
	''' <summary>
	''' Shared exit path for Esc, the window close box and repeated failed logins. Setting ulUnload
	''' first lets the later Close pass FormClosing instead of being cancelled again.
	''' </summary>
	Sub Unload()
		If Me.Visible Then
			' The database is only stopped while the form is visible; after a successful login the
			' form is hidden and this step is skipped.
			DATABASE.Stop_els4db()
			DATABASE.HLI = Nothing
		End If
		UnloadMode = UnloadModeEnum.ulUnload
		' Deferred by 100 ms so the current event handler returns before the form closes or the
		' application exits.
		ExitTimer.Interval = 100
		ExitTimer.Enabled = True
	End Sub
	
	Private FormMousePtr As Integer
	''' <summary>
	''' Accepts only 0, 11 and 13, mapped to the default, wait and app-starting cursors; any other
	''' value raises run-time error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	''' <summary>
	''' Fills both fields, repaints them so the values are visible, then takes the same path as a
	''' click on cmdLogin.
	''' </summary>
	Sub DoLogin(ByVal uid As String, ByVal pwd As String)
		txtUsername.Text = uid
		txtUsername.Refresh()
		txtPassword.Text = pwd
		txtPassword.Refresh()
		cmdLogin_Click(cmdLogin, New System.EventArgs())
	End Sub
	
	'.**************************************************************
	'.* Diese Funktion ueberprueft die ODBC-Datenquellen (DSN)
	'.* !ODBC-els4 und !ODBC-evt4 auf Vorhandensein, Parameter
	'.* und die Uebereinstimmung der MSSQL-Servernamen
	'.**************************************************************
	Private Function MS_CheckOdbcDSN() As Boolean
		Dim HKEY As Integer
		Dim mssql As Boolean
		Dim m1 As String
		Dim xDSN1, ePfad1, eWert1 As String, notexists1 As Boolean
		Dim xDSN2, ePfad2, eWert2 As String, notexists2 As Boolean
		
		' Without MSSQL there is nothing to check. Every early Exit Function below leaves the
		' result at its default, False.
		If (USE_MSSQL = False) Then
			MS_CheckOdbcDSN = True
			Exit Function
		End If
		
		' Only the first ":els4" is replaced, case-insensitively, so "x:els4" gives the DSN name
		' "x-els4".
		xDSN1 = Replace(DB_START, ":els4", "-els4", 1, 1, CompareMethod.Text)
		If (CheckIfOdbcDsnExists(xDSN1, notexists1, mssql) = False) Then
			' A message is shown only when notexists1 is False; otherwise the check fails
			' silently.
			If (notexists1 = False) Then
				If (xLG_PG = 1) Then
					m1 = using1S("Die ODBC-Datenquelle (DSN): # wurde nicht gefunden.!", AddChr34(xDSN1))
				Else
					m1 = using1S("ODBC Data Source (DSN): # has not been found.!", AddChr34(xDSN1))
				End If
				MsgBox1(m1, MsgBoxStyle.Exclamation, "")
			End If
			Exit Function
		End If
		
		' The mssql flag from CheckIfOdbcDsnExists selects whether the DSN is read from the
		' current-user or the local-machine registry hive.
		If (mssql) Then
			HKEY = HKEY_CURRENT_USER
		Else
			HKEY = HKEY_LOCAL_MACHINE
		End If
		
		ePfad1 = using1S("SOFTWARE\ODBC\ODBC.INI\#", xDSN1)
		eWert1 = ""
		' Any non-empty value for Trusted_Connection or Regional rejects the DSN.
		Call GetKeyValue(HKEY, ePfad1, "Trusted_Connection", eWert1)
		If (eWert1 <> "") Then
			If (xLG_PG = 1) Then
				m1 = using1S("In der ODBC-Datenquelle (DSN): # ist die 'Integrierte Windows Authentifizierung' aktiviert.!", AddChr34(xDSN1)) & vbNewLine
				m1 = m1 & "(Bitte auf SQL Server Authentifizierung mit Name und Kennwort ändern)"
			Else
				m1 = using1S("ODBC Data Source (DSN): # - 'Integrated Windows authentication' is selected.!", AddChr34(xDSN1)) & vbNewLine
				m1 = m1 & "(Please change to SQL Server authentication with Name and Password)"
			End If
			MsgBox1(m1, MsgBoxStyle.Exclamation, "")
			Exit Function
		End If
		Call GetKeyValue(HKEY, ePfad1, "Regional", eWert1)
		If (eWert1 <> "") Then
			If (xLG_PG = 1) Then
				m1 = using1S("In der ODBC-Datenquelle (DSN): # ist 'Regionale Einstellungen benutzen' aktiviert.!", AddChr34(xDSN1)) & vbNewLine
				m1 = m1 & "(Bitte ändern)"
			Else
				m1 = using1S("ODBC Data Source (DSN): # - 'Use regional settings' is selected.!", AddChr34(xDSN1)) & vbNewLine
				m1 = m1 & "(Please change)"
			End If
			MsgBox1(m1, MsgBoxStyle.Exclamation, "")
			Exit Function
		End If
		Call GetKeyValue(HKEY, ePfad1, "Server", eWert1)
		If (eWert1 = "") Then
			If (xLG_PG = 1) Then
				m1 = using1S("In der ODBC-Datenquelle (DSN): # wurde der Eintrag: 'Server' nicht gefunden.!", AddChr34(xDSN1)) & vbNewLine
				m1 = m1 & "(Bitte überprüfen)"
			Else
				m1 = using1S("ODBC Data Source (DSN): # - Entry: 'Server' has not been found.!", AddChr34(xDSN1)) & vbNewLine
				m1 = m1 & "(Please check)"
			End If
			MsgBox1(m1, MsgBoxStyle.Exclamation, "")
			Exit Function
		End If
		' Local server aliases are expanded so both DSNs compare by machine name: ".\SQLEXPRESS"
		' and "(local)\SQLEXPRESS" both become PC_NAME & "\SQLEXPRESS".
		If (Mid(eWert1, 1, 2) = ".\") Then
			eWert1 = PC_NAME & Mid(eWert1, 2)
		ElseIf (LCase(Mid(eWert1, 1, 8)) = "(local)\") Then
			eWert1 = PC_NAME & Mid(eWert1, 8)
		End If
		
		xDSN2 = Replace(DB_START, ":els4", "-evt4", 1, 1, CompareMethod.Text)
		ePfad2 = using1S("SOFTWARE\ODBC\ODBC.INI\#", xDSN2)
		' The second DSN is optional: if it cannot be found, the check passes without comparing
		' server names.
		If (CheckIfOdbcDsnExists(xDSN2, notexists2, mssql) = False) Then
			MS_CheckOdbcDSN = True
			Exit Function
		End If
		
		If (mssql) Then
			HKEY = HKEY_CURRENT_USER
		Else
			HKEY = HKEY_LOCAL_MACHINE
		End If
		
		Call GetKeyValue(HKEY, ePfad2, "Server", eWert2)
		If (eWert2 = "") Then
			If (xLG_PG = 1) Then
				m1 = using1S("In der ODBC-Datenquelle (DSN): # wurde der Eintrag: 'Server' nicht gefunden.!", AddChr34(xDSN2)) & vbNewLine
				m1 = m1 & "(Bitte überprüfen)"
			Else
				m1 = using1S("ODBC Data Source (DSN): # - Entry: 'Server' has not been found.!", AddChr34(xDSN2)) & vbNewLine
				m1 = m1 & "(Please check)"
			End If
			MsgBox1(m1, MsgBoxStyle.Exclamation, "")
			Exit Function
		End If
		If (Mid(eWert2, 1, 2) = ".\") Then
			eWert2 = PC_NAME & Mid(eWert2, 2)
		ElseIf (LCase(Mid(eWert2, 1, 8)) = "(local)\") Then
			eWert2 = PC_NAME & Mid(eWert2, 8)
		End If
		
		' Both DSNs must point at the same server, after the alias expansion above.
		If (StrUnEqual(eWert1, eWert2)) Then
			If (xLG_PG = 1) Then
				m1 = using2S("Fehler beim Vergleich der MSSQL-Servernamen in den ODBC-Datenquellen (DSN): # und #", AddChr34(xDSN1), AddChr34(xDSN2)) & vbNewLine
				m1 = m1 & using2S("(# ist ungleich #)", AddChr34(eWert1), AddChr34(eWert2))
			Else
				m1 = using2S("Error comparing MSSQL Server names - ODBC Data Sources (DSN): # und #", AddChr34(xDSN1), AddChr34(xDSN2)) & vbNewLine
				m1 = m1 & using2S("(# is unequal to #)", AddChr34(eWert1), AddChr34(eWert2))
			End If
			MsgBox1(m1, MsgBoxStyle.Exclamation, "")
			Exit Function
		End If
		
		MS_CheckOdbcDSN = True
	End Function
	
	Private Function Get_LongDate() As String
		' If formatting fails, the function returns nothing and the title is still built, with an
		' empty date part.
		On Error Resume Next
		Get_LongDate = Format(Today, "Long Date")
		On Error GoTo 0
	End Function
	
	Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		Call Unload()
	End Sub
	
	Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click
		Dim msg1 As String
		Dim islocked, isvalid As Boolean
		
		' A blank or all-space name is cleared, refocused and rejected with a beep before anything
		' else runs.
		If (Trim(txtUsername.Text) = "") Then
			txtUsername.Text = ""
			txtUsername.Focus()
			Call BeepZ()
			Exit Sub
		End If
		bediener = UCase(Trim(txtUsername.Text))
		
		' The name was already trimmed and upper-cased, so these reserved accounts are refused in
		' any letter case.
		Select Case LCase(bediener)
			Case "elsline", "elsza", "domelsdba"
				msg1 = using1S(LG(395), txtUsername.Text)
				Call MsgBox1(msg1, MsgBoxStyle.Information, "")
				Call txtUsername.Focus()
				Exit Sub
		End Select
		
		' Leading and trailing spaces in the password are dropped before connecting.
		kennwort = Trim(txtPassword.Text)
		
		UserConnName = ConnectionName()
		
		If (MS_CheckOdbcDSN() = False) Then
			Call Unload()
			Exit Sub
		End If
		
		MousePointer = 11
		' The wait cursor covers only the connect call; islocked is filled by ConnectAsUser and
		' not read here.
		isvalid = ConnectAsUser(bediener, kennwort, 0, islocked)
		MousePointer = 0
		
		If (isvalid) Then
			txtUsername.Text = ""
			txtPassword.Text = ""
			UnloadMode = UnloadModeEnum.ulOk
			Me.Hide()
			els4Timer.Interval = 10
			els4Timer.Enabled = True
		Else
			' Only failures with this error code count toward the limit; with xTry at 1 and 2 the
			' user may retry, and at 3 the session ends.
			If (LastSqlError = -103) Then
				xTry = xTry + 1
				If (xTry > 2) Then
					Call MsgBox1(LG(1), MsgBoxStyle.Critical, "")
					' Runs the Esc handler, so the exit goes through Unload like a cancel.
					Call cmdEsc_Click(cmdEsc, New System.EventArgs())
					Exit Sub
				End If
			End If
			Call txtUsername.Focus()
		End If
	End Sub
	
	Private Sub loginF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' F1 opens help only when no modifier key is held.
		If (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			Exit Sub
		End If
		Select Case eventArgs.KeyCode
			Case System.Windows.Forms.Keys.F1
				Call els4F.ShowHelpContextID(0)
		End Select
	End Sub
	
	Private Sub loginF_Shown(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Shown
		Me.Text = CStr(Me.Tag) & " - " & Get_LongDate()
		Me.Refresh()
		xTry = 0
		Call SetForegroundWindow(Me.Handle.ToInt32)
		
		' The last user is loaded only into an empty field, and only on the first showing unless
		' EngineSelection is set.
		If (txtUsername.Text = "") AndAlso ((InitDone = False) Or (EngineSelection)) Then
			InitDone = True
			' The registry key is stored per DB_SERV, so each server remembers its own last user.
			Dim KeyName As String = DB_SERV & "_LastUser"
			txtUsername.Text = GetSetting(AppTitle, "Settings", KeyName, "")
		End If
		
		If (txtUsername.Text = "") Then
			txtUsername.Focus()
		Else
			txtPassword.Focus()
		End If
		UnloadMode = UnloadModeEnum.ulUser
	End Sub
	
	' Shown comes only at the first showing; the re-login (els4F Datei > Anmelden) shows the form
	' again through Visible, and each showing is set up as the first.
	Private Sub loginF_VisibleChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.VisibleChanged
		If Visible AndAlso InitDone Then loginF_Shown(Me, eventArgs)
	End Sub
	
	Private Sub loginF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' loginF_loaded keeps the setup to a single run until Disposed clears it.
		If (loginF_loaded = True) Then Exit Sub
		loginF_loaded = True
		
		UnloadMode = UnloadModeEnum.ulLoading
		Call CenterToScreen()
		Me.Text = LG(2) & " " & AppTitle
		Me.Tag = Me.Text
		lblUsername.Text = LG(3) & " :"
		lblPassword.Text = LG(4) & " :"
		txtUsername.DefaultForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
		txtPassword.DefaultForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
		cmdLogin.Text = LG(5)
		cmdEsc.Text = LG(6)
	End Sub
	
	Private Sub loginF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		' A close by the user is cancelled and turned into Unload, so the database is stopped
		' before the exit.
		If (UnloadMode = UnloadModeEnum.ulUser) Then
			Call Unload()
			eventArgs.Cancel = True
			Exit Sub
		End If
	End Sub
	
	Private Sub loginF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
		loginF_loaded = False
	End Sub
	
	Private Sub txtPassword_KeyPressX(ByRef KeyAscii As Integer) Handles txtPassword.KeyPressX
		Select Case KeyAscii
			Case 13
				Call cmdLogin.Focus()
				Call cmdLogin_Click(cmdLogin, New System.EventArgs())
				' Setting KeyAscii to 0 swallows the Enter key after it has been handled.
				KeyAscii = 0
		End Select
	End Sub
	
	Private Sub txtUsername_KeyPressX(ByRef KeyAscii As Integer) Handles txtUsername.KeyPressX
		Select Case KeyAscii
			Case 13
				Call txtPassword.Focus()
				KeyAscii = 0
		End Select
	End Sub
	
	Private Sub ExitTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitTimer.Tick
		ExitTimer.Enabled = False
		' A remote application only closes this form; otherwise the whole application ends.
		If (IsRemoteApplication) Then
			Me.Close()
			Exit Sub
		End If
		System.Windows.Forms.Application.Exit()
	End Sub
	
	Private Sub els4Timer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles els4Timer.Tick
		' Disabled first so els4F is shown once per successful login.
		els4Timer.Enabled = False
		Call els4F.Show()
	End Sub
End Class
