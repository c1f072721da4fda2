' Builds I/O labels and pushes stored logic configuration to access devices. The description
' functions read per-device label text from the quadalin tables and fall back to localized default
' names when that text is empty. The Config_ functions load a device's configuration and
' assignment records, patch time and zone values into hex data, and send the result through
' progdev. Prog_SPS_Config is the entry point: it picks devices (selected, all, or one),
' dispatches on the DeviceTyp string, and reports devices that are not online. The module-level
' SPS_EpromLen and SPS_EpromBuf arrays carry the data into progdev; each progdev call is preceded
' by setting OnlineStatus to -3 and followed by a ProgFailed check, and later steps mostly run
' only when OnlineStatus reads -1 again. A Config_ function returning False stops the whole
' Prog_SPS_Config run, while True means either done or skipped with a message.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module SPS
    '
    Private Const DESCLEN As Integer = 80
    ''' <summary>
    ''' These are 1-based character positions in the OEM hex string, at two characters per byte. ZZ
    ''' takes 2 characters at position 11 (byte 5, counting from 0). Z1 to Z4 take 4 characters each
    ''' at 27, 35, 43 and 51 (bytes 13, 17, 21 and 25). The last field ends at character 54, so the
    ''' 60-character minimum checked in Config_SPS_OEM_ACM keeps every write inside the string.
    ''' </summary>
    Public Const SPS_ZZ_OFS As Integer = 11
    Public Const SPS_Z1_OFS As Integer = 27
    Public Const SPS_Z2_OFS As Integer = 35
    Public Const SPS_Z3_OFS As Integer = 43
    Public Const SPS_Z4_OFS As Integer = 51
    ''' <summary>
    ''' Positions 1, 3, 7, 11 and 15 mark the five values read from the ACM Z66 text: a 2-character
    ''' field followed by four 4-character fields.
    ''' </summary>
    Public Const SPS_Z1_OFS_ACM As Integer = 1
    Public Const SPS_Z2_OFS_ACM As Integer = 3
    Public Const SPS_Z3_OFS_ACM As Integer = 7
    Public Const SPS_Z4_OFS_ACM As Integer = 11
    Public Const SPS_ZZ_OFS_ACM As Integer = 15
    ''' <summary>
    ''' Transfer buffers used at indexes 1 to 3: SPS_EpromLen(k) holds a byte count and
    ''' SPS_EpromBuf(k) the matching hex text at two characters per byte. They are set right before
    ''' the F8 and G8 progdev calls, whose first argument matches how many entries were filled.
    ''' </summary>
    Public SPS_EpromLen(3) As Integer
    Public SPS_EpromBuf(3) As String
    '
#If Odbcx64 = 1 Then
    ''' <summary>
    ''' Returns the stored label of an add-on input. When the column is empty it returns lg(178)
    ''' plus " X" and the input number, so input 3 ends in " X3". When Get_Field sets DbError, the
    ''' function returns an empty string with no fallback, so the caller can tell a database error
    ''' from a missing label.
    ''' </summary>
    Function Get_AddInputDesc(ByVal DeviceNr As Integer, ByVal AddOnInput As Integer, ByRef DbError As Boolean) As String
#Else
    Function Get_AddInputDesc(ByVal DeviceNr As Integer, ByVal AddOnInput As Integer, ByRef DbError As Boolean) As String
#End If
        '
        Dim Beschreibung As String
        '
        Const Table$ = "quadalin.IO_Device_InputDesc"
        Dim Fields$ = "Beschreibung"
        Dim Where$ = "where DeviceNr=" & DeviceNr & " and Eingang=" & AddOnInput
        '
        Beschreibung = Get_Field(Table$, Fields$, Where$, DbError)
        If DbError Then Return ""
        '
        If Beschreibung = "" Then Beschreibung = ONLINE1.lg(178) & " X" & CStr(AddOnInput)
        '
        Get_AddInputDesc = Beschreibung
    End Function
    '
#If Odbcx64 = 1 Then
    ''' <summary>
    ''' Same lookup as the input version, but the fallback uses lg(179) and the output table. Status
    ''' 0 appends " -&gt; 0". Any other status, such as -1, leaves the label without a state suffix.
    ''' </summary>
    Function Get_AddOutputDesc(ByVal DeviceNr As Integer, ByVal AddOnOutput As Integer, ByVal status As Integer, ByRef DbError As Boolean) As String
#Else
    Function Get_AddOutputDesc(ByVal DeviceNr As Integer, ByVal AddOnOutput As Integer, ByVal status As Integer, ByRef DbError As Boolean) As String
#End If
        '
        Dim Beschreibung As String
        '
        Const Table$ = "quadalin.IO_Device_OutputDesc"
        Dim Fields$ = "Beschreibung"
        Dim Where$ = "where DeviceNr=" & DeviceNr & " and Ausgang=" & AddOnOutput
        '
        Beschreibung = Get_Field(Table$, Fields$, Where$, DbError)
        If DbError Then Return ""
        '
        If Beschreibung = "" Then Beschreibung = ONLINE1.lg(179) & " X" & CStr(AddOnOutput)
        '
        If status = 0 Then  '-1:old or 0:new
            Beschreibung = Beschreibung & " -> 0"
        End If
        '
        Get_AddOutputDesc = Beschreibung
    End Function
    '
    Function Get_SPS_ConfigNr(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        '
        Dim Table As String
        Dim Fields As String
        Dim Where As String
        Dim SPS_ConfigNr As Integer
        '
        Select Case DeviceTyp
            Case "12"
                Table = "quadalin.MFS_SPS_Zuordnung"
                Fields = "SPS_ConfigNr"
            Case "15"
                Table = "quadalin.OEM_SPS_Zuordnung"
                Fields = "SPS_ConfigNr_OEM"
            Case "32", "34", "36", "3C", "3E", "3F"
                Table = "quadalin.ACM_SPS_Zuordnung"
                Fields = "SPS_ConfigNr_ACM"
            Case Else
                GoTo Get_SPS_ConfigNr_Exit
        End Select
        '
        Where = "where DeviceNr=" & DeviceNr
        SPS_ConfigNr = Get_Result(Table, Fields, Where, DbError)
        '
Get_SPS_ConfigNr_Exit:
        Return SPS_ConfigNr
    End Function
    '
    '********************************************************************************************
    '* Format: Eingang/Ausgang not null ->0/1        description/0                              *
    '********************************************************************************************
    '
    Function Get_SPS_IO_Desc(ByVal IsOemDevice As Boolean, ByVal SPS_ConfigNr As Integer, ByVal idx As Integer, ByVal status As Integer, Optional ByVal IsAcmDevice As Boolean = False) As String
        '
        Dim DbError As Boolean
        Dim xpos As Integer
        '
        Dim Field As String
        Dim Label As String
        Dim tbl As String
        Dim whr As String
        Dim Beschreibung As String
        '
        Dim desc As String
        '
        '*********************************************
        '* Check index and get labels and fieldnames *
        '*********************************************
        '
        If IsOemDevice Then
            '
            '*** OEM or ACM device ***
            Select Case idx
                '
                Case 1, 2 '*** OEM or ACM device ***
                    Field = "E" & CStr(idx)
                    Label = "E_Beschreibung"
                    ' With xLG_DB = 1 the fallback label is the database field name (E1, A2);
                    ' otherwise it is an I/O style name (I1, O2).
                    If xLG_DB = 1 Then
                        Beschreibung = Field
                    Else
                        Beschreibung = "I" & CStr(idx)
                    End If
                    '
                Case 3, 4        '*** OEM or ACM device ***
                    idx = idx - 2
                    Field = "A" & CStr(idx)
                    Label = "A_Beschreibung"
                    If xLG_DB = 1 Then
                        Beschreibung = Field
                    Else
                        Beschreibung = "O" & CStr(idx)
                    End If
                    '
                Case Else
                    '*** OEM and ACM device ***
                    Return ""
                    '
            End Select
            '
            If IsAcmDevice Then
                tbl = "quadalin.SPS_Config_ACM"
                whr = "where SPS_ConfigNr_ACM=" & SPS_ConfigNr
            Else
                tbl = "quadalin.SPS_Config_OEM"
                whr = "where SPS_ConfigNr_OEM=" & SPS_ConfigNr
            End If
            '
        Else
            '
            '*** MFS or PT device ***
            Select Case idx
                Case 1, 2, 3, 4 '*** MFS or PT device ***
                    Field = "E" & CStr(idx)
                    Label = Field & "_Beschreibung"
                    If xLG_DB = 1 Then
                        Beschreibung = Field
                    Else
                        Beschreibung = "I" & CStr(idx)
                    End If
                    '
                Case 5, 6, 7, 8 '*** MFS or PT device ***
                    idx = idx - 4
                    Field = "A" & CStr(idx)
                    Label = Field & "_Beschreibung"
                    If xLG_DB = 1 Then
                        Beschreibung = Field
                    Else
                        Beschreibung = "O" & CStr(idx)
                    End If
                    '
                Case Else
                    '*** no MFS or PT device ***
                    Return ""
                    '
            End Select
            '
            tbl = "quadalin.SPS_Config"
            whr = "where SPS_ConfigNr=" & SPS_ConfigNr
            '
        End If
        '
        '************************
        '* Get SPS_Config field *
        '************************
        '
        If SPS_ConfigNr = 0 Then
            desc = ""
        Else
            desc = Get_Field(tbl, Label, whr, DbError)
            If DbError Then
                Return ""
            End If
        End If
        '
        '***************************
        '* Check if field is empty *
        '***************************
        '
        If desc = "" Then
            '
            '*** No entry in "SPS_Config" for this device/field - use the default name ***
            desc = Beschreibung
        Else
            '
            If IsOemDevice Then
                '
                '*** For OEM and ACM, the description part of this index may be empty, if
                '*** buszanger/SPS_Config have been changed! (= no error !)
                '*** It may also contain only 2 descriptions with shorter length. Then again =empty !
                '
                Dim desc_idx As String
                ' For idx 2 this reads characters 81 to 160 and drops trailing spaces. If the
                ' stored text is shorter than that slot, the result is empty and the default name
                ' is used instead.
                desc_idx = RTrim(Mid(desc, (idx - 1) * DESCLEN + 1, DESCLEN))
                If desc_idx = "" Then
                    desc = Beschreibung
                Else
                    desc = desc_idx
                End If
                '
            End If
            '
            '*******************************************************
            '* Look for "/" in "SPS-Text" (format="old/new")       *
            '* Return old or new depending on current device value *
            '*******************************************************
            '
            xpos = InStr(desc, "/")
            ' With stored text "closed/open", any non-zero status (such as -1) returns "closed"
            ' and status 0 returns "open", both without the " -> status" suffix. A leading slash
            ' with a non-zero status falls through unchanged to the suffix form. A trailing slash
            ' with status 0 keeps only the part before it, which then gets " -> 0".
            If xpos > 0 Then
                '
                If status Then  '-1:old or 0:new
                    '
                    If xpos > 1 Then
                        Return Mid(desc, 1, xpos - 1)
                    End If
                Else
                    If xpos < Len(desc) Then
                        Return Mid(desc, xpos + 1)
                    Else
                        desc = Mid(desc, 1, xpos - 1)
                    End If
                End If
                '
            End If
            '
        End If
        '
        Get_SPS_IO_Desc = desc & " -> " & status
    End Function
    '
#If Odbcx64 = 1 Then
    ''' <summary>
    ''' Programs OEM (type 15) and ACM (3x types) devices in four phases. First it reads the config
    ''' row and its HexData. Then it overlays the assignment values (OEM) or loads the Z66 text
    ''' (ACM). Next it writes the hex in 64-byte blocks between lock and unlock commands. For ACM
    ''' only, it finally sends five parsed values, the 32-character description and a pass-control
    ''' toggle. It returns False on read failures, returns whatever Insert_OnlineCmdFailed returns
    ''' after a failed command, and otherwise returns True, including for skips and for other device
    ''' types.
    ''' </summary>
    Function Config_SPS_OEM_ACM(ByVal DeviceNr As Integer, ByVal dIdx As Integer, ByVal DoJournal As Boolean) As Boolean
