' Bridges this line's device records and event queue to files and Windows global atoms that other
' processes can also see. WriteRalvaVelFile encrypts one device's type, serial, status flags,
' address, description and key into its record of psrv-dx#.dat. Incoming events sit in a ring of
' 16-byte records in PServEventFile, whose last two records hold the write pointer ptrIN and the
' read pointer ptrDONE. HandleTcpEvents drains them by peeking a slot, decoding it in
' WriteTcpEvent and only then advancing ptrDONE. PSRVTCP_Initialize and InitTcpEventAtom must run
' first, since they allocate the record buffers and build the atom name the TCP event atom
' routines use.
Imports elbemex.ONLINE1
Imports elbemex.WSQLLINE
Imports elbemex.HISTORY

Module PSRVTCP

    Private Const ModuleName As String = "PSRVTCP"

    ''' <summary>
    ''' Path of the event ring file; while it is missing or empty GetDiffTcpEventDat reports nothing
    ''' pending, and the record counts derived from its size are cached after the first valid check.
    ''' </summary>
    Public PServEventFile As String
    Public PServIP As String
    Public PServStartSek As Int32
    ''' <summary>
    ''' Set True by HandleTcpEventsX whenever pending events are found; nothing in this module
    ''' resets it.
    ''' </summary>
    Public PServEventsDone As Boolean

    ''' <summary>
    ''' One event record: byte 0 device type, bytes 1-4 serial most significant first, bytes 5-14
    ''' payload, byte 15 status code (0 for a history entry, 1-12 for state events); Len of this
    ''' structure is also the record length of the whole event file.
    ''' </summary>
    Structure TcpEventType
        <VBFixedArray(15)> Public xEvent() As Byte
        Public Sub Initialize()
            ReDim xEvent(15)
        End Sub
    End Structure
    Private TcpEvent As TcpEventType

    ''' <summary>
    ''' Layout of the second-to-last file record; only ptrIN, the last ring slot written, is read
    ''' here, and Int32 + Double + Int32 fill the same 16 bytes as an event.
    ''' </summary>
    Structure TcpEvent1PtrType
        Public ptrIN As Int32
        Public Count As Double
        Public dummy As Int32
    End Structure
    Private TcpEvent1Ptr As TcpEvent1PtrType

    ''' <summary>
    ''' Layout of the last file record; ptrDONE is the last ring slot already handled and the only
    ''' field this module writes back, with 12 padding bytes keeping the record at 16 bytes.
    ''' </summary>
    Structure TcpEvent2PtrType
        Public ptrDONE As Int32
        <VBFixedArray(11)> Public dummy() As Byte
        Public Sub Initialize()
            ReDim dummy(11)
        End Sub
    End Structure
    Private TcpEvent2Ptr As TcpEvent2PtrType

    ''' <summary>
    ''' Allocates the fixed byte arrays of the module-level buffers that the ring routines read into
    ''' and write from, so it has to run before them.
    ''' </summary>
    Sub PSRVTCP_Initialize()
        TcpEvent = New TcpEventType
        TcpEvent.Initialize()
        TcpEvent1Ptr = New TcpEvent1PtrType
        TcpEvent2Ptr = New TcpEvent2PtrType
        TcpEvent2Ptr.Initialize()
    End Sub

    ''' <summary>
    ''' Writes device dIdx's record as record number dIdx, built from seven 16-byte blocks, the
    ''' first six led by tag bytes 1 to 6 and each encrypted with the cached key. THK_AESKey32 has
    ''' three roles: "CLS" drops the cached objects and writes nothing; "EOF" drops them too but
    ''' still writes the record with only block 1 encrypted from its initialized content; any other
    ''' value fills all blocks, a 32-character value becoming the raw key in block 7.
    ''' </summary>
    Public Sub WriteRalvaVelFile(ByVal dIdx As Int32, ByVal THK_AESKey32 As String)
        Dim FileName As String
        Dim x1, x2 As Int32
        Dim e1 As String
        Dim Psrv As New PSrvFileType
        Psrv.Initialize()
        Dim ip_adresse As String
        Dim xdesc As New FixedLengthString(16)
        Dim hexstr32 As New FixedLengthString(32)
        ' Static so the cipher, its key and the address helper live between calls; all three are
        ' created together on the first call and again after an "EOF" or "CLS" call released them.
        Static AES128 As AES128
        Static EncKey As String
        Static IP_FCT As IP_FCT
        On Error GoTo ErrorExit
        If AES128 Is Nothing Then
            IP_FCT = New IP_FCT
            AES128 = New AES128
            EncKey = AES128.ELS2Key
        End If
        If THK_AESKey32 = "EOF" Then
            ' Only block 1 is encrypted here, from what Psrv.Initialize left in it; the other
            ' blocks are written as Initialize left them.
            AES128.Encrypt4(Psrv.tf1_TypSNrAk, EncKey, 10)
            EncKey = ""
            AES128 = Nothing
            IP_FCT = Nothing
        ElseIf THK_AESKey32 = "CLS" Then
            EncKey = ""
            AES128 = Nothing
            IP_FCT = Nothing
            Exit Sub
        Else
            ' Builds 32 hex digits for 16 bytes: tag "01", type, serial, two flags, then zeros.
            ' CInt of True is -1, so Math.Abs makes each flag 1 or 0. Example: type "16", serial
            ' "0012ABCD", AkStatus True, IsUdp2Device False give 01 16 0012ABCD 01 00 plus 16
            ' zeros, exactly 32 digits when the type has 2 and the serial 8 digits.
            hexstr32.Value = "01" & xDevice(dIdx).DeviceTyp.Value & xDevice(dIdx).DeviceSNr.Value & _
                        hex0(Math.Abs(CInt(xDevice(dIdx).AkStatus)), 2) & hex0(Math.Abs(CInt(xDevice(dIdx).IsUdp2Device)), 2) & _
                        StringS("0", 16)
            x2 = 0
            x1 = 1
            ' Each pair of hex digits becomes one byte: x1 steps 1, 3 … 31 through the string
            ' while x2 fills bytes 0 to 15.
            While x1 <= 32
                Psrv.tf1_TypSNrAk(x2) = valHexStrB(Mid(hexstr32.Value, x1, 2))
                x2 += 1
                x1 += 2
            End While
            AES128.Encrypt4(Psrv.tf1_TypSNrAk, EncKey, 10)
            ' A stored address is resolved through Get_RemoteIP; a changed result is written to
            ' the line ini file keyed by the old address and replaces the device's address, and an
            ' empty result falls back to the ini entry for that address, or empty if there is
            ' none.
            If xDevice(dIdx).IP_Adresse <> "" Then
                ip_adresse = IP_FCT.Get_RemoteIP(xDevice(dIdx).IP_Adresse, 0)
                If ip_adresse <> "" Then
                    If xDevice(dIdx).IP_Adresse <> ip_adresse Then
                        WriteIniString(LINE_Inifile, "IPAddress", xDevice(dIdx).IP_Adresse, ip_adresse)
                        xDevice(dIdx).IP_Adresse = ip_adresse
                    End If
                Else
                    ip_adresse = SearchIniString(LINE_Inifile, "IPAddress", xDevice(dIdx).IP_Adresse, "")
                End If
            Else
                ip_adresse = ""
            End If
            xdesc.Value = Chr(2) & ip_adresse & Chr(0)
            x2 = 0
            x1 = 1
            While x1 <= 16
                Psrv.tf2_IPAddr(x2) = Asc(Mid(xdesc.Value, x1, 1))
                x2 += 1
                x1 += 1
            End While
            AES128.Encrypt4(Psrv.tf2_IPAddr, EncKey, 10)
            ' Blocks 3 to 6 carry the description in 15-character slices from positions 1, 16, 31
            ' and 46 behind tags 3 to 6, so at most 60 characters fit; Mid yields an empty slice
            ' past the end of a shorter description.
            xdesc.Value = Chr(3) & Mid(xDevice(dIdx).DeviceDesc, 1, 15) & Chr(0)
            x2 = 0
            x1 = 1
            While x1 <= 16
                Psrv.tf3_xdesc(x2) = Asc(Mid(xdesc.Value, x1, 1))
                x2 += 1
                x1 += 1
            End While
            AES128.Encrypt4(Psrv.tf3_xdesc, EncKey, 10)
            xdesc.Value = Chr(4) & Mid(xDevice(dIdx).DeviceDesc, 16, 15) & Chr(0)
            x2 = 0
            x1 = 1
            While x1 <= 16
                Psrv.tf4_xdesc(x2) = Asc(Mid(xdesc.Value, x1, 1))
                x2 += 1
                x1 += 1
            End While
            AES128.Encrypt4(Psrv.tf4_xdesc, EncKey, 10)
            xdesc.Value = Chr(5) & Mid(xDevice(dIdx).DeviceDesc, 31, 15) & Chr(0)
            x2 = 0
            x1 = 1
            While x1 <= 16
                Psrv.tf5_xdesc(x2) = Asc(Mid(xdesc.Value, x1, 1))
                x2 += 1
                x1 += 1
            End While
            AES128.Encrypt4(Psrv.tf5_xdesc, EncKey, 10)
            xdesc.Value = Chr(6) & Mid(xDevice(dIdx).DeviceDesc, 46, 15) & Chr(0)
            x2 = 0
            x1 = 1
            While x1 <= 16
                Psrv.tf6_xdesc(x2) = Asc(Mid(xdesc.Value, x1, 1))
                x2 += 1
                x1 += 1
            End While
            AES128.Encrypt4(Psrv.tf6_xdesc, EncKey, 10)
            ' A 32-digit key is converted pairwise to 16 bytes and stored unencrypted; any other
            ' length leaves block 7 as initialized and only encrypts it.
            If Len(THK_AESKey32) = 32 Then
                x2 = 0
                x1 = 1
                While x1 <= 32
                    Psrv.tf7_AESKey(x2) = valHexStrB(Mid(THK_AESKey32, x1, 2))
                    x2 += 1
                    x1 += 2
                End While
            Else
                AES128.Encrypt4(Psrv.tf7_AESKey, EncKey, 10)
            End If
        End If

        ' The file name carries the line number and the record number is the device index, so each
        ' device keeps a fixed slot of length Len(Psrv).
        FileName = AppDir & using1I("psrv-dx#.dat", xLineNr)
        x1 = FreeFile()
        FileOpen(x1, FileName, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, Len(Psrv))
        FilePut(x1, Psrv, dIdx)
        FileClose(x1)
