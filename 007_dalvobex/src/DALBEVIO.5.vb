Option Compare Text
Option Explicit On
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.Win32

Partial Public Class dalbevio
#Region "private properties"
#Region "constants"

#End Region
#Region "variables"

    ''' <summary>
    ''' Build_KDS_Command declares its own local n, so its checksum loop leaves this class-level
    ''' field untouched.
    ''' </summary>
    Dim n As Integer

#End Region
#End Region
#Region "private methods"

    ''' <summary>
    ''' Writes the serial number as four big-endian bytes at idx..idx+3. It formats the value as 8
    ''' hex digits and parses each pair back into a byte, so &amp;H12345678 becomes 12 34 56 78. The
    ''' caller's idx is unchanged because it is passed ByVal.
    ''' </summary>
    Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim erg, erg1 As String
        Dim i As Integer
        erg = hex0(DeviceSNr, 8)
        For i = 1 To 8 Step 2
            erg1 = Mid$(erg, i, 2)
            Buffer(idx) = Val("&H" & erg1)
            idx = idx + 1
        Next
    End Sub
#End Region

#Region "Kommando-Senderoutine"

    ''' <summary>
    ''' Fills the shared sendbuf with a fixed 12-byte frame. Index 0 holds the index of the last
    ''' byte, 2..5 hold the serial as ASCII hex digits, 6 holds the command byte, 10 holds the
    ''' checksum and 11 holds a CR.
    ''' </summary>
    Private Sub Build_KDS_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer)
        Dim sum As Integer
        Select Case cmd
            Case "M"
                ' 11 is both the frame length marker and the index of the trailing CR, so the
                ' checksum lands at index 10.
                sendbuf(0) = 11
                sendbuf(1) = &H70
                ' Only the last four hex digits of the serial are sent, as ASCII characters rather
                ' than binary bytes.
                Insert_KDS_SNr(DeviceSNr, 2, sendbuf)
                sendbuf(6) = TYP_PRO_F ' &H4F  'O(sem)
                sendbuf(7) = block
                sendbuf(8) = &H0
                sendbuf(9) = &H0
                ' Runs after bytes 7..9 are preset, so anything Insert_BufArray writes from index
                ' 7 overrides those defaults before the checksum is computed.
                Insert_BufArray(7, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case "R"
                sendbuf(0) = 11
                sendbuf(1) = &H70
                Insert_KDS_SNr(DeviceSNr, 2, sendbuf)
                sendbuf(6) = &H49   'I (read EEPROM)
                sendbuf(7) = &H0
                sendbuf(8) = &H0
                sendbuf(9) = &H0
            Case Else
                ' Unknown commands are reported through RaiseError with code 100 and the command
                ' text.
                RaiseError(100, "DALBEVIO.Build_KDS_Command() - Command: '" & cmd & "' not found")
        End Select

        Dim n As Integer
        sum = 0 ' checksum
        ' Sums indices 2 to 9, the serial digits plus the command and parameter bytes, excluding
        ' the length byte. For example, bytes summing to &H1A3 give a checksum byte of &HA3.
        For n = 2 To sendbuf(0) - 2
            sum = sum + sendbuf(n)
        Next
        sendbuf(sendbuf(0) - 1) = sum And &HFF

        ' Relies on sendbuf(0) staying 11 across both cases, so the CR is always at index 11.
        sendbuf(sendbuf(0)) = &HD ' CR
    End Sub

#End Region

    ''' <summary>
    ''' The reply payload starts at index 11, and Buffer(0) minus 12 header and trailer bytes gives
    ''' the payload length. Only whole 65-byte records are copied as characters. For example,
    ''' Buffer(0)=142 gives 130\65 = 2 records, read from indices 11..140. A short frame yields no
    ''' records and returns an empty string.
    ''' </summary>
    Private Function Build_DeviceInfo65(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim Anz As Integer
        Dim i, j, idx As Integer
        Anz = (Buffer(0) - 12) \ 65
        idx = 11
        For i = 1 To Anz
            For j = 1 To 65
                erg = erg & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Same extraction as Build_DeviceInfo65, but with 75-byte records. Leftover bytes that do not
    ''' fill a whole record are ignored.
    ''' </summary>
    Private Function Build_DeviceInfo75(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim Anz As Integer
        Dim i, j, idx As Integer
        Anz = (Buffer(0) - 12) \ 75
        idx = 11
        For i = 1 To Anz
            For j = 1 To 75
                erg = erg & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Identical layout to Build_DeviceInfo65: whole 65-byte records from index 11.
    ''' </summary>
    Private Function Build_TransponderInfo(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim Anz As Integer
        Dim i, j, idx As Integer
        Anz = (Buffer(0) - 12) \ 65
        idx = 11
        For i = 1 To Anz
            For j = 1 To 65
                erg = erg & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Return erg
    End Function

    ''' <summary>
    ''' Whole 5-byte entries from index 11. For Buffer(0)=27, (27-12)\5 = 3 entries are read.
    ''' </summary>
    Private Function Build_Devices_5X(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim Anz As Integer
        Dim i, j, idx As Integer
        Anz = (Buffer(0) - 12) \ 5
        idx = 11
        For i = 1 To Anz
            For j = 1 To 5
                erg = erg & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Whole 6-byte entries from index 11. A remainder of fewer than 6 bytes is dropped.
    ''' </summary>
    Private Function Build_Devices_6X(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim Anz As Integer
        Dim i, j, idx As Integer
        Anz = (Buffer(0) - 12) \ 6
        idx = 11
        For i = 1 To Anz
            For j = 1 To 6
                erg = erg & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Return erg
    End Function


    ''' <summary>
    ''' Same 6-byte record extraction as Build_Devices_6X.
    ''' </summary>
    Private Function Build_Keys(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim Anz As Integer
        Dim i, j, idx As Integer
        Anz = (Buffer(0) - 12) \ 6
        idx = 11
        For i = 1 To Anz
            For j = 1 To 6
                erg = erg & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Copies whole 21-byte records starting at index 11.
    ''' </summary>
    Private Function Build_Keys_OEM(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim Anz As Integer
        Dim i, j, idx As Integer
        Anz = (Buffer(0) - 12) \ 21
        idx = 11
        For i = 1 To Anz
            For j = 1 To 21
                erg = erg & Chr(Buffer(idx))
                idx = idx + 1
            Next
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Rebuilds a key record from raw reader data: the first character is the site code, followed
    ''' by 5-byte groups. The result starts with Chr(10). Each group becomes two zero characters
    ''' plus its five bytes in reverse order, and the site code is moved to the end.
    ''' </summary>
    Private Function Build_Key_BUT(ByVal xxData As String) As String
        Dim erg As String
        Dim Len_xxData As Integer
        Dim Dummy_I, Anz As Integer
        If xxData = "" Then Return ""
        Len_xxData = Len(xxData) - 1    ' always without 1st Byte (=SiteCode)!
        ' Rejects input whose length after the site code is not a multiple of 5, returning an
        ' empty string.
        If Len_xxData Mod 5 <> 0 Then Return ""
        Anz = (Len_xxData) \ 5

        ' A lone site code produces the placeholder Chr(10), seven Chr(255) characters, then the
        ' site code.
        If Anz = 0 Then
            erg = Chr(10) & Chr(255) & Chr(255) & Chr(255) & Chr(255)
            erg = erg & Chr(255) & Chr(255) & Chr(255)
        Else
            erg = Chr(10)
            For Dummy_I = 0 To Anz - 1
                ' For group 0 the positions read are 6, 5, 4, 3, 2, so input "S"+"abcde" yields
                ' Chr(10), Chr(0), Chr(0), "edcba", "S".
                erg = erg & Chr(0) & Chr(0) & Mid(xxData, Dummy_I * 5 + 4 + 2, 1) & Mid(xxData, Dummy_I * 5 + 4 + 1, 1)
                erg = erg & Mid(xxData, Dummy_I * 5 + 4, 1) & Mid(xxData, Dummy_I * 5 + 4 - 1, 1) & Mid(xxData, Dummy_I * 5 + 4 - 2, 1)
            Next
        End If
        erg = erg & Mid(xxData, 1, 1)   ' always end with missing SiteCode
        Build_Key_BUT = erg
    End Function
    ''' <summary>
    ''' Takes exactly 13 bytes from index 11, without checking Buffer(0).
    ''' </summary>
    Private Function Build_Key(ByRef Buffer() As Byte) As String
        Dim erg As String
        Dim i, idx As Integer
        erg = ""
        idx = 11
        For i = 1 To 13
            erg = erg & Chr(Buffer(idx))
            idx = idx + 1
        Next
        Build_Key = erg
    End Function

    ''' <summary>
    ''' Turns every character into two uppercase hex digits via hex0, so the output is twice the
    ''' input length.
    ''' </summary>
    Private Function Build_EpromData_BUT(ByVal xxData As String) As String ' for Butler Reader
        Dim erg As String = ""
        Dim i As Integer
        For i = 1 To Len(xxData)
            erg = erg & hex0(Asc(Mid$(xxData, i, 1)), 2)
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Hex-encodes Eprom_dLen bytes starting at index 11. The length comes from that shared value,
    ''' not from Buffer(0).
    ''' </summary>
    Private Function Build_EpromData(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim i As Integer
        For i = 11 To 10 + Eprom_dLen
            erg = erg & hex0(Buffer(i), 2)
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Copies the payload from index 11 up to Buffer(0)-2. This stops before the two final
    ''' positions, which in Build_KDS_Command frames hold the checksum and CR.
    ''' </summary>
    Private Function Build_ServiceData(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim i As Integer
        For i = 11 To Buffer(0) - 2
            erg = erg & Chr(Buffer(i))
        Next
        Return erg
    End Function

    ''' <summary>
    ''' Expects exactly 7 characters in this order: seconds, minutes, hours, weekday/flags, day,
    ''' month, year. Each byte is shown with Hex, so a byte &amp;H25 prints as "25". Any other
    ''' length returns an empty string.
    ''' </summary>
    Private Function Build_DateTime_BUT(ByVal xxData As String) As String
        Dim erg, daValue As String
        Dim DST, DoorAC As Boolean
        If Len(xxData) <> 7 Then Return ""
        Dim bMonth, bDay, bYear, bHours, bMinutes, bSeconds As String
        Dim B_Date As Integer

        ' Day and hours use hexS, which pads with a space. The other fields use hex0, which pads
        ' with zero.
        bDay = hexS(Asc(Mid$(xxData, 5, 1)), 2) ' Day (Tag des Monats)
        bMonth = hex0(Asc(Mid$(xxData, 6, 1)), 2)   ' Month (Nummer)
        bYear = "20" & hex0(Asc(Mid$(xxData, 7, 1)), 2)   'Year
        B_Date = Asc(Mid$(xxData, 4, 1))    ' WeekDate & DST

        ' Bit 7 and bit 6 are flags that are cleared with Xor before the weekday is mapped. For
        ' example, &HC3 sets both flags and leaves weekday 3.
        If (B_Date And 128) = 128 Then
            DST = True
            B_Date = B_Date Xor 128
        End If
        If (B_Date And 64) = 64 Then    ' Door-Accessmode...
            DoorAC = True
            B_Date = B_Date Xor 64
        End If
        ' Shifts the weekday by one: 1..6 become 0..5 and 0 becomes 6. Values left above 6 show as
        ' "-".
        Select Case B_Date
            Case 0
                daValue = "6"
            Case 1
                daValue = "0"
            Case 2
                daValue = "1"
            Case 3
                daValue = "2"
            Case 4
                daValue = "3"
            Case 5
                daValue = "4"
            Case 6
                daValue = "5"
            Case Else
                daValue = "-"
        End Select

        bHours = hexS(Asc(Mid$(xxData, 3, 1)), 2)
        bMinutes = hex0(Asc(Mid$(xxData, 2, 1)), 2)
        bSeconds = hex0(Asc(Mid$(xxData, 1, 1)), 2)

        ' Format is "w d.mm.20yy h:mm:ss". Two further date fields follow, keeping the same shape
        ' as Build_DateTime output.
        erg = daValue & " " & bDay & "." & bMonth & "." & bYear & " " & bHours & ":" & bMinutes & ":" & bSeconds

        ' A set flag repeats the current date in its slot, and a clear flag writes 00.00.0000
        ' there.
        If DST Then
            erg = erg & " " & bDay & "." & bMonth & "." & bYear
        Else
            erg = erg & " " & "00.00.0000"
        End If
        If DoorAC Then
            erg = erg & " " & bDay & "." & bMonth & "." & bYear
        Else
            erg = erg & " " & "00.00.0000"
        End If

        Build_DateTime_BUT = erg
    End Function

    ''' <summary>
    ''' Reads month, day, a two-part year, weekday, hour, minute and second from indices 11..18.
    ''' They are output in month.day.year order.
    ''' </summary>
    Private Function Build_DateTime(ByRef Buffer() As Byte) As String
        Dim erg, vMonth, vDay, vYear, Hour, Min, wDay As String
        vMonth = strS(Buffer(11), 2)
        vDay = str0(Buffer(12), 2)
        vYear = str0(Buffer(13), 2) + str0(Buffer(14), 2)
        ' Only weekdays 0..6 are shown as their number. Anything else becomes "-".
        Select Case Buffer(15)
            Case 0 To 6
                wDay = Buffer(15)
            Case Else
                wDay = "-"
        End Select
        Hour = strS(Buffer(16), 2)
        Min = str0(Buffer(17), 2)
        erg = str0(Buffer(18), 2) ' temp. Sekunden

        erg = wDay & " " & vMonth & "." & vDay & "." & vYear & " " & Hour & ":" & Min & ":" & erg
        ' Only devices that are none of OEM, ACM or PRO carry the two extra dates at indices
        ' 19..22 and 23..26. Other devices get two 00.00.0000 placeholders so the field count
        ' stays the same.
        If (IsOemDevice = False) AndAlso (IsAcmDevice = False) AndAlso (IsProDevice = False) Then
            vMonth = strS(Buffer(19), 2)
            vDay = str0(Buffer(20), 2)
            vYear = str0(Buffer(21), 2) + str0(Buffer(22), 2)
            erg = erg & " " & vMonth & "." & vDay & "." & vYear
            vMonth = strS(Buffer(23), 2)
            vDay = str0(Buffer(24), 2)
            vYear = str0(Buffer(25), 2) + str0(Buffer(26), 2)
            erg = erg & " " & vMonth & "." & vDay & "." & vYear
        Else
            erg = erg & " " & "00.00.0000" & " " & "00.00.0000"
        End If

        Build_DateTime = erg
    End Function

    ''' <summary>
    ''' Payload from index 11 to Buffer(0)-2 copied as characters, the same range as
    ''' Build_ServiceData.
    ''' </summary>
    Private Function Build_X_Level(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim i As Integer
        For i = 11 To Buffer(0) - 2
            erg = erg & Chr(Buffer(i))
        Next
        Return erg
    End Function

    ''' <summary>
    ''' Same payload range as Build_X_Level, but each byte becomes two hex digits.
    ''' </summary>
    Private Function Build_HexBufData(ByRef Buffer() As Byte) As String
        Dim erg, tmp As String
        Dim i As Integer
        erg = ""
        For i = 11 To Buffer(0) - 2
            tmp = hex0(Buffer(i), 2)
            erg = erg & tmp
        Next
        Return erg
    End Function

    ''' <summary>
    ''' Reads 4 bytes stored low byte first and prints them high byte first with a "16" prefix. For
    ''' example, bytes 78 56 34 12 give "1612345678". Any other length returns an empty string.
    ''' </summary>
    Private Function Build_SerialNo_BUT(ByVal p As String) As String
        Dim erg, tmp As String
        Dim j As Integer
        erg = ""
        If Len(p) <> 4 Then Return ""
        For j = 4 To 1 Step -1
            tmp = hex0(Asc(Mid$(p, j, 1)), 2)
            erg = erg & tmp
        Next
        Build_SerialNo_BUT = "16" & erg
    End Function

    Private Function Build_Pointer_BUT(ByVal p As String) As String   'Format <ServMin><ServHour><ServSwitches><Zyl><Door=01><Door=00>
        Dim erg, tmp As String
        Dim State As Integer
        Dim ServBuf_ZylState As Integer

        If Len(p) <> 8 Then Return "" ' Fehler
        erg = hex0(Asc(Mid$(p, 1, 1)), 2)
        tmp = hex0(Asc(Mid$(p, 2, 1)), 2)
        erg = erg & tmp

        ' A state of 1..3 selects the cylinder status from character 5, 6 or 7. Any other state
        ' uses character 4.
        State = Asc(Mid$(p, 3, 1))
        Select Case State
            Case 1 To 3
                ServBuf_ZylState = Asc(Mid$(p, 4 + State, 1))
            Case Else
                ServBuf_ZylState = Asc(Mid$(p, 4, 1))
        End Select
        tmp = hex0(ServBuf_ZylState, 2) ' Zylinderstatus
        erg = erg & tmp
        tmp = hex0(Asc(Mid$(p, 8, 1)), 2)
        erg = erg & tmp
        ' The output is always 10 hex digits: chars 1 and 2, the chosen status, char 8, then a
        ' fixed "00".
        Build_Pointer_BUT = erg & "00"
    End Function

    ''' <summary>
    ''' Needs exactly 6 characters. Version and serial high byte use unpadded Hex, so &amp;H1A
    ''' prints "1A".
    ''' </summary>
    Private Function Build_Version_BUT(ByVal v As String) As String
        Dim erg, tv, ts As String
        Dim Version, SerialHBYTE, State As Integer
        Dim ts1, ts2, bMonth, bDay, bYear As String
        Dim LByte, HByte As Integer
        If Len(v) <> 6 Then Return ""
        Version = Asc(Mid$(v, 1, 1))
        tv = Hex(Version)
        SerialHBYTE = Asc(Mid$(v, 2, 1))
        ts = Hex(SerialHBYTE)
        State = Asc(Mid$(v, 3, 1))
        ' Splits the third byte into nibbles, with the high nibble as month and the low nibble as
        ' day. For example, &H3A gives month 3 and day 10.
        HByte = (State And 240) \ 16
        LByte = State And 15
        bMonth = str0(HByte, 2)
        bDay = str0(LByte, 2)
        ts1 = hexS(Asc(Mid$(v, 4, 1)), 2)    ' Loader-Day
        ts2 = hexS(Asc(Mid$(v, 5, 1)), 2)     ' Loader-Min
        bYear = hex0(Asc(Mid$(v, 6, 1)), 2)
        ' The string built here uses the fourth character, then the day and month from the packed
        ' nibble byte.
        erg = "V" & tv & "." & ts & " - " & ts1 & "." & bDay & "." & bMonth
        Build_Version_BUT = erg
    End Function
    ''' <summary>
    ''' Reads day, month and year bytes from indices 11..13 as hex. The version byte at index 14
    ''' holds major and minor parts in its two nibbles.
    ''' </summary>
    Private Function Build_Version(ByRef Buffer() As Byte) As String
        Dim erg, tv, ts, bMonth, bDay, bYear As String
        bDay = hexS(Buffer(11), 2)
        bMonth = hex0(Buffer(12), 2)
        bYear = hex0(Buffer(13), 2)
        ' \16 and And 15 split the nibbles, so &H23 prints as "V2.3".
        tv = Hex(Buffer(14) \ 16)
        ts = Hex(Buffer(14) And 15)
        erg = "V" & tv & "." & ts & " - " & bDay & "." & bMonth & "." & bYear
        Build_Version = erg
    End Function

    ''' <summary>
    ''' Hex-encodes the whole payload range from index 11 to Buffer(0)-2.
    ''' </summary>
    Private Function Build_AddOnConfigData(ByRef Buffer() As Byte) As String
        Dim erg As String = ""
        Dim i As Integer
        For i = 11 To Buffer(0) - 2
            erg = erg & hex0(Buffer(i), 2)
        Next
        Return erg
    End Function

#Region "Kommunikation mit FTD-Chip PC-Software"
#Region "Input"

    ''' <summary>
    ''' Appends whatever is waiting on the port to xdata and returns the number of characters added.
    ''' Callers can poll repeatedly to accumulate a reply.
    ''' </summary>
    Private Function Get_CommData(ByRef xdata As String) As Integer
        Dim tmp As String
        Dim anz As Integer
        On Error GoTo ErrHandle
        anz = Comm_InBufferCount
        ' With nothing waiting, sleeps 1 ms and returns 0, so a polling loop does not spin at full
        ' speed.
        If anz = 0 Then
            System.Threading.Thread.Sleep(1)
            Get_CommData = 0
            Exit Function
        End If
        tmp = Comm_Input
        xdata = xdata & tmp
        Get_CommData = Len(tmp)
ExitHere:
        Exit Function
' On failure, xdata is replaced, not appended, with the error text in parentheses, and -6 is
' returned.
ErrHandle:
        xdata = "(" & Err.Description & ")"
        Get_CommData = -6
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Reads and discards input until the buffer stays empty, so stale bytes do not mix into the
    ''' next reply.
    ''' </summary>
    Private Function Clear_Comm() As Boolean
        Dim tmp As String
        On Error GoTo ErrHandle
        Do While Comm_InBufferCount > 0
            tmp = Comm_Input
            ' The pause gives late bytes time to arrive before the count is checked again. It is
            ' shorter for the Butler-type reader.
            If IsButReader Then Pause(40) Else Pause(100)
        Loop
        Clear_Comm = True
ExitHere:
        Exit Function
' The error path skips the True assignment, so the function returns False.
ErrHandle:
        tmp = "(" & Err.Description & ")"
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Opens the port by setting Comm_PortOpen. Any error from that is captured rather than raised.
    ''' </summary>
    Private Function Open_Comm(ByRef retInfo As String) As Boolean
        Dim Num As Integer
        Dim Desc As String

        ' Err is read immediately after the single risky assignment, so Num reflects only the port
        ' open.
        On Error Resume Next

        Comm_PortOpen = True

        Num = Err.Number
        Desc = "(" & Err.Description & ")"
        On Error GoTo 0


        ' A nonzero error number returns False and passes the error description out through
        ' retInfo.
        If Num Then
            retInfo = Desc
            Open_Comm = False
            Exit Function
        End If
        Open_Comm = True
    End Function

#End Region

#End Region


#Region "Hilfsroutinen"

    ''' <summary>
    ''' Copies the frame into a cleared bufX, then XORs it with a keystream. The key is five bytes:
    ''' DeviceTyp plus the big-endian serial, each XORed with a fixed constant. Index 0 is never
    ''' altered. Running it again with the same arguments therefore restores the original bytes.
    ''' bufX must have at least buf(0)+1 elements.
    ''' </summary>
    Private Sub Crypto(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByRef buf() As Byte, ByRef bufX() As Byte, ByVal dLenOfs As Integer)
        Dim i, bufIdx, keyIdx, cnt As Integer : Dim SnBuf(5) As Byte, Lng As Integer
        Lng = bufX.Length
        Array.Clear(bufX, 0, Lng)
        For i = 0 To buf(0)
            bufX(i) = buf(i)
        Next
        SnBuf(0) = DeviceTyp
        Insert_DeviceSNr(DeviceSNr, 1, SnBuf)
        SnBuf(0) = SnBuf(0) Xor &H48
        SnBuf(1) = SnBuf(1) Xor &H61
        SnBuf(2) = SnBuf(2) Xor &H72
        SnBuf(3) = SnBuf(3) Xor &H72
        SnBuf(4) = SnBuf(4) Xor &H79
        'first key byte...
        bufIdx = 2 : keyIdx = 4
        ' Processes bufX(0)-3 bytes starting at index 2. The key is used from byte 4 down to byte
        ' 0.
        For cnt = 1 To bufX(0) - 3
            bufX(bufIdx) = bufX(bufIdx) Xor SnBuf(keyIdx)
            ' After the byte at dLenOfs, the next two bytes are skipped and left unencrypted.
            If bufIdx = dLenOfs Then
                bufIdx = bufIdx + 3
            Else
                bufIdx = bufIdx + 1
            End If
            ' After key byte 0 is used, the 40-bit key rotates left by 3 bits. Each byte keeps its
            ' low 5 bits shifted up and takes the top 3 bits of the next byte. SnBuf(5) saves the
            ' old byte 0 so its top bits wrap into byte 4.
            If keyIdx = 0 Then
                SnBuf(5) = SnBuf(0)
                SnBuf(0) = ((SnBuf(0) And &H1F) * 8) + ((SnBuf(1) And &HE0) \ 32)
                SnBuf(1) = ((SnBuf(1) And &H1F) * 8) + ((SnBuf(2) And &HE0) \ 32)
                SnBuf(2) = ((SnBuf(2) And &H1F) * 8) + ((SnBuf(3) And &HE0) \ 32)
                SnBuf(3) = ((SnBuf(3) And &H1F) * 8) + ((SnBuf(4) And &HE0) \ 32)
                SnBuf(4) = ((SnBuf(4) And &H1F) * 8) + ((SnBuf(5) And &HE0) \ 32)
                keyIdx = 4
            Else
                keyIdx = keyIdx - 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Inverse of Insert_DeviceSNr. It reads four big-endian bytes at idx and converts their 8 hex
    ''' digits back to an Integer.
    ''' </summary>
    Private Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer
        Dim erg, ergH As String
        Dim i As Integer
        erg = ""
        For i = idx To idx + 3
            ergH = hex0(Buffer(i), 2)
            erg = erg & ergH
        Next
        Extract_DeviceSNr = valHexStrI(erg)
    End Function

    ''' <summary>
    ''' Converts a hex digit string to an Integer. A string that fails conversion leaves l at 0, so
    ''' 0 is returned.
    ''' </summary>
    Private Function valHexStrI(ByVal v As String) As Integer
        Dim s As String
        Dim l As Long
        s = "&H" & v
        On Error GoTo ErrHandle
        l = s
        ' Values above the Integer range are re-read with Val before being stored in the Integer
        ' result.
        If l > 2147483647 Then l = Val(s)
ExitHere:
        On Error Resume Next
        valHexStrI = l
        Exit Function
ErrHandle:
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Pads s with spaces or truncates it to exactly stellen characters.
    ''' </summary>
    Private Function strSpace(ByVal s As String, ByVal stellen As Integer) As String
        strSpace = Left$(s + StringS(" ", stellen), stellen)
    End Function
    ''' <summary>
    ''' Right$ keeps the last stellen characters, so short values get leading zeros and longer hex
    ''' values lose their leading digits. For example, 10 with width 2 gives "0A", and &amp;H1234
    ''' gives "34".
    ''' </summary>
    Private Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right$(StringS("0", stellen) + Hex(x), stellen)
    End Function

    ''' <summary>
    ''' Like hex0 but pads with spaces, so 5 with width 2 gives " 5".
    ''' </summary>
    Private Function hexS(ByVal x As Integer, ByVal stellen As Integer) As String
        hexS = Right$(StringS(" ", stellen) + Hex(x), stellen)
    End Function
    ''' <summary>
    ''' Writes the shared SequenceNr big-endian into two bytes, after advancing it by one per call.
    ''' </summary>
    Private Sub Insert_SequenceNr2(ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim erg, erg1 As String
        ' On first use, the counter starts at a random value scaled to &H7D00.
        If SequenceNr = 0 Then
            Randomize()
            SequenceNr = Rnd(0) * &H7D00
        End If
        SequenceNr = SequenceNr + 1
        ' Wraps back to 1, so the counter stays in 1..&H7D00 and never returns to 0.
        If SequenceNr > &H7D00 Then SequenceNr = 1
        erg = hex0(SequenceNr, 4)

        erg1 = Mid$(erg, 1, 2)
        Buffer(idx) = Val("&H" & erg1)
        erg1 = Mid$(erg, 3, 2)

        Buffer(idx + 1) = Val("&H" & erg1)
    End Sub
    ''' <summary>
    ''' Writes the low 16 bits of Eprom_dAdr low byte first. For example, &amp;H1234 becomes 34 12.
    ''' </summary>
    Private Sub Insert_EpromAdr2(ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim erg, erg1 As String
        erg = hex0(Eprom_dAdr, 4)
        erg1 = Mid$(erg, 3, 2)
        Buffer(idx) = Val("&H" & erg1)
        erg1 = Mid$(erg, 1, 2)
        Buffer(idx + 1) = Val("&H" & erg1)
    End Sub
    ''' <summary>
    ''' Three-byte version of Insert_EpromAdr2. &amp;H012345 becomes 45 23 01, and higher bits are
    ''' dropped by hex0.
    ''' </summary>
    Private Sub Insert_EpromAdr3(ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim erg, erg1 As String
        erg = hex0(Eprom_dAdr, 6)
        erg1 = Mid$(erg, 5, 2)
        Buffer(idx) = Val("&H" & erg1)
        erg1 = Mid$(erg, 3, 2)
        Buffer(idx + 1) = Val("&H" & erg1)
        erg1 = Mid$(erg, 1, 2)
        Buffer(idx + 2) = Val("&H" & erg1)
    End Sub
    ''' <summary>
    ''' Writes a 16-bit index low byte first. With DecrIndexNr, the value is masked to 16 bits and
    ''' decremented first, so 0 becomes -1. hex0 keeps "FFFF", giving FF FF.
    ''' </summary>
    Private Sub Insert_IndexNr2(ByVal IndexNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte, ByVal DecrIndexNr As Boolean)
        Dim erg, erg1 As String
        If DecrIndexNr Then
            IndexNr = IndexNr And &HFFFF
            IndexNr = IndexNr - 1
        End If
        erg = hex0(IndexNr, 4)
        erg1 = Mid$(erg, 3, 2)
        Buffer(idx) = Val("&H" & erg1)
        erg1 = Mid$(erg, 1, 2)
        Buffer(idx + 1) = Val("&H" & erg1)
    End Sub
    ''' <summary>
    ''' Writes the last four hex digits of the serial as ASCII character codes. For example,
    ''' &amp;H00001A2B becomes the codes of "1", "A", "2", "B".
    ''' </summary>
    Private Sub Insert_KDS_SNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim erg, erg1 As String
        Dim i As Integer
        erg = hex0(DeviceSNr, 8)
        i = 5
        Do
            erg1 = Mid$(erg, i, 1)
            Buffer(idx) = Asc(erg1)
            idx = idx + 1
            i = i + 1
        Loop Until i > 8
    End Sub
    ''' <summary>
    ''' Keeps only the low 8 bits of a non-negative serial. For example, &amp;H1234 writes &amp;H34.
    ''' </summary>
    Private Sub Insert_PTG_LesNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim tmp As Integer
        tmp = DeviceSNr Mod &H100
        Buffer(idx) = tmp
    End Sub
    ''' <summary>
    ''' Writes the first four of the 8 hex digits, the upper 16 bits, as ASCII codes. For example,
    ''' &amp;H12345678 writes "1234".
    ''' </summary>
    Private Sub Insert_PTG_CustomNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim erg, erg1 As String
        Dim i As Integer
        erg = hex0(DeviceSNr, 8)
        i = 1
        Do
            erg1 = Mid$(erg, i, 1)
            Buffer(idx) = Asc(erg1)
            idx = idx + 1
            i = i + 1
        Loop Until i > 4
    End Sub
    ''' <summary>
    ''' Left-pads the decimal text of gu to 10 characters. It then stores five 2-digit pieces as
    ''' byte values, so 12345 gives bytes 0, 0, 1, 23, 45.
    ''' </summary>
    Private Sub Insert_Gueltig(ByVal gu As Double, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim erg, erg1 As String
        Dim i As Integer
        erg = Right$(StringS("0", 9) + CStr(gu), 10)
        i = 1    ' Wert
        Do
            erg1 = Mid$(erg, i, 2)
            ' The 2-character string is converted implicitly as a decimal number, not as hex.
            Buffer(idx) = erg1
            idx = idx + 1
            i = i + 2
        Loop Until i > 10    ' 2 Byte
    End Sub

    ''' <summary>
    ''' Stores the character code of each character of xxx starting at idx. The caller must size
    ''' Buffer to hold Len(xxx) bytes.
    ''' </summary>
    Private Sub Insert_DeviceString(ByVal xxx As String, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim i As Integer
        For i = 1 To Len(xxx)
            Buffer(idx) = Asc(Mid$(xxx, i, 1))
            idx = idx + 1
        Next
    End Sub

#End Region
End Class
