''' <summary>
''' Holds the program-wide state of one numbered server line, along with the start-up and
''' device-file work around it. MainInit reads the command line and the ini files and loads the text
''' table lg. It also fixes the line and port numbers and the per-line file names, and it stops a
''' second copy by using FindWindowByEnum and EnumWindowsProc to find a window captioned with the
''' title plus line number. Those two share the module fields WindowCaption and WindowHWnd.
''' CheckPSrvFileDat relies on AppDir and xLineNr from MainInit; it decrypts the per-line device
''' file into xDevice and LineDeviceCount and lists the UDP devices on the main form. xTimer1 and
''' xTimer2 are two independent one-shot timers on a masked tick count, and GetNextFreeRcvSock hands
''' out slots of CtrlSocks.
''' </summary>
Module PSRVTCP1

    Public DO_DEBUGMODE As Boolean
    ''' <summary>
    ''' Text table with indexes 0 to 45, filled by LoadTextFile in MainInit with MAX_SZ as the
    ''' count; messages are taken from fixed indexes such as 17, 18 and 20 to 22.
    ''' </summary>
    Public lg(45) As String
    Private Const MODULE_NAME = "PSRVTCP1"
    Private Const MAX_SZ = 45

    Public PServEventFile As String
    Public PServEvCntFile As String

    Public CheckLogFile As Boolean
    Public DisableLogFile As Boolean
    Public IsMultiLine As Boolean

    Public StartMinimized As Boolean
    Public NetworkAvailable As Boolean
    Public NetworkStateChanged As Boolean
    Public StartUnloadTimer As Boolean
    Public InitProgramDone As Boolean

    ''' <summary>
    ''' Search state shared by FindWindowByEnum and its callback: the caption sought and the handle
    ''' found, which stays 0 while nothing matches. Because these are module fields, only one search
    ''' can run at a time.
    ''' </summary>
    Private WindowCaption As String
    Private WindowHWnd As Integer

    Public AppDir As String
    Public AppTitle As String
    Public CaptPSrvExeFile As String
    Public PSrvRtfFile As String
    Public PServLogFile As String

    Public ELS4_Inifile As String
    Public LINE_IniFile As String
    Public PSRV_IniFile As String

    Public PServIP As String

    Public EventsToday As Integer
    Public StatusEventsToday As Integer

    Public xPortNr As Integer
    Public xLineNr As Integer
    Public xConnectCnt As Integer
    Public xLG_PG As Integer

    Public LineDeviceCount As Integer
    ''' <summary>
    ''' Device records from CheckPSrvFileDat, used from index 1 to LineDeviceCount; element 0 is not
    ''' filled.
    ''' </summary>
    Public xDevice() As DeviceType

    ''' <summary>
    ''' Read from the program ini with default 120 and held between 30 and 300.
    ''' </summary>
    Public AcceptCancelTimer As Integer

    ''' <summary>
    ''' Indexes 0 to MAX_RCVSOCKS; GetNextFreeRcvSock only scans 1 to 32, so it never hands out slot
    ''' 0.
    ''' </summary>
    Public CtrlSocks(MAX_RCVSOCKS) As CtrlSockType
    Public UnloadErrMsg As String = ""

    Public WINDOWS_8 As Boolean

    ''' <summary>
    ''' Also the upper bound for the line number in MainInit.
    ''' </summary>
    Public Const MAX_RCVSOCKS = 32

    ''' <summary>
    ''' Called once per top-level window. Returning 1 lets the enumeration continue. Each Exit
    ''' Function leaves the default 0, which stops the enumeration right after WindowHWnd was set.
    ''' </summary>
    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer

        Dim rc As Integer
        Dim wPos As Integer
        Dim req As Boolean
        Dim rtext As String
        Dim lgt As Integer

        rc = GetWindowTextLength(hwnd)
        If rc > 0 Then
            ' Room for the terminating null character; GetWindowText returns the count of
            ' characters copied, which limits the search to the real title.
            rc += 1
            rtext = StringC(Chr(0), rc)
            rc = GetWindowText(hwnd, rtext, rc)
            If (rc > 0) Then
                wPos = InStr(1, Mid(rtext, 1, rc), WindowCaption, CompareMethod.Text)
                If wPos > 0 Then
                    lgt = Len(WindowCaption)
                    ' With 1111 the title must equal the caption exactly, ignoring case. Any other
                    ' value accepts the caption anywhere in the title where no digit follows it, so
                    ' line 1's "ELS4 PSRV1" is not found in line 12's "ELS4 PSRV12".
                    If ProcID = 1111 Then
                        req = (wPos = 1) And rc = lgt
                        If req Then
                            WindowHWnd = hwnd
                            Exit Function
                        End If
                    ElseIf Not IsNumeric(Mid(rtext, wPos + lgt, 1)) Then
                        WindowHWnd = hwnd
                        Exit Function
                    End If
                End If
            End If
        End If

        EnumWindowsProc = 1

    End Function

    ''' <summary>
    ''' Returns True and sets hwnd only when a match was found; otherwise hwnd keeps its value and
    ''' the result is False. FindOnly asks for an exact case-insensitive title.
    ''' </summary>
    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, _
        Optional ByVal FindOnly As Boolean = False) As Boolean

        Dim rc As Integer
        Dim ProcID As Integer

        WindowCaption = wCaption
        WindowHWnd = 0
        If FindOnly Then
            ProcID = 1111
        Else
            ProcID = 1234
        End If
        rc = EnumWindows(AddressOf EnumWindowsProc, ProcID)
        ' EnumWindows gives 0 both when the callback stopped on a match and when enumeration
        ' failed, so WindowHWnd decides.
        If rc = 0 Then
            If (WindowHWnd <> 0) Then
                hwnd = WindowHWnd
                FindWindowByEnum = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the first slot whose Connected is False, or 0 when all 32 are connected; callers
    ''' must treat 0 as no free slot.
    ''' </summary>
    Public Function GetNextFreeRcvSock() As Integer

        Dim i As Integer

        For i = 1 To MAX_RCVSOCKS
            If CtrlSocks(i).Connected = False Then
                GetNextFreeRcvSock = i
                Exit Function
            End If
        Next i

    End Function


    ''' <summary>
    ''' Returns True for an empty file or for a file whose device list ends in a terminator record.
    ''' Every size, decrypt or runtime problem shows a message and returns False.
    ''' </summary>
    Public Function CheckPSrvFileDat() As Boolean

        Dim FAtom As String
        Dim FAtomL As Short

        Dim j As Integer

        Dim File_DX As String
        Dim FileNr As Integer

        Dim FileSize As Long
        Dim LineNr As Integer

        Dim Err_Number As Integer
        Dim Err_Descript As String

        Dim AnzZL As Integer
        Dim AnzZP As Integer

        Dim m As PSrvFileType

        Dim pPos1 As Integer
        Dim Zeile2 As String
        Dim FieldLen11 As Integer
        Dim FieldLenWmx As Integer

        On Error GoTo CheckPSrvFileDatEx

        m.Initialize()

        pservtcpF.AddToText(lg(17), 9)

        ' Reset first, so an early failure leaves no devices from an earlier call.
        ReDim xDevice(1)
        LineDeviceCount = 0

        'Check File
        File_DX = AppDir & USING1I("psrv-dx#.dat", xLineNr)
        FileNr = FreeFile()
        ' Opened for random access with the record length of m, so FileGet with LineNr reads
        ' record LineNr, counted from 1.
        FileOpen(FileNr, File_DX, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(m))
        FileSize = LOF(FileNr)

        ' An empty file counts as valid with zero devices; both counters are still 0, so the
        ' status text shows 0 and 0.
        If FileSize = 0 Then
            Zeile2 = USING2I(lg(18), AnzZL, AnzZP)
            pservtcpF.stb2.Items(4).Text = Zeile2
            pservtcpF.AddToText(vbTab & Zeile2, 2)
            CheckPSrvFileDat = True
            FileClose(FileNr)
            Exit Function
        End If

        ' A size that is not a whole number of records is rejected; with a record length of 100,
        ' for example, a 250-byte file leaves remainder 50.
        If (FileSize Mod Len(m)) <> 0 Then
            Zeile2 = USING2S("FileLen-Error (# Bytes) in file #.", FileSize, File_DX)
            MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
            FileClose(FileNr)
            Exit Function
        End If


        Dim AesKey As String
        Dim Array2 As String
        Dim Len1 As Integer

        Dim AESx As New AES128
        AesKey = AESx.ELS2Key

        ' Number of whole records; xDevice gets one element per record, so indexes 1 to Len1 are
        ' valid.
        Len1 = FileSize \ Len(m)
        ReDim xDevice(Len1)
        For LineNr = 1 To Len1

            FileGet(FileNr, m, LineNr)

            ' The checks below read m.tf1_TypSNrAk directly, so Decrypt4 is relied on to replace
            ' the array contents.
            AESx.Decrypt4(m.tf1_TypSNrAk, AesKey, 10)

            ' Turns 16 bytes into 32 hex digits, two per byte, so byte k sits at characters 2k+1
            ' and 2k+2.
            Array2 = ""
            For j = 0 To 15
                Array2 &= hex0(m.tf1_TypSNrAk(j), 2)
            Next

            ' A record that decrypts to 16 zero bytes ends the list; a terminator in record 4, for
            ' example, gives LineDeviceCount 3.
            If (Array2 = StringS("0", 32)) Then
                LineDeviceCount = LineNr - 1
                Exit For
            End If

            ' Byte 0 must be 1 and bytes 8 to 15 must be zero; anything else counts as a decrypt
            ' error and aborts the whole check.
            If Mid(Array2, 1, 2) <> "01" Then
                Zeile2 = USING1S("AES-Decrypt-Error-1 in file: #.!", File_DX)
                MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
                GoTo CheckPSrvFileDatX
            End If

            If Mid(Array2, 17) <> StringS("0", 16) Then
                Zeile2 = USING1S("AES-Decrypt-Error-1x in file: #.!", File_DX)
                MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
                GoTo CheckPSrvFileDatX
            End If

            ' Byte 1 gives the type and bytes 2 to 5 the serial as 8 hex digits. Byte 6 equal to 1
            ' sets the active flag, and byte 7 equal to 1 sets the UDP flag.
            xDevice(LineNr).DeviceTyp = Mid(Array2, 3, 2)
            xDevice(LineNr).DeviceSNr = Mid(Array2, 5, 8)
            xDevice(LineNr).AkStatus = (Mid(Array2, 13, 2) = "01")
            xDevice(LineNr).IsUdpDevice = (Mid(Array2, 15, 2) = "01")

            ' AnzZL counts UDP devices and AnzZP those that are also active; three UDP records
            ' with two active give 3 and 2 in the lg(18) text.
            If xDevice(LineNr).IsUdpDevice = True Then
                AnzZL = AnzZL + 1
                If (xDevice(LineNr).AkStatus = True) Then
                    AnzZP = AnzZP + 1
                End If
            End If

            AESx.Decrypt4(m.tf2_IPAddr, AesKey, 10)

            ' Each decrypted field carries a tag in byte 0 (2 for the address, 3 to 6 for the
            ' description parts), followed by up to 15 characters ended by the first zero byte.
            If m.tf2_IPAddr(0) <> 2 Then
                Zeile2 = USING1S("AES-Decrypt-Error-2 in file: #.!", File_DX)
                MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
                GoTo CheckPSrvFileDatX
            End If

            Array2 = ""
            For j = 1 To 15
                If (m.tf2_IPAddr(j) = 0) Then Exit For
                Array2 &= Chr(m.tf2_IPAddr(j))
            Next
            ' Placeholder for a missing address; the listing below compares against this exact
            ' text to flag an active device without an address.
            If (Array2 = "") Then Array2 = "- - -. - - -. - - -. - - -"
            xDevice(LineNr).IPAddr = Array2

            AESx.Decrypt4(m.tf3_xdesc, AesKey, 10)
            AESx.Decrypt4(m.tf4_xdesc, AesKey, 10)
            AESx.Decrypt4(m.tf5_xdesc, AesKey, 10)
            AESx.Decrypt4(m.tf6_xdesc, AesKey, 10)

            If m.tf3_xdesc(0) <> 3 Then
                Zeile2 = USING1S("AES-Decrypt-Error-3 in file: #.!", File_DX)
                MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
                GoTo CheckPSrvFileDatX
            End If

            If m.tf4_xdesc(0) <> 4 Then
                Zeile2 = USING1S("AES-Decrypt-Error-4 in file: #.!", File_DX)
                MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
                GoTo CheckPSrvFileDatX
            End If

            If m.tf5_xdesc(0) <> 5 Then
                Zeile2 = USING1S("AES-Decrypt-Error-5 in file: #.!", File_DX)
                MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
                GoTo CheckPSrvFileDatX
            End If

            If m.tf6_xdesc(0) <> 6 Then
                Zeile2 = USING1S("AES-Decrypt-Error-6 in file: #.!", File_DX)
                MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
                GoTo CheckPSrvFileDatX
            End If

            ' The four parts are joined in order, giving up to 60 characters; an empty part adds
            ' nothing and does not stop the later ones.
            Array2 = ""
            For j = 1 To 15
                If (m.tf3_xdesc(j) = 0) Then Exit For
                Array2 &= Chr(m.tf3_xdesc(j))
            Next
            For j = 1 To 15
                If (m.tf4_xdesc(j) = 0) Then Exit For
                Array2 &= Chr(m.tf4_xdesc(j))
            Next
            For j = 1 To 15
                If (m.tf5_xdesc(j) = 0) Then Exit For
                Array2 &= Chr(m.tf5_xdesc(j))
            Next
            For j = 1 To 15
                If (m.tf6_xdesc(j) = 0) Then Exit For
                Array2 &= Chr(m.tf6_xdesc(j))
            Next
            xDevice(LineNr).DeviceDesc = Array2

            AESx.Decrypt4(m.tf7_AESKey, AesKey, 10)

            Array2 = ""
            For j = 0 To 15
                Array2 &= Chr(m.tf7_AESKey(j))
            Next
            If Array2 <> StringC(Chr(0), 16) Then
                xDevice(LineNr).DeviceKey = Array2
            End If
        Next

        FileClose(FileNr)

        ' LineNr only passes Len1 when the loop ran through without Exit For, that is, when no
        ' terminator record was found; such a file is rejected.
        If LineNr > Len1 Then
            Zeile2 = USING1S("EOF-Sequence not found in file: #.!", File_DX)
            MsgBoxDbg(Zeile2, MsgBoxStyle.Exclamation, "")
            GoTo CheckPSrvFileDatX
        End If

        Zeile2 = USING2I(lg(18), AnzZL, AnzZP)
        pservtcpF.stb2.Items(4).Text = Zeile2
        pservtcpF.AddToText(vbTab & Zeile2, 2)

        ' Width of a tab in the text box; an address narrower than this gets a second tab, so the
        ' descriptions line up.
        FieldLenWmx = TextWidth(pservtcpF.txt1, vbTab)

        For j = 1 To LineDeviceCount
            If xDevice(j).IsUdpDevice = True Then

                Zeile2 = xDevice(j).IPAddr
                FieldLen11 = TextWidth(pservtcpF.txt1, Zeile2)
                If FieldLen11 < FieldLenWmx Then Zeile2 = Zeile2 & vbTab
                Zeile2 = Zeile2 & vbTab
                Zeile2 = Zeile2 & "<" & xDevice(j).DeviceDesc & ">"
                ' Inactive devices, and active ones without an address, get " - <!>" and 12 as the
                ' second argument; only an active device with an address uses 0.
                If xDevice(j).AkStatus = True Then
                    If xDevice(j).IPAddr = "- - -. - - -. - - -. - - -" Then
                        pPos1 = 12
                        Zeile2 = Zeile2 & " - <!>"
                    Else
                        pPos1 = 0
                    End If
                Else
                    pPos1 = 12
                    Zeile2 = Zeile2 & " - <!>"
                End If
                pservtcpF.AddToText(vbTab & Zeile2, pPos1)

            End If
        Next j

        ' The global atom named after the line number is removed, if present, only on the success
        ' path, not after errors.
        FAtom = USING1I16("CHECK_PSRV_FILE_#", xLineNr) & Chr(0)
        FAtomL = GlobalFindAtom(FAtom)
        If FAtomL <> 0 Then
            GlobalDeleteAtom(FAtomL)
        End If
        CheckPSrvFileDat = True