NormalExit:
        Exit Sub

' Errors are only reported through MsgBoxDbg and the sub leaves through NormalExit, so the caller
' never learns that the record was not written.
ErrorExit:
        e1 = ""
        If FileName <> "" Then e1 = FileName & vbCrLf & vbCrLf
        e1 = e1 & lg(145) & ": " & Err.Number & vbCrLf & Err.Description
        MsgBoxDbg(e1, MsgBoxStyle.Exclamation)
        Resume NormalExit
    End Sub

    ''' <summary>
    ''' Looks the name up first because GlobalAddAtom on an existing name raises its reference
    ''' count; repeated calls keep a single reference.
    ''' </summary>
    Public Sub AddAlarmAtom()
        Dim atom2 As String
        Dim i As Int16
        atom2 = "CHECK_ALARM_EVENT" & Chr(0)
        i = GlobalFindAtom(atom2)
        If i = 0 Then
            i = GlobalAddAtom(atom2)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the PSRV-file signal; the name carries xLineNr, so each line has its own
    ''' atom.
    ''' </summary>
    Public Sub AddPSrvFileAtom()
        Dim atom3 As String
        Dim i As Int16
        atom3 = using1I("CHECK_PSRV_FILE_#", xLineNr) & Chr(0)
        i = GlobalFindAtom(atom3)
        If i = 0 Then
            i = GlobalAddAtom(atom3)
        End If
    End Sub

    ''' <summary>
    ''' Polls for at most 2000 ms until this line's PSRV-file atom no longer exists, pumping
    ''' messages with DoEvents between checks; a tick count lower than at the start also ends the
    ''' wait.
    ''' </summary>
    Public Sub Wait2PSrvFileAtom()
        Dim atom3 As String
        Dim i As Int16
        Dim Now1, Now2, Delta As Int32
        atom3 = using1I("CHECK_PSRV_FILE_#", xLineNr) & Chr(0)
        Now1 = Get_TickCount()
        Delta = 2000
        Do
            Now2 = Get_TickCount()
            If Now1 > Now2 Then Exit Do
            If Now2 - Now1 < Delta Then
                i = GlobalFindAtom(atom3)
                If i = 0 Then
                    Exit Do
                End If
            Else
                Exit Do
            End If
            DoEvents(True)
        Loop
    End Sub

    ''' <summary>
    ''' Handle from the last find, add or delete; 0 means the atom was not found or, after
    ''' DeleteTcpEventAtom, that GlobalDeleteAtom succeeded, since it returns 0 on success.
    ''' </summary>
    Public TcpEventAtomI As Int16
    Private TcpEventAtomX As String
    ''' <summary>
    ''' Must run before the other TCP event atom routines, which all use this per-line name.
    ''' </summary>
    Public Sub InitTcpEventAtom()
        TcpEventAtomX = using1I("CHECK_TCP_EVENT_#", xLineNr) & Chr(0)
    End Sub

    Public Sub AddTcpEventAtom()
        TcpEventAtomI = GlobalFindAtom(TcpEventAtomX)
        If TcpEventAtomI = 0 Then
            TcpEventAtomI = GlobalAddAtom(TcpEventAtomX)
        End If
    End Sub
    Public Sub FindTcpEventAtom()
        TcpEventAtomI = GlobalFindAtom(TcpEventAtomX)
    End Sub

    ''' <summary>
    ''' Deletes only an existing atom and removes one reference per call.
    ''' </summary>
    Private Sub DeleteTcpEventAtom()
        TcpEventAtomI = GlobalFindAtom(TcpEventAtomX)
        If TcpEventAtomI Then
            TcpEventAtomI = GlobalDeleteAtom(TcpEventAtomI)
        End If
    End Sub

    ''' <summary>
    ''' Record numbers derived from the event file size: MAX_ER2 is the last record (ptrDONE),
    ''' MAX_ER1 the one before (ptrIN), and slots 1 to MAX_ER form the ring; a 1600-byte file has
    ''' 100 records, giving slots 1 to 98.
    ''' </summary>
    Private MAX_ER, MAX_ER1, MAX_ER2 As Int32

    ''' <summary>
    ''' Returns how many ring slots are written but not yet handled; it is 0 when none are, when the
    ''' file is missing, empty or of a bad size, or after an error.
    ''' </summary>
    Public Function GetDiffTcpEventDat() As Int32

        On Error GoTo ErrorExit

        Dim FileName As String
        Dim FileLen As Int32
        Dim e1 As String
        Dim FN As Int32
        Dim ErrMsg As String
        ' The size check runs until it succeeds once; a missing, empty or misaligned file is
        ' checked again on every call, and a misaligned one is logged again each time.
        Static TcpEventDat_opened As Boolean

        If TcpEventDat_opened = False Then
            If FileExists(PServEventFile, False) = False Then
                Exit Function
            End If
            FN = FreeFile()
            FileOpen(FN, PServEventFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            FileLen = LOF(FN)
            FileClose(FN)
            If FileLen = 0 Then Exit Function
            If FileLen Mod Len(TcpEvent) <> 0 Then
                ErrMsg = using2S("FileLen-Error (# Bytes) in file #.", FileLen, PServEventFile)
                WriteDebugFile(ErrMsg)
                e1 = onlineF.BuildLineString(ErrMsg)
                onlineF.AddToText(e1, 12, False, False)
                onlineF.AddToText(ErrMsg, 12, False, False)
                onlineF.AddToText(e1, 12, False, False)
                Exit Function
            End If
            MAX_ER2 = FileLen \ Len(TcpEvent)
            MAX_ER1 = MAX_ER2 - 1
            MAX_ER = MAX_ER2 - 2
            TcpEventDat_opened = True
        End If
        ' ptrIN is never written by this module, so both pointers are reread from the file on
        ' every call.
        FN = FreeFile()
        FileOpen(FN, PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent))
        FileGet_TE1Ptr(FN, TcpEvent1Ptr, MAX_ER1)
        FileGet_TE2Ptr(FN, TcpEvent2Ptr, MAX_ER2)
        FileClose(FN)
        If TcpEvent2Ptr.ptrDONE = TcpEvent1Ptr.ptrIN Then
            GetDiffTcpEventDat = 0
            Exit Function
        End If
        If TcpEvent2Ptr.ptrDONE < TcpEvent1Ptr.ptrIN Then
            GetDiffTcpEventDat = TcpEvent1Ptr.ptrIN - TcpEvent2Ptr.ptrDONE
            Exit Function
        End If

        ' The writer has wrapped past the end of the ring: slots after ptrDONE up to MAX_ER plus
        ' slots 1 to ptrIN. Example: MAX_ER 98, ptrDONE 95, ptrIN 3 give 3 + 98 - 95 = 6 events in
        ' slots 96, 97, 98, 1, 2, 3.
        GetDiffTcpEventDat = (TcpEvent1Ptr.ptrIN + MAX_ER - TcpEvent2Ptr.ptrDONE)
