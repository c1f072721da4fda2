' Sends summer-time and time-zone settings to devices and configures transponder readers,
' reporting each step in the online window through onlineF.AddToText. Prog_Sommerzeit and
' Prog_Zeitzone share one pattern: they pick the target devices from DeviceNr and let
' SetOnlineProgDev decide whether each one takes part. A single progdev call after the selection
' runs only if at least one device did, while the others are queued through
' Insert_OnlineCmdFailed. Config_TTyp2 is the entry for transponder setup: it hands ACM reader
' types to Config_AcmReader, which copies card serial numbers from the database into EEPROM, and
' writes EEPROM bytes derived from the Devices table for types 11, 13 and 16 itself. Each progdev
' call is preceded by setting the device's OnlineStatus to -3, and ProgFailed is read right after
' to decide what happens next.
Option Strict Off
Option Explicit On

Partial Module DEVICE1

    Public Sub Prog_Sommerzeit(ByVal DeviceNr As Integer)
        ' Returns before any preparation or output when the run has been cancelled.
        If CancelProgram Then Exit Sub

        ' Prepare_Sommerzeit must succeed first; on False no device is touched and no failed
        ' command is queued.
        If Not Prepare_Sommerzeit() Then Exit Sub

        Dim sDevName As String
        Dim dIdx As Integer
        Dim atxt0, atxt0E As String

        ' atxt0E is used for the types listed in the Select Case blocks below and atxt0 for all
        ' other types; both take the device name through using1S.
        atxt0 = lg(99)
        atxt0E = lg(100)

        Dim OnlineProgDev As Boolean
        Dim sTyp As String
        Dim IsLoop As Boolean
        ' -1 targets devices marked in ProgDeviceX, 0 targets every active device except types 0A,
        ' 0B and 17, and any other value targets one device number.
        Select Case DeviceNr
            Case -1
                For dIdx = 1 To ActiveDevices
                    If ProgDeviceX(dIdx) Then
                        sDevName = LeserNameX20(xDevice(dIdx))
                        Select Case xDevice(dIdx).DeviceTyp.Value
                            ' The same type list appears in all four message blocks of this sub,
                            ' so a type added to one must be added to the others to keep the
                            ' messages consistent.
                            Case "15", "16", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                                onlineF.AddToText(using1S(atxt0E, sDevName), 9, False, False)
                            Case Else
                                onlineF.AddToText(using1S(atxt0, sDevName), 9, False, False)
                        End Select
                        ' One True result from SetOnlineProgDev is enough for the progdev call
                        ' after the Select Case to run.
                        If SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, xDevice(dIdx).OnlineStatus) Then
                            OnlineProgDev = True
                        Else
                            ' The not-online message uses the LeserNameX name, while the progress
                            ' line above used LeserNameX20.
                            sDevName = LeserNameX(xDevice(dIdx))
                            If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, sDevName) Then
                                ' With local programming active, the failure is only marked in
                                ' ProgFailed and is queued after the progdev call; otherwise it is
                                ' queued at once as an "SZ" command.
                                If LocalProgIsActive Then
                                    ProgFailed(dIdx) = True
                                Else
                                    Insert_OnlineCmdFailed(dIdx, "SZ", xDevice(dIdx).DeviceNr, 0, "")
                                End If
                            End If
                        End If
                    End If
                Next dIdx

            Case 0
                For dIdx = 1 To ActiveDevices
                    With xDevice(dIdx)
                        sTyp = .DeviceTyp.Value
                        ' Types 0A, 0B and 17 are skipped entirely: no message, no online check
                        ' and no failed command.
                        If sTyp = "0A" OrElse sTyp = "0B" OrElse sTyp = "17" Then Continue For

                        sDevName = LeserNameX20(xDevice(dIdx))
                        Select Case xDevice(dIdx).DeviceTyp.Value
                            Case "15", "16", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                                onlineF.AddToText(using1S(atxt0E, sDevName), 9, False, False)
                            Case Else
                                onlineF.AddToText(using1S(atxt0, sDevName), 9, False, False)
                        End Select
                        If SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, xDevice(dIdx).OnlineStatus) Then
                            OnlineProgDev = True
                        Else
                            sDevName = LeserNameX(xDevice(dIdx))
                            ' LocalProgIsActive is not consulted in this branch, so offline
                            ' devices are queued immediately.
                            If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, sDevName) Then
                                Insert_OnlineCmdFailed(dIdx, "SZ", xDevice(dIdx).DeviceNr, 0, "")
                            End If
                        End If
                    End With
                Next dIdx
            Case Else
                ' The branch below is taken only for a positive index; otherwise the device is
                ' looked up by its number alone.
                dIdx = Get_DeviceIndex(DeviceNr)
                If dIdx > 0 Then
                    sDevName = LeserNameX20(xDevice(dIdx))

                    Select Case xDevice(dIdx).DeviceTyp.Value
                        Case "15", "16", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                            onlineF.AddToText(using1S(atxt0E, sDevName), 9, False, False)
                        Case Else
                            onlineF.AddToText(using1S(atxt0, sDevName), 9, False, False)
                    End Select
                    If SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, xDevice(dIdx).OnlineStatus) Then
                        OnlineProgDev = True
                    Else
                        sDevName = LeserNameX(xDevice(dIdx))
                        If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, sDevName) Then
                            Insert_OnlineCmdFailed(dIdx, "SZ", xDevice(dIdx).DeviceNr, 0, "")
                        End If
                    End If
                Else
                    ' Without an xDevice entry there is no online status, so only the message and
                    ' the failure path are used.
                    sDevName = Get_LeserName20(DeviceNr)
                    sTyp = Get_DeviceTyp(DeviceNr, IsLoop)
                    ' When Get_DeviceTyp sets IsLoop, nothing is shown or queued for the device.
                    If Not IsLoop Then
                        Select Case sTyp
                            Case "15", "16", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                                onlineF.AddToText(using1S(atxt0E, sDevName), 9, False, False)
                            Case Else
                                onlineF.AddToText(using1S(atxt0, sDevName), 9, False, False)
                        End Select

                        sDevName = Get_LeserName(DeviceNr)
                        If Display_NotOnline(sTyp, sDevName) Then
                            ' Index 0 is passed because the device has no slot in xDevice.
                            Insert_OnlineCmdFailed(0, "SZ", DeviceNr, 0, "")
                        End If
                    End If
                End If
        End Select

        ' Runs only when at least one targeted device was online; an all-offline selection sends
        ' nothing.
        If OnlineProgDev Then
            'EEprom-Bytes
            progdev(1, "D", -1)

            ' Devices marked in ProgFailed, by the -1 branch or during progdev, are queued now;
            ' the loop stops at the first insert that returns False, leaving later marked devices
            ' unqueued.
            For dIdx = 1 To ActiveDevices
                If ProgFailed(dIdx) Then
                    If Not Insert_OnlineCmdFailed(dIdx, "SZ", xDevice(dIdx).DeviceNr, 0, "") Then Exit For
                End If
            Next dIdx
        End If
    End Sub

    Public Sub Prog_Zeitzone(ByVal DeviceNr As Integer, ByVal CmdPara As String)
        If CancelProgram Then Exit Sub

        Dim dIdx, ZZone As Integer
        Dim sDevName, AnzeigeText As String

        Dim OnlineProgDev, IsSetZZone As Boolean

        Dim sTyp As String
        Dim IsLoop As Boolean

        ' A "Z-" prefix marks a deleted zone ("Z-5" is zone 5). Prepare_Zeitzone then sets
        ' IsSetZZone to whether the zone has no row, so that the devices clear it (lg(101)).
        Select Case Mid$(CmdPara, 1, 2)
            Case "Z-"
                ' Example: "Z-5" gives zone 5 with IsSetZZone True, while "12" gives zone 12 with
                ' IsSetZZone False until Prepare_Zeitzone adjusts it.
                ZZone = valI(Mid$(CmdPara, 3))
                IsSetZZone = True
            Case Else
                ZZone = valI(CmdPara)
        End Select
        ' Zones outside 1 to 31 end the sub silently, before Prepare_Zeitzone, with no message and
        ' nothing queued.
        If ZZone < 1 Or ZZone > 31 Then Exit Sub

        If Not Prepare_Zeitzone(ZZone, IsSetZZone) Then Exit Sub

        Select Case DeviceNr
            Case -1
                For dIdx = 1 To ActiveDevices
                    If ProgDeviceX(dIdx) Then
                        sDevName = LeserNameX20(xDevice(dIdx))
                        ' IsSetZZone, as left by Prepare_Zeitzone, picks lg(101) over lg(102);
                        ' both take the zone number and the device name.
                        If IsSetZZone Then
                            AnzeigeText = using2S(lg(101), CStr(ZZone), sDevName)
                        Else
                            AnzeigeText = using2S(lg(102), CStr(ZZone), sDevName)
                        End If
                        onlineF.AddToText(AnzeigeText, 9, False, False)
                        If SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, xDevice(dIdx).OnlineStatus) Then
                            OnlineProgDev = True
                        Else
                            sDevName = LeserNameX(xDevice(dIdx))
                            If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, sDevName) Then
                                If LocalProgIsActive Then
                                    ProgFailed(dIdx) = True
                                Else
                                    ' CmdPara is stored unchanged with the "ZE" command, so the
                                    ' queued entry keeps any "Z-" prefix.
                                    Insert_OnlineCmdFailed(dIdx, "ZE", xDevice(dIdx).DeviceNr, 0, CmdPara)
                                End If
                            End If
                        End If
                    End If
                Next dIdx

            Case 0
                For dIdx = 1 To ActiveDevices
                    With xDevice(dIdx)
                        sTyp = .DeviceTyp.Value
                        If sTyp = "0A" OrElse sTyp = "0B" OrElse sTyp = "17" Then Continue For

                        sDevName = LeserNameX20(xDevice(dIdx))
                        If IsSetZZone Then
                            AnzeigeText = using2S(lg(101), CStr(ZZone), sDevName)
                        Else
                            AnzeigeText = using2S(lg(102), CStr(ZZone), sDevName)
                        End If
                        onlineF.AddToText(AnzeigeText, 9, False, False)
                        If SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, xDevice(dIdx).OnlineStatus) Then
                            OnlineProgDev = True
                        Else
                            sDevName = LeserNameX(xDevice(dIdx))
                            If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, sDevName) Then
                                Insert_OnlineCmdFailed(dIdx, "ZE", xDevice(dIdx).DeviceNr, 0, CmdPara)
                            End If
                        End If
                    End With
                Next dIdx
                ' Called only for DeviceNr 0, after all devices were handled, whether or not any
                ' of them was online.
                Fill_ZZoneMinuten(ZZone)

            Case Else
                dIdx = Get_DeviceIndex(DeviceNr)
                If dIdx > 0 Then
                    sDevName = LeserNameX20(xDevice(dIdx))
                    If IsSetZZone Then
                        AnzeigeText = using2S(lg(101), CStr(ZZone), sDevName)
                    Else
                        AnzeigeText = using2S(lg(102), CStr(ZZone), sDevName)
                    End If
                    onlineF.AddToText(AnzeigeText, 9, False, False)
                    If SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, xDevice(dIdx).OnlineStatus) Then
                        OnlineProgDev = True
                    Else
                        sDevName = LeserNameX(xDevice(dIdx))
                        If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, sDevName) Then
                            Insert_OnlineCmdFailed(dIdx, "ZE", xDevice(dIdx).DeviceNr, 0, CmdPara)
                        End If
                    End If
                Else
                    sDevName = Get_LeserName20(DeviceNr)
                    If IsSetZZone Then
                        AnzeigeText = using2S(lg(101), CStr(ZZone), sDevName)
                    Else
                        AnzeigeText = using2S(lg(102), CStr(ZZone), sDevName)
                    End If
                    onlineF.AddToText(AnzeigeText, 9, False, False)

                    sDevName = Get_LeserName(DeviceNr)
                    ' This branch has no IsLoop check, so an unknown device number is always
                    ' reported and, if Display_NotOnline agrees, queued.
                    sTyp = Get_DeviceTyp(DeviceNr, IsLoop)
                    If Display_NotOnline(sTyp, sDevName) Then
                        Insert_OnlineCmdFailed(0, "ZE", DeviceNr, 0, CmdPara)
                    End If
                End If
        End Select

        If OnlineProgDev Then
            ' Same sweep as in Prog_Sommerzeit, but with progdev command "L" and failed commands
            ' of type "ZE" carrying CmdPara.
            progdev(1, "L", -1)

            For dIdx = 1 To ActiveDevices
                If ProgFailed(dIdx) Then
                    If Not Insert_OnlineCmdFailed(dIdx, "ZE", xDevice(dIdx).DeviceNr, 0, CmdPara) Then Exit For
                End If
            Next dIdx

        End If
    End Sub

    ''' <summary>
    ''' Builds the heading for transponder setup: lg(106) for type 16, lg(270) for the listed ACM
    ''' reader types, lg(105) for all others, each filled with the LeserNameX20 name.
    ''' </summary>
    Private Function Config_TTyp2Info(ByVal dIdx As Integer) As String
        Dim msg As String

        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "16"
                msg = lg(106)

            Case "32", "34", "36", "3C", "3E", "3F"
                msg = lg(270)

            Case Else
                msg = lg(105)
        End Select
        Dim devn As String = LeserNameX20(xDevice(dIdx))

        Return using1S(msg, devn)

    End Function

    ''' <summary>
    ''' Copies up to three card serial numbers stored for the reader's ACM partner type into the
    ''' reader's EEPROM, then reads and shows its status. Returns False only when the database query
    ''' fails; a failed device call returns the Insert_OnlineCmdFailed result or, where tolerated,
    ''' True. IsCTCmd makes every slot get written, using placeholders for missing cards.
    ''' </summary>
    Private Function Config_AcmReader(ByVal cfgmsg As String, ByVal dIdx As Integer, _
                                         ByVal IsCTCmd As Boolean) As Boolean
        Const num_cards = 3

        Dim sn As String
        Dim cEpromSnr As String
        Dim cAcmSnr As String
        Dim CardSnr2(num_cards) As String
        Dim CrdSnrIdChanged As Boolean

        Dim snrIdBuf As String

        Dim log_useld(num_cards) As Boolean
        Dim rxstr As String
        Dim rxword(num_cards) As String

        Dim DevNr As Integer
        Dim sTyp As String
        Dim state As Integer
        Dim wsta As Integer
        Dim idx As Integer
        Dim result As String
        Dim AbfrageFehler As Boolean

        DevNr = xDevice(dIdx).DeviceNr
        sTyp = xDevice(dIdx).DeviceTyp.Value
        ' Each reader type maps to the ACM type one below it in hex (32 to 31, 3E to 3D); 3F and
        ' any other type return True without device access.
        Select Case sTyp
            Case "32"
                cAcmSnr = "31"

            Case "34"
                cAcmSnr = "33"

            Case "36"
                cAcmSnr = "35"

            Case "3C"
                cAcmSnr = "3B"

            Case "3E"
                cAcmSnr = "3D"

            Case Else
                Return True
        End Select

        Const mySection = "quadalin.Device_OtherData"
        Const myXKeys = "DeviceSerienNr"
        Dim mySearch As String

        mySearch = "where DeviceNr=" + CStr(DevNr) + " and DeviceTyp=" + AddHk(cAcmSnr)

        ' Slots are read in order; reading stops at the first serial that is not exactly 8
        ' characters, so that slot and all later ones stay empty and a gap at slot 2 also hides
        ' slot 3.
        For idx = 1 To num_cards
            Dim tableWhere = mySearch & " and LeserIdx=" & idx
            rxword(idx) = Get_Field(mySection, myXKeys, tableWhere, AbfrageFehler)
            If AbfrageFehler Then
                ' A database error aborts before any device communication.
                Return False
            ElseIf Len(rxword(idx)) = 8 Then
            Else
                rxword(idx) = ""
                Exit For
            End If
        Next idx
        ' Without a first card there is nothing to write unless this is a CT command.
        If rxword(1) = "" AndAlso Not IsCTCmd Then Return True

        xDevice(dIdx).OnlineStatus = -3
        ' The "V8" reply holds the EEPROM serial area, 10 characters per slot: 2 for the type, 8
        ' for the serial.
        result = progdev(3, "V8", -1)

        If ProgFailed(dIdx) Then
            Return Insert_OnlineCmdFailed(dIdx, "CT", DevNr, 0, "")
        End If

        For idx = 1 To num_cards
            ' On an empty slot a normal run stops, while a CT command writes a placeholder of
            ' uppercase F characters so that the slot is overwritten.
            If rxword(idx) = "" Then
                If Not IsCTCmd Then Exit For

                CardSnr2(idx) = StringS(UCase("f"), 2)
                rxword(idx) = StringS(UCase("f"), 8)
            Else
                CardSnr2(idx) = cAcmSnr
            End If

            If idx = 1 Then
                ' The heading is shown once, just before the first slot line.
                onlineF.AddToText(cfgmsg, 9, False, False)
            End If

            rxstr = lg(2) & " " & idx & ": " & CardSnr2(idx) & "." & rxword(idx)
            onlineF.AddToText(rxstr, 1, False, False)


            ' Slot idx starts at character (idx-1)*10+1: slot 1 at 1, slot 2 at 11, slot 3 at 21.
            cEpromSnr = Mid$(result, (idx - 1) * 10 + 1, 10)

            sn = CardSnr2(idx) & rxword(idx)

            ' sn is type plus serial, e.g. "31" and "12AB34CD" give "3112AB34CD"; only slots whose
            ' 10 characters differ from the EEPROM are written.
            If cEpromSnr <> sn Then
                'Eprom-Update
                snrIdBuf = hex0(idx, 2) & sn

                ' The buffer is the slot number as two hex digits followed by sn, e.g. "02" before
                ' sn for slot 2, sent with EEPROM address 6 through "U8".
                dalbevio.Set_EpromAddr(6, -1)
                dalbevio.Set_EpromHexBuf(snrIdBuf)
                xDevice(dIdx).OnlineStatus = -3

                progdev(1, "U8", -1)

                If ProgFailed(dIdx) Then
                    ' A failed write skips the remaining slots and returns the queue result; slots
                    ' written before it stay written.
                    Return Insert_OnlineCmdFailed(dIdx, "CT", DevNr, 0, "")
                End If
                CrdSnrIdChanged = True
            End If
        Next idx

        ' "X" is sent once after any change; its failure is cleared and OnlineStatus reset to -1
        ' so the status read below still happens.
        If CrdSnrIdChanged Then
            xDevice(dIdx).OnlineStatus = -3
            progdev(1, "X", -1)
            If ProgFailed(dIdx) Then
                ProgFailed(dIdx) = False
                xDevice(dIdx).OnlineStatus = -1
            End If
        End If

        xDevice(dIdx).OnlineStatus = -3
        ' A failed status read is tolerated: the flags are reset and True is returned without a
        ' status line.
        result = progdev(1, "S8X", -1)
        If ProgFailed(dIdx) Then
            ProgFailed(dIdx) = False
            xDevice(dIdx).OnlineStatus = -1
            Return True
        End If

        ' state comes from characters 3 and 4 of the reply and the card mask from characters 15
        ' and 16, each read as one hex byte.
        state = valHexStrB(Mid$(result, 3, 2))
        wsta = valHexStrB(Mid$(result, 15, 2))

        ' Bits 1, 2 and 4 of wsta belong to slots 1, 2 and 3; e.g. wsta 5 shows lg(194) for slots
        ' 1 and 3 and "XX" for slot 2.
        log_useld(1) = ((wsta) And 1) = 1
        log_useld(2) = ((wsta) And 2) = 2
        log_useld(3) = ((wsta) And 4) = 4

        rxstr = lg(2) & " - " & using1I(lg(242), state) & " - " & lg(22) & ": "
        If log_useld(1) Then rxstr &= lg(194) Else rxstr &= "XX"
        rxstr &= ", "
        If log_useld(2) Then rxstr &= lg(194) Else rxstr &= "XX"
        rxstr &= ", "
        If log_useld(3) Then rxstr &= lg(194) Else rxstr &= "XX"

        onlineF.AddToText(rxstr, 1, False, False)

        Return True
    End Function

    ''' <summary>
    ''' Configures the transponder of one device given by its xDevice index; returns False on a
    ''' failed database read, otherwise True or the result of queueing a failed "CT" command.
    ''' </summary>
    Public Function Config_TTyp2(ByVal dIdx As Integer, Optional ByVal IsCTCmd As Boolean = False) As Boolean
        Dim msg As String
        msg = Config_TTyp2Info(dIdx)

        Dim DevNr As Integer
        Dim sTyp As String
        DevNr = xDevice(dIdx).DeviceNr
        sTyp = xDevice(dIdx).DeviceTyp.Value
        Select Case sTyp
            ' ACM reader types are handed over completely; 3F reaches Config_AcmReader but gets
            ' True there without action.
            Case "32", "34", "36", "3C", "3E", "3F"
                Return Config_AcmReader(msg, dIdx, IsCTCmd)

            ' Types 11, 13 and 16 fall through to the database-driven EEPROM setup below.
            Case "11", "13", "16"

            Case Else
                ' Every other type only gets the heading and the lg(108) note and counts as
                ' success.
                onlineF.AddToText(msg, 9, False, False)
                Dim anzText As String = LeserNameX20(xDevice(dIdx))
                anzText = using1S(lg(108), anzText)
                onlineF.AddToText(vbTab & anzText, 12, False, False)

                Return True
        End Select


        Dim orSection As String
        Dim orXKeys As String
        Dim mySearch As String
        Dim myText As String
        Dim readbuf(,) As String
        Dim anz, HH As Integer
        Dim mAlarmgeraet() As String
        Dim returnval As Boolean
        Dim Readed As Boolean
        Dim ErrorNr1 As Integer
        Dim errPos1 As Boolean

        Dim Set_TTyp As String = ""
        Dim Set_Pausezeit As String = ""
        Dim Set_IOTyp As String
        Dim typS As Integer
        Dim Set_Zeitfensteralarm As String
        Dim Set_Verzoegerung As String = ""
        Dim typVa As Integer

        orSection = "quadalin.Devices"
        orXKeys = "DX_S1,DX_C2"

        mySearch = "where DeviceNr=" & DevNr
        myText = ""
        anz = 2
        HH = 1

        ReDim readbuf(HH, anz)
        ' Reads DX_S1 and DX_C2 of the device's row into readbuf(1,1) and readbuf(1,2); a False
        ' return ends the function with False.
        returnval = ReadXRowsXFields(orSection, orXKeys, mySearch, myText, anz, HH, readbuf, 100, Readed, ErrorNr1, errPos1, 0)
        If returnval = False Then
            readbuf = Nothing
            Return False
        Else
            ' ErrorNr1 0 is treated as nothing to configure: the lg(109) note is shown and True
            ' returned without any EEPROM write.
            If ErrorNr1 = 0 Then
                onlineF.AddToText(msg, 9, False, False)
                Dim anzText As String = LeserNameX20(xDevice(dIdx))
                anzText = using1S(lg(109), anzText)
                onlineF.AddToText(vbTab & anzText, 12, False, False)
                readbuf = Nothing
                Return True
            End If
            onlineF.AddToText(msg, 9, False, False)

            ' typVa, the integer value of DX_S1, drives the EEPROM values and is kept in
            ' TransponderCfg.
            typVa = valI(readbuf(1, 1))
            If sTyp = "16" Then
                ' For type 16, DX_C2 holds delay and pause separated by ";", each multiplied by 10
                ' and held within 10 to 250 before becoming two hex digits.
                mAlarmgeraet = Split(readbuf(1, 2), ";", -1, CompareMethod.Text)

                If UBound(mAlarmgeraet) = 1 Then
                    ' Example: a delay part of 3 gives 30, written as "1E"; a product below 10 is
                    ' raised to 10 and one above 250 is cut to 250.
                    anz = GetLeftNumeric(mAlarmgeraet(0), 6) * 10
                    If anz < 10 Then anz = 10
                    If anz > 250 Then anz = 250
                    Set_Verzoegerung = hex0(anz, 2)

                    anz = GetLeftNumeric(mAlarmgeraet(1), 1)
                    anz *= 10
                    If anz < 10 Then anz = 10
                    If anz > 250 Then anz = 250
                    Set_Pausezeit = hex0(anz, 2)
                Else
                    ' Without exactly two parts the defaults are delay 60 ("3C") and pause 10
                    ' ("0A").
                    Set_Verzoegerung = hex0(60, 2)
                    Set_Pausezeit = hex0(10, 2)
                End If
                Set_TTyp = hex0(1, 2)

                ' typS is set only here, so the bits read below come from DX_S1 only for type 16.
                typS = typVa
            End If

            readbuf = Nothing
            If sTyp = "11" Then
                ' Type 11: one byte at EEPROM address 25, typVa as two hex digits.
                xEpromLen = 1
                xEpromAdr = 25
                xEpromBuf = hex0(typVa, 2)
            ElseIf sTyp = "13" Then
                xEpromLen = 1
                xEpromAdr = 24
                ' Type 13: one byte at address 24, "0A" when typVa is 1 and "5A" for any other
                ' value.
                If typVa = 1 Then
                    xEpromBuf = "0A"
                Else
                    xEpromBuf = "5A"
                End If
            Else
                Dim IsIOTyp As Boolean
                IsIOTyp = True
                ' Bit 64 of typS selects IOTyp "03", otherwise "00".
                If ((typS) And 64) = 0 Then IsIOTyp = False

                ' Starts at 4 only if bit 16 is set, adds 1 for bit 4 and 2 for bit 1; e.g. typS
                ' 21 (16+4+1) gives 7, written in decimal as "07" by str0.
                HH = 4
                If ((typS) And 16) = 0 Then HH = 0
                If ((typS) And 4) = 4 Then HH += 1
                If ((typS) And 1) = 1 Then HH = HH + 2
                Set_Zeitfensteralarm = str0(HH, 2)

                If IsIOTyp Then
                    Set_IOTyp = "03"
                Else
                    Set_IOTyp = "00"
                End If
                xEpromLen = 4
                xEpromAdr = 57
                ' Four bytes at address 57, in the order TTyp, delay, IOTyp, Zeitfensteralarm.
                xEpromBuf = Set_TTyp & Set_Verzoegerung & Set_IOTyp & Set_Zeitfensteralarm
            End If

            ' TransponderCfg is updated before the write, so it holds DX_S1 even if the write
            ' below fails.
            If xDevice(dIdx).TransponderCfg <> typVa Then
                xDevice(dIdx).TransponderCfg = typVa
            End If

            xDevice(dIdx).OnlineStatus = -3
            ' The EEPROM length, address and buffer set above are in place before this "B" call; a
            ' failure queues a "CT" command and returns its result.
            progdev(1, "B", -1)

            If ProgFailed(dIdx) Then
                Return Insert_OnlineCmdFailed(dIdx, "CT", DevNr, 0, "")
            End If

            ' Type 16 needs a second "B" write of the pause byte at address 73, reached only when
            ' the first write succeeded.
            If sTyp = "16" Then
                xEpromLen = 1
                xEpromAdr = 73
                xEpromBuf = Set_Pausezeit
                xDevice(dIdx).OnlineStatus = -3
                progdev(1, "B", -1)

                If ProgFailed(dIdx) Then
                    Return Insert_OnlineCmdFailed(dIdx, "CT", DevNr, 0, "")
                End If
            End If
        End If
        Return True
    End Function

End Module