' Common exit for the error handler and every decrypt error; the result stays False unless the
' success path set it just before.
CheckPSrvFileDatX:
        If FileNr <> 0 Then FileClose(FileNr)
        AESx = Nothing
        Exit Function

' Any runtime error is reported with the file name and then leaves through the common exit, so the
' function returns False.
CheckPSrvFileDatEx:
        Err_Number = Err.Number
        Err_Descript = Err.Description
        Display_ErrMsg(Err_Number, Err_Descript, MODULE_NAME, "CheckPSrvFileDat", File_DX)
        Resume CheckPSrvFileDatX

    End Function

    ''' <summary>
    ''' Keeping the low 30 bits means the value is never negative; it wraps to 0 after 2^30 ms,
    ''' about 12.4 days.
    ''' </summary>
    Public Function Get_TickCount() As Integer

        Get_TickCount = My.Computer.Clock.TickCount And &H3FFFFFFF

    End Function

    ''' <summary>
    ''' Start tick and duration of xTimer1 (ZT11, ZD11) and of xTimer2 (ZT21, ZD21); the two timers
    ''' share nothing.
    ''' </summary>
    Private ZT11 As Integer
    Private ZT21 As Integer
    Private ZD11 As Integer
    Private ZD21 As Integer

    ''' <summary>
    ''' Mode 1 starts the timer and returns False; mode 2 returns True once msec have passed.
    ''' Started at tick 1000 with 500, a check at 1400 gives False and one at 1500 gives True. Any
    ''' other mode returns False.
    ''' </summary>
    Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Dim lastTC As Integer

        Select Case mode
            Case 1
                ZT11 = Get_TickCount()
                ZD11 = msec
            Case 2
                lastTC = Get_TickCount()
                ' A start tick above the current one means the masked count wrapped, which is
                ' treated as expired. Setting the duration to 0 makes later checks return True
                ' until mode 1 runs again.
                If ((ZT11 > lastTC) OrElse ((lastTC - ZT11) >= ZD11)) Then
                    xTimer1 = True
                    ZD11 = 0
                End If
        End Select

    End Function

    ''' <summary>
    ''' Same logic as xTimer1 with its own start tick and duration, so both can run at once.
    ''' </summary>
    Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Dim lastTC As Integer

        Select Case mode
            Case 1
                ZT21 = Get_TickCount()
                ZD21 = msec
            Case 2
                lastTC = Get_TickCount()
                If ((ZT21 > lastTC) OrElse ((lastTC - ZT21) >= ZD21)) Then
                    xTimer2 = True
                    ZD21 = 0
                End If
        End Select

    End Function

    ''' <summary>
    ''' Writes one key through WritePrivateProfileString, passing each string with an explicit
    ''' trailing null character.
    ''' </summary>
    Public Sub WriteIniString(ByVal Inifile As String, ByVal Section As String, ByVal KeyString As String, ByVal WriteString As String)

        Dim Section0 As String
        Dim KeyString0 As String
        Dim WriteString0 As String
        Dim Inifile0 As String

        Section0 = Section & Chr(0)
        KeyString0 = KeyString & Chr(0)
        WriteString0 = WriteString & Chr(0)
        Inifile0 = Inifile & Chr(0)

        WritePrivateProfileString(Section0, KeyString0, WriteString0, Inifile0)

    End Sub

    ''' <summary>
    ''' True only for OS version 6.2 or 6.3 as reported by Environment.OSVersion.
    ''' </summary>
    Private Function IsWin8() As Boolean

        Dim OS As Version

        OS = Environment.OSVersion.Version

        If OS.Major <> 6 Then Return False

        If OS.Minor = 2 Or OS.Minor = 3 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True only when every step passes. A failure returns False after a message, or
    ''' silently when the line ini is missing or another copy already runs for the same line.
    ''' </summary>
    Public Function MainInit() As Boolean

        WINDOWS_8 = IsWin8()

        AppTitle = "ELS4 PSRV"

        Dim CmdLine As String
        Dim Feld1 As String
        Dim Feld2 As String
        Dim ii As Integer
        Dim wPos As Integer
        Dim key As String
        Dim LG1 As String
        Dim FName As String

        ' Padding with spaces lets a switch match as a whole word at the start or end; "/min"
        ' becomes " /MIN " and is found, while "/MINX" is not.
        CmdLine = " " & UCase(Command()) & " "
        DO_DEBUGMODE = False
        StartMinimized = InStr(1, CmdLine, " /MIN ", CompareMethod.Binary) > 0

        ' With this switch the program directory is taken three levels above the executable's
        ' folder.
        wPos = InStr(1, CmdLine, " /NET2ELS4 ", CompareMethod.Text)
        If (wPos > 0) Then
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\..\..")
            AppDir = CurDir()
        Else
            AppDir = My.Application.Info.DirectoryPath
        End If
        If Mid(AppDir, 2, 1) = ":" Then ChDrive(AppDir) ' a drive only where paths have one (not on Mono/Linux)
        ChDir(AppDir)

        AppDir = Add_BS(AppDir)
        PSRV_IniFile = AppDir & "ralvavel.ini"
        LINE_IniFile = AppDir & "elbemex.ini"
        ELS4_Inifile = AppDir & "els4.ini"

        'Language
        LG1 = SearchIniString(ELS4_Inifile, "Settings", "Language", "")
        If LG1 = "" Then LG1 = SearchIniString(LINE_IniFile, "Settings", "Language", "")
        Select Case UCase(LG1)
            Case "UK"
                xLG_PG = 2
            Case "NL"
                xLG_PG = 3
            Case "FR"
                xLG_PG = 4
            Case "SP"
                xLG_PG = 5
            Case "IT"
                xLG_PG = 6
            Case Else
                LG1 = "GR"
                xLG_PG = 1
        End Select

        FName = AppDir & "ralvavel.lg"
        ' The text table is not loaded yet, so this message uses fixed German or English text
        ' chosen by LG1.
        If FileExists(FName, False) = False Then
            If StrEqual(LG1, "GR") Then
                Feld2 = USING1S("Textfile: # nicht gefunden !", FName)
            Else
                Feld2 = USING1S("Language file: # not found !", FName)
            End If
            MsgBox(Feld2, MsgBoxStyle.Critical, AppTitle)
            Exit Function
        End If

        If LoadTextFile(FName, LG1, MAX_SZ) = False Then Exit Function

        'LineNr
        If (FileExists(LINE_IniFile, False) = False) Then
            Exit Function
        End If

        key = "LineNr"
        Feld1 = SearchIniString(LINE_IniFile, "Settings", key, "")
        If Feld1 = "" Then
            Feld2 = USING1S(lg(20), LINE_IniFile) & vbCrLf
            Feld2 &= USING2S(lg(21), key, "Settings")
            MsgBoxDbg(Feld2, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If
        ' Must lie in 1 to MAX_RCVSOCKS; it names the per-line files and the window caption.
        xLineNr = valI(Feld1)
        If xLineNr < 1 Or xLineNr > MAX_RCVSOCKS Then
            Feld2 = USING1S(lg(20), LINE_IniFile) & vbCrLf
            Feld2 &= USING2S(lg(22), key, Feld1)
            MsgBoxDbg(Feld2, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        Feld1 = AppTitle & CStr(xLineNr)

        AppTitle = "RALVAVEL-MAIN"

        Dim hWnd As Integer

        ' If that window exists, this copy shows it, restoring it when minimized, unless started
        ' with /MIN. It then returns False, so no second server starts for the line.
        If FindWindowByEnum(Feld1, hWnd) = True Then
            If Not StartMinimized Then
                If (IsIconic(hWnd) <> 0) Then
                    ii = ShowWindow(hWnd, 9)   '9 = SW_RESTORE
                Else
                    ii = ShowWindow(hWnd, 5)   '5 = SW_SHOW
                End If
                If ii <> 0 Then SetForegroundWindow(hWnd)
            End If
            Exit Function
        End If

        ' AppTitle becomes the per-line caption only when no window was found.
        AppTitle = Feld1

        'PortNr
        key = "PortNr"
        Feld1 = SearchIniString(LINE_IniFile, "Settings", key, "")
        If Feld1 = "" Then
            Feld2 = USING1S(lg(20), LINE_IniFile) & vbCrLf
            Feld2 &= USING2S(lg(21), key, "Settings")
            MsgBoxDbg(Feld2, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If
        xPortNr = valI(Feld1)
        ' Accepted ports are 1024 to 32000.
        If xPortNr < 1024 Or xPortNr > 32000 Then
            Feld2 = USING1S(lg(20), LINE_IniFile) & vbCrLf
            Feld2 &= USING2S(lg(22), key, Feld1)
            MsgBoxDbg(Feld2, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        'IP-Address
        key = "IPAddress"
        ' Not checked, so PServIP stays empty when the key is absent.
        PServIP = SearchIniString(LINE_IniFile, "Settings", key, "")


        PServEventFile = AppDir & USING1I("psrv-ev#.dat", xLineNr)
        PServEvCntFile = AppDir & USING1I("psrv-ev#.cnt", xLineNr)
        PSrvRtfFile = AppDir & USING1I("ralvavel#.rtf", xLineNr)
        CaptPSrvExeFile = "capt4psrv.exe"
        PServLogFile = ""

        ' Clamped to 30 to 300 with default 120; 10 becomes 30 and 500 becomes 300.
        Feld1 = SearchIniString(PSRV_IniFile, "Settings", "AcceptCancelTimer", "120")
        ii = valI(Feld1)
        If ii < 30 Then
            ii = 30
        ElseIf ii > 300 Then
            ii = 300
        End If
        AcceptCancelTimer = ii

        ' Only an explicit 0 disables logging; the default "@" keeps logging on when the key is
        ' missing.
        Feld1 = SearchIniString(LINE_IniFile, "Settings", "WriteLogFile", "@")
        DisableLogFile = (Feld1 = "0")

        'MultiLine-Settings
        IsMultiLine = (xLineNr > 1)
        If IsMultiLine = False Then
            Feld1 = SearchIniString(LINE_IniFile, "Settings", "MultiLine", "0")
            IsMultiLine = (Feld1 = "1")
        End If

        'ELS4-Service disabled
        Feld1 = SearchIniString(ELS4_Inifile, "Settings", "DisableService", "0")
        ' Unless els4.ini disables the service, CheckMyService must pass or start-up stops.
        If Feld1 <> "1" Then
            If SERVICE1.CheckMyService(CmdLine) = False Then Exit Function
        End If

        ' Saved under the per-line AppTitle, so each line keeps its own window state.
        If (StartMinimized = True) Then
            SaveSetting(AppTitle, "Settings", "pservtcpF_WindowState", CStr(FormWindowState.Minimized))
        End If

        MainInit = True

    End Function

End Module
