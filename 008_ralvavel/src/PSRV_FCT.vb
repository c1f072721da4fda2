' Provides shared helpers for the rest of the program: text and screen measurement, twip/pixel
' conversion, string padding and parsing, tolerant numeric and hex conversion, date strings, INI
' lookup, file checks, and logging and message output. Reporting runs through one chain:
' Display_ErrMsg, MkDirX, WriteLogFile and FileExists hand their text to MsgBoxDbg, which always
' appends it to the debug file through WriteDebugFile. Once InitProgramDone is set, MsgBoxDbg
' stores the text in UnloadErrMsg and sets StartUnloadTimer instead of showing a dialog. Before
' that it shows the text through MsgBox1, which stays silent when no desktop is available.
' Module-level Debugfile and the shared PServLogFile and CheckLogFile cache file paths between
' calls.
Imports Microsoft.VisualBasic.Compatibility

Module PSRV_FCT

Const ModuleName As String = "PSRV_FCT"

Const ERRORFILE As String = "psrvtcp#.err"
''' <summary>
''' Built on the first WriteDebugFile call from AppDir, ERRORFILE and xLineNr, and reused for every
''' later call.
''' </summary>
Dim Debugfile As String

''' <summary>
''' Measures the string's width in pixels with the control's own font; the Single result is rounded
''' to Integer on assignment.
''' </summary>
Public Function TextWidth(ByVal ctrl As Control, ByVal s As String) As Integer
    On Error GoTo FehlerBehandeln
    Dim g As System.Drawing.Graphics
    g = ctrl.CreateGraphics
    Dim s2 As SizeF
    s2 = New SizeF
    s2 = g.MeasureString(s, ctrl.Font)
    g.Dispose()
    g = Nothing
    TextWidth = s2.Width
LabelExit:
    Exit Function
FehlerBehandeln:
    If DO_DEBUGMODE Then
        Dim x2 As String = using1S("Error in function TextWidth(#)", s)
        x2 = x2 & ControlChars.CrLf & Err.Description
        MsgBox(x2, MsgBoxStyle.Exclamation)       ' need no msgwrite
    End If
    ' Fallback estimate of 7 pixels per character, e.g. 10 characters give 70.
    TextWidth = Len(s) * 7
    Resume LabelExit
End Function

''' <summary>
''' Only the primary screen is measured; other monitors are ignored.
''' </summary>
Public Function ScreenWidth() As Integer
    ScreenWidth = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
End Function
Public Function ScreenHeight() As Integer
    ScreenHeight = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
End Function

''' <summary>
''' The four converters use the VB6 compatibility layer, which scales by the current screen
''' resolution.
''' </summary>
Function CTwipsX(PixelsX As Integer) As Integer
    CTwipsX = VB6.PixelsToTwipsX(PixelsX)
End Function
Function CTwipsY(PixelsY As Integer) As Integer
    CTwipsY = VB6.PixelsToTwipsY(PixelsY)
End Function
Function CPixelsX(TwipsX As Integer) As Integer
    CPixelsX = VB6.TwipsToPixelsX(TwipsX)
End Function
Function CPixelsY(TwipsY As Integer) As Integer
    CPixelsY = VB6.TwipsToPixelsY(TwipsY)
End Function

Function StringC(ByVal c As Char, ByVal count As Integer) As String
    StringC = New String(c, count)
End Function

''' <summary>
''' Only the first character of c is repeated, so StringS("-", 15) gives fifteen dashes.
''' </summary>
Function StringS(ByVal c As String, ByVal count As Integer) As String
    StringS = New String(CType(c, Char), count)
End Function

Function RemoveEndingNull(ByVal sxx As String) As String
    Dim Result As String, s As String
    Dim i As Integer
    Result = ""
    For i = 1 To Len(sxx)
        s = Mid$(sxx, i, 1)
        ' Stops at the first null character, e.g. "12034" & vbNullChar & "xy" gives "12034".
        If s = vbNullChar Then Exit For
        Result = Result & s
    Next i
    RemoveEndingNull = Result