NormalExit:
        Exit Function
ErrorExit:
        If FN <> 0 Then FileClose(FN)
        FileName = PServEventFile & vbCrLf & vbCrLf
        FileName = FileName & lg(145) & ": " & Err.Number & vbCrLf & Err.Description
        MsgBoxDbg(FileName, MsgBoxStyle.Exclamation)
        Resume NormalExit
    End Function

    ''' <summary>
    ''' Peeks the next unhandled slot into TcpEvent without moving ptrDONE, wrapping from MAX_ER to
    ''' 1; it relies on the MAX_ER values set by an earlier GetDiffTcpEventDat.
    ''' </summary>
    Private Sub GetFromTcpEventDat()

        On Error GoTo ErrorExit

        Dim FileName As String
        Dim FN, idx As Int32

        FN = FreeFile()
        FileOpen(FN, PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent))
        FileGet_TE1Ptr(FN, TcpEvent1Ptr, MAX_ER1)
        FileGet_TE2Ptr(FN, TcpEvent2Ptr, MAX_ER2)
        idx = TcpEvent2Ptr.ptrDONE + 1
        If idx > MAX_ER Then
            idx = 1
        End If
        FileGet_TE(FN, TcpEvent, idx)
        FileClose(FN)

NormalExit:
        Exit Sub