#Else
    Function Config_SPS_OEM_ACM(ByVal DeviceNr As Integer, ByVal dIdx As Integer, ByVal DoJournal As Boolean) As Boolean
#End If
        '
        Dim DbError As Boolean
        '
        Dim Journal As String
        '
        Dim Table As String
        Dim Fields As String
        '
        Dim Where As String
        Dim Prompt As String
        Dim EditOk As Boolean
        Dim DbD_n As Integer
        Dim DbEof As Boolean
        Dim aLen1 As Integer
        Dim EpromLen As Integer
        Dim xpos As Integer
        '
        Dim i, n As Integer
        Dim ixStart As Integer
        '
        Dim SPS_ConfigNr As Integer
        Dim SPS_ConfigList(,) As String
        Dim SPS_IO_z() As String
        Dim Beschreibung As String
        Dim zz As Integer
        Dim acmZEpromOld As FixedLengthString = New FixedLengthString(66)
        Dim acmZEprom As FixedLengthString = New FixedLengthString(32)
        '
        Dim Leser As String
        Dim ZFixed As String
        '
        Dim NewStr As String
        Dim HexStr As String
        '
#If Odbcx64 = 1 Then
        Leser = LeserNameX20(xDevice(dIdx))
#Else
        Leser = LeserNameX20(xDevice(dIdx))