End Function

''' <summary>
''' If the sum overflows Short, Resume Next skips the assignment and i keeps its old value.
''' </summary>
Sub incrI16(ByRef i As Short, Optional ByVal xvalue As Short = 1)
    On Error Resume Next
    i = i + xvalue
    On Error GoTo 0
End Sub
Sub incrI(ByRef i As Integer, Optional ByVal xvalue As Integer = 1)
    On Error Resume Next
    i = i + xvalue
    On Error GoTo 0
End Sub

''' <summary>
''' Comparison ignores case and surrounding spaces, so " Abc" equals "abc ".
''' </summary>
Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
    StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
End Function
Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
    StrUnEqual = Not (LCase(Trim(s1)) = LCase(Trim(s2)))
End Function
''' <summary>
''' Waits while pumping window messages with DoEvents, so the UI keeps responding and other handlers
''' may run during the wait.
''' </summary>
Sub pause(ByVal msec As Integer)
    PauseTimer(msec, 1)
    Do Until PauseTimer(0, 2)
        System.Windows.Forms.Application.DoEvents()
    Loop
End Sub
''' <summary>
''' Start time and delay are Static, so only one pause can be timed at a time; a new mode 1 call
''' replaces the running one.
''' </summary>
Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
    Static StartTimeMS As Integer
    Static MinDelayMS As Integer
    '; ON ENTRY:
    '; mode = 1 :   starts timing
    '; non-zero nr of msec provides a min-delay

    '; mode = 2:   returns true if timing has expired
    Dim nowTimeMS As Integer    ';nonstatic
    Select Case mode
        Case 1                                  ';start timing
            StartTimeMS = Get_TickCount() ';call API FCT for win9x
            MinDelayMS = msec
            Exit Function
        Case 2
            nowTimeMS = Get_TickCount()    ';call win32 API FCT
            ' A tick count below the start means the counter wrapped; the wait is then ended at
            ' once instead of computing a wrong difference.
            If StartTimeMS > nowTimeMS Then        ';*TImer overflowed (after min of 24d!)
                ';*if pausing is required longer than a day
                MinDelayMS = 0
                PauseTimer = True           ';* finished!
                Exit Function
            End If
            ' Example: start 1000, delay 500; at 1400 the difference 400 is too small, at 1500 the
            ' wait is finished and the delay is reset.
            If (nowTimeMS - StartTimeMS) < MinDelayMS Then
                PauseTimer = False
            Else
                MinDelayMS = 0
                PauseTimer = True
            End If
            Exit Function
    End Select
End Function


''' <summary>
''' Appends a block to the debug file: a dashed header with the date and time, the text, then a
''' 48-dash line.
''' </summary>
Public Sub WriteDebugFile(ByVal xText As String)
    If Debugfile = "" Then
        Debugfile = AppDir & using1I(ERRORFILE, xLineNr)
    End If
    Dim dstr As String = DateString
    ' DateString is mm-dd-yyyy, so this reorders it to dd.mm.yyyy.
    Dim dstr2 As String = Mid$(dstr, 4, 2) & "." & Mid$(dstr, 1, 2) & "." & Mid$(dstr, 7, 4)
    Dim tstr As String = Mid(TimeString, 1, 5)
    Dim FileNr As Integer
    ' Any failure while opening, writing or closing is silently ignored, so debug output never
    ' raises an error.
    On Error Resume Next
    FileNr = FreeFile()
    FileOpen(FileNr, Debugfile, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)
    PrintLine(FileNr, StringS("-", 15) & " " & dstr2 & " " & tstr & " " & StringS("-", 15))
    PrintLine(FileNr, xText)
    PrintLine(FileNr, StringS("-", 48))
    FileClose(FileNr)
End Sub

''' <summary>
''' Creates one folder level; on any other error it fills errDesc, reports via MsgBoxDbg, requests
''' unload and returns False.
''' </summary>
Public Function MkDirX(ByVal d As String, ByRef errDesc As String) As Boolean
    On Error GoTo FehlerBehandeln
    MkDir(d)
    MkDirX = True
