' Stand-in for the Windows API functions (kernel32, user32, advapi32, shell32) and the service
' helpers of vbntsvc.dll that 001, 002 and 008 call through the missing module DECLARES, doing
' their work on Mono/Linux: a global atom table shared by all processes of the user (a locked file),
' ini files read and written for real, the program windows found on the X display by title, the
' registry of Mono, and no service control manager (every service reports "not installed").
' The module lives in the global namespace, so the calls bind both as DECLARES.X and unqualified.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Public Module DECLARES

    Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_USERS As Integer = &H80000003
    Public Const HKEY_CURRENT_CONFIG As Integer = &H80000005

    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Public Const ABM_GETTASKBARPOS As Integer = 5

    Public Const SERVICE_STOPPED As Integer = 1
    Public Const SERVICE_STOP_PENDING As Integer = 3
    Public Const SERVICE_RUNNING As Integer = 4

    Public Const ERROR_CALL_NOT_IMPLEMENTED As Integer = 120
    Public Const ERROR_SERVICE_ALREADY_RUNNING As Integer = 1056
    Public Const ERROR_SERVICE_DOES_NOT_EXIST As Integer = 1060
    Public Const ERROR_FAILED_SERVICE_CONTROLLER_CONNECT As Integer = 1063

    Public Structure APPBAR_RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Public Structure APPBARDATA
        Public cbSize As Integer
        Public hWnd As Integer
        Public uCallbackMessage As Integer
        Public uEdge As Integer
        Public rc As APPBAR_RECT
        Public lParam As Integer
    End Structure

    Public Delegate Function EnumWindowsCallback(ByVal hwnd As Integer, ByVal lParam As Integer) As Integer

    '==================================================================================== atoms
    ' The table is the file atoms.tbl (lines: atom, reference count, name) in $XDG_RUNTIME_DIR/els4,
    ' else in /tmp/els4-<user>. Each call holds an fcntl lock on the file (FileStream.Lock) while it
    ' reads and rewrites it, so the programs see each other's atoms. String atoms count from &HC000
    ' as on Windows; names compare without case; a trailing null is not part of the name.

    Private ReadOnly AtomSync As New Object

    Private Function AtomFile() As String
        Dim d As String = Environment.GetEnvironmentVariable("XDG_RUNTIME_DIR")
        If d = "" Then
            d = Path.Combine(Path.GetTempPath(), "els4-" & Environment.UserName)
        Else
            d = Path.Combine(d, "els4")
        End If
        Directory.CreateDirectory(d)
        Return Path.Combine(d, "atoms.tbl")
    End Function

    ' Runs job on the lines of the table under the lock and writes them back when it returns True.
    Private Function WithAtomTable(ByVal job As Func(Of List(Of String()), Boolean)) As Boolean
        SyncLock AtomSync
            Using fs As New FileStream(AtomFile(), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                Dim t As Date = Now.AddSeconds(10)
                Do
                    Try
                        fs.Lock(0, 1)
                        Exit Do
                    Catch ex As IOException
                        If Now > t Then Throw
                        Threading.Thread.Sleep(5)
                    End Try
                Loop
                Try
                    Dim rows As New List(Of String())
                    Dim sr As New StreamReader(fs, Encoding.UTF8)
                    Dim line As String = sr.ReadLine()
                    Do While line IsNot Nothing
                        Dim f() As String = line.Split(ControlChars.Tab)
                        If f.Length = 3 Then rows.Add(f)
                        line = sr.ReadLine()
                    Loop
                    Dim changed As Boolean = job(rows)
                    If changed Then
                        Dim sb As New StringBuilder
                        For Each f As String() In rows
                            sb.Append(f(0)).Append(ControlChars.Tab).Append(f(1)).Append(ControlChars.Tab).Append(f(2)).Append(ControlChars.Lf)
                        Next
                        Dim b() As Byte = Encoding.UTF8.GetBytes(sb.ToString())
                        fs.SetLength(0)
                        fs.Position = 0
                        fs.Write(b, 0, b.Length)
                        fs.Flush()
                    End If
                    Return changed
                Finally
                    fs.Unlock(0, 1)
                End Try
            End Using
        End SyncLock
    End Function

    Private Function AtomName(ByVal lpString As String) As String
        If lpString Is Nothing Then Return ""
        Dim i As Integer = lpString.IndexOf(ControlChars.NullChar)
        If i >= 0 Then lpString = lpString.Substring(0, i)
        Return lpString
    End Function

    Public Function GlobalAddAtom(ByVal lpString As String) As Short
        Dim name As String = AtomName(lpString)
        Dim atom As Integer = 0
        If name = "" OrElse name.Length > 255 Then Return 0
        WithAtomTable(Function(rows)
                          Dim used As New HashSet(Of Integer)
                          For Each f As String() In rows
                              If String.Equals(f(2), name, StringComparison.OrdinalIgnoreCase) Then
                                  atom = CInt(f(0))
                                  f(1) = CStr(CInt(f(1)) + 1)
                                  Return True
                              End If
                              used.Add(CInt(f(0)))
                          Next
                          atom = &HC000
                          Do While used.Contains(atom)
                              atom += 1
                          Loop
                          If atom > &HFFFF Then atom = 0 : Return False
                          rows.Add(New String() {CStr(atom), "1", name})
                          Return True
                      End Function)
        Return CShort(atom - &H10000 * (atom \ &H8000))
    End Function

    Public Function GlobalFindAtom(ByVal lpString As String) As Short
        Dim name As String = AtomName(lpString)
        Dim atom As Integer = 0
        WithAtomTable(Function(rows)
                          For Each f As String() In rows
                              If String.Equals(f(2), name, StringComparison.OrdinalIgnoreCase) Then
                                  atom = CInt(f(0))
                                  Exit For
                              End If
                          Next
                          Return False
                      End Function)
        Return CShort(atom - &H10000 * (atom \ &H8000))
    End Function

    ' Returns 0 when done, else the atom (as Windows does).
    Public Function GlobalDeleteAtom(ByVal nAtom As Short) As Short
        Dim atom As Integer = nAtom And &HFFFF
        Dim found As Boolean
        WithAtomTable(Function(rows)
                          For i As Integer = 0 To rows.Count - 1
                              If CInt(rows(i)(0)) = atom Then
                                  found = True
                                  Dim n As Integer = CInt(rows(i)(1)) - 1
                                  If n <= 0 Then rows.RemoveAt(i) Else rows(i)(1) = CStr(n)
                                  Return True
                              End If
                          Next
                          Return False
                      End Function)
        If found Then Return 0
        Return nAtom
    End Function

    '================================================================================ ini files
    ' The Windows rules: section and key without case, the value trimmed and one pair of
    ' surrounding quotes dropped, the default used when the key is missing, the result cut to
    ' nSize - 1 characters; a write creates the file, the section and the key as needed, and keeps
    ' the other lines. A file that is not valid UTF-8 is read and written as Windows-1252.

    Private Function CutNull(ByVal s As String) As String
        If s Is Nothing Then Return Nothing
        Dim i As Integer = s.IndexOf(ControlChars.NullChar)
        If i >= 0 Then s = s.Substring(0, i)
        Return s
    End Function

    Private Function IniPath(ByVal lpFileName As String) As String
        Dim f As String = CutNull(lpFileName)
        If Path.DirectorySeparatorChar = "/"c Then f = f.Replace("\"c, "/"c)
        Return f
    End Function

    Private Function ReadIniLines(ByVal file As String, ByRef enc As Encoding) As List(Of String)
        enc = New UTF8Encoding(False)
        If Not System.IO.File.Exists(file) Then Return New List(Of String)
        Dim b() As Byte = System.IO.File.ReadAllBytes(file)
        Dim text As String
        Try
            text = New UTF8Encoding(False, True).GetString(b)
            If text.Length > 0 AndAlso text(0) = ChrW(&HFEFF) Then text = text.Substring(1) : enc = New UTF8Encoding(True)
        Catch ex As DecoderFallbackException
            enc = Encoding.GetEncoding(1252)
            text = enc.GetString(b)
        End Try
        Return New List(Of String)(text.Replace(vbCrLf, vbLf).Split(ControlChars.Lf))
    End Function

    Private Function IsSection(ByVal line As String, ByRef name As String) As Boolean
        Dim t As String = line.Trim()
        If t.StartsWith("[") AndAlso t.IndexOf("]"c) > 0 Then
            name = t.Substring(1, t.IndexOf("]"c) - 1).Trim()
            Return True
        End If
        Return False
    End Function

    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim section As String = CutNull(lpApplicationName)
        Dim key As String = CutNull(lpKeyName)
        Dim value As String = Nothing
        Dim enc As Encoding = Nothing
        Dim inSection As Boolean
        Dim name As String = ""
        For Each line As String In ReadIniLines(IniPath(lpFileName), enc)
            If IsSection(line, name) Then
                If inSection Then Exit For
                inSection = String.Equals(name, section, StringComparison.OrdinalIgnoreCase)
            ElseIf inSection Then
                Dim i As Integer = line.IndexOf("="c)
                If i > 0 AndAlso String.Equals(line.Substring(0, i).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    value = line.Substring(i + 1).Trim()
                    If value.Length >= 2 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then value = value.Substring(1, value.Length - 2)
                    Exit For
                End If
            End If
        Next
        If value Is Nothing Then value = If(CutNull(lpDefault), "").TrimEnd(" "c)
        If nSize <= 0 Then Return 0
        If value.Length > nSize - 1 Then value = value.Substring(0, nSize - 1)
        lpReturnedString = value & New String(ControlChars.NullChar, nSize - value.Length)
        Return value.Length
    End Function

    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim section As String = CutNull(lpApplicationName)
        Dim key As String = CutNull(lpKeyName)
        Dim value As String = CutNull(lpString)
        Dim file As String = IniPath(lpFileName)
        Dim enc As Encoding = Nothing
        Dim lines As List(Of String) = ReadIniLines(file, enc)
        If lines.Count > 0 AndAlso lines(lines.Count - 1) = "" Then lines.RemoveAt(lines.Count - 1)
        Dim name As String = ""
        Dim secStart As Integer = -1, secEnd As Integer = lines.Count, keyLine As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            If IsSection(lines(i), name) Then
                If secStart >= 0 Then secEnd = i : Exit For
                If String.Equals(name, section, StringComparison.OrdinalIgnoreCase) Then secStart = i
            ElseIf secStart >= 0 AndAlso keyLine < 0 Then
                Dim p As Integer = lines(i).IndexOf("="c)
                If p > 0 AndAlso String.Equals(lines(i).Substring(0, p).Trim(), key, StringComparison.OrdinalIgnoreCase) Then keyLine = i
            End If
        Next
        If keyLine >= 0 Then
            lines(keyLine) = key & "=" & value
        ElseIf secStart >= 0 Then
            Dim at As Integer = secEnd
            Do While at - 1 > secStart AndAlso lines(at - 1).Trim() = ""
                at -= 1
            Loop
            lines.Insert(at, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
        Try
            System.IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf, enc)
        Catch ex As IOException
            Return 0
        Catch ex As UnauthorizedAccessException
            Return 0
        End Try
        Return 1
    End Function

    '================================================================================= windows
    ' A window handle is a form's Handle in this process, or the X11 id of a top-level window on the
    ' display (any program's). Forms of this process are handled through WinForms.

    Private Function OwnForm(ByVal hwnd As Integer) As Form
        If hwnd = 0 Then Return Nothing
        For Each f As Form In Application.OpenForms
            If f.IsHandleCreated AndAlso (f.Handle.ToInt32() = hwnd OrElse X11.ParentOf(f.Handle.ToInt32()) = hwnd) Then Return f
        Next
        Return Nothing
    End Function

    ' Runs a form operation on the form's own thread (the API may be called from any thread).
    Private Sub OnUi(ByVal f As Form, ByVal a As Action)
        If f.InvokeRequired Then f.Invoke(a) Else a()
    End Sub

    Public Function EnumWindows(ByVal lpEnumFunc As EnumWindowsCallback, ByVal lParam As Integer) As Integer
        For Each w As Integer In X11.TopWindows()
            If lpEnumFunc(w, lParam) = 0 Then Return 0
        Next
        Return 1
    End Function

    Public Function GetWindowTextLength(ByVal hwnd As Integer) As Integer
        Return WindowTitle(hwnd).Length
    End Function

    Public Function GetWindowText(ByVal hwnd As Integer, ByRef lpString As String, ByVal cch As Integer) As Integer
        Dim s As String = WindowTitle(hwnd)
        If cch <= 0 Then Return 0
        If s.Length > cch - 1 Then s = s.Substring(0, cch - 1)
        lpString = s & New String(ControlChars.NullChar, cch - s.Length)
        Return s.Length
    End Function

    Private Function WindowTitle(ByVal hwnd As Integer) As String
        Dim f As Form = OwnForm(hwnd)
        If f IsNot Nothing Then Return f.Text
        Return X11.Title(hwnd)
    End Function

    ''' <summary>Finds the first top-level window whose title holds wCaption (FindOnly: equals it), ignoring case.</summary>
    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
        For Each w As Integer In X11.TopWindows()
            Dim s As String = X11.Title(w)
            Dim n As Integer = InStr(1, s, wCaption, CompareMethod.Text)
            If n > 0 AndAlso (Not FindOnly OrElse (n = 1 AndAlso s.Length = Len(wCaption))) Then
                hwnd = w
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>Finds a top-level window of the process pid; its handle goes to hwnd.</summary>
    Public Function FindProcessIdByEnum(ByVal pid As Integer, ByRef hwnd As Integer) As Boolean
        For Each w As Integer In X11.TopWindows()
            If X11.WindowPid(w) = pid Then
                hwnd = w
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>Finds a top-level window by its class (WM_CLASS); the window name is not compared when 0 or empty.</summary>
    Public Function FindClassWindow(ByVal lpClassName As String, ByVal lpWindowName As Object) As Integer
        For Each w As Integer In X11.TopWindows()
            If Array.IndexOf(X11.ClassNames(w), lpClassName) >= 0 Then
                Dim t As String = CStr(If(lpWindowName, ""))
                If t = "" OrElse t = "0" OrElse X11.Title(w) = t Then Return w
            End If
        Next
        Return 0
    End Function

    Public Function IsWindow(ByVal hwnd As Integer) As Integer
        If OwnForm(hwnd) IsNot Nothing Then Return 1
        Return If(X11.MapState(hwnd) >= 0, 1, 0)
    End Function

    Public Function IsIconic(ByVal hwnd As Integer) As Integer
        Dim f As Form = OwnForm(hwnd)
        If f IsNot Nothing Then Return If(f.WindowState = FormWindowState.Minimized, 1, 0)
        Return If(X11.MapState(hwnd) = 0, 1, 0)
    End Function

    ''' <summary>Returns nonzero when the window was visible before, as Windows does (9 = restore, 5 = show, 0 = hide).</summary>
    Public Function ShowWindow(ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
        Dim f As Form = OwnForm(hwnd)
        If f IsNot Nothing Then
            Dim was As Boolean = f.Visible
            OnUi(f, Sub()
                        Select Case nCmdShow
                            Case 0 : f.Hide()
                            Case 6, 2, 7 : f.WindowState = FormWindowState.Minimized
                            Case 3 : f.WindowState = FormWindowState.Maximized
                            Case Else
                                If nCmdShow = 9 Then f.WindowState = FormWindowState.Normal
                                f.Show()
                        End Select
                    End Sub)
            Return If(was, 1, 0)
        End If
        Dim st As Integer = X11.MapState(hwnd)
        If st < 0 Then Return 0
        If nCmdShow = 0 Then X11.Unmap(hwnd) Else X11.MapRaise(hwnd)
        Return If(st = 2, 1, 0)
    End Function

    Public Function SetForegroundWindow(ByVal hwnd As Integer) As Integer
        Dim f As Form = OwnForm(hwnd)
        If f IsNot Nothing Then
            OnUi(f, AddressOf f.Activate)
            Return 1
        End If
        If X11.MapState(hwnd) < 0 Then Return 0
        X11.MapRaise(hwnd)
        Return 1
    End Function

    Public Function GetForegroundWindow() As Integer
        Dim f As Form = Form.ActiveForm
        If f IsNot Nothing Then Return f.Handle.ToInt32()
        Return X11.FocusWindow()
    End Function

    ''' <summary>High bit set (as Short) while the key is down: shift, control, alt and the mouse buttons.</summary>
    Public Function GetAsyncKeyState(ByVal vKey As Integer) As Short
        Dim down As Boolean
        Select Case vKey
            Case 1 : down = (Control.MouseButtons And MouseButtons.Left) <> 0
            Case 2 : down = (Control.MouseButtons And MouseButtons.Right) <> 0
            Case 4 : down = (Control.MouseButtons And MouseButtons.Middle) <> 0
            Case 16 : down = (Control.ModifierKeys And Keys.Shift) <> 0
            Case 17 : down = (Control.ModifierKeys And Keys.Control) <> 0
            Case 18 : down = (Control.ModifierKeys And Keys.Alt) <> 0
        End Select
        Return If(down, CShort(-32768), CShort(0))
    End Function

    ''' <summary>ABM_GETTASKBARPOS: 1 and the strip of the screen outside the working area when there is a desktop (a screen), else 0.</summary>
    Public Function SHAppBarMessage(ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer
        If dwMessage <> ABM_GETTASKBARPOS Then Return 0
        Try
            Dim s As Screen = Screen.PrimaryScreen
            If s Is Nothing Then Return 0
            Dim b As Rectangle = s.Bounds, w As Rectangle = s.WorkingArea
            pData.rc.Left = b.Left : pData.rc.Right = b.Right : pData.rc.Bottom = b.Bottom
            pData.rc.Top = If(w.Bottom < b.Bottom, w.Bottom, b.Bottom)
            pData.uEdge = 3
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    '=============================================================================== processes

    Public Sub ExitProcess(ByVal uExitCode As Integer)
        Environment.Exit(uExitCode)
    End Sub

    ''' <summary>Windows' GetUserName: the name and a null; nSize becomes the length with the null.</summary>
    Public Function GetUserName(ByRef lpBuffer As String, ByRef nSize As Integer) As Integer
        Dim s As String = Environment.UserName
        If nSize < s.Length + 1 Then nSize = s.Length + 1 : Return 0
        lpBuffer = s & New String(ControlChars.NullChar, nSize - s.Length)
        nSize = s.Length + 1
        Return 1
    End Function

    ''' <summary>Windows' GetComputerName: the name and a null; nSize becomes the length without the null.</summary>
    Public Function GetComputerName(ByRef lpBuffer As String, ByRef nSize As Integer) As Integer
        Dim s As String = Environment.MachineName
        If nSize < s.Length + 1 Then nSize = s.Length + 1 : Return 0
        lpBuffer = s & New String(ControlChars.NullChar, nSize - s.Length)
        nSize = s.Length
        Return 1
    End Function

    ''' <summary>The system text of an error code with CR LF at its end, as FormatMessage gives it; 0 when there is none.</summary>
    Public Function FormatMessage(ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByRef lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
        Dim s As String
        Select Case dwMessageId
            Case 0 : s = "The operation completed successfully."
            Case ERROR_CALL_NOT_IMPLEMENTED : s = "This function is not supported on this system."
            Case ERROR_SERVICE_ALREADY_RUNNING : s = "An instance of the service is already running."
            Case ERROR_SERVICE_DOES_NOT_EXIST : s = "The specified service does not exist as an installed service."
            Case ERROR_FAILED_SERVICE_CONTROLLER_CONNECT : s = "The service process could not connect to the service controller."
            Case Else
                s = New System.ComponentModel.Win32Exception(dwMessageId).Message
                If s.StartsWith("mono-io-layer-error") OrElse s.StartsWith("Unknown error") Then Return 0
        End Select
        s &= vbCrLf
        If s.Length > nSize Then Return 0
        lpBuffer = s & If(lpBuffer IsNot Nothing AndAlso lpBuffer.Length > s.Length, lpBuffer.Substring(s.Length), "")
        Return s.Length
    End Function

    ''' <summary>VB6 VarPtr: managed code has no address of a variable; only the Firebird path of 001 asks for it.</summary>
    Public Function VarPtr(ByRef x As Integer) As Integer
        Throw New NotSupportedException("VarPtr: the address of a managed variable is not available")
    End Function

    ''' <summary>kernel32 GetDriveType of a root ("C:\"): 2 removable, 3 fixed, 4 remote, 5 CD-ROM, 6 RAM disk, 1 no such root, 0 unknown.
    ''' A drive letter that names no drive here is the root "/" when it is C: (the drive lists of the VB6 stand-in show "/" as c:).</summary>
    Public Function GetDriveType(ByVal nDrive As String) As Integer
        Dim root As String = CutNull(nDrive)
        If Path.DirectorySeparatorChar = "/"c AndAlso root Like "[Cc]:*" Then root = "/"
        Try
            Select Case New DriveInfo(root).DriveType
                Case DriveType.Removable : Return 2
                Case DriveType.Fixed : Return 3
                Case DriveType.Network : Return 4
                Case DriveType.CDRom : Return 5
                Case DriveType.Ram : Return 6
                Case DriveType.NoRootDirectory : Return 1
                Case Else : Return 0
            End Select
        Catch ex As ArgumentException
            Return 1
        End Try
    End Function

    '================================================================================ registry

    ''' <summary>Reads a value (as text) from the registry of Mono; "" and False when the key or value is missing.</summary>
    Public Function GetKeyValue(ByVal KeyRoot As Integer, ByVal KeyName As String, ByVal SubKeyRef As String, ByRef KeyVal As String) As Boolean
        KeyVal = ""
        Try
            Dim hive As RegistryHive
            Select Case KeyRoot
                Case HKEY_CLASSES_ROOT : hive = RegistryHive.ClassesRoot
                Case HKEY_CURRENT_USER : hive = RegistryHive.CurrentUser
                Case HKEY_LOCAL_MACHINE : hive = RegistryHive.LocalMachine
                Case HKEY_USERS : hive = RegistryHive.Users
                Case HKEY_CURRENT_CONFIG : hive = RegistryHive.CurrentConfig
                Case Else : Return False
            End Select
            Using k As RegistryKey = RegistryKey.OpenBaseKey(hive, RegistryView.Default).OpenSubKey(KeyName)
                If k Is Nothing Then Return False
                Dim v As Object = k.GetValue(SubKeyRef)
                If v Is Nothing Then Return False
                KeyVal = CStr(v)
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    '================================================================================ services
    ' There is no service control manager here: every service is "not installed" (1060), this
    ' process never runs as a service (1063, as StartServiceCtrlDispatcher outside the SCM), and
    ' installing one is not supported (120). The service state of this process follows the calls.

    Private ServiceState As Integer

    Public Function SP_FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        ErrCode = ERROR_SERVICE_DOES_NOT_EXIST
        Return 0
    End Function

    Public Function FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        ErrCode = ERROR_SERVICE_DOES_NOT_EXIST
        Return 0
    End Function

    Public Function StartInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        ErrCode = ERROR_SERVICE_DOES_NOT_EXIST
        Return 0
    End Function

    Public Function InstallService(ByVal ServiceName As String, ByVal DisplayName As String, ByVal BinaryPathName As String, ByVal Dependencies As String, ByRef ErrCode As Integer) As Integer
        ErrCode = ERROR_CALL_NOT_IMPLEMENTED
        Return 0
    End Function

    Public Function UnInstallService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        ErrCode = ERROR_SERVICE_DOES_NOT_EXIST
        Return 0
    End Function

    Public Function RunTheService(ByVal Mode As Integer, ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        ErrCode = ERROR_FAILED_SERVICE_CONTROLLER_CONNECT
        Return 0
    End Function

    Public Function CurrentServiceState() As Integer
        Return ServiceState
    End Function

    ''' <summary>A stop request (1, or the programs' own code 129) sets STOP_PENDING.</summary>
    Public Sub ServiceHandler(ByVal fdwControl As Integer)
        If fdwControl = 1 OrElse fdwControl = 129 Then ServiceState = SERVICE_STOP_PENDING
    End Sub

    Public Sub ServiceStateStopOk()
        ServiceState = SERVICE_STOPPED
    End Sub

End Module