#End If
        '
        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "15", "32", "34", "36", "3C", "3E", "3F" '*** OEM and ACM device ***
                '
#If Odbcx64 = 1 Then
                SPS_ConfigNr = Get_SPS_ConfigNr(xDevice(dIdx).DeviceTyp.Value, DeviceNr, DbError)
                If DbError Then Exit Function
#Else
                SPS_ConfigNr = Get_SPS_ConfigNr(xDevice(dIdx).DeviceTyp.Value, DeviceNr, DbError)
                If DbError Then Exit Function
#End If
                ' No configuration assigned counts as success, so batch programming moves on to
                ' the next device.
                If SPS_ConfigNr = 0 Then
                    Config_SPS_OEM_ACM = True
                    Exit Function
                End If
                '
                xpos = 1
                Beschreibung = "" ' rück-compatibilität
                '
                '****************************
                '* Get SPS_Config xpos>=1 ***
                '****************************
                '
                Select Case xDevice(dIdx).DeviceTyp.Value
                    ' ACM reads only the Beschreibung column (aLen1 = 1), so the flag copy loop
                    ' below runs zero times and ZFixed gets the description. OEM reads the four
                    ' Edit_Ok flags and the zone flag into columns 1-5, and the description into
                    ' column 6.
                    Case "32", "34", "36", "3C", "3E", "3F"
                        '
                        EpromLen = 1            'minimum hex length
                        aLen1 = 1                   'one field
                        Table = "quadalin.SPS_Config_ACM"
                        Fields = "Beschreibung"
                        Where = "where SPS_ConfigNr_ACM=" & SPS_ConfigNr
                        '
                    Case Else
                        '
                        EpromLen = 60               'minimum hex length
                        aLen1 = 6               'Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr,Beschreibung
                        Table = "quadalin.SPS_Config_OEM"
                        Fields = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr,Beschreibung"
                        Where = "where SPS_ConfigNr_OEM=" & SPS_ConfigNr
                        '
                End Select
                '
                ReDim SPS_ConfigList(xpos, aLen1)
                ' A missing config row (DbD_n = 0) prints lg(117) and lg(118) with the config
                ' number and returns True, so the run continues with other devices.
                If Not ReadXRowsXFields(Table, Fields, Where, Beschreibung, aLen1, xpos, SPS_ConfigList, 100, EditOk, DbD_n, DbEof, 0) Then
                    Erase SPS_ConfigList
                    Exit Function
                ElseIf DbD_n = 0 Then
                    Prompt = USINGX.using2S(lg(117), SPS_ConfigNr, Leser)
                    onlineF.AddToText(Prompt, 9, False, False)
                    Prompt = USINGX.using1I(lg(118), SPS_ConfigNr)
                    onlineF.AddToText(vbTab & Prompt, 12, False, False)
                    Erase SPS_ConfigList
                    Config_SPS_OEM_ACM = True
                    Exit Function
                End If
                ' SPS_IO_z keeps the flag columns 1 to aLen1-1. The last column, the description,
                ' is saved in ZFixed before the list is erased and reused.
                ReDim SPS_IO_z(aLen1)
                For i = 1 To aLen1 - 1
                    SPS_IO_z(i) = SPS_ConfigList(1, i)
                Next i
                ZFixed = SPS_ConfigList(1, aLen1)
                Erase SPS_ConfigList
                '
                Fields = "HexData"
                Journal = ""
                ' Loads the HexData column of the same config row into Journal. Journal serves
                ' here as the hex working string and is later overwritten with the journal
                ' operator tag.
                If Not Read_BinData(Table, Fields, Where, Journal, 4096, 0, EditOk) Then
                    Erase SPS_IO_z
                    Exit Function
                End If
                '
                NewStr = Format2(CStr(SPS_ConfigNr), ZFixed)
                Prompt = USINGX.using2S(lg(117), NewStr, Leser)
                onlineF.AddToText(Prompt, 9, False, False)
                '
                HexStr = Remove0(Journal)
                Journal = HexStr
                '
                If (Len(Journal) Mod 2 = 1) Or (Len(Journal) < EpromLen) Then
                    Prompt = lg(119)
                    onlineF.AddToText(vbTab & Prompt, 12, False, False)
                    Config_SPS_OEM_ACM = True
                    Exit Function
                End If
                '
                '*******************************
                '* Get OEM/ACM_SPS_Zuordnung ***
                '*******************************
                '
                xpos = 1
                Select Case xDevice(dIdx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                        aLen1 = 1
                        Table = "quadalin.ACM_SPS_Zuordnung"
                        Fields = "Z66"
                    Case Else
                        aLen1 = 5
                        Table = "quadalin.OEM_SPS_Zuordnung"
                        Fields = "Z1,Z2,Z3,Z4,ZeitzonenNr"
                End Select
                Where = "where DeviceNr=" & xDevice(dIdx).DeviceNr
                Beschreibung = ""
                '
                ReDim SPS_ConfigList(xpos, aLen1)
                If Not ReadXRowsXFields(Table, Fields, Where, Beschreibung, aLen1, xpos, SPS_ConfigList, 100, EditOk, DbD_n, DbEof, 0) Then
                    Erase SPS_ConfigList
                    Erase SPS_IO_z
                    Exit Function
                End If
                '
                Select Case xDevice(dIdx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                        '
                        '*****************************************
                        '* ACM-Satz lesen ***
                        '*****************************************
                        '
                        acmZEpromOld.Value = SPS_ConfigList(1, 1)
                        '
                    Case Else
                        '
                        '*** Transfer Oem-Satz to sper for pgm
                        For i = 1 To 5
                            If SPS_IO_z(i) <> "0" Then
                                Select Case i
                                    Case 1
                                        Mid$(Journal, SPS_Z1_OFS, 4) = IntStringToHexLoHi(SPS_ConfigList(1, 1))
                                    Case 2
                                        Mid$(Journal, SPS_Z2_OFS, 4) = IntStringToHexLoHi(SPS_ConfigList(1, 2))
                                    Case 3
                                        Mid$(Journal, SPS_Z3_OFS, 4) = IntStringToHexLoHi(SPS_ConfigList(1, 3))
                                    Case 4
                                        Mid$(Journal, SPS_Z4_OFS, 4) = IntStringToHexLoHi(SPS_ConfigList(1, 4))
                                    Case 5
                                        Mid$(Journal, SPS_ZZ_OFS, 2) = ByteStringToHex(SPS_ConfigList(1, 5))
                                    Case Else
                                        '**** n.a.
                                End Select
                            End If
                        Next i
                        '
                End Select
                '
                Erase SPS_ConfigList
                Erase SPS_IO_z
                '
                If xDevice(dIdx).SPS_ConfigNr <> SPS_ConfigNr Then xDevice(dIdx).SPS_ConfigNr = SPS_ConfigNr

                '*** Split data into blocks of 64 bytes
                n = Len(Journal) \ 128
                i = Len(Journal) Mod 128
                If i = 0 Then
                    i = 128
                Else
                    n = n + 1
                End If
                '
                SPS_EpromLen(1) = 1
                SPS_EpromBuf(1) = "60"
                xDevice(dIdx).OnlineStatus = -3
                progdev(1, "F8", 0)              '*** Enable lock
                '
                If ProgFailed(dIdx) Then
                    Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                End If
                '
                '*** pgm Configdaten
                For xpos = 1 To n
                    ' A block is sent only when the status is back to -1. Otherwise the block is
                    ' skipped, and the later steps that make the same check are skipped too.
                    If xDevice(dIdx).OnlineStatus = -1 Then              'Status muss online sein!
                        '
                        ixStart = (xpos - 1) * 128 + 1
                        If xpos = n Then
                            SPS_EpromLen(1) = i \ 2         ' bytes
                            SPS_EpromBuf(1) = Mid$(Journal, ixStart, i)
                        Else
                            SPS_EpromLen(1) = 64 'bytes
                            SPS_EpromBuf(1) = Mid$(Journal, ixStart, 128)
                        End If
                        '
                        xDevice(dIdx).OnlineStatus = -3
                        ' The address is the byte offset of the block start: block 2 starts at
                        ' character 129, giving (129-1)\2 = 64.
                        progdev(1, "F8", (ixStart - 1) \ 2)       ' DeviceAdr = DwAdr in MC68...
                        '
                        If ProgFailed(dIdx) Then
                            Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                        End If
                        '
                    End If
                Next xpos
                '
                Select Case xDevice(dIdx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                        If xDevice(dIdx).OnlineStatus = -1 Then
                            ' Each of the five values goes out as index n in 2 hex characters
                            ' followed by the value in 4 hex characters. Value 0 comes from the
                            ' 2-character field at position 1, and values 1-4 from the 4-character
                            ' fields at 3, 7, 11 and 15. These values go through dalbevio's
                            ' address and hex setters rather than SPS_EpromBuf.
                            For n = 0 To 4
                                '
                                Select Case n
                                    Case 0
                                        zz = valHexStrB(Mid$(acmZEpromOld.Value, 1, 2))
                                    Case 1
                                        zz = valHexStrI(Mid$(acmZEpromOld.Value, 3, 4))
                                    Case 2
                                        zz = valHexStrI(Mid$(acmZEpromOld.Value, 7, 4))
                                    Case 3
                                        zz = valHexStrI(Mid$(acmZEpromOld.Value, 11, 4))
                                    Case 4
                                        zz = valHexStrI(Mid$(acmZEpromOld.Value, SPS_ZZ_OFS_ACM, 4))
                                End Select
                                '
                                HexStr = hex0(n, 2) & hex0(zz, 4)
                                dalbevio.Set_EpromAddr(3, -1)
                                dalbevio.Set_EpromHexBuf(HexStr)
                                xDevice(dIdx).OnlineStatus = -3
                                progdev(1, "T8", -1)             'program value #n
                                If ProgFailed(dIdx) Then
                                    Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                                End If
                            Next n
                        End If
                    Case Else
                        '
                End Select
                '
                '*** (un)lock
                If xDevice(dIdx).OnlineStatus = -1 Then
                    SPS_EpromLen(1) = 1 'byte
                    SPS_EpromBuf(1) = "61"
                    xDevice(dIdx).OnlineStatus = -3
                    progdev(1, "F8", 0)   '*** Disable lock
                    If ProgFailed(dIdx) Then
                        Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                    End If
                End If
                '
                Select Case xDevice(dIdx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                        If xDevice(dIdx).OnlineStatus = -1 Then
                            ' The fixed string pads or truncates the description to 32 characters;
                            ' StringToHex2x turns it into hex, which goes out with Q8 at address
                            ' 32.
                            acmZEprom.Value = ZFixed
                            HexStr = StringToHex2x(acmZEprom.Value)
                            dalbevio.Set_EpromAddr(32, -1)
                            dalbevio.Set_EpromHexBuf(HexStr)
                            xDevice(dIdx).OnlineStatus = -3
                            progdev(1, "Q8", -1)   '* program 32.eprom with fields' value
                            If ProgFailed(dIdx) Then
                                Return Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                            End If
                            xDevice(dIdx).OnlineStatus = -3
                            ' A failed toggle is not treated as an error: ProgFailed is cleared
                            ' and the status is forced back to -1, so the journal entry below is
                            ' still written.
                            progdev(1, "X", -1)                 'toggle online pass control
                            If ProgFailed(dIdx) Then
                                ProgFailed(dIdx) = False
                                xDevice(dIdx).OnlineStatus = -1
                            End If
                        End If
                    Case Else
                        '
                End Select
                '
                If xDevice(dIdx).OnlineStatus = -1 Then
                    '
                    '*** successfully transfered => Journal
                    If DoJournal Then
                        ' The combined name and description text is cut to at most 30 characters
                        ' for lg(114). Journal now carries the operator name in lower case inside
                        ' angle brackets.
                        Prompt = fmStrL(NewStr, MinI(Len(NewStr), 30))
                        NewStr = using1S(lg(114), Prompt)
                        Prompt = Leser & " : " & NewStr
                        Journal = "<" & LCase(bediener) & ">"
                        Call Write_Journal("U", TBL_LESER, Prompt, Journal, xDevice(dIdx).DeviceMndt, False)
                    End If
                End If
                ' Returns True even when the status never returned to -1 and no journal entry was
                ' written.
                Config_SPS_OEM_ACM = True
                '
            Case Else
                '
                Config_SPS_OEM_ACM = True
        End Select
    End Function
    '
    Function Config_SPS_MFS(ByVal DeviceNr As Integer, ByVal dIdx As Integer, ByVal DoJournal As Boolean) As Boolean
        '
        Dim DbError As Boolean
        Dim Prompt As String
        Dim Table As String
        Dim Fields As String
        Dim SPS_ConfigNr As Integer
        Dim Where As String
        Dim SPS_ConfigList(,) As String
        Dim EditOk As Boolean
        Dim DbD_n As Integer
        Dim DbEof As Boolean
        Dim Journal As String
        Dim Zeit1 As String
        Dim hex1 As String
        Dim hexLo As String
        Dim NewStr As String
        Dim i As Integer
        '
        Dim Leser As String
        '
        Leser = LeserNameX20(xDevice(dIdx))
        '
        '**********************************************
        '* Device Type Nr. 12: SPS_Config & Zuordnung *
        '**********************************************
        '
        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "12"
            Case Else
                '
                Prompt = USINGX.using1S(lg(115), Leser)
                onlineF.AddToText(Prompt, 9, False, False)
                Prompt = USINGX.using1S(lg(116), Leser)
                onlineF.AddToText(vbTab & Prompt, 12, False, False)
                Config_SPS_MFS = True
                Exit Function
                '
        End Select
        '
        SPS_EpromLen(1) = 9
        SPS_EpromLen(2) = 84
        SPS_EpromLen(3) = 84
        '
        SPS_ConfigNr = Get_SPS_ConfigNr("12", DeviceNr, DbError)
        If DbError Then Exit Function
        '
        If SPS_ConfigNr = 0 Then
            Config_SPS_MFS = True
            Exit Function
        End If
        '
        '*****************************
        '* Get SPS_Config recordset ***
        '*****************************
        '
        Dim aLen2 As Integer = 6
        Dim aLen1 As Integer = 1
        ReDim SPS_ConfigList(aLen1, aLen2)
        Table = "quadalin.SPS_Config"
        Fields = "Beschreibung,TAB_VZ,TAB_UND,TAB_UNDINV,TAB_ODER,TAB_ODERINV"
        Where = "where SPS_ConfigNr=" & SPS_ConfigNr
        Journal = ""
        If Not ReadXRowsXFields(Table, Fields, Where, Journal, aLen2, aLen1, SPS_ConfigList, 100, EditOk, DbD_n, DbEof, 0) Then
            Erase SPS_ConfigList
            Exit Function
        ElseIf DbD_n = 0 Then
            Prompt = USINGX.using2S(lg(117), SPS_ConfigNr, Leser)
            onlineF.AddToText(Prompt, 9, False, False)
            Prompt = USINGX.using1I(lg(118), SPS_ConfigNr)
            onlineF.AddToText(vbTab & Prompt, 12, False, False)
            Erase SPS_ConfigList
            Config_SPS_MFS = True
            Exit Function
        End If
        '
        NewStr = Format2(CStr(SPS_ConfigNr), SPS_ConfigList(1, 1))
        Prompt = USINGX.using2S(lg(117), NewStr, Leser)
        onlineF.AddToText(Prompt, 9, False, False)
        '
        SPS_EpromBuf(1) = SPS_ConfigList(1, 2)
        ' Blocks 2 and 3 each start with a literal one-byte prefix, so the two joined columns must
        ' together supply 166 hex characters (83 bytes) to pass the length check.
        SPS_EpromBuf(2) = "00" & SPS_ConfigList(1, 3) & SPS_ConfigList(1, 4)
        SPS_EpromBuf(3) = "01" & SPS_ConfigList(1, 5) & SPS_ConfigList(1, 6)
        '
        Erase SPS_ConfigList
        '
        For i = 1 To 3 '* check hex length of each buffer
            ' Any mismatch, for example a TAB_VZ that is not exactly 18 characters, prints lg(119)
            ' and returns True without programming.
            If SPS_EpromLen(i) * 2 <> Len(SPS_EpromBuf(i)) Then
                Prompt = lg(119)
                onlineF.AddToText(vbTab & Prompt, 12, False, False)
                Config_SPS_MFS = True
                Exit Function
            End If
        Next i
        '
        '*********************************
        '* Get MFS_SPS_Zuordnung recordset
        '* Z1,Z2,Z3,Z4,ZeitzonenNr
        '*********************************
        '
        aLen2 = 5
        ReDim SPS_ConfigList(aLen1, aLen2)
        Table = "quadalin.MFS_SPS_Zuordnung"
        Fields = "Z1,Z2,Z3,Z4,ZeitzonenNr"
        Where = "where DeviceNr=" & DeviceNr
        Journal = ""
        '
        If Not ReadXRowsXFields(Table, Fields, Where, Journal, aLen2, aLen1, SPS_ConfigList, 100, EditOk, DbD_n, DbEof, 0) Then
            Erase SPS_ConfigList
            Exit Function
            '
        Else
            '
            '*** Transfer zx-record set to sper for pgm
            For i = 1 To 4
                hex1 = hex0(valI(SPS_ConfigList(1, i)), 4)
                hexLo = Right$(hex1, 2)      '* Lo
                Zeit1 = Left$(hex1, 2)      '* Hi
                If hexLo & Zeit1 <> "0000" Then 'eg: "0000" or"004d"
                    Mid$(SPS_EpromBuf(1), i * 4 - 3, 2) = hexLo    'Lo-Hi
                    Mid$(SPS_EpromBuf(1), i * 4 - 1, 2) = Zeit1
                End If
            Next i
            '
            i = 5           '* t_zonen byte
            hexLo = hex0(valI(SPS_ConfigList(1, i)), 2) 'Lo-Byte
            Mid$(SPS_EpromBuf(1), i * 4 - 3, 2) = hexLo
            '
            If xDevice(dIdx).SPS_ConfigNr <> SPS_ConfigNr Then xDevice(dIdx).SPS_ConfigNr = SPS_ConfigNr
            '
            xDevice(dIdx).OnlineStatus = -3
            ' If the command fails but Insert_OnlineCmdFailed returns True, execution goes on; the
            ' status check below then decides whether the two tables are sent.
            progdev(1, "F8", -1) '* Enable program Lock
            If ProgFailed(dIdx) Then
                If Not Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "") Then Exit Function
            End If
            '
            If xDevice(dIdx).OnlineStatus = -1 Then 'no error
                '*** Transfer tables 2 and 3
                SPS_EpromLen(1) = SPS_EpromLen(2)
                SPS_EpromLen(2) = SPS_EpromLen(3)
                '
                SPS_EpromBuf(1) = SPS_EpromBuf(2)
                SPS_EpromBuf(2) = SPS_EpromBuf(3)
                '
                xDevice(dIdx).OnlineStatus = -3
                progdev(2, "G8", -1) 'program 2 buffers
                If ProgFailed(dIdx) Then
                    If Not Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "") Then Exit Function
                End If
                '
                If xDevice(dIdx).OnlineStatus = -1 Then 'no error
                    '
                    '*** successfully transfered => Journal
                    If DoJournal Then
                        Prompt = fmStrL(NewStr, MinI(Len(NewStr), 30))
                        NewStr = using1S(lg(114), Prompt)
                        Prompt = Leser & " : " & NewStr
                        Journal = "<" & LCase(bediener) & ">"
                        Call Write_Journal("U", TBL_LESER, Prompt, Journal, xDevice(dIdx).DeviceMndt, False)
                    End If
                End If
            End If
            '
            Config_SPS_MFS = True
        End If
        '
    End Function
    '
    '****************************************
    '* Device Type Nr. 18: PTG I/O config   *
    '****************************************
    '
    Function Config_PTG_IO(ByVal dIdx As Integer) As Boolean
        '
        Dim DbError As Boolean
        Dim HexData As String
        Dim Prompt As String
        Dim PtgCmd As Byte
        Dim Fields As String
        Dim Table As String
        Dim Where As String
        '
        Dim Leser As String
        '
        Leser = LeserNameX20(xDevice(dIdx))
        '
        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "18"
            Case Else
                Config_PTG_IO = True
                Exit Function
        End Select
        '
        SPS_EpromLen(1) = 6
        Table = "quadalin.Devices"
        Fields = "DX_C1"
        Where = "where DeviceNr=" & xDevice(dIdx).DeviceNr
        HexData = Get_Field(Table, Fields, Where, DbError)
        If DbError Then Exit Function
        '
        If HexData = "" Then
            Config_PTG_IO = True
            Exit Function
        End If
        '
        Prompt = USINGX.using1S(lg(181), Leser)
        onlineF.AddToText(Prompt, 9, False, False)
        SPS_EpromBuf(1) = HexData
        '
        If SPS_EpromLen(1) * 2 <> Len(SPS_EpromBuf(1)) Then
            Prompt = lg(145) & ": " & lg(180)
            Prompt = Format2(Prompt, HexData)
            onlineF.AddToText(vbTab & Prompt, 12, False, False)
            Config_PTG_IO = True
            Exit Function
        End If
        '
        If xDevice(dIdx).EpromType <> HexData Then xDevice(dIdx).EpromType = HexData
        '
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "F8", -1)
        ' A failed F8 stops the function only when Insert_OnlineCmdFailed returns False; otherwise
        ' execution continues to the pass-control step.
        If ProgFailed(dIdx) AndAlso Not Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "") Then Exit Function
        '
        If PTG_ACM_RDR.PassControlActive AndAlso xDevice(dIdx).UmStatus > 0 Then
            PtgCmd = 127
            If PTG_ACM_RDR.Send_PtgCmd(dIdx, PtgCmd) Then
                PtgCmd = 74
                PTG_ACM_RDR.Send_PtgCmd(dIdx, PtgCmd)
            End If
        End If
        '
        Config_PTG_IO = True
    End Function
    '
    '*******************************************************
    '* Function: Prog_SPS_Config: program SPS device(s)    *
    '* Parameter: DeviceNr: -1 selected, 0 all, >0 one     *
    '*******************************************************
    '
