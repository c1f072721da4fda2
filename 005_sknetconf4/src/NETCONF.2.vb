Option Strict Off
Option Explicit On
Imports FUNCS4 = sknetconf4.FUNCTIONS

' The second half of NETCONF: the UDP broadcast frame and its reply handler (the same protocol as
' 010's IPConfigF) and the dalbevio key set before each TCP command.
Partial Public Class NETCONF

    ''' <summary>
    ''' Takes the manager the next TCP command goes to from TheklaPara (type, serial and version,
    ''' 2+8+4 characters) and loads its key into dalbevio: the manager's own key from a
    ''' 46-character TheklaPara (characters 15-46, stored encrypted with ELS2Key), otherwise the
    ''' default key, which a manager without a key set answers to.
    ''' </summary>
    Private Sub Set_DalbeVioAES_Thekla(ByVal TheklaPara As String)
        If Len(TheklaPara) >= 14 Then
            thekla.Typ.Value = Mid(TheklaPara, 1, 2)
            thekla.SerienNr.Value = Mid(TheklaPara, 3, 8)
            thekla.Version.Value = Mid(TheklaPara, 11, 4)
        End If
        If Len(TheklaPara) = 46 Then
            DC.dalbevio.THK_AESCount = 1
            DC.dalbevio.THK_AESIndex = 1
            DC.dalbevio.THK_SetAESKeyBuf32(Mid(TheklaPara, 15, 32), True)
        Else
            DC.dalbevio.THK_AESCount = 0
            DC.dalbevio.THK_SetAESKeyBuf32(Me.AES(True), False)
        End If
    End Sub

    ''' <summary>
    ''' Builds a UDP broadcast frame for ActionCmd: the command byte and para (hex) in 15-byte
    ''' chunks, each with its length byte encrypted with the default key as one 16-byte block (15 for
    ''' a leading block, 16 plus the remaining count for the last). Frame: STX, blocks + 2, blocks,
    ''' CRC-16 over the blocks low byte first, ETX.
    ''' </summary>
    Private Function BuildTheklaCmd(ByVal para As String) As String
        Dim cmd As String = FUNCS4.hex0(Asc(Me.ActionCmd), 2) & para
        Dim DataCnt As Integer = Len(cmd) \ 2
        Dim header(15) As Byte
        Dim out As String = ""
        Dim crc As Short
        Dim i, j, n, ii As Integer

        Do Until Len(cmd) Mod 30 = 0
            cmd = cmd & "00"
        Loop
        n = Len(cmd) \ 30
        ii = 1
        For i = 1 To n
            If i = n Then
                header(0) = 16 + DataCnt
            Else
                header(0) = 15
                DataCnt = DataCnt - 15
            End If
            For j = 1 To 15
                header(j) = FUNCS4.valHexStrB(Mid(cmd, ii, 2)) : ii = ii + 2
            Next
            Me.AES.Encrypt4(header, Me.AES(False), 10)
            For j = 0 To 15
                out = out & Chr(header(j))
                crc = M16C_crc16(header(j), crc)
            Next
        Next
        cmd = FUNCS4.hex0(crc, 4)
        BuildTheklaCmd = Chr(2) & Chr(n * 16 + 2) & out & Chr(FUNCS4.valHexStrB(Mid(cmd, 3, 2))) & Chr(FUNCS4.valHexStrB(Mid(cmd, 1, 2))) & Chr(3)
    End Function

    ''' <summary>
    ''' One reply to a broadcast: STX, length, one or two encrypted blocks, CRC, ETX. A "D" reply
    ''' (command, type, serial, version, label) names the manager and its address; a "P" reply
    ''' (command, type, serial, address, mask, gateway) confirms the new address. Each good reply
    ''' counts up DeviceFoundCnt; an error reply ("E": type, serial, three-letter text) or a frame
    ''' failing its checks sets it to -1.
    ''' </summary>
    Private Sub wsock_DataArrival(ByVal bytesTotal As Integer) Handles wsock.DataArrival
        Dim Data_Stream As String = ""
        Dim plain(31) As Byte
        Dim blk(15) As Byte
        Dim crc As Short
        Dim Len2, n, i, j, hdr As Integer
        Dim Read_Data As String = ""
        Dim s As String
        Dim sender As String

        On Error GoTo L1
        wsock.GetData(Data_Stream)
        sender = wsock.RemoteHostIP & ":" & CStr(wsock.RemotePort) & " - "
        Len2 = Len(Data_Stream)
        n = (Len2 - 5) \ 16
        If (Len2 - 5) Mod 16 <> 0 Or n < 1 Or n > 2 Then s = "Error: DataLen" : GoTo L_Err
        If Mid(Data_Stream, 1, 1) <> Chr(2) Then s = "Error: STX" : GoTo L_Err
        If Asc(Mid(Data_Stream, 2, 1)) <> Len2 - 3 Then s = "Error: LEN" : GoTo L_Err
        If Mid(Data_Stream, Len2, 1) <> Chr(3) Then s = "Error: ETX" : GoTo L_Err
        crc = 0
        For i = 3 To Len2 - 1
            crc = M16C_crc16(Asc(Mid(Data_Stream, i, 1)), crc)
        Next
        If crc <> 0 Then s = "Error: CRC" : GoTo L_Err

        ' Decrypted blocks go to plain(0..15) and plain(16..31).
        For i = 0 To n - 1
            For j = 0 To 15
                blk(j) = Asc(Mid(Data_Stream, 3 + i * 16 + j, 1))
            Next
            Me.AES.Decrypt4(blk, Me.AES(False), 10)
            Array.Copy(blk, 0, plain, i * 16, 16)
        Next
        ' Leading block 15, last block 16 plus its data count.
        hdr = plain((n - 1) * 16)
        If (hdr And 240) <> 16 Or (hdr And 15) = 0 Or (n = 2 And plain(0) <> 15) Then s = "Error: AES" : GoTo L_Err
        Len2 = (hdr And 15) + 15 * (n - 1)

        ' Data bytes without the length bytes: plain(1..15), then plain(17..).
        Dim d(Len2) As Byte
        For i = 1 To Len2
            If i <= 15 Then d(i) = plain(i) Else d(i) = plain(i + 1)
            Read_Data = Read_Data & FUNCS4.hex0(d(i), 2)
        Next

        ' A reply carries the command letter Xor &H20 ("d" for "D").
        If Chr(d(1) Xor &H20) = "E" Then
            If Len2 <> 9 Then s = "Error: DATALEN" : GoTo L_Err
            s = FUNCS4.using2S("DOM NetManager: '#.#'", Mid(Read_Data, 3, 2), Mid(Read_Data, 5, 8))
            s = s & " - Fehler: " & Chr(d(7)) & Chr(d(8)) & Chr(d(9))
            Call AddList(Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s), True)
            Me.DeviceFoundCnt = -1
            Exit Sub
        End If
        If Chr(d(1) Xor &H20) <> Me.ActionCmd Then s = "Error: CMD" : GoTo L_Err

        Select Case Me.ActionCmd
            Case "D"
                If Len2 <> 1 + 18 Then s = "Error: DATALEN" : GoTo L_Err
                thekla.Typ.Value = Mid(Read_Data, 3, 2)
                thekla.SerienNr.Value = Mid(Read_Data, 5, 8)
                thekla.Version.Value = Mid(Read_Data, 13, 4)
                thekla.LabelNr = FUNCS4.Hex2StringToString(Mid(Read_Data, 17))
                thekla.IP_Adresse = wsock.RemoteHostIP
                s = FUNCS4.using2S("DOM NetManager: '#.#' wurde gefunden.", thekla.Typ.Value, thekla.SerienNr.Value)
                s = s & " - V" & d(7) & "." & d(8) & " - " & FUNCS4.using1S("IP-Adresse: #", thekla.IP_Adresse)
                Call AddList(Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s))
            Case "P"
                If Len2 <> 1 + 17 Then s = "Error: DATALEN" : GoTo L_Err
                If Mid(Read_Data, 3, 10) <> thekla.Typ.Value & thekla.SerienNr.Value Then s = "Error: MODULE" : GoTo L_Err
                If Mid(Read_Data, 13, 8) <> Me.IPF.IpToString4Hex(device.IP_Adresse) Then s = "Error: IP-ADDRESS" : GoTo L_Err
                If Mid(Read_Data, 21, 8) <> Me.IPF.IpToString4Hex(device.IP_SubnetMask) Then s = "Error: IP-SUBNETMASK" : GoTo L_Err
                If Mid(Read_Data, 29, 8) <> Me.IPF.IpToString4Hex(device.IP_Gateway) Then s = "Error: IP-GATEWAY" : GoTo L_Err
                s = FUNCS4.using2S("IP-Adresse: # -> DOM NetManager: '#'", device.IP_Adresse, thekla.Typ.Value & "." & thekla.SerienNr.Value)
                Call AddList(Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s))
            Case Else
                s = "Error: CMD" : GoTo L_Err
        End Select
        Me.DeviceFoundCnt = Me.DeviceFoundCnt + 1
        Exit Sub

L_Err:
        Call AddList(sender & s, True)
        If Read_Data <> "" Then Call AddList("Data: " & Read_Data, False)
        Me.DeviceFoundCnt = -1
        Exit Sub
L1:
        Call AddList(FUNCS4.using1I("Fehler: #", Err.Number) & " - " & Err.Description, True)
    End Sub

End Class