ErrorExit:
        If FN <> 0 Then FileClose(FN)
        FileName = PServEventFile & vbCrLf & vbCrLf
        FileName = FileName & lg(145) & ": " & Err.Number & vbCrLf & Err.Description
        MsgBoxDbg(FileName, MsgBoxStyle.Exclamation)
        Resume NormalExit
    End Sub

    ''' <summary>
    ''' Recomputes the same next slot from the stored ptrDONE and writes it back as done; it runs
    ''' after WriteTcpEvent so a slot is released only once handled, and calling it without a
    ''' matching read would skip an event.
    ''' </summary>
    Private Sub CommitGetFromNcpEventDat()

        On Error GoTo ErrorExit

        Dim FileName As String
        Dim FN, idx As Int32

        FN = FreeFile()
        FileOpen(FN, PServEventFile, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, Len(TcpEvent))
        FileGet_TE1Ptr(FN, TcpEvent1Ptr, MAX_ER1)
        FileGet_TE2Ptr(FN, TcpEvent2Ptr, MAX_ER2)
        idx = TcpEvent2Ptr.ptrDONE + 1
        If idx > MAX_ER Then
            idx = 1
        End If
        TcpEvent2Ptr.ptrDONE = idx
        FilePut(FN, TcpEvent2Ptr, MAX_ER2)
        FileClose(FN)

NormalExit:
        Exit Sub
ErrorExit:
        If FN <> 0 Then FileClose(FN)
        FileName = PServEventFile & vbCrLf & vbCrLf
        FileName = FileName & lg(145) & ": " & Err.Number & vbCrLf & Err.Description
        MsgBoxDbg(FileName, MsgBoxStyle.Exclamation)
        Resume NormalExit
    End Sub

    ''' <summary>
    ''' Joins four bytes from idx, most significant first, into a hex string and converts it; bytes
    ''' 00 12 AB CD give "0012ABCD".
    ''' </summary>
    Private Function Extract_DeviceSNr(ByVal idx As Int32, ByRef Buffer() As Byte) As Int32
        Dim SNr2 As String
        Dim a1 As String = ""
        Dim i1, i2 As Int32
        i1 = idx
        For i2 = idx To idx + 3
            SNr2 = hex0(Buffer(i2), 2)
            a1 = a1 & SNr2
        Next
        Extract_DeviceSNr = valHexStrI(a1)
    End Function

    ''' <summary>
    ''' Decodes TcpEvent and applies it: codes 1 to 12 update device state, log and history, and
    ''' code 0 becomes a history entry. True means the slot may be released, including for unknown
    ''' devices and unrecognized data, which are only logged; False comes from a failed
    ''' Write_History or an error.
    ''' </summary>
    Private Function WriteTcpEvent() As Boolean

        On Error GoTo ErrorExit

        ' DateString is month-day-year, so the day is read from position 4, the month from 1 and
        ' the year from 7.
        Dim s1 As String = DateString
        Dim D, M, Y As Int32
        D = valI(Mid(s1, 4, 2)) : M = valI(Mid(s1, 1, 2)) : Y = valI(Mid(s1, 7, 4))

        Dim Typ, SNr, t1 As String
        Dim typSNrLen, x1 As Int32
        Dim IsRfNetManager, IsItNetManager As Boolean
        Typ = hex0(TcpEvent.xEvent(0), 2)
        SNr = hex0(Extract_DeviceSNr(1, TcpEvent.xEvent), 8)

        ' Listed types carry 10 payload bytes (offsets 5-14), all others 8 (offsets 5-12); 22, 4B
        ' and 4F mark an RF NetManager and 3F an ITT NetManager, which selects the label below and
        ' admits codes 11 and 12.
        If typ = "15" Then
            typSNrLen = 10
        ElseIf typ = "16" Then
            typSNrLen = 8
        ElseIf typ = "18" Then
            typSNrLen = 10
        ElseIf typ = "22" Then
            IsRfNetManager = True
            typSNrLen = 10
        ElseIf typ = "32" Then
            typSNrLen = 10
        ElseIf typ = "34" Then
            typSNrLen = 10
        ElseIf typ = "36" Then
            typSNrLen = 10
        ElseIf typ = "3C" Then
            typSNrLen = 10
        ElseIf typ = "3E" Then
            typSNrLen = 10
        ElseIf typ = "3F" Then
            IsItNetManager = True
            typSNrLen = 10
        ElseIf typ = "4B" Then
            IsRfNetManager = True
            typSNrLen = 10
        ElseIf typ = "4F" Then
            IsRfNetManager = True
            typSNrLen = 10
        Else
            typSNrLen = 8
        End If

        Dim dummy As String
        If IsRfNetManager Then
            dummy = "[DOM RF NetManager]"
        ElseIf IsItNetManager Then
            dummy = "[DOM ITT NetManager]"
        Else
            dummy = "[DOM NetManager]"
        End If

        Dim Year4, Text, t2 As String
        Dim frmDevice, Sek As Int32, xStat As Byte
        Dim BufferAsString As String, BlockLine22 As Boolean
        Dim SNrIdx As Int32 = 5

        ' Each payload byte becomes one character; the string goes to Write_History for code 0 and
        ' appears in hex in the log messages.
        BufferAsString = ""
        x1 = 1
        While x1 <= typSNrLen
            BufferAsString = BufferAsString & Chr(TcpEvent.xEvent(SNrIdx))
            SNrIdx += 1
            x1 += 1
        End While
        xStat = TcpEvent.xEvent(15)

        ' A record with status 255 and type and serial equal to the StringS runs of F is accepted
        ' and skipped before any device lookup.
        If xStat = 255 Then
            If typ = StringS(UCase("f"), 2) Then
                If SNr = StringS(UCase("f"), 8) Then
                    Return True
                End If
            End If
        End If

        ' Linear search of the active devices by type and serial; without a match x1 ends at
        ' ActiveDevices + 1.
        x1 = 1
        While x1 <= ActiveDevices
            If xDevice(x1).DeviceTyp.Value = typ Then
                If xDevice(x1).DeviceSNr.Value = SNr Then Exit While
            End If
            x1 += 1
        End While
        ' A device not active on this line is only logged, naming the line it belongs to when the
        ' database knows it, and True lets the slot be released.
        If x1 > ActiveDevices Then
            If Get_DeviceLineNr(typ, SNr, frmDevice, Sek) = False Then
                Text = using2S("Device: #.# not found in database.!", typ, SNr) & " - "
                Text = Text & using1S("Received (PSRV) data: #", StringToHex2x(BufferAsString))
                onlineF.AddToText(Text, 12, False, False)
                WriteTcpEvent = True : Exit Function
            End If
            t2 = Get_LeserName(frmDevice)
            Text = t2 & " - " & using1S("(PSRV) Data: # received.!", StringToHex2x(BufferAsString))
            onlineF.AddToText(Text, 12, False, False)
            Text = vbTab & using2I("Device is assigned to Line: # and unknown for Line: #", Sek, xLineNr)
            onlineF.AddToText(Text, 12, False, False)
            WriteTcpEvent = True : Exit Function
        End If

        ' A status event must repeat its code in byte 5; codes 7-10 are accepted only for type 11
        ' and 11-12 only for RF NetManagers, anything else is logged as unknown and skipped.
        If xStat > 0 Then
            t2 = LeserNameX(xDevice(x1))
            If TcpEvent.xEvent(5) <> xStat Then
                Text = using1S("Unknown (PSRV) data: # received.!", StringToHex2x(BufferAsString))
                onlineF.AddToText(t2 & " - " & Text, 13, True, False)
                WriteTcpEvent = True : Exit Function
            End If
            Select Case xStat
                Case 1, 2, 3, 4, 5, 6
                Case 7, 8, 9, 10
                    If typ <> "11" Then
                        Text = using1S("Unknown (PSRV) data: # received.!", StringToHex2x(BufferAsString))
                        onlineF.AddToText(t2 & " - " & Text, 13, True, False)
                        WriteTcpEvent = True : Exit Function
                    End If
                Case 11, 12
                    If IsRfNetManager = False Then
                        Text = using1S("Unknown (PSRV) data: # received.!", StringToHex2x(BufferAsString))
                        onlineF.AddToText(t2 & " - " & Text, 13, True, False)
                        WriteTcpEvent = True : Exit Function
                    End If
                Case Else
                    Text = using1S("Unknown (PSRV) data: # received.!", StringToHex2x(BufferAsString))
                    onlineF.AddToText(t2 & " - " & Text, 13, True, False)
                    WriteTcpEvent = True : Exit Function
            End Select
            ' Bytes 6 to 12 are century, year, month, day, hour, minute and second; 20, 24, 3, 5,
            ' 14, 7, 9 give "2024-03-05 14:07:09", and a result IsDate rejects is treated as
            ' unknown data.
            Year4 = str0(TcpEvent.xEvent(6), 2) & str0(TcpEvent.xEvent(7), 2)
            Year4 = Year4 & "-" & str0(TcpEvent.xEvent(8), 2)
            Year4 = Year4 & "-" & str0(TcpEvent.xEvent(9), 2)
            Year4 = Year4 & " " & str0(TcpEvent.xEvent(10), 2)
            Year4 = Year4 & ":" & str0(TcpEvent.xEvent(11), 2)
            Year4 = Year4 & ":" & str0(TcpEvent.xEvent(12), 2)
            If IsDate(Year4) = False Then
                Text = using1S("Unknown (PSRV) data: # received.!", StringToHex2x(BufferAsString))
                onlineF.AddToText(t2 & " - " & Text, 13, True, False)
                WriteTcpEvent = True : Exit Function
            End If
            ' Codes 2, 4, 8 and 10 are 1, 3, 7 and 9 marked "<!>"; with debug on, they and code 6
            ' also report bytes 13 and 14 as seconds, high byte first, so 1 and 44 give 300. Codes
            ' 1, 2, 7, 8 write history event 257, and 3, 4, 9, 10 write 258.
            Select Case xStat
                Case 1
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & using1S(lg(96), t2) & " - " & dummy
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 257, AddHk(dummy), 0, False, True, Year4)
                    ' An event less than 4 minutes from now, in either direction, forces the
                    ' device version to be read again.
                    Dim x2 = SelectMinutesToNow(Year4)
                    If Math.Abs(x2) < 4 Then
                        xDevice(x1).DeviceVersion = ""
                        ReadVersionRequired = True
                    End If

                Case 2
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & using1S(lg(96), t2) & " - " & dummy & " - " & "<!>"
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 257, AddHk(dummy & " - " & "<!>"), 0, False, True, Year4)
                    If DebugOn Then
                        Sek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                        t1 = mmss60(Sek)
                        t2 = format2(Sek & " " & lg(107), t1)
                        Text = vbTab & using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS4 PSRV", t2)
                        onlineF.AddToText(Text, 5, True, False)
                    End If

                Case 3
                    xDevice(x1).TheklaReOnline = True
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & using1S(lg(160), t2) & " - " & dummy
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 258, AddHk(dummy), 0, False, True, Year4)
                    ' Only an OnlineStatus above 2 is lowered to 3, and only for an event less
                    ' than 4 minutes from now.
                    If xDevice(x1).OnlineStatus > 2 Then
                        Dim x2 = SelectMinutesToNow(Year4)
                        If Math.Abs(x2) < 4 Then
                            xDevice(x1).OnlineStatus = 3
                        End If
                    End If
                Case 4
                    xDevice(x1).TheklaReOnline = True
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & using1S(lg(160), t2) & " - " & dummy & " - " & "<!>"
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 258, AddHk(dummy & " - " & "<!>"), 0, False, True, Year4)
                    If DebugOn Then
                        Sek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                        t1 = mmss60(Sek)
                        t2 = format2(Sek & " " & lg(107), t1)
                        Text = vbTab & using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS4 PSRV", t2)
                        onlineF.AddToText(Text, 5, True, False)
                    End If

                Case 5
                    Dim lb, hb As Byte, BitStr As String

                    ' Byte 13 then byte 14 form a four-digit status; an unchanged value only
                    ' raises flag 8 of CheckForMsg for type 16 when bit 7 of byte 14 is set.
                    lb = TcpEvent.xEvent(13) : hb = TcpEvent.xEvent(14)
                    BitStr = hex0(lb, 2) & hex0(hb, 2)

                    If DebugOn Then
                        Text = xDevice(x1).DeviceTyp.Value & "." & xDevice(x1).DeviceSNr.Value & " - " & "Status=" & BitStr
                        onlineF.AddToText(Text, 5, True, False)
                        xDevice(x1).TuerStatDbg.Value = BitStr
                    End If

                    If xDevice(x1).TuerStatus = BitStr Then
                        If xDevice(x1).DeviceTyp.Value = "16" Then
                            If (hb And 128) > 0 Then
                                xDevice(x1).CheckForMsg = xDevice(x1).CheckForMsg Or 8
                            End If
                        End If
                    Else
                        Select Case xDevice(x1).DeviceTyp.Value
                            Case "22", "4B", "4F"
                                ' RF NetManager types keep only bits 0-1 of byte 13 and bit 0 of
                                ' byte 14 in digits 3-4 of the stored status: 02 and 81 give
                                ' 2*16+1 = 33, "21", stored as "FF21" when nothing was stored yet,
                                ' otherwise replacing digits 3-4 of the old value.
                                Dim tst = hex0(((lb And 3) * 16) + (hb And 1), 2)
                                Select Case xDevice(x1).TuerStatus
                                    Case "", "----"
                                        BitStr = "FF" & tst
                                    Case Else
                                        BitStr = xDevice(x1).TuerStatus
                                        Mid(BitStr, 3, 2) = tst
                                End Select
                        End Select
                        xDevice(x1).TuerStatus = BitStr
                        Set_TuerStat(xDevice(x1).DeviceNr, AddHk(BitStr), False)
                        ' With bit 7 of byte 14 set, the listed types always get flag 8; other
                        ' types use bits 5 and 6: only bit 5 gives 4, only bit 6 gives 8, and both
                        ' or neither give 4 and 8.
                        If (hb And 128) > 0 Then
                            Select Case xDevice(x1).DeviceTyp.Value
                                Case "15", "16", "18", "22", "32", "34"
                                    xDevice(x1).CheckForMsg = xDevice(x1).CheckForMsg Or 8
                                Case "36", "3C", "3E", "3F", "4B", "4F"
                                    xDevice(x1).CheckForMsg = xDevice(x1).CheckForMsg Or 8
                                Case Else
                                    If (hb And 96) = 0 Or (hb And 96) = 96 Then
                                        xDevice(x1).CheckForMsg = xDevice(x1).CheckForMsg Or 4
                                        xDevice(x1).CheckForMsg = xDevice(x1).CheckForMsg Or 8
                                    ElseIf (hb And 32) > 0 Then
                                        xDevice(x1).CheckForMsg = xDevice(x1).CheckForMsg Or 4
                                    ElseIf (hb And 64) > 0 Then
                                        xDevice(x1).CheckForMsg = xDevice(x1).CheckForMsg Or 8
                                    End If
                            End Select
                        End If
                    End If

                    ' For a status update the window is 20 seconds from SelectSecondsToNow instead
                    ' of 4 minutes.
                    If xDevice(x1).OnlineStatus > 2 Then
                        Dim x2 = SelectSecondsToNow(Year4)
                        If x2 < 20 Then
                            xDevice(x1).OnlineStatus = 3
                        End If
                    End If


                ' Code 6 logs the reconnect and sets TheklaReOnline but writes no history.
                Case 6
                    xDevice(x1).TheklaReOnline = True
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & t2 & " - " & using1S(lg(160), "ELS4 PSRV") & " - " & dummy
                    onlineF.AddToText(Text, 4, False, False)
                    If DebugOn Then
                        Sek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                        t1 = mmss60(Sek)
                        t2 = format2(Sek & " " & lg(107), t1)
                        Text = vbTab & using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS4 PSRV", t2)
                        onlineF.AddToText(Text, 5, True, False)
                    End If

                Case 7
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & t2 & " - " & lg(157) & " - " & dummy
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 257, AddHk(dummy), 0, False, True, Year4)

                Case 8
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & t2 & " - " & lg(157) & " - " & dummy & " - " & "<!>"
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 257, AddHk(dummy & " - " & "<!>"), 0, False, True, Year4)
                    If DebugOn Then
                        Sek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                        t1 = mmss60(Sek)
                        t2 = format2(Sek & " " & lg(107), t1)
                        Text = vbTab & using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS4 PSRV", t2)
                        onlineF.AddToText(Text, 5, True, False)
                    End If

                Case 9
                    xDevice(x1).TheklaReOnline = True
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & t2 & " - " & lg(266) & " - " & dummy
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 258, AddHk(dummy), 0, False, True, Year4)
                    If xDevice(x1).OnlineStatus > 2 Then
                        Dim x2 = SelectMinutesToNow(Year4)
                        If Math.Abs(x2) < 4 Then
                            xDevice(x1).OnlineStatus = 3
                        End If
                    End If

                Case 10
                    xDevice(x1).TheklaReOnline = True
                    Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                    Text = Text & t2 & " - " & lg(266) & " - " & dummy & " - " & "<!>"
                    onlineF.AddToText(Text, 4, False, False)
                    Write_HistoryX(xDevice(x1), 258, AddHk(dummy & " - " & "<!>"), 0, False, True, Year4)
                    If DebugOn Then
                        Sek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                        t1 = mmss60(Sek)
                        t2 = format2(Sek & " " & lg(107), t1)
                        Text = vbTab & using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS4 PSRV", t2)
                        onlineF.AddToText(Text, 5, True, False)
                    End If

                ' Codes 11 and 12 are only shown with debug on and change nothing else.
                Case 11
                    If DebugOn Then
                        Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                        Text = Text & t2 & " - Protector mittels RF Online Card gelöscht. - " & dummy
                        onlineF.AddToText(Text, 5, True, False)
                    End If

                Case 12
                    If DebugOn Then
                        Text = DateTimeDbToGr(Year4, DebugOn) & " - "
                        Text = Text & t2 & " - AES-Key Protector hat sich geändert. - " & dummy
                        onlineF.AddToText(Text, 5, True, False)
                    End If

                Case Else
            End Select
        Else
            ' Status 0 is a history record; a failed Write_History returns False, so
            ' HandleTcpEventsX stops its batch, though that slot is still committed there.
            If Write_History(xDevice(x1), BufferAsString, D, M, Y, BlockLine22, False) = False Then Exit Function
            ' Under type 32 pass control, 20 or more denials stop it; otherwise a pending ACM card
            ' message is built and its device index cleared. Any denial then checks the devices
            ' once and sets PassDeniedCntAll to -1000.
            If PassControlActive Then
                If TYP_UM_RDR1 = "32" Then
                    If PassDeniedCntX >= 20 Then
                        Stop_PassControl(False)
                    ElseIf AcmUmCard.DeviceIndex > 0 Then
                        MakeAcmUMMELD()
                        AcmUmCard.DeviceIndex = 0
                    End If
                    If PassControlActive Then
                        If PassDeniedCntAll >= 1 Then
                            Check_TheklaDevices(x1)
                            PassDeniedCntAll = -1000
                        End If
                    End If
                End If
            End If
        End If

        ' Only history events stamp TagesSek(1) with the current second of the day.
        If xStat = 0 Then
            xDevice(x1).TagesSek(1) = TagesSekNow()
        End If
        WriteTcpEvent = True
NormalExit:
        Exit Function

' An error leaves the return value False, which ends the caller's batch.
ErrorExit:
        Text = "Function WriteTcpEvent()" & vbCrLf & vbCrLf
        Text = Text & lg(145) & ": " & Err.Number & vbCrLf & Err.Description
        MsgBoxDbg(Text, MsgBoxStyle.Exclamation)
        Resume NormalExit
    End Function

    Public Function TagesSekNow() As Int32
        Dim dummy As Int32
        TagesSekNow = TimeToSeconds(dummy)
    End Function
    ''' <summary>
    ''' Seconds elapsed since a second-of-day value, assuming less than a day has passed; a current
    ''' value below it means midnight was crossed, so 86000 then 400 gives 400 + 86400 - 86000 =
    ''' 800.
    ''' </summary>
    Public Function TagesSekDiff(ByVal TagesSek1 As Int32) As Int32
        Dim dummy As Int32
        Dim x As Int32
        x = TimeToSeconds(dummy)
        If x < TagesSek1 Then x += 86400
        TagesSekDiff = x - TagesSek1
    End Function

    ''' <summary>
    ''' A call made while a pass is still running, which message pumping such as DoEvents allows,
    ''' returns False at once.
    ''' </summary>
    Public Function HandleTcpEvents() As Boolean

        If HandleTcpEventsBusy Then Exit Function
        HandleTcpEventsBusy = True
        HandleTcpEvents = HandleTcpEventsX()
        HandleTcpEventsBusy = False

    End Function
    Public HandleTcpEventsBusy As Boolean
    ''' <summary>
    ''' Handles at most 8 events per call inside one Lock_EventTables and Commit pair, rolling back
    ''' when Commit fails; the ring pointer updates are file writes outside that transaction.
    ''' Returns False only when the tables cannot be locked.
    ''' </summary>
    Private Function HandleTcpEventsX() As Boolean
        Dim DiffERs, Idx As Int32, b1 As Boolean
        DiffERs = GetDiffTcpEventDat()
        If DiffERs Then
            PServEventsDone = True
            If Lock_EventTables() = False Then Exit Function
            For Idx = 1 To MinI(8, DiffERs)
                GetFromTcpEventDat()
                b1 = WriteTcpEvent()
                CommitGetFromNcpEventDat()
                DiffERs -= 1
                ' Stops early on program cancel or a False from WriteTcpEvent; the slot just
                ' handled has already been committed.
                If CancelProgram = True Or b1 = False Then Exit For
            Next Idx
            If Commit() = False Then Rollback()
        End If
        ' The atom is deleted only when this pass cleared the whole backlog and a fresh check
        ' still finds nothing; with 12 pending, 8 are handled, 4 remain and the atom stays.
        If DiffERs = 0 Then
            If GetDiffTcpEventDat() = 0 Then
                DeleteTcpEventAtom()
            End If
        End If
        HandleTcpEventsX = True
    End Function

    ''' <summary>
    ''' Adds this line's UMMELD atom on activation when XXX_ACM_DEVICES is set, without adding a
    ''' second reference, and deletes it on deactivation.
    ''' </summary>
    Public Sub SetPSrvUmmeld(ByVal IsActive As Boolean)
        Dim atom4 As String
        Dim atomI As Int16
        atom4 = using1I("LINE_#_UMMELD", xLineNr) & Chr(0)
        atomI = GlobalFindAtom(atom4)
        If IsActive Then
            If atomI = 0 Then
                If XXX_ACM_DEVICES Then
                    atomI = GlobalAddAtom(atom4)
                End If
            End If
        Else
            If atomI Then
                atomI = GlobalDeleteAtom(atomI)
            End If
        End If
    End Sub

End Module