#If Odbcx64 = 1 Then
    ''' <summary>
    ''' Dispatches per device type: 12 to Config_SPS_MFS, 18 to Config_PTG_IO, 15 and the 3x types
    ''' to Config_SPS_OEM_ACM, and 22/4B/4F to PROTECTOR.Config_PRO_IO. Any False return ends the
    ''' whole run, leaving later devices untouched. Offline devices get a heading line (lg(181) text
    ''' for 18/22/4B/4F, lg(115) text for the rest) and a Display_NotOnline notice, and usually a
    ''' queued failed command.
    ''' </summary>
    Sub Prog_SPS_Config(ByVal DeviceNr As Integer, ByVal DoJournal As Boolean)
#Else
    Sub Prog_SPS_Config(ByVal DeviceNr As Integer, ByVal DoJournal As Boolean)
#End If
        '
        Dim dIdx As Integer
        Dim DbError As Boolean
        Dim Prompt As String
        Dim Typ As String
        Dim Prefix As String
        Dim NewStr As String
        Dim Leser As String
        '
        If CancelProgram Then Exit Sub
        '
        Prefix = lg(115)
        NewStr = lg(181) 'für alle Eingänge auf 0
        '
        Select Case DeviceNr
            '
            Case -1
                ' In this mode only devices marked by ProgDeviceX and of a listed type are
                ' handled; all others are passed over with Continue For.
                For dIdx = 1 To ActiveDevices
                    If ProgDeviceX(dIdx) Then
                        Select Case xDevice(dIdx).DeviceTyp.Value
                            Case "12", "15", "18", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                            Case Else
                                Continue For
                        End Select
                        If xDevice(dIdx).OnlineStatus = -1 Then
                            Select Case xDevice(dIdx).DeviceTyp.Value
                                Case "12"
                                    If Not Config_SPS_MFS(xDevice(dIdx).DeviceNr, dIdx, DoJournal) Then Exit Sub
                                Case "18"
                                    If Not Config_PTG_IO(dIdx) Then Exit Sub
                                    '
                                Case "15", "32", "34", "36", "3C", "3E", "3F"
                                    If Not Config_SPS_OEM_ACM(xDevice(dIdx).DeviceNr, dIdx, DoJournal) Then
                                        Exit Sub
                                        '
                                    Else
                                        ' Only in this selected-devices mode do ACM types 36/3E/3F
                                        ' and 3C get the extra PROTECTOR step, and only after a
                                        ' successful OEM/ACM transfer.
                                        Select Case xDevice(dIdx).DeviceTyp.Value
                                            Case "36", "3E", "3F"
                                                If Not PROTECTOR.Config_ACM3(dIdx) Then Exit Sub
                                            Case "3C"
                                                If Not PROTECTOR.Config_ACM3C(dIdx) Then Exit Sub
                                            Case Else
                                        End Select
                                    End If
                                Case "22", "4B", "4F"
                                    If Not PROTECTOR.Config_PRO_IO(dIdx) Then Exit Sub

                                Case Else
                                    ' device unbekannte 3Dee-Baugruppe
                            End Select
                        Else
                            Leser = LeserNameX20(xDevice(dIdx))
                            '
                            Select Case xDevice(dIdx).DeviceTyp.Value
                                Case "18", "22", "4B", "4F"
                                    Prompt = USINGX.using1S(NewStr, Leser)
                                Case Else
                                    Prompt = USINGX.using1S(Prefix, Leser)
                            End Select
                            onlineF.AddToText(Prompt, 9, False, False)
                            Leser = LeserNameX(xDevice(dIdx))
                            Call Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, Leser)
                            ' During local programming the failure is only flagged in ProgFailed
                            ' instead of being queued with Insert_OnlineCmdFailed.
                            If LocalProgIsActive Then
                                ProgFailed(dIdx) = True
                            Else
                                Call Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                            End If
                        End If
                    End If
                Next dIdx
                '
            Case 0                    'more Devices
                ' Covers every active device of a listed type, and always queues a failed command
                ' for those not online.
                For dIdx = 1 To ActiveDevices
                    Select Case xDevice(dIdx).DeviceTyp.Value
                        Case "12", "15", "18", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                        Case Else
                            Continue For
                    End Select
                    If xDevice(dIdx).OnlineStatus = -1 Then
                        Select Case xDevice(dIdx).DeviceTyp.Value
                            Case "12" 'ok
                                If Not Config_SPS_MFS(xDevice(dIdx).DeviceNr, dIdx, DoJournal) Then Exit Sub
                            Case "18"
                                If Not Config_PTG_IO(dIdx) Then Exit Sub
                            Case "15", "32", "34", "36", "3C", "3E", "3F"
                                If Not Config_SPS_OEM_ACM(xDevice(dIdx).DeviceNr, dIdx, DoJournal) Then Exit Sub
                            Case "22", "4B", "4F"
                                If Not PROTECTOR.Config_PRO_IO(dIdx) Then Exit Sub
                            Case Else
                                '* failure: device unbekannte 3Dee-Baugruppe
                        End Select
                    Else 'status not online
                        Leser = LeserNameX20(xDevice(dIdx))
                        Select Case xDevice(dIdx).DeviceTyp.Value
                            Case "18", "22", "4B", "4F"
                                Prompt = USINGX.using1S(NewStr, Leser)
                            Case Else
                                Prompt = USINGX.using1S(Prefix, Leser)
                        End Select
                        onlineF.AddToText(Prompt, 9, False, False)
                        Leser = LeserNameX(xDevice(dIdx))
                        Call Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, Leser)
                        Call Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                    End If

                Next dIdx
                '
            Case Else                 'one device only
                ' Programs one device by number. Types not listed in the Select fall to
                ' Config_SPS_MFS, which prints its not-supported messages and returns True.
                dIdx = Get_DeviceIndex(DeviceNr)
                If dIdx > 0 Then
                    If xDevice(dIdx).OnlineStatus = -1 Then 'status online
                        Select Case xDevice(dIdx).DeviceTyp.Value
                            Case "12"
                                If Not Config_SPS_MFS(DeviceNr, dIdx, DoJournal) Then Exit Sub
                            Case "18"
                                If Not Config_PTG_IO(dIdx) Then Exit Sub
                            Case "15", "32", "34", "36", "3C", "3E", "3F"
                                If Not Config_SPS_OEM_ACM(DeviceNr, dIdx, DoJournal) Then
                                    Exit Sub
                                End If
                            Case "22", "4B", "4F"
                                If Not PROTECTOR.Config_PRO_IO(dIdx) Then Exit Sub
                            Case Else
                                If Not Config_SPS_MFS(DeviceNr, dIdx, DoJournal) Then Exit Sub
                        End Select
                    Else
                        Leser = LeserNameX20(xDevice(dIdx))
                        Select Case xDevice(dIdx).DeviceTyp.Value
                            Case "18", "22", "4B", "4F"
                                Prompt = USINGX.using1S(NewStr, Leser)
                            Case Else
                                Prompt = USINGX.using1S(Prefix, Leser)
                        End Select
                        onlineF.AddToText(Prompt, 9, False, False)
                        Leser = LeserNameX(xDevice(dIdx))
                        ' In this mode the failed command is queued only when Display_NotOnline
                        ' returns True.
                        If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, Leser) Then
                            Call Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
                        End If
                    End If
                Else ' incl. ein leser
                    ' When the device is not among the active devices, its type and names come
                    ' from the database and any failure is queued with index 0.
                    Typ = Get_DeviceTyp(DeviceNr, DbError)
                    Leser = Get_LeserName20(DeviceNr)
                    Select Case Typ
                        Case "18", "22", "4B", "4F"
                            Prompt = USINGX.using1S(NewStr, Leser)
                        Case Else
                            Prompt = USINGX.using1S(Prefix, Leser)
                    End Select
                    onlineF.AddToText(Prompt, 9, False, False)
                    Leser = Get_LeserName(DeviceNr)
                    If Display_NotOnline(Typ, Leser) Then
                        Call Insert_OnlineCmdFailed(0, "CS", DeviceNr, 0, "")
                    End If
                End If ' dIndex
        End Select 'case DeviceNr
        '
    End Sub

End Module