LabelExit:
    Exit Function
FehlerBehandeln:
    ' Error 75 (57 under Mono) is accepted as success, so a folder that already exists does not fail the call.
    If Err.Number = 75 Or Err.Number = 57 Then
        MkDirX = True
    Else
        Dim x1 As String = Format2(CStr(Err.Number), Err.Description)
        errDesc = using2S(lg(24), x1, d)
        MsgBoxDbg(errDesc, MsgBoxStyle.Critical)
        StartUnloadTimer = True
    End If
    Resume LabelExit
End Function

''' <summary>
''' Appends one line to the daily log file and returns True on success; with DisableLogFile set it
''' writes nothing and still reports success.
''' </summary>
Public Function WriteLogFile(ByVal s As String, ByRef errDesc As String) As Boolean
    Dim errCase As String
    Dim errNr As Integer
    If DisableLogFile Then
        WriteLogFile = True
        Exit Function
    End If
    Dim xdate As String
    Dim p1 As String, p2 As String, p3 As String
    ' The path is rebuilt only when CheckLogFile is set or no path exists yet, giving
    ' AppDir\AlviVia-Log-yyyy\mm\dd.TXT from DateString's mm-dd-yyyy.
    If CheckLogFile Or PServLogFile = "" Then
        xdate = DateString
        p1 = "AlviVia-Log-" & Mid$(xdate, 7, 4)
        p2 = "\" & Mid$(xdate, 1, 2)
        p3 = "\" & Mid$(xdate, 4, 2) & ".TXT"
        PServLogFile = AppDir & p1 & p2 & p3
        CheckLogFile = False
    End If
    On Error GoTo FehlerBehandeln
ReTry:
    Dim FileNr As Integer
    FileNr = FreeFile()
    errCase = "(open)"
    FileOpen(FileNr, PServLogFile, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared, -1)
    errCase = "(print)"
    PrintLine(FileNr, s)
    errCase = "(close)"
    FileClose(FileNr)
    WriteLogFile = True     ';* successfully opened file for writing
ErrorReturn:
    Exit Function

FehlerBehandeln:
    ' Locals are initialised once per call, so openCount survives Resume ReTry and counts the
    ' retries.
    Dim openCount As Integer
    errNr = Err.Number
    Dim x1 As String = Format2(CStr(errNr), Err.Description)
    Select Case errNr
        Case 70     'permission denied
            If errCase = "(open)" Then
                openCount = openCount + 1
                ' A locked file is retried after one-second pauses, at most three times after the
                ' first attempt; after that it falls through to the error report.
                If openCount < 4 Then
                    pause(1000)
                    Resume ReTry
                End If
            End If
        Case 76     'path not found
            ' When the path was not rebuilt in this call, p1 and p2 are recovered from
            ' PServLogFile: the folder above the file's folder, relative to AppDir, becomes p1,
            ' and that folder's own name becomes p2. This assumes AppDir ends with a backslash.
            If p1 = "" Then
                p2 = System.IO.Path.GetDirectoryName(PServLogFile)
                p1 = Mid$(System.IO.Path.GetDirectoryName(p2), Len(AppDir) + 1)
                p2 = "\" & System.IO.Path.GetFileName(p2)
            End If
            ' Year folder first, then month folder, because MkDir creates only one level; a
            ' failure ends the call with errDesc already set by MkDirX.
            If Not MkDirX(AppDir & p1, errDesc) Then Resume ErrorReturn
            If Not MkDirX(AppDir & p1 & p2, errDesc) Then Resume ErrorReturn
            Resume ReTry
    End Select      '* Select Case
    ' Open failures only set errDesc and return False; print or close failures also close the
    ' file, show the error and request unload.
    If errCase = "(open)" Then
        errDesc = using2S(lg(25), x1, PServLogFile)
    Else
        FileClose(FileNr)
        errDesc = lg(26) & ": " & x1 & ControlChars.CrLf & errCase & ControlChars.CrLf & PServLogFile
        MsgBoxDbg(errDesc, MsgBoxStyle.Critical)
        StartUnloadTimer = True
    End If
    Resume ErrorReturn
