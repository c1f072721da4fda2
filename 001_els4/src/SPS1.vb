' Sends configuration data read from database tables to tagged devices through DC.dalbevio and
' Send_DalbeVio. progdev is the shared send loop. For each block it sends a command to every
' device whose OnlineStatus is ONLINE_PROGDEV, waits through Do_WaitData, then sends a second
' step. Config_SPS_PDA reads every config record for one device type, turns each into a hex image
' and sends it packet by packet through progdev with "F8", handing each packet over in
' SPS_EpromBuf(1) and SPS_EpromLen(1). Config_PDA_SPSData builds one short hex record per eligible
' tagged device from two table reads and sends it directly with "G8". OnlineStatus on the xdevice
' entries is the shared switch that both enables sending and reports failure.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Partial Module SPS1

    Private Const DESCLEN As Integer = 80
    ''' <summary>
    ''' Used three ways: as the row limit for the config read, as the padded width of the
    ''' description field in the header, and as the minimum PDAVer accepted for type "36".
    ''' </summary>
    Public Const MAX_SPS_OEM_ACM As Integer = 32 'OEM,ACM

    Public Const SPS_ZZ_OFS_OEM As Integer = 11 'OEM,ACM: Zeitzone-Freischaltungs-Offset
    Public Const SPS_Z1_OFS_OEM As Integer = 27
    Public Const SPS_Z2_OFS_OEM As Integer = 35
    Public Const SPS_Z3_OFS_OEM As Integer = 43
    Public Const SPS_Z4_OFS_OEM As Integer = 51

    Public Const SPS_Z1_OFS_ACM As Integer = 1
    Public Const SPS_Z2_OFS_ACM As Integer = 3
    Public Const SPS_Z3_OFS_ACM As Integer = 7
    Public Const SPS_Z4_OFS_ACM As Integer = 11
    ''' <summary>
    ''' These ACM constants are 1-based Mid start positions inside the Z66 hex field. There are 2
    ''' digits at 1, then 4 digits each at 3, 7, 11 and 15, which are the same positions
    ''' Config_PDA_SPSData slices by hand.
    ''' </summary>
    Public Const SPS_ZZ_OFS_ACM As Integer = 15  '4 hex digits
    ''' <summary>
    ''' Start position of the 2 hex digits read from the fifth column for type "12".
    ''' </summary>
    Public Const SPS_ZZ_OFS_MFS As Integer = 17

    ''' <summary>
    ''' progdev only sends to devices in this status, and callers set it before each call.
    ''' </summary>
    Public Const ONLINE_PROGDEV As Integer = -3
    Private Const ONLINE_WAITING As Integer = -2
    ''' <summary>
    ''' progdev sets this on any failed send, so the device is skipped for the rest of that call;
    ''' callers test for 0 to detect the failure.
    ''' </summary>
    Public Const ONLINE_DISABLED As Integer = 0

    Private Const Z1XX_TXT As Short = 8 'offset to beginning of selection buttons
    Private Const Z1XX_LBL As Short = 20 'offset to beginning of label fields

    Private insSPS() As String
    ''' <summary>
    ''' Address, length and hex data that progdev loads for commands "B" and "C". For "C", progdev
    ''' also appends the step-2 responses to this buffer.
    ''' </summary>
    Private xEpromBuf As String  'OEM,ACM
    Private xEpromAdr As Integer  'OEM,ACM
    Private xEpromLen As Byte  'OEM,ACM
    ''' <summary>
    ''' Indexed by progdev's block counter for "F8"/"G8", so those commands need xblock of 3 or
    ''' less. Config_SPS_PDA fills only index 1 and calls with xblock 1.
    ''' </summary>
    Private SPS_EpromBuf(3) As String
    Private SPS_EpromLen(3) As Byte
    Private LastUsedDir As String = ""


    ''' <summary>
    ''' Runs blocks 1 to xblock. In each block, step 1 goes to all ONLINE_PROGDEV devices among the
    ''' first TaggedDevices, then comes Do_WaitData, then step 2 goes to devices up to the last one
    ''' that acknowledged step 1. resp carries the step-2 response text.
    ''' </summary>
    Public Sub progdev(ByVal xblock As Integer,
                       ByVal cmd As String,
                       ByVal TaggedDevices As Integer,
                       ByVal IsHandheld As Boolean,
                       ByVal pbProgdev As ProgressBar,
                       Optional ByVal OptEepAdr As Integer = -1)

        ' With 0 nothing is sent. Any other value, even a negative one, still runs one pass,
        ' because the loop tests its condition at the end.
        If xblock = 0 Then Exit Sub

        Dim i, j As Integer
        Dim resp As String
        Dim FirstDevice As Integer

        resp = ""

        'Y-loop: cmd. collect datasets from each device (&) perform computation or save data
        i = 0
        ' i is the block number passed to Send_DalbeVio and used as the index into
        ' SPS_EpromBuf/SPS_EpromLen.
        Do
            i = i + 1

            ' Overwritten on every successful step-1 send, so after the loop it holds the highest
            ' index that acknowledged, or 0 if none did.
            FirstDevice = 0
            For j = 1 To TaggedDevices
                If xdevice(j).OnlineStatus = ONLINE_PROGDEV Then
                    Select Case cmd
                        Case "B", "C"
                            ' The EEPROM address, length and buffer are reloaded before each
                            ' device's send, so every device gets the same data.
                            DC.dalbevio.Set_EpromAddr(xEpromLen, xEpromAdr)
                            DC.dalbevio.Set_EpromHexBuf(xEpromBuf)

                        Case "F8", "G8"  'reading/programming of PDA-SPS-Data (from ACM)
                            ' OptEepAdr is the byte address of this block. It defaults to -1 when
                            ' the caller gives none.
                            DC.dalbevio.Set_EpromAddr(SPS_EpromLen(i), OptEepAdr)
                            DC.dalbevio.Set_EpromHexBuf(SPS_EpromBuf(i))

                    End Select
                    If xdevice(j).OnlineStatus <> ONLINE_WAITING Then
                        ' One progress step per step-1 send, capped at Maximum so the assignment
                        ' cannot exceed the bar's range.
                        If pbProgdev IsNot Nothing AndAlso pbProgdev.Value < pbProgdev.Maximum Then pbProgdev.Value = pbProgdev.Value + 1
                        If Send_DalbeVio(xdevice(j).IP_Adresse, xdevice(j).IP_Port, xdevice(j).DeviceTyp.Value, xdevice(j).DeviceSNr.Value,
                           xdevice(j).DeviceDesc, CStr(cmd), i, 1, IsHandheld, resp) Then
                            FirstDevice = j  'at least one device returns "OK" on first sending of cmd --> override default
                            xdevice(j).Step1Done = True
                            ' OrElse keeps the flag True once any acknowledging device had an IP
                            ' address; it is never cleared here.
                            IPDeviceIncluded = IPDeviceIncluded OrElse Not (xdevice(j).IP_Adresse = "")

                        Else
                            ' A disabled device is skipped in step 2 and in all later blocks of
                            ' this call.
                            xdevice(j).OnlineStatus = ONLINE_DISABLED
                        End If
                    End If
                End If
            Next

            ' Called even when FirstDevice is 0, so the wait happens even if no device
            ' acknowledged.
            Do_WaitData(cmd, FirstDevice)

            ' Devices after the last acknowledger get no step 2, and neither does a device whose
            ' step 1 failed, because its status is now ONLINE_DISABLED.
            For j = 1 To FirstDevice
                If xdevice(j).OnlineStatus = ONLINE_PROGDEV Then
                    If Send_DalbeVio(xdevice(j).IP_Adresse, xdevice(j).IP_Port, xdevice(j).DeviceTyp.Value, xdevice(j).DeviceSNr.Value,
                       xdevice(j).DeviceDesc, CStr(cmd), i, 2, IsHandheld, resp) Then
                        If cmd = "C" Then  'Lesen E²-Data
                            ' Responses are appended in block order and device order. Nothing here
                            ' clears xEpromBuf, so any earlier content is kept in front.
                            xEpromBuf = xEpromBuf & resp
                        End If
                    Else
                        xdevice(j).OnlineStatus = ONLINE_DISABLED
                    End If
                End If
            Next


        Loop While i < xblock

    End Sub


    ''' <summary>
    ''' For the first device only, reads up to 32 config rows of the given type. For each row it
    ''' loads that row's hex blob, prefixes a header when PDAVer &gt; 20, and writes the result to
    ''' the device's EEPROM in packets with progdev "F8". On a database failure DbError is set and
    ''' the routine returns.
    ''' </summary>
    Public Sub Config_SPS_PDA(ByVal dIdx As Integer,
                              ByVal DeviceTyp As String,
                              ByVal PDAVer As Integer,
                              ByVal lblProgdevInfo As Label,
                              ByVal pbProgdev As ProgressBar,
                              ByRef DbError As Boolean)

        Dim i As Integer
        Dim adr As Integer
        Dim hex As Byte
        Dim hexbuf As String
        Dim xswap As Boolean

        Dim Ln As Integer
        Dim LenPacket As Integer
        Dim rest As Integer
        Dim lngiPacket As Integer

        Dim Start As Integer

        Dim strInstruction As String
        Dim dbRes As Boolean
        Dim xlOK As Boolean
        Dim TableMaxRows As Integer
        Dim TableMaxCol As Integer
        Dim TableValues(,) As String
        Dim buf As String
        Dim xOEMSelector As String
        Dim xTableName As String
        Dim xFields As String
        Dim xwhere As String
        Dim xorder As String
        Dim zT As Integer
        Dim Instruction_1 As String
        Dim e7eesIndex As Integer
        Dim cntLBuf As Integer
        Dim NumRecord As Integer
        Dim canModify As Boolean

        ' Only index 1 is handled, and every xdevice access below uses index 1.
        If dIdx <> 1 Then Exit Sub
        Dim binBuf As String = ""
        Dim tmpZ1 As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
        Dim tmpZ66 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(MAX_SPS_OEM_ACM, " ")
        tmpZ1 = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(20, " ")
        Dim runConfig As Boolean = True

        xOEMSelector = xdevice(1).DeviceTyp.Value
        ' The device in slot 1 must have type "08" or "09"; the DeviceTyp argument selects the
        ' data set.
        If xOEMSelector <> "08" AndAlso xOEMSelector <> "09" Then Exit Sub

        If DeviceTyp = "36" AndAlso PDAVer < MAX_SPS_OEM_ACM Then Exit Sub
        xFields = ",Beschreibung,Z1_Beschreibung,Z2_Beschreibung,Z3_Beschreibung,Z4_Beschreibung"
        ' Each type fixes the table and the row filter, the tag byte zT written first in the
        ' header, and Ln, the minimum hex length accepted for the blob.
        Select Case DeviceTyp
            Case "15" 'OEM
                Ln = 60
                zT = 1
                xFields &= ",Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr"
                xTableName = "quadalin.SPS_Config_OEM"
                xFields = "SPS_ConfigNr_OEM" & xFields
                xwhere = ""
                xorder = "order by SPS_ConfigNr_OEM"

            Case "32" 'ACM1/A
                Ln = 1
                zT = 2
                xFields &= ",Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66"
                xTableName = "quadalin.SPS_Config_ACM"
                xFields = "SPS_ConfigNr_ACM" & xFields
                xwhere = "where SPS_S1=0"
                xorder = "order by SPS_ConfigNr_ACM"

            Case "34" 'ACM1/A
                Ln = 1
                zT = 3
                xFields &= ",Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66"
                xTableName = "quadalin.SPS_Config_ACM"
                xFields = "SPS_ConfigNr_ACM" & xFields
                xwhere = "where SPS_S1=2"
                xorder = "order by SPS_ConfigNr_ACM"

            Case "36" 'ACM2
                Ln = 1
                zT = 4
                xFields &= ",Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66"
                xTableName = "quadalin.SPS_Config_ACM"
                xFields = "SPS_ConfigNr_ACM" & xFields
                xwhere = "where SPS_S1=3"
                xorder = "order by SPS_ConfigNr_ACM"

            Case Else
                BeepX()
                Exit Sub

        End Select

        ' The 11 columns are the config number, the description, the four Z descriptions, the four
        ' edit fields and one final field (ZeitzonenNr or Z66), in xFields order.
        TableMaxCol = 11 'OEM,ACM
        TableMaxRows = MAX_SPS_OEM_ACM
        ReDim TableValues(TableMaxRows, TableMaxCol)
        xlOK = ReadXRowsXFields(xTableName, xFields, xwhere, xorder, TableMaxCol, TableMaxRows, TableValues, 100, NumRecord, canModify, 0, 0)
        If Not xlOK Then
            TableValues = Nothing
            DbError = True
            Exit Sub
        End If
        ' An empty result returns without setting DbError.
        If NumRecord = 0 Then
            TableValues = Nothing
            Exit Sub
        End If

        'Instruction_1: Beschreibender Teil vor der Tabelle für SPS_Daten (OEM/ACM)
        Instruction_1 = DEVICE1.LeserName(xdevice(1).DeviceNr, xdevice(1).LeserNr, xdevice(1).DeviceDesc, xdevice(1).DeviceTyp.Value) & vbNewLine

        For e7eesIndex = 1 To NumRecord

            'Reading 4096 hex digits from db for type1, plus headerData

            strInstruction = "HexData"

            Select Case DeviceTyp
                Case "15" 'PDA OEM
                    ' Column 1, the config number, picks this record's blob.
                    xwhere = "where SPS_ConfigNr_OEM=" & TableValues(e7eesIndex, 1)

                Case "32" 'PDA ACM1/A
                    xwhere = "where SPS_ConfigNr_ACM=" & TableValues(e7eesIndex, 1)

                Case "34" 'PDA ACM1/A
                    xwhere = "where SPS_ConfigNr_ACM=" & TableValues(e7eesIndex, 1)

                Case "36" 'PDA ACM2
                    xwhere = "where SPS_ConfigNr_ACM=" & TableValues(e7eesIndex, 1)

                Case Else
                    BeepX()
                    Exit Sub

            End Select

            ' binary file 
            dbRes = Read_BinData(xTableName, strInstruction, xwhere, binBuf, 4096, CInt(0), xswap)

            If Not dbRes Then
                TableValues = Nothing
                DbError = True
                Exit Sub
            End If

            ' strInstruction is reused here for the progress label text.
            strInstruction = Format2(TableValues(e7eesIndex, 1), TableValues(e7eesIndex, CInt(2)))
            buf = using1S(LG(1163), strInstruction) & " .........."

            lblProgdevInfo.Text = Instruction_1 & buf
            pause(200)

            ' xFields is reused as a temporary; the field list is no longer needed at this point.
            xFields = DATABASE.Remove0(binBuf) 'remove trailing zeros
            binBuf = xFields

            'only #hexDigits even allowed
            If (Len(binBuf) Mod 2 = 1 Or Len(binBuf) < Ln) Then
                ' The record is skipped with a message, and the loop continues with the next
                ' record.
                MsgBoxDbg(LG(162), MsgBoxStyle.Exclamation, "")

            Else
                'Extend buf by Z1..Z4
                If PDAVer > 20 Then
                    ' Header layout: the zT byte, the description padded to 32 chars, the four Z
                    ' descriptions at 20 chars each, four bytes from columns 7-10, and one flag
                    ' byte. That is 1+32+80+4+1 = 118 bytes, which become 236 hex digits in front
                    ' of the blob.
                    strInstruction = Chr(zT)

                    'OFS: Z1...Z4
                    tmpZ66.Value = StringMaxChars(TableValues(e7eesIndex, 2), MAX_SPS_OEM_ACM)
                    strInstruction = strInstruction & CStr(tmpZ66.Value)  '32 characters

                    For i = 3 To 6 'OFS:  20, ..., 20
                        tmpZ1.Value = StringMaxChars(TableValues(e7eesIndex, i), 20)
                        strInstruction = strInstruction & CStr(tmpZ1.Value)  '4*20 characters
                    Next

                    For i = 7 To 10
                        hex = valB(TableValues(e7eesIndex, i))          '4 bytes
                        strInstruction = strInstruction & Chr(hex)
                    Next

                    Select Case DeviceTyp

                        Case "32", "34", "36" 'OFS: Zeitzonen-Freischaltung Z1..Z4
                            ' The For loop has just ended with i = 11, so this reads the last
                            ' column. Its 4 digits at position 15 give flag 1 for 32768 or any
                            ' positive value, and 0 otherwise.
                            adr = valHexStrI(Mid(TableValues(e7eesIndex, i), SPS_ZZ_OFS_ACM, 4))
                            If adr = 32768 Then
                                hex = 1
                            Else
                                If adr > 0 Then hex = 1 Else hex = 0
                            End If
                        Case Else
                            ' The OEM ZeitzonenNr is clamped to a 0/1 flag.
                            hex = valB(TableValues(e7eesIndex, i))
                            If hex > 1 Then hex = 1

                    End Select
                    strInstruction = strInstruction & Chr(hex)

                    ' The header is converted to hex digits so that it shares the blob's
                    ' two-digits-per-byte encoding.
                    hexbuf = StringToHex2x(strInstruction, False) & binBuf
                    binBuf = hexbuf
                End If 'fuer PDA20

                'Datenbuffer aufteilen, da es sich um 4096 byte handelt
                If ((DC.IRDongle1 > 0) Or xdevice(1).IP_Adresse <> "") Then
                    lngiPacket = 256
                Else
                    lngiPacket = 128
                End If

                ' Example: 600 digits with 256-digit packets gives 600\256 = 2 with rest 88, so 3
                ' packets and a last one of 88 digits (44 bytes). For exactly 512 digits, rest is
                ' 0 and becomes 256, giving 2 full packets.
                LenPacket = CInt(Len(binBuf) \ lngiPacket) '32 DIV 12 = 2
                rest = CInt(Len(binBuf) Mod lngiPacket) '32 MOD 12 = 8 

                If rest = 0 Then 'Korrektur 0-Paket
                    rest = lngiPacket
                Else
                    LenPacket = LenPacket + 1 '+1
                End If

                ' The bar is reset for every record and counts packets; progdev advances it once
                ' per packet.
                pbProgdev.Value = 0
                pbProgdev.Maximum = LenPacket
                pause(200)

                'First device
                DC.dalbevio.Set_SPS_ConfigNr(valB(TableValues(e7eesIndex, 1)))

                cntLBuf = 1
                Do While (cntLBuf <= LenPacket)

                    ' Start is the 1-based hex position. (Start-1)\2 passed below is the byte
                    ' address, so packet 2 at 256 digits gives Start 257 and address 128.
                    Start = CInt((cntLBuf - 1) * lngiPacket) + 1

                    If cntLBuf = LenPacket Then  'letztes Paket
                        ' The byte length is half the digit count. The largest is 128, so CByte
                        ' cannot overflow.
                        SPS_EpromLen(1) = CByte(rest \ 2)
                        SPS_EpromBuf(1) = Mid(binBuf, Start, rest)
                    Else
                        SPS_EpromLen(1) = CByte(lngiPacket \ 2)
                        SPS_EpromBuf(1) = Mid(binBuf, Start, lngiPacket)
                    End If

                    ' The status is reset for every packet so that progdev sends to device 1.
                    ' runConfig goes in as IsHandheld.
                    xdevice(1).OnlineStatus = ONLINE_PROGDEV
                    progdev(1, "F8", 1, runConfig, pbProgdev, (Start - 1) \ 2)

                    ' A failed send inside progdev leaves status 0. The remaining packets and
                    ' records are then abandoned, and the status stays 0.
                    If xdevice(1).OnlineStatus = 0 Then
                        xdevice(1).DeviceTypDesc = "error"
                        Exit Sub
                    End If

                    cntLBuf = cntLBuf + 1
                Loop

            End If
        Next

        ' Leaves device 1 disabled after a normal finish, so a later progdev call will not address
        ' it until a caller sets ONLINE_PROGDEV again.
        xdevice(1).OnlineStatus = 0

    End Sub
    ''' <summary>
    ''' For each tagged device of type "15", "32", "34" or "36", builds a 32-digit (16-byte) hex
    ''' record. The record holds the config number, four edit values and a flag from the config
    ''' table, then five 4-digit values from the device's assignment table. It is sent with "G8"
    ''' through hdev's address.
    ''' </summary>
    Public Sub Config_PDA_SPSData(ByRef hdev As CONSTS.DeviceType,
                                  ByVal TaggedDevices As Integer,
                                  ByVal lblProgdevInfo As Label,
                                  ByVal pbProgdev As ProgressBar,
                                  ByRef DbError As Boolean)

        Dim i, j As Integer
        Dim xlOK As Boolean
        Dim recCount As Integer
        Dim canModify As Boolean
        Dim TableMaxCol As Integer
        Dim TableMaxRow As Integer
        Dim TableVal(,) As String
        Dim xFieldNames As String
        Dim xTableName As String
        Dim xWhere As String
        Dim xOrder As String
        Dim SavedSPSData() As String
        ReDim SavedSPSData(5)

        Dim eev As String
        Dim DeviceCount As Integer
        Dim SavedData As String
        Dim hexbuf As String
        Dim Instruction_1 As String
        Dim SPSConfigNr As Integer
        Dim TabelleUeberschreiben As Integer
        Dim buf As String
        Dim SendOK As Boolean
        Dim respbuf As String

        Select Case hdev.DeviceTyp.Value
            Case "08", "09"
            Case Else
                Exit Sub
        End Select

        TableVal = Nothing
        xTableName = ""
        xFieldNames = ""
        xWhere = ""
        xOrder = ""
        respbuf = ""
        ' TaggedDevices is checked only after hdev's type, so 0 devices returns without touching
        ' the progress bar.
        If TaggedDevices = 0 Then Exit Sub

        ' The first pass only counts eligible devices, to size the progress bar; the second pass
        ' does the work.
        DeviceCount = 0
        'alle tagged devices abklappern
        For i = 1 To TaggedDevices
            eev = xdevice(i).DeviceTyp.Value
            Select Case eev
                Case "15" ' DeviceTyp is OEM  
                Case "32", "34", "36" ' DeviceTyp is ACM  
                Case Else
                    ' other device types
                    Continue For
            End Select

            incrI(DeviceCount, 1)

        Next i
        If DeviceCount = 0 Then Exit Sub
        pbProgdev.Value = 0
        pbProgdev.Maximum = DeviceCount
        pause(200)
        For i = 1 To TaggedDevices

            eev = xdevice(i).DeviceTyp.Value
            Select Case eev

                Case "15", "32", "34", "36"
                Case Else
                    ' other device types
                    Continue For
            End Select
            ' Each device's address and port are overwritten with hdev's, so every send below goes
            ' to hdev's address.
            xdevice(i).IP_Adresse = hdev.IP_Adresse
            xdevice(i).IP_Port = hdev.IP_Port

            ' The device's stored config number selects the single row read next.
            SPSConfigNr = xdevice(i).SPS_ConfigNr

            TableMaxRow = 1
            TableMaxCol = 6

            Select Case (xdevice(i).DeviceTyp.Value)
                Case "12"
                    xFieldNames = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,TAB_VZ,Beschreibung"
                    ReDim TableVal(TableMaxRow, TableMaxCol)
                    xTableName = "quadalin.SPS_Config"
                    xWhere = "where SPS_ConfigNr=" & SPSConfigNr
                Case "15"
                    xFieldNames = "Z1_Edit_Ok,Z2_Edit_Ok,Z3_Edit_Ok,Z4_Edit_Ok,ZeitzonenNr,Beschreibung"
                    ReDim TableVal(TableMaxRow, TableMaxCol)
                    xTableName = "quadalin.SPS_Config_OEM"
                    xWhere = "where SPS_ConfigNr_OEM=" & SPSConfigNr
                Case "32" 'ACM1/A
                    xFieldNames = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                    ReDim TableVal(TableMaxRow, TableMaxCol)
                    xTableName = "quadalin.SPS_Config_ACM"
                    xWhere = "where SPS_ConfigNr_ACM=" & SPSConfigNr
                Case "34" 'ACM1/A
                    xFieldNames = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                    ReDim TableVal(TableMaxRow, TableMaxCol)
                    xTableName = "quadalin.SPS_Config_ACM"
                    xWhere = "where SPS_ConfigNr_ACM=" & SPSConfigNr
                Case "36" 'ACM2
                    xFieldNames = "Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,Z66,Beschreibung"
                    ReDim TableVal(TableMaxRow, TableMaxCol)
                    xTableName = "quadalin.SPS_Config_ACM"
                    xWhere = "where SPS_ConfigNr_ACM=" & SPSConfigNr
                Case Else
                    BeepX()

            End Select


            xlOK = ReadXRowsXFields(xTableName, xFieldNames, xWhere, xOrder, TableMaxCol, TableMaxRow, TableVal, 100, recCount, canModify, 0, 0)
            If Not xlOK Then
                TableVal = Nothing
                DbError = True
                Exit Sub
            End If

            ' Columns 1-4 are kept as read. Column 5 is reduced below to "1" or "0".
            For j = 1 To 4
                SavedSPSData(j) = TableVal(1, j)
            Next j

            Select Case xdevice(i).DeviceTyp.Value
                Case "12"

                    TabelleUeberschreiben = valHexStrB(Mid(TableVal(1, 5), SPS_ZZ_OFS_MFS, 2))

                    If TabelleUeberschreiben > 0 Then
                        SavedSPSData(5) = "1"
                    Else
                        SavedSPSData(5) = "0"
                    End If

                Case "15"

                    TabelleUeberschreiben = valB(TableVal(1, 5))

                    If TabelleUeberschreiben > 0 Then
                        SavedSPSData(5) = "1"
                    Else
                        SavedSPSData(5) = "0"
                    End If

                Case "32", "34", "36"

                    ' For ACM, the flag comes from the 4 digits at position 15 of Z66. 32768 or
                    ' any positive value gives "1".
                    TabelleUeberschreiben = valHexStrI(Mid(TableVal(1, 5), SPS_ZZ_OFS_ACM, 4))

                    If TabelleUeberschreiben = 32768 Then
                        SavedSPSData(5) = "1"
                    Else
                        If TabelleUeberschreiben > 0 Then
                            SavedSPSData(5) = "1"
                        Else
                            SavedSPSData(5) = "0"
                        End If
                    End If

                Case Else
                    BeepX()

            End Select

            SavedData = ""
            ' Without a config row, 12 zero digits stand in for the whole first part.
            If recCount = 0 Then
                SavedData = StringS("0", 12)
            Else
                ' The config number and the five values are each written as 2 hex digits. For
                ' example, number 5 with values 1,0,1,1 and flag 1 gives "050100010101".
                SavedData = hex0(SPSConfigNr, 2)
                For j = 1 To 5 'Do not write description here!
                    TabelleUeberschreiben = valB(SavedSPSData(j))
                    SavedData = SavedData & hex0(TabelleUeberschreiben, 2) 'spsCfg.devCfg.SPS_Z1[]

                Next
            End If
            buf = TableVal(1, 6) 'save description
            TableVal = Nothing

            hexbuf = using1I(LG(1163), SPSConfigNr) & " .........." 'Lese SPS Parameter        
            Instruction_1 = LeserName(xdevice(i).DeviceNr, xdevice(i).LeserNr, xdevice(i).DeviceDesc, xdevice(i).DeviceTyp.Value) & vbNewLine

            lblProgdevInfo.Text = Instruction_1 & hexbuf
            pause(200)

            ' A found row whose number and five values are all zero produces the same 12 zeros and
            ' also takes this branch.
            If SavedData = StringS("0", 12) Then
                ' 20 zeros replace the five 4-digit values, so the record is always 32 digits
                ' long.
                SavedData = SavedData & StringS("0", 20)  'entryZ1 ... entryZ4  
            Else
                TableMaxRow = 1

                Select Case (xdevice(i).DeviceTyp.Value)


                    Case "12"
                        TableMaxCol = 5
                        ReDim TableVal(TableMaxRow, TableMaxCol)
                        xTableName = "quadalin.MFS_SPS_Zuordnung"
                        xFieldNames = "Z1,Z2,Z3,Z4,ZeitzonenNr"

                    Case "15"
                        TableMaxCol = 5
                        ReDim TableVal(TableMaxRow, TableMaxCol)
                        xTableName = "quadalin.OEM_SPS_Zuordnung"
                        xFieldNames = "Z1,Z2,Z3,Z4,ZeitzonenNr"

                    Case "32" 'ACM1/A
                        TableMaxCol = 1
                        ReDim TableVal(TableMaxRow, TableMaxCol)
                        xTableName = "quadalin.ACM_SPS_Zuordnung"
                        xFieldNames = "Z66"

                    Case "34" 'ACM1/A
                        TableMaxCol = 1
                        ReDim TableVal(TableMaxRow, TableMaxCol)
                        xTableName = "quadalin.ACM_SPS_Zuordnung"
                        xFieldNames = "Z66"

                    Case "36" 'ACM2
                        TableMaxCol = 1
                        ReDim TableVal(TableMaxRow, TableMaxCol)
                        xTableName = "quadalin.ACM_SPS_Zuordnung"
                        xFieldNames = "Z66"
                End Select


                ' The second read is keyed by DeviceNr, not by the config number.
                xWhere = "where DeviceNr=" & xdevice(i).DeviceNr
                xOrder = ""
                xlOK = ReadXRowsXFields(xTableName, xFieldNames, xWhere, xOrder, TableMaxCol, TableMaxRow, TableVal, 100, recCount, canModify, 0, 0)
                If Not xlOK Then
                    TableVal = Nothing
                    DbError = True
                    Exit Sub
                End If

                Select Case (xdevice(i).DeviceTyp.Value)

                    Case "12", "15" 'PDA (MFS,OEM)

                        ' Each of the five columns becomes 4 hex digits.
                        For j = 1 To 5 'Z1 ... Z4, ZeitzonenNr
                            SavedData = SavedData & hex0(valI(TableVal(1, j)), 4)
                        Next

                    Case "32", "34", "36" 'PDA ACM1/A, ACM2

                        ' Z66 is split at positions 1 (2 digits), 3, 7, 11 and 15 (4 digits each),
                        ' and each part is re-encoded as 4 digits. SPSConfigNr is reused as a
                        ' temporary and is reloaded for the next device.
                        SPSConfigNr = valHexStrB(Mid(TableVal(1, 1), 1, 2))

                        SavedData = SavedData & hex0(SPSConfigNr, 4)

                        SPSConfigNr = valHexStrI(Mid(TableVal(1, 1), 3, 4))

                        SavedData = SavedData & hex0(SPSConfigNr, 4)
                        SPSConfigNr = valHexStrI(Mid(TableVal(1, 1), 7, 4))

                        SavedData = SavedData & hex0(SPSConfigNr, 4)
                        SPSConfigNr = valHexStrI(Mid(TableVal(1, 1), 11, 4))

                        SavedData = SavedData & hex0(SPSConfigNr, 4)
                        SPSConfigNr = valHexStrI(Mid(TableVal(1, 1), SPS_ZZ_OFS_ACM, 4)) 'zzzz
                        SavedData = SavedData & hex0(SPSConfigNr, 4)

                End Select

            End If

            TableVal = Nothing

            ' One progress step per device, capped at Maximum.
            If pbProgdev.Value < pbProgdev.Maximum Then
                pbProgdev.Value = pbProgdev.Value + 1
            End If

            ' For a 32-digit record the length is 16 bytes. The address -1 matches progdev's
            ' default when no EEPROM address is given.
            DC.dalbevio.Set_EpromAddr(CByte(SavedData.Length \ 2), -1)
            DC.dalbevio.Set_EpromHexBuf(SavedData)

            'Save SPS_Config_x
            j = i
            ' Only step 2 is sent, with block -1 and no Do_WaitData; respbuf receives the reply.
            SendOK = Send_DalbeVio(xdevice(j).IP_Adresse, xdevice(j).IP_Port, xdevice(j).DeviceTyp.Value,
                                 xdevice(j).DeviceSNr.Value, xdevice(j).DeviceDesc, CStr("G8"), -1, 2, True, respbuf)

            ' One failure stops the whole run, and devices later in the list are not sent
            ' anything.
            If SendOK = False Then
                xdevice(i).OnlineStatus = 0
                xdevice(i).DeviceTypDesc = "error"
                Exit Sub
            End If

        Next i
        pause(200)

    End Sub

End Module
