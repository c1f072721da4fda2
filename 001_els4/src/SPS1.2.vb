' Builds device configuration data from database records and sends it to devices through the
' shared xdevice list. Config_PDA_BUTData runs only for a type "08"/"09" device passed in hdev;
' for each tagged type "16" entry it packs the DX_S1/DX_C2 fields into a hex string and sends it
' with Send_DalbeVio over that device's address. Config_SPS_OEM_ACM and Config_SPS_MFS load a
' configuration record chosen by the device's SPS_ConfigNr, overlay values from a per-device
' assignment table, and send the result in steps through progdev, using the
' SPS_EpromLen/SPS_EpromBuf arrays or the dalbevio buffer. Before each send step OnlineStatus is
' set to -3, and a 0 afterwards marks the device "error" and ends the sub. A failed database read
' sets DbError, while a missing configuration record simply returns.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Partial Module SPS1
    ''' <summary>
    ''' Walks xdevice entries 1 to TaggedDevices and programs each PDA button it finds, using hdev
    ''' as the master that carries the connection; the first database or send failure ends the whole
    ''' loop, and devices already sent stay programmed.
    ''' </summary>
    Public Sub Config_PDA_BUTData(ByRef hdev As CONSTS.DeviceType, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)
        '--- program PDA Buttons
        Dim i As Integer
        Dim j As Integer
        Dim OK As Boolean
        Dim Info As String
        Dim retry As Integer
        Dim str As String
        Dim Dummy As String
        Dim mybuf As String
        Dim myname As String
        ' The empty Case lets types "08" and "09" fall through to the work below, and every other
        ' master type leaves at once.
        Select Case hdev.DeviceTyp.Value
            Case "08", "09"
            Case Else
            Exit Sub
        End Select
        If TaggedDevices = 0 Then Exit Sub
        Dummy = ""
        pbProgdev.Value = 0
        ' The bar's maximum counts all tagged entries, but only type "16" entries advance it
        ' further down.
        pbProgdev.Maximum = TaggedDevices
        Call pause(200)

        For j = 1 To TaggedDevices
            If (xdevice(j).DeviceTyp.Value = "16") Then   ' wenn PDA-Taste
                ' The button takes the master's IP address and port, so the send below goes out
                ' over the master's LAN/WAN connection.
                xdevice(j).IP_Adresse = hdev.IP_Adresse
                xdevice(j).IP_Port = hdev.IP_Port

                Dim myFieldCnt As Integer = 2
                Dim myRecCnt As Integer = 1
                ' Sized (1,2) so the single record lands in row 1, with DX_S1 in column 1 and
                ' DX_C2 in column 2.
                Dim myValues(myRecCnt, myFieldCnt) As String

                Dim myTable1X As String = "quadalin.Devices"
                Dim myField1X As String = "DX_S1,DX_C2"
                Dim myWhere1X As String = "where DeviceNr=" & xdevice(j).DeviceNr
                Dim myOrderBy1X As String = ""

                Dim myXReccnt As Integer
                Dim nodata As Boolean
                ' A read failure sets DbError and leaves the sub, so later tagged buttons are not
                ' processed either.
                If ReadXRowsXFields(myTable1X, myField1X,
                myWhere1X, myOrderBy1X, myFieldCnt, myRecCnt, myValues,
                100, myXReccnt, nodata, 0, 0) = False Then
                    myValues = Nothing
                    DbError = True
                    Exit Sub
                End If

                mybuf = ""
                If (myXReccnt = 0) Then
                    ' With no Devices row, the button gets MAX_SPS_OEM_ACM "0" characters instead
                    ' of a built setup.
                    mybuf = StringS("0", MAX_SPS_OEM_ACM)
                Else
                    Dim DX_S1 As Integer, DX_C2 As String
                    Dim DX_SA() As String
                    Dim ss, tt, rr, qq As String
                    Dim ac, bz As Integer
                    DX_S1 = valI(myValues(1, 1))    ' PDA-Taster Setup
                    ' DX_C2 holds two numbers separated by ";", as in "60;10"; UBound = 1 means
                    ' exactly two parts, and any other count falls back to the defaults below.
                    DX_SA = Split(myValues(1, 2), ";", -1, CompareMethod.Text)    ' <60;10>
                    If UBound(DX_SA) = 1 Then
                        ' Each part is multiplied by ten and clamped to 10..250 so it fits in one
                        ' byte; for "60;10", if GetLeftNumeric returns 60 and 10, the first
                        ' becomes 600 and is clamped to 250, and the second becomes 100.
                        ac = GetLeftNumeric(DX_SA(0), 6) * 10
                        If (ac < 10) Then
                            ac = 10
                        End If
                        If (ac > 250) Then
                            ac = 250
                        End If
                        qq = hex0(ac, 2)
                        ac = GetLeftNumeric(DX_SA(1), 1) * 10
                        If (ac < 10) Then
                            ac = 10
                        End If
                        If (ac > 250) Then
                            ac = 250
                        End If
                        DX_C2 = hex0(ac, 2)
                    Else
                        ' The defaults 60 and 10 go in unscaled, unlike the parsed values above.
                        qq = hex0(60, 2)
                        DX_C2 = hex0(10, 2)
                    End If

                    OK = True
                    ' Bit &H40 of DX_S1 chooses the tt byte: "03" when it is set, "00" when it is
                    ' clear.
                    If (DX_S1 And &H40) = 0 Then OK = False
                    bz = 4 'Einstellungen von Taster ungleich vorhanden
                    ' bz starts at 4 only when bit &H10 is set, then adds 1 for bit &H4 and 2 for
                    ' bit &H1; for DX_S1 = &H55 this gives OK = True and bz = 7, so rr = str0(7,
                    ' 2).
                    If (DX_S1 And &H10) = 0 Then bz = 0
                    If (DX_S1 And &H4) = 4 Then bz = bz + 1 'Random
                    If (DX_S1 And &H1) = 1 Then bz = bz + 2 'Key Modus

                    rr = str0(bz, 2)
                    If OK = True Then
                        tt = "03"
                    Else
                        tt = "00"
                    End If

                    ' The layout is a leading 1, qq, tt, rr, DX_C2 and a zero byte, then five zero
                    ' words. With two-character bytes and four-character words that is 32 hex
                    ' characters, or 16 bytes.
                    mybuf = hex0(1, 2) & qq & tt & rr & DX_C2
                    mybuf = mybuf & hex0(0, 2)
                    For i = 1 To 5
                        mybuf = mybuf & hex0(0, 4)
                    Next
                End If
                myValues = Nothing

                str = xdevice(j).DeviceDesc
                'bsp:   Place reader in programming mode - Each of 1 devices with lightflash
                Info = Format2(LG(494), LG(1237) & "/" & LG(84)) & " .........."

                myname = LeserName(xdevice(j).DeviceNr, _
                            xdevice(j).LeserNr, _
                            xdevice(j).DeviceDesc, _
                            xdevice(j).DeviceTyp.Value) & vbCrLf
                lblProgdevInfo.Text = myname & Info
                Call pause(200)

                ' bei xdevice keine Eingabe bereits in readall
                myValues = Nothing

                ' the connection goes via Master-Device via LAN/WAN
                If (pbProgdev.Value < pbProgdev.Maximum) Then
                    pbProgdev.Value = pbProgdev.Value + 1
                End If

                ' The byte count, half the hex string length, is passed to Set_EpromAddr, and the
                ' hex string itself becomes the dalbevio buffer that the G8 send uses.
                dalbevio.Set_EpromAddr(CByte(mybuf.Length \ 2), -1)
                dalbevio.Set_EpromHexBuf(mybuf)
                ' On failure the button is marked offline with type text "error", and the sub
                ' returns without trying the remaining tagged devices.
                OK = Send_DalbeVio(xdevice(j).IP_Adresse, xdevice(j).IP_Port, xdevice(j).DeviceTyp.Value, xdevice(j).DeviceSNr.Value, xdevice(j).DeviceDesc, "G8", -1, 2, True, Dummy)
                If (OK = False) Then
                    xdevice(j).OnlineStatus = 0
                    xdevice(j).DeviceTypDesc = "error"
                    Exit Sub
                End If
            End If
        Next j
        Call pause(200)
    End Sub
    ''' <summary>
    ''' Programs one OEM (type "15") or ACM device: reads the config record, loads its HexData,
    ''' patches it per device, sends it in 64-byte blocks with F8, and for ACM types also sends five
    ''' T8 values plus a Q8 name and a final X. An SPS_ConfigNr of 0 means there is nothing to send.
    ''' </summary>
    Public Sub Config_SPS_OEM_ACM(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)
        Dim j As Integer
        Dim OK As Boolean
        Dim Z54_Edit As Boolean
        Dim EbusTyp As Integer
        Dim ListenNr As Integer
        Dim myToday As Integer
        Dim myNow As Integer
        Dim Zeitzone As Integer
        Dim i As Integer
        Dim ibuf As Integer
        Dim isum As Integer
        Dim Offset As Integer
        Dim NameK As Boolean
        Dim aH As String
        Dim ykey As String
        Dim zkey As String
        Dim aList As String
        Dim SPSbuf As String
        Dim Info As String
        Dim retry As Integer
        Dim RecCnt As Integer
        Dim str As String
        Dim str1 As String
        Dim tsav As String
        Dim Z1_Edit_Ok As String
        Dim Z2_Edit_Ok As String
        Dim Z3_Edit_Ok As String
        Dim Z4_Edit_Ok As String
        Dim obuf As String
        Dim acm As String
        Dim zz As FixedLengthString
        Dim Z66 As FixedLengthString
        Dim ArrayDim As Integer
        Dim ColDim As Integer
        Dim data(,) As String
        Dim RangeOfs As Integer
        Dim mylastID As Integer
        Dim mylastSNr As String
        Dim myslctval() As String
        Dim myname As String
        Select Case xdevice(dIdx).DeviceTyp.Value
            Case "15", "32", "34", "36", "3C", "3E", "3F"
                RangeOfs = xdevice(dIdx).SPS_ConfigNr
                If (RangeOfs = 0) Then Exit Sub
                Z1_Edit_Ok = ""
                ykey = ""
                obuf = ""
                acm = ""
                SPSbuf = ""
                Z66 = New FixedLengthString(66, " ")
                zz = New FixedLengthString(MAX_SPS_OEM_ACM, " ")
                ArrayDim = 6
                ColDim = 1
                ' data is sized (1,6) to hold one record of the six fields listed in obuf.
                ReDim data(ColDim, ArrayDim)
                Select Case xdevice(dIdx).DeviceTyp.Value
                    Case "15"
                        ' Offset is only the minimum hex length accepted for HexData at the check
                        ' below: 60 characters for OEM and 1 for ACM.
                        Offset = 60
                        Z1_Edit_Ok = "quadalin.SPS_Config_OEM"
                        obuf = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr,Beschreibung"
                        acm = "where SPS_ConfigNr_OEM=" & CStr(RangeOfs)
                    Case "32"
                        Offset = 1
                        Z1_Edit_Ok = "quadalin.SPS_Config_ACM"
                        obuf = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                        acm = "where SPS_ConfigNr_ACM=" & CStr(RangeOfs)
                    Case "34"
                        Offset = 1
                        Z1_Edit_Ok = "quadalin.SPS_Config_ACM"
                        obuf = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                        acm = "where SPS_ConfigNr_ACM=" & CStr(RangeOfs)
                    Case "36", "3C", "3E", "3F"
                        Offset = 1
                        Z1_Edit_Ok = "quadalin.SPS_Config_ACM"
                        obuf = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                        acm = "where SPS_ConfigNr_ACM=" & CStr(RangeOfs)
                End Select

                Dim myXReccnt As Integer
                Dim nodata As Boolean
                If ReadXRowsXFields(Z1_Edit_Ok, obuf, acm, ykey, ArrayDim, ColDim, data,
                100, myXReccnt, nodata, 0, 0) = False Then
                    data = Nothing
                    DbError = True
                    Exit Sub
                End If
                ' A missing configuration record is not an error, so DbError stays unchanged.
                If myXReccnt = 0 Then
                    data = Nothing
                    Exit Sub
                End If
                ' zz1 keeps fields 1..5 of the record. The sixth field (Beschreibung) goes to
                ' zkey, which appears in the progress text and is sent later to ACM devices.
                Dim zz1(ArrayDim) As String
                Dim ic As Integer
                For ic = 1 To (ArrayDim - 1)
                    zz1(ic) = data(1, ic)
                Next ic
                zkey = data(1, ArrayDim)
                data = Nothing
                obuf = "HexData"
                ' HexData is read from the same table and record, up to 4096 in length, into
                ' SPSbuf.
                If Read_BinData(Z1_Edit_Ok, obuf, acm, SPSbuf, 4096, 0, NameK) = False Then
                    zz1 = Nothing
                    DbError = True
                    Exit Sub
                End If
                mylastSNr = Format2(CStr(RangeOfs), zkey)
                Info = using1S(LG(1163), mylastSNr) & " .........."

                myname = LeserName(xdevice(dIdx).DeviceNr, _
                            xdevice(dIdx).LeserNr, _
                            xdevice(dIdx).DeviceDesc, _
                            xdevice(dIdx).DeviceTyp.Value) & vbCrLf
                lblProgdevInfo.Text = myname & Info
                Call pause(200)

                obuf = Remove0(SPSbuf)
                SPSbuf = obuf
                ' The buffer must have an even length (whole bytes) and reach Offset; for example,
                ' a 58-character OEM buffer is rejected with a message and nothing is sent.
                If (Len(SPSbuf) Mod 2 = 1) Or (Len(SPSbuf) < Offset) Then
                    MsgBoxDbg(LG(162), MsgBoxStyle.Exclamation, "")
                    zz1 = Nothing
                    Exit Sub
                End If
                ' The second read takes the per-device values from the assignment table: five
                ' fields for OEM, and the one Z66 string for ACM.
                Select Case xdevice(dIdx).DeviceTyp.Value
                    Case "15"
                        ArrayDim = 5
                        Z1_Edit_Ok = "quadalin.OEM_SPS_Zuordnung"
                        obuf = "Z1,Z2,Z3,Z4,ZeitzonenNr"
                    Case "32"
                        ArrayDim = 1
                        Z1_Edit_Ok = "quadalin.ACM_SPS_Zuordnung"
                        obuf = "Z66"
                    Case "34"
                        ArrayDim = 1
                        Z1_Edit_Ok = "quadalin.ACM_SPS_Zuordnung"
                        obuf = "Z66"
                    Case "36", "3C", "3E", "3F"
                        ArrayDim = 1
                        Z1_Edit_Ok = "quadalin.ACM_SPS_Zuordnung"
                        obuf = "Z66"
                End Select
                ColDim = 1
                ReDim data(ColDim, ArrayDim)
                acm = "where DeviceNr=" & CStr(xdevice(dIdx).DeviceNr)
                ykey = ""
                If ReadXRowsXFields(Z1_Edit_Ok, obuf, acm, ykey, ArrayDim, ColDim, data,
                100, myXReccnt, nodata, 0, 0) = False Then
                    data = Nothing
                    zz1 = Nothing
                    DbError = True
                    Exit Sub
                End If
                Select Case xdevice(dIdx).DeviceTyp.Value
                    Case "15"
                        For ic = 1 To 5
                            ' For OEM, each config field acts as a switch: only where zz1(ic) is
                            ' not "0" does the device's value overwrite SPSbuf, with Z1..Z4 as
                            ' four hex characters at their fixed offsets and the time zone as two
                            ' characters at position 11.
                            If zz1(ic) <> "0" Then
                                Select Case ic
                                    Case 1
                                        Mid(SPSbuf, SPS_Z1_OFS_OEM, 4) = IntStringToHexLoHi(data(1, 1))
                                    Case 2
                                        Mid(SPSbuf, SPS_Z2_OFS_OEM, 4) = IntStringToHexLoHi(data(1, 2))
                                    Case 3
                                        Mid(SPSbuf, SPS_Z3_OFS_OEM, 4) = IntStringToHexLoHi(data(1, 3))
                                    Case 4
                                        Mid(SPSbuf, SPS_Z4_OFS_OEM, 4) = IntStringToHexLoHi(data(1, 4))
                                    Case 5
                                        Mid(SPSbuf, 11, 2) = ByteStringToHex(data(1, 5))
                                End Select
                            End If
                        Next ic
                    Case "32"
                        ' ACM devices keep Z66 aside for the T8 sends below and leave SPSbuf
                        ' unchanged.
                        Z66.Value = data(1, 1)
                    Case "34"
                        Z66.Value = data(1, 1)
                    Case "36", "3C", "3E", "3F"
                        Z66.Value = data(1, 1)
                End Select
                data = Nothing
                zz1 = Nothing
                Dim FullBlocks As Integer
                ' The buffer is split into 128-character (64-byte) blocks. For 300 characters,
                ' FullBlocks is 2 and the remainder 44, so there are 3 blocks and the last sends
                ' 22 bytes; for 256 characters the remainder 0 becomes a full 128-character last
                ' block and there are 2 blocks.
                FullBlocks = Len(SPSbuf) \ 128
                Dim SingleBlock As Integer
                SingleBlock = Len(SPSbuf) Mod 128
                If (SingleBlock = 0) Then
                    SingleBlock = 128
                Else
                    FullBlocks = FullBlocks + 1
                End If
                pbProgdev.Value = 0
                Select Case xdevice(dIdx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                        pbProgdev.Maximum = FullBlocks + 8
                    Case Else
                        pbProgdev.Maximum = FullBlocks + 2
                End Select
                Call pause(200)
                'Zeitzone=1
                SPS_EpromLen(1) = 1
                ' Before the data blocks, a one-byte F8 with "60" at offset 0 is sent; "61"
                ' follows later, matching the Zeitzone=1 and Zeitzone=2 markers.
                SPS_EpromBuf(1) = "60"
                ' OnlineStatus is preset to -3, and after progdev a value of 0 is treated as
                ' failure; the same pattern wraps every send below.
                xdevice(dIdx).OnlineStatus = -3
                Call progdev(1, "F8", TaggedDevices, Z54_Edit, pbProgdev, 0)
                If (xdevice(dIdx).OnlineStatus = 0) Then
                    xdevice(dIdx).DeviceTypDesc = "error"
                    Exit Sub
                End If
                For i = 1 To FullBlocks
                    ' ibuf is the 1-based character position of the block, and (ibuf - 1) \ 2 is
                    ' its byte offset; block 2 starts at character 129, which is byte offset 64.
                    ibuf = (i - 1) * 128 + 1
                    If (i = FullBlocks) Then
                        SPS_EpromLen(1) = CByte(SingleBlock \ 2)
                        SPS_EpromBuf(1) = Mid(SPSbuf, ibuf, SingleBlock)
                    Else
                        SPS_EpromLen(1) = 64
                        SPS_EpromBuf(1) = Mid(SPSbuf, ibuf, 128)
                    End If
                    xdevice(dIdx).OnlineStatus = -3
                    Call progdev(1, "F8", TaggedDevices, Z54_Edit, pbProgdev, ((ibuf - 1) \ 2))
                    If (xdevice(dIdx).OnlineStatus = 0) Then
                        xdevice(dIdx).DeviceTypDesc = "error"
                        Exit Sub
                    End If
                Next i

                Select Case xdevice(dIdx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                        ' Five 3-byte T8 sends, each an index byte i followed by a 16-bit value
                        ' taken from Z66: i = 0 uses the byte at characters 1-2, i = 1..3 use the
                        ' four-character fields at 3, 7 and 11, and i = 4 uses the field at
                        ' SPS_ZZ_OFS_ACM.
                        For i = 0 To 4
                            Select Case i
                                Case 0
                                    ibuf = valHexStrB(Mid(Z66.Value, 1, 2))
                                Case 1
                                    ibuf = valHexStrI(Mid(Z66.Value, 3, 4))
                                Case 2
                                    ibuf = valHexStrI(Mid(Z66.Value, 7, 4))
                                Case 3
                                    ibuf = valHexStrI(Mid(Z66.Value, 11, 4))
                                Case 4
                                    ibuf = valHexStrI(Mid(Z66.Value, SPS_ZZ_OFS_ACM, 4))
                            End Select
                            SPSbuf = hex0(i, 2) & hex0(ibuf, 4)
                            dalbevio.Set_EpromAddr(3, -1)
                            dalbevio.Set_EpromHexBuf(SPSbuf)
                            xdevice(dIdx).OnlineStatus = -3
                            Call progdev(1, "T8", TaggedDevices, Z54_Edit, pbProgdev, -1)
                            If (xdevice(dIdx).OnlineStatus = 0) Then
                                xdevice(dIdx).DeviceTypDesc = "error"
                                Exit Sub
                            End If
                        Next i

                End Select

                'Zeitzone=2
                SPS_EpromLen(1) = 1
                SPS_EpromBuf(1) = "61"
                xdevice(dIdx).OnlineStatus = -3
                Call progdev(1, "F8", TaggedDevices, Z54_Edit, pbProgdev, 0)
                If (xdevice(dIdx).OnlineStatus = 0) Then
                    xdevice(dIdx).DeviceTypDesc = "error"
                    Exit Sub
                End If

                Select Case xdevice(dIdx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                        ' The FixedLengthString pads zkey with spaces or truncates it to
                        ' MAX_SPS_OEM_ACM characters, so the Q8 send always has that many bytes; X
                        ' follows, then a two-second pause.
                        zz.Value = zkey
                        SPSbuf = StringToHex2x(zz.Value, False)
                        dalbevio.Set_EpromAddr(MAX_SPS_OEM_ACM, -1)
                        dalbevio.Set_EpromHexBuf(SPSbuf)
                        xdevice(dIdx).OnlineStatus = -3
                        Call progdev(1, "Q8", TaggedDevices, Z54_Edit, pbProgdev, -1)
                        If (xdevice(dIdx).OnlineStatus = 0) Then
                            xdevice(dIdx).DeviceTypDesc = "error"
                            Exit Sub
                        End If
                        xdevice(dIdx).OnlineStatus = -3
                        Call progdev(1, "X", TaggedDevices, Z54_Edit, pbProgdev, -1)
                        If (xdevice(dIdx).OnlineStatus = 0) Then
                            xdevice(dIdx).DeviceTypDesc = "error"
                            Exit Sub
                        End If
                        Call pause(2000)

                End Select

                ' After success the device is also left with OnlineStatus 0.
                xdevice(dIdx).OnlineStatus = 0
                Call pause(200)

        End Select

    End Sub
    ''' <summary>
    ''' Programs a type "12" device from SPS_Config: three slots of 9, 84 and 84 bytes. Slot 1 is
    ''' patched with per-device values and sent with F8, then slots 2 and 3 go together with G8.
    ''' </summary>
    Public Sub Config_SPS_MFS(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)
        Dim Info As String
        Dim i As Integer
        Dim Z54_Edit As Boolean = False
        Dim SvCnt As Integer
        Dim myStr As String
        Dim myStr1 As String
        Dim DtsBuf As String
        If xdevice(dIdx).DeviceTyp.Value <> "12" Then        ' beinhaltet auch vorgelagerte SPS840
            Exit Sub
        End If

        Dim RangeOfs As Integer
        RangeOfs = xdevice(dIdx).SPS_ConfigNr
        If RangeOfs = 0 Then Exit Sub

        Dim ModTimeStamp As Date
        Dim nodata As Boolean
        Dim myXReccnt As Integer
        Dim myNome As String = ""
        Dim myValues(,) As String
        Dim myname As String

        ' These lengths are the exact byte counts that each slot's hex string must match in the
        ' check below.
        SPS_EpromLen(1) = 9
        SPS_EpromLen(2) = 84
        SPS_EpromLen(3) = 84

        Dim myFieldCnt As Integer = 5         '5 - constant value
        Dim myRecCnt As Integer = 1           '1 - constant value
        ReDim myValues(myRecCnt, myFieldCnt)

        Dim myTable1X As String = "quadalin.SPS_Config"
        Dim myField1X As String = "TAB_VZ,TAB_UND,TAB_UNDINV,TAB_ODER,TAB_ODERINV"
        Dim myWhere1X As String = "where SPS_ConfigNr=" & CStr(RangeOfs)
        Dim myOrderBy1X As String = ""
        If ReadXRowsXFields(myTable1X, myField1X,
        myWhere1X, myOrderBy1X, myFieldCnt, myRecCnt, myValues,
        100, myXReccnt, nodata, 0, 0) = False Then
            myValues = Nothing
            DbError = True
            Exit Sub
        End If

        If (myXReccnt = 0) Then
            myValues = Nothing
            Exit Sub
        End If

        myname = LeserName(xdevice(dIdx).DeviceNr, _
                            xdevice(dIdx).LeserNr, _
                            xdevice(dIdx).DeviceDesc, _
                            xdevice(dIdx).DeviceTyp.Value) & vbCrLf
        Info = using1I(LG(1163), RangeOfs) & " .........."
        lblProgdevInfo.Text = myname & Info
        Call pause(200)

        SPS_EpromBuf(1) = myValues(1, 1)    ' TAB_VZ
        ' The AND and OR tables are each prefixed with a selector byte, "00" or "01", and are
        ' followed by their inverted table.
        SPS_EpromBuf(2) = "00" & myValues(1, 2) & myValues(1, 3)      ' TAB_UND
        SPS_EpromBuf(3) = "01" & myValues(1, 4) & myValues(1, 5)      ' TAB_ODER

        myValues = Nothing
        For i = 1 To 3
            ' Each slot's hex string must be exactly twice its byte length, so 18 characters for
            ' slot 1 and 168 for slots 2 and 3; any mismatch shows a message and sends nothing.
            If SPS_EpromLen(i) * 2 <> Len(SPS_EpromBuf(i)) Then
                MsgBoxDbg(LG(162), MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
        Next

        Dim myz As String
        Dim myh As String
        Dim mypz As String

        myFieldCnt = 5
        myRecCnt = 1
        ReDim myValues(myRecCnt, myFieldCnt)

        myTable1X = "quadalin.MFS_SPS_Zuordnung"
        myField1X = "Z1,Z2,Z3,Z4,ZeitzonenNr"
        myWhere1X = "where DeviceNr=" & CStr(xdevice(dIdx).DeviceNr)
        myOrderBy1X = ""
        If ReadXRowsXFields(myTable1X, myField1X,
        myWhere1X, myOrderBy1X, myFieldCnt, myRecCnt, myValues,
        100, myXReccnt, nodata, 0, 0) = False Then
            myValues = Nothing
            DbError = True
            Exit Sub
        End If

        ' Z1..Z4 are written into slot 1 with their two bytes swapped; if hex0 gives "1234" for a
        ' value, then "3412" is placed at characters i*4-3 to i*4. A zero value leaves the TAB_VZ
        ' bytes in place.
        For i = 1 To 4
            mypz = hex0(valI(myValues(1, i)), 4)
            myh = Right(mypz, 2)
            myz = Left(mypz, 2)
            If (myh & myz <> "0000") Then
                Mid(SPS_EpromBuf(1), i * 4 - 3, 2) = myh
                Mid(SPS_EpromBuf(1), i * 4 - 1, 2) = myz
            End If
        Next
        ' The time zone number is always written, as one byte at characters 17-18, the ninth byte
        ' of slot 1.
        i = 5
        myh = hex0(valI(myValues(1, i)), 2)
        Mid(SPS_EpromBuf(1), i * 4 - 3, 2) = myh

        'Zeitzone=1
        pbProgdev.Value = 0
        pbProgdev.Maximum = 3
        Call pause(200)
        xdevice(dIdx).OnlineStatus = -3
        ' Only slot 1 is sent here, with a count of 1.
        Call progdev(1, "F8", TaggedDevices, Z54_Edit, pbProgdev, -1)
        If (xdevice(dIdx).OnlineStatus = 0) Then
            xdevice(dIdx).DeviceTypDesc = "error"
            Exit Sub
        End If

        'Daten uebertragen
        SPS_EpromLen(1) = SPS_EpromLen(2)
        SPS_EpromLen(2) = SPS_EpromLen(3)
        SPS_EpromBuf(1) = SPS_EpromBuf(2)
        SPS_EpromBuf(2) = SPS_EpromBuf(3)

        xdevice(dIdx).OnlineStatus = -3
        Call progdev(2, "G8", TaggedDevices, Z54_Edit, pbProgdev, -1)
        If (xdevice(dIdx).OnlineStatus = 0) Then
            xdevice(dIdx).DeviceTypDesc = "error"
            Exit Sub
        End If

        xdevice(dIdx).OnlineStatus = 0
        Call pause(200)

    End Sub
End Module