End Function


Public Function MsgBox1(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
    ' In service mode DesktopOk is not refreshed here and keeps the value set elsewhere.
    If Not RUN_SERVICE Then
        DesktopOk = TaskbarExists()
    End If
    If Not DesktopOk Then
        ' Without a desktop no dialog is shown and Ok is returned, so callers never block.
        MsgBox1 = MsgBoxResult.Ok
    Else
        System.Windows.Forms.Application.DoEvents()
        If xCaption = "" Then
            MsgBox1 = MsgBox(xText, xType, AppTitle)
        Else
            MsgBox1 = MsgBox(xText, xType, xCaption)
        End If
    End If
End Function


Public Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult

    WriteDebugFile(xText)
    ' After initialisation no dialog appears; the text is kept for the unload path and the program
    ' is asked to unload.
    If InitProgramDone Then
        UnloadErrMsg = xText
        StartUnloadTimer = True
        MsgBoxDbg = MsgBoxResult.Ok
    Else
        If xCaption = "" Then
            MsgBoxDbg = MsgBox1(xText, xType)
        Else
            MsgBoxDbg = MsgBox1(xText, xType, xCaption)
        End If
    End If
End Function

Public Function Display_ErrMsg(ByVal errNr As Integer, ByVal errDesc As String,
                               ByVal xModule As String, ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "") As Boolean
    Dim StrErrNr, s1 As String
    ' Shows the number as hex and decimal, e.g. 53 becomes "0x35 (53)".
    StrErrNr = "0x" & Hex(errNr) & " (" & CStr(errNr) & ")"
    s1 = xModule & ":" & xFctName
    If AdditionalInfo <> "" Then
        s1 = s1 & "(" & AdditionalInfo & ")"
    Else
        s1 = s1 & "()"
    End If
    s1 = s1 & ControlChars.CrLf
    s1 = s1 & using1S(lg(1), StrErrNr) & ControlChars.CrLf
    s1 = s1 & errDesc
    ' Because this goes through MsgBoxDbg, an error reported after initialisation also starts
    ' program unload.
    MsgBoxDbg(s1, MsgBoxStyle.Exclamation)
End Function

''' <summary>
''' Ensures a trailing backslash, e.g. "C:\data" becomes "C:\data\", and leaves a path that already
''' ends in one unchanged.
''' </summary>
Public Function Add_BS(ByVal f As String) As String
    If f = "" Then
        Add_BS = ""
    ElseIf Right(f, 1) = "\" Then
        Add_BS = f
    Else
        Add_BS = f & "\"
    End If
End Function

Public Function KillX(ByRef f As String) As Boolean
    Dim errNr As Integer
    Dim errDesc As String
    On Error GoTo FehlerBehandeln
    Kill(f)
LabelRT:
    KillX = True
LabelExit:
    Exit Function

FehlerBehandeln:
    errNr = Err.Number
    errDesc = Err.Description
    ' A missing file counts as deleted, so KillX returns True.
    If errNr = 53 Then  '; file not found
        Resume LabelRT
    End If
    Display_ErrMsg(errNr, errDesc, ModuleName, "KillX", f)
    Resume LabelExit
End Function
''' <summary>
''' Reads a value with the Win32 GetPrivateProfileString call; the 256-character buffer limits the
''' value to 255 characters.
''' </summary>
Public Function SearchIniString(ByVal Inifile As String, ByVal Section As String,
                           ByVal SearchString As String, ByVal DefaultString As String) As String
    Dim Sec, s, default2 As String
    Dim n, bsize As Integer
    Dim Buffer As String
    Sec = Section & vbNullChar
    s = SearchString & vbNullChar
    default2 = DefaultString & vbNullChar
    bsize = 256
    Buffer = New String(ControlChars.NullChar, bsize)
    Inifile = Inifile & vbNullChar
    n = GetPrivateProfileString(Sec, s, default2, Buffer, bsize, Inifile)
    ' n is the number of characters the API copied, so the rest of the null-filled buffer is
    ' dropped.
    SearchIniString = Mid$(Buffer, 1, n)
End Function
''' <summary>
''' Tests existence by opening the file for shared reading and closing it again.
''' </summary>
Public Function FileExists(ByVal FileName As String, ByVal DisplayErrMsg As Boolean) As Boolean
    Dim s1 As String
    Dim FileNr As Integer
    FileNr = FreeFile()
    On Error GoTo DoesNotExist
    FileOpen(FileNr, FileName, OpenMode.Input,
             OpenAccess.Read, OpenShare.Shared, -1)
    FileClose(FileNr)
    FileExists = True
LabelExit:
    Exit Function

DoesNotExist:
    Select Case Err.Number
        Case 53     'file not found
            If DisplayErrMsg Then
                MsgBox1(using1S(lg(28), FileName), MsgBoxStyle.Exclamation)
            End If

        Case 70     'permission denied
            ' Access denied proves the file is there, so it still counts as existing.
            FileExists = True

        Case Else
            If DisplayErrMsg Then
                s1 = Format2(CStr(Err.Number), Err.Description)
                MsgBoxDbg(using2S(lg(25), s1, FileName), MsgBoxStyle.Exclamation)
            End If
    End Select
    Resume LabelExit
End Function

''' <summary>
''' Appends the description in parentheses after the first value, or returns the first value alone
''' when there is no description.
''' </summary>
Function Format2(ByVal s1 As String, ByVal s2 As String) As String
    If s2 = "" Then
        Format2 = s1
    Else
        Format2 = using2S("# (#)", s1, s2)
    End If
End Function

''' <summary>
''' On equal values all four Min/Max helpers return b.
''' </summary>
Public Function MaxI16(ByVal a As Short, ByVal b As Short) As Short
    If a > b Then
        MaxI16 = a
    Else
        MaxI16 = b
    End If
End Function
Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
    If a > b Then
        MaxI = a
    Else
        MaxI = b
    End If
End Function
Public Function MinI16(ByVal a As Short, ByVal b As Short) As Short
    If a < b Then
        MinI16 = a
    Else
        MinI16 = b
    End If
End Function
Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
    If a < b Then
        MinI = a
    Else
        MinI = b
    End If
End Function

''' <summary>
''' The val functions return 0 on any conversion failure, overflow or non-numeric text, and show a
''' message only in debug mode.
''' </summary>
Public Function valB(ByVal v As String) As Byte
    On Error GoTo FehlerBehandeln
    valB = CByte(v)
LabelExit:
    Exit Function
FehlerBehandeln:
    If DO_DEBUGMODE Then
        MsgBox(using1S("Overflow in function valB(#)", v), MsgBoxStyle.Exclamation)    ';* need no msgwrite
    End If
    Resume LabelExit
End Function
Public Function valI16(ByVal v As String) As Short
    On Error GoTo FehlerBehandeln
    valI16 = CShort(v)
LabelExit:
    Exit Function
FehlerBehandeln:
    If DO_DEBUGMODE Then
        MsgBox(using1S("Overflow in function valI16(#)", v), MsgBoxStyle.Exclamation)    ';* need no msgwrite
    End If
    Resume LabelExit
End Function
Public Function valI(ByVal v As String) As Integer
    On Error GoTo FehlerBehandeln
    valI = CInt(v)
LabelExit:
    Exit Function
FehlerBehandeln:
    If DO_DEBUGMODE Then
        MsgBox(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)    ';* need no msgwrite
    End If
    Resume LabelExit
End Function

Public Function valHexStrB(ByVal v As String) As Byte
    On Error GoTo FehlerBehandeln
    ' The hex prefix lets CByte parse hex digits, e.g. "1F" gives 31.
    valHexStrB = CByte("&H" & v)
LabelExit:
    Exit Function
FehlerBehandeln:
    ' Empty input returns 0 without a message.
    If v = "" Or v = "&H" Then Resume LabelExit
    If DO_DEBUGMODE Then
        MsgBox(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)    ';* need no msgwrite
    End If
    Resume LabelExit
End Function
Public Function valHexStrI(ByVal v As String) As Integer
    Dim x As String
    Dim t As Long
    On Error GoTo FehlerBehandeln
    x = "&H" & v
    t = CLng(x)
    ' Values above the Int32 maximum are parsed again with Val.
    If t > &H7FFFFFFF Then      ';*>>? Max. Longint
        t = Val(x)
    End If
LabelRT:
    On Error Resume Next
    ' If t still does not fit an Integer, CInt fails silently and the result stays 0.
    valHexStrI = CInt(t)
    Exit Function
FehlerBehandeln:
    If v = "" Or v = "&H" Then Resume LabelRT
    If DO_DEBUGMODE Then
        MsgBox(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation)    ';* need no msgwrite
    End If
    Resume LabelRT
End Function

Function dateI() As Integer
    Dim s As String
    s = DateString
    Dim x As String
    ' Reorders DateString's mm-dd-yyyy into yyyymmdd, so later dates compare as larger integers.
    x = Mid$(s, 7, 4) & Mid$(s, 1, 2) & Mid$(s, 4, 2)
    dateI = valI(x)
End Function

Public Function TagDatumZeit() As String
    ' Weekday names are loaded once from lg(29) to lg(35) on the first call; index 0 stays unused.
    Static wdTage(7) As String
    Static wdTageMitDoppelpunkt As Boolean
    If Not wdTageMitDoppelpunkt Then
        wdTageMitDoppelpunkt = True
        wdTage(1) = lg(29)
        wdTage(2) = lg(30)
        wdTage(3) = lg(31)
        wdTage(4) = lg(32)
        wdTage(5) = lg(33)
        wdTage(6) = lg(34)
        wdTage(7) = lg(35)
    End If
    Dim s As String
    Dim wd As Integer
    ' With the default first day of week, 1 is Sunday and 7 is Saturday.
    wd = Weekday(Now)      '; 1..7
    s = wdTage(wd) & ". " & VB6.Format(Now, "dd.MM.yyyy HH:mm")
    TagDatumZeit = s
End Function
Public Function DateGR() As String
    Dim s As String
    s = VB6.Format(Now, "dd.MM.yyyy")
    DateGR = s
End Function

''' <summary>
''' Zero-pads on the left and keeps the rightmost digits: str0(42, 5) gives "00042", str0(123456, 3)
''' gives "456".
''' </summary>
Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
    str0 = Right(StringS("0", stellen) & CStr(x), stellen)
End Function
''' <summary>
''' Same padding in hex, e.g. hex0(255, 4) gives "00FF".
''' </summary>
Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
    hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
End Function

''' <summary>
''' Writes the number into four bytes, most significant first, from idx on: &amp;H12345678 gives
''' bytes &amp;H12, &amp;H34, &amp;H56, &amp;H78. Buffer must hold idx to idx+3; idx is ByVal, so
''' the caller's index does not move.
''' </summary>
Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
    Dim s As String
    Dim i As Integer
    s = hex0(DeviceSNr, 8)
    For i = 1 To 8 Step 2
        Buffer(idx) = valHexStrB(Mid$(s, i, 2))
        idx = idx + 1
    Next i
End Sub
''' <summary>
''' Reverses Insert_DeviceSNr: four bytes from idx, most significant first, are joined as hex text
''' and parsed, so &amp;H12 &amp;H34 &amp;H56 &amp;H78 gives &amp;H12345678.
''' </summary>
Public Function Extract_DeviceSNr(idx As Integer, ByRef Buffer() As Byte) As Integer
    Dim s As String
    s = ""
    For i As Integer = idx To idx + 4 - 1
        s = s & hex0(Buffer(i), 2)
    Next
    Extract_DeviceSNr = valHexStrI(s)
End Function

End Module
