' Loads the reader devices of this program's line from the quadalin.VDevices view into the shared
' xDevice table and reports the outcome in the online window and status bar. Depending on DeviceNr
' and the stored status, Read_Devices either only calls Refresh_Device, rereads a single row that
' kept its position, or rebuilds the whole table while carrying runtime state of old entries over
' by DeviceNr. For each row it sets UDP/AES flags and counters, resets door status records, writes
' a file record per device (ending with an EOF record after a full build) and commits the database
' changes once. Sockets are closed and, where PTG/ACM devices are in use, pass control is stopped
' before the rebuild and restarted afterwards; every exit runs through the FinishRefresh label.
Partial Module DEVICE1

    ' ***********************************************************************
    ' Funktion Read_Devices() - Liest die Devicetabelle 
    ' ***********************************************************************
    Public Function Read_Devices(ByVal DeviceNr As Integer, Optional ByVal CmdPara As String = "") As Boolean
        Dim DeviceLast As Integer = Nothing
        Dim iniDx As Integer = Nothing
        ' Failure flag: set by any failed lookup, door-status write, version write or commit, and
        ' checked at the end so the function then returns False.
        Dim d As Boolean
        Dim OldUdp2 As Boolean
        Dim OldUdp3 As Boolean
        Dim AkDeviceStatus As Boolean
        Dim AkTSta As String
        Dim AktDevice As String
        Dim AktStatOnline As Boolean
        Dim AkErrLogOffline As Boolean
        Dim RefreshTab As Boolean = False
        Dim f As Integer
        Dim Dx As Integer
        Dim Dy As Integer
        ' True once the previous table has been copied into ReadDeviceCfg; it enables carrying
        ' state over per device and reporting devices that disappeared.
        Dim Change As Boolean = False
        Dim ChgCheck As Boolean
        Dim Msg As Boolean
        ' Index of the device in xDevice when only that one entry is refreshed; 0 means the whole
        ' table is rebuilt.
        Dim DeviceLine As Integer
        Dim DeviceUmRegion As Integer
        Dim LastDeviceNr As Integer
        Dim iT As Integer
        Dim SearchedDeviceNr As Integer
        ' Number of devices counted as online, shown in the status line together with
        ' ActiveDevices.
        Dim LastActive As Integer
        Dim TextX3 As String
        Dim Hk As Integer
        Dim kx As Integer
        Dim ky As Integer
        Dim RecAnz As Integer = Nothing
        Dim FoundDevice As Boolean
        Dim FoundDeviceDx As Integer
        Dim RefreshAll As Boolean = False
        Dim LC As Integer
        Dim UdpKeyA32 As String
        Dim TabCmd As String
        Dim DeviceCol As String
        Dim DeviceCmd As String
        Dim DeviceOrd As String
        Dim ReadResult As Boolean
        Dim SearchDeviceNr As String = ""
        ' Set for full rebuilds (and for a single refresh that falls back to one); only then does
        ' the block near the end restart pass control, recount UDP4 devices and report vanished
        ' devices.
        Dim ErrorReg As Boolean = Nothing
        ' Snapshot of the old xDevice entries, used to restore runtime state by DeviceNr and to
        ' find devices no longer listed.
        Dim ReadDeviceCfg() As CONFIG.DeviceType = Nothing
        Dim Pod As Integer
        Dim CfgTyp As String

        Dim TextArr(,) As String = Nothing
        ' Default result; only the fast paths, the type-skip path and the final check set True, so
        ' every other early exit returns False.
        Read_Devices = False

        ' --------------------- DeviceNr testen ------------------
        If DeviceNr > 0 Then
            ' A positive index means the device is already in the in-memory table.
            Pod = Get_DeviceIndex(DeviceNr)
            If Pod > 0 Then
                ' Fast path: if the stored online state and the in-memory AkStatus agree for a
                ' device of this line, only Refresh_Device runs and the table is not reloaded.
                If CmdPara = "" Then
                    AktStatOnline = Get_DeviceStatusOnline(DeviceNr, f, AkErrLogOffline)
                    If f = xLineNr Then
                        If AktStatOnline Then
                            If xDevice(Pod).AkStatus Then
                                Refresh_Device(xDevice(Pod), True)
                                Read_Devices = True
                                GoTo FinishRefresh
                            End If
                        Else
                            If Not xDevice(Pod).AkStatus Then
                                Refresh_Device(xDevice(Pod), False)
                                Read_Devices = True
                                GoTo FinishRefresh
                            End If
                        End If
                    End If
                End If
                ' The display name and the old status are kept so the messages at the end can
                ' compare old and new state.
                SearchDeviceNr = LeserNameX(xDevice(Pod))
                AkDeviceStatus = xDevice(Pod).AkStatus
                ' A non-empty CmdPara only logs a message for a known device ("0" picks lg(94),
                ' anything else lg(93)) and returns False without reloading.
                If CmdPara <> "" Then
                    If CmdPara = "0" Then
                        TextX3 = using1S(ONLINE1.lg(94), SearchDeviceNr)
                    Else
                        TextX3 = using1S(ONLINE1.lg(93), SearchDeviceNr)
                    End If
                    onlineF.AddToText(TextX3, 9, False, False)
                    Read_Devices = False
                    GoTo FinishRefresh

                ElseIf f = ONLINE1.xLineNr Then
                    DeviceLine = Pod
                End If
            Else
                ' Device not yet in the table: its type decides whether a reload is needed.
                CfgTyp = Get_DeviceTyp(DeviceNr, d)
                If d Then
                    GoTo FinishRefresh
                End If
                Select Case CfgTyp
                    ' The same type codes as in the query below; for these an empty CmdPara
                    ' continues with a full rebuild, since DeviceLine stays 0.
                    Case "0A", "0B", "11", "12", "13", "14", "15", "16", "17", "18", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                        If CmdPara = "" Then
                            GoTo Ok0
                        ElseIf CmdPara = "1" Then
                            SearchDeviceNr = Get_LeserName(DeviceNr)
                            TextX3 = using1S(ONLINE1.lg(93), SearchDeviceNr)
                            onlineF.AddToText(TextX3, 9, False, False)
                        End If
                        Read_Devices = False
                        GoTo FinishRefresh
                    ' Types outside the list are not handled by this table, so the call succeeds
                    ' without doing anything.
                    Case Else
                        Read_Devices = True
                        GoTo FinishRefresh
                End Select
            End If
        End If

Ok0:
        SOCKET1.CloseSockets()      ' die entsprechenden Lesersockets müssen neuaufgebaut werden

        ' -1 resets door status with "null", a single refresh keeps door status and stops pass
        ' control only for a device with UmStatus > 0, any other call resets with "''".
        If DeviceNr = -1 Then
            ChgCheck = Set_TuerStat(0, "null", True)
            If XXX_PTG_DEVICES = True Or XXX_ACM_DEVICES = True Then
                PTG_ACM_RDR.Stop_PassControl(False)
            End If
        ElseIf DeviceLine > 0 Then
            ChgCheck = True
            If XXX_PTG_DEVICES = True Or XXX_ACM_DEVICES = True Then
                If xDevice(DeviceLine).UmStatus > 0 Then
                    PTG_ACM_RDR.Stop_PassControl(False)
                End If
            End If
        Else
            ChgCheck = Set_TuerStat(0, "''", True)
            If XXX_PTG_DEVICES = True Or XXX_ACM_DEVICES = True Then
                PTG_ACM_RDR.Stop_PassControl(False)
            End If
        End If
        ' A failed door-status reset aborts before anything is read, returning False.
        If ChgCheck = False Then
            GoTo FinishRefresh
        End If

        ' Cleared here and refilled with the device counts after the reload.
        onlineF.stb2.Items(0).Text = ""

        ' ----------------- neue Geräteliste selektieren ----------------------

        If DeviceNr >= 0 Then
            ' The request message is logged before the query; a full rebuild logs lg(92) and marks
            ' ErrorReg.
            If DeviceLine > 0 Then
                TextX3 = using1S(ONLINE1.lg(154), SearchDeviceNr)
                onlineF.AddToText(TextX3, 9, False, False)
                TextX3 = vbTab + ONLINE1.lg(155)
                onlineF.AddToText(TextX3, 2, False, False)
            Else
                onlineF.AddToText(ONLINE1.lg(92), 9, False, False)
                ErrorReg = True
            End If

            ' ----------------- WSQL lesen -----------------

            TabCmd = "quadalin.VDevices"
            ' The column order fixes the TextArr column indices used below: 1 DeviceNr, 2
            ' DeviceTyp, up to 20 DX_C3.
            DeviceCol = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,ZE_Buchung,SP_EreigLogs,SP_Ereignis,Max_Transponder,MandantNr,DX_S1,Status,FTagKalenderNr,DX_I4,DX_C1,DX_S0,DX_C3"
            ' Restricts the rows to this program's line and to the type codes accepted above.
            DeviceCmd = using2S("where LineNr=# and DeviceTyp in (#)", CStr(ONLINE1.xLineNr), "'0A','0B','11','12','13','14','15','16','17','18','22','32','34','36','3C','3E','3F','4B','4F'")
            ' Row order defines the xDevice index of each device, which the single-device refresh
            ' relies on.
            DeviceOrd = "order by TCP_HostAdresse,TCP_HostPort,ZE_Buchung,DeviceTyp,DeviceSerienNr"
            ' TextArr holds up to MAX_LESER rows of 20 columns; RecAnz receives the number of rows
            ' read.
            Hk = ONLINE1.MAX_LESER
            LC = 20
            ReDim TextArr(Hk, LC)
            ReadResult = ONLINE1.ReadXRowsXFields(TabCmd, DeviceCol, DeviceCmd, DeviceOrd, LC, Hk, TextArr, 100, RefreshTab, RecAnz, RefreshAll, 0)
            ' A failed read leaves xDevice untouched and returns False.
            If Not ReadResult Then
                TextArr = Nothing
                GoTo FinishRefresh
            End If
        End If

        ' With DeviceNr = -1 no query runs, RecAnz stays 0 and the else branch below empties the
        ' table.
        If RecAnz > 0 Then
            If DeviceLine > 0 Then
                ' Looks for the requested device among the new rows while counting the other rows'
                ' devices that are online in the current table.
                For Dx = 1 To RecAnz
                    If TextArr(Dx, 1) = CStr(DeviceNr) Then
                        ' Same position as before, e.g. DeviceLine = 3 and row 3 holds DeviceNr:
                        ' only row 3 is reread in the loop below.
                        If Dx = DeviceLine Then
                            ' gesuchte Device ist noch vorhanden
                            DeviceUmRegion = Dx
                            LastDeviceNr = Dx
                        Else
                            ' The device moved to another row, so indices no longer match; door
                            ' status is reset, ErrorReg is set and DeviceLine = 0 switches to a
                            ' full rebuild.
                            Set_TuerStat(0, "''", True)
                            If XXX_PTG_DEVICES = True Or XXX_ACM_DEVICES = True Then
                                PTG_ACM_RDR.Stop_PassControl(False)
                            End If
                            onlineF.AddToText(ONLINE1.lg(92), 9, False, False)
                            ErrorReg = True
                            LastActive = 0
                            DeviceLine = 0
                            DeviceUmRegion = -1
                            LastDeviceNr = -1
                        End If
                    Else
                        If Dx <= UBound(xDevice) AndAlso xDevice(Dx).OnlineStatus Then
                            LastActive += 1
                        End If
                    End If
                Next
                ' Requested device not among the rows at all: nothing is rebuilt and the result
                ' stays False.
                If DeviceUmRegion = 0 And LastDeviceNr = 0 Then
                    TextArr = Nothing
                    GoTo FinishRefresh
                End If
            End If
            If DeviceLine = 0 Then
                ' Full rebuild covers rows 1 to RecAnz; the range values set in the loop above are
                ' replaced here.
                DeviceUmRegion = 1
                LastDeviceNr = RecAnz
                If ActiveDevices > 0 Then
                    ' Copies entries 0 to ActiveDevices of the old table before xDevice is
                    ' re-dimensioned and initialised.
                    ReDim ReadDeviceCfg(ActiveDevices)
                    For DeviceLast = 0 To ActiveDevices
                        ReadDeviceCfg(DeviceLast).Initialize()
                        ReadDeviceCfg(DeviceLast) = xDevice(DeviceLast)
                    Next
                    iniDx = ActiveDevices
                    Change = True
                End If
                ' The table is sized to the row count and every entry, including index 0, is
                ' initialised.
                ReDim xDevice(LastDeviceNr)
                THREADS1.THREADS1_Initialize()
                For DeviceLast = 0 To LastDeviceNr
                    xDevice(DeviceLast).Initialize()
                Next
                dalbevio.THK_AESCount = RecAnz
                Udp2DeviceCnt = 0
                Udp3DeviceCnt = 0
                Udp4DeviceCnt = 0
                XXX_KDS_DEVICES = False
                XXX_PTG_DEVICES = False
                ' Default reader type codes; a type 18 row replaces them in the loop below.
                TYP_UM_RDR1 = "32"
                TYP_UM_RDR2 = "34"
                TYP_UM_RDR3 = "36"
                TYP_UM_RDR4 = "3C"
            End If

            For DeviceLast = DeviceUmRegion To LastDeviceNr
                ' Column 19 selects the UDP variant: "4" also counts as UDP2, "2" is UDP2, "3" is
                ' UDP3.
                xDevice(DeviceLast).IsUdp4Device = If(TextArr(DeviceLast, 19) = "4", True, False)
                ' A 32-character column 18 value is decrypted into the UDP4 key; other lengths
                ' leave the key as initialised.
                If xDevice(DeviceLast).IsUdp4Device AndAlso Len(TextArr(DeviceLast, 18)) = 32 Then
                    xDevice(DeviceLast).PRO_AESKey32.Value = THREADS1.DecryptELS2(TextArr(DeviceLast, 18))
                End If
                ' In a single refresh the old UDP flags are kept so the counters below grow only
                ' when a device newly becomes UDP2 or UDP3.
                If DeviceLine > 0 Then
                    OldUdp2 = xDevice(DeviceLast).IsUdp2Device
                    OldUdp3 = xDevice(DeviceLast).IsUdp3Device
                End If
                xDevice(DeviceLast).IsUdp2Device = If(TextArr(DeviceLast, 19) = "2" Or xDevice(DeviceLast).IsUdp4Device, True, False)
                xDevice(DeviceLast).IsUdp3Device = If(TextArr(DeviceLast, 19) = "3", True, False)
                xDevice(DeviceLast).AddOnInfo = ONLINE1.valI(TextArr(DeviceLast, 17))
                xDevice(DeviceLast).FTagKalenderNr = ONLINE1.valI(TextArr(DeviceLast, 16))
                xDevice(DeviceLast).DeviceNr = ONLINE1.valI(TextArr(DeviceLast, 1))
                xDevice(DeviceLast).DeviceTyp.Value = ONLINE1.str0S(TextArr(DeviceLast, 2), 2)
                xDevice(DeviceLast).DeviceTypDesc = TextArr(DeviceLast, 3)
                xDevice(DeviceLast).DeviceSNr.Value = ONLINE1.str0S(TextArr(DeviceLast, 4), 8)
                xDevice(DeviceLast).LeserNr = TextArr(DeviceLast, 5)
                xDevice(DeviceLast).IP_Adresse = TextArr(DeviceLast, 6)
                xDevice(DeviceLast).Port = TextArr(DeviceLast, 7)
                xDevice(DeviceLast).DeviceDesc = TextArr(DeviceLast, 8)
                xDevice(DeviceLast).ZE_Buchung = ONLINE1.valI(TextArr(DeviceLast, 9))
                String1ToArray(TextArr(DeviceLast, 10), xDevice(DeviceLast).SP_EreigLogs, 15)
                String1ToArray(TextArr(DeviceLast, 11), xDevice(DeviceLast).SP_Ereignis, 255)
                xDevice(DeviceLast).Max_Transponder = ONLINE1.valI(TextArr(DeviceLast, 12))
                xDevice(DeviceLast).DeviceMndt = ONLINE1.valI(TextArr(DeviceLast, 13))
                xDevice(DeviceLast).TransponderCfg = ONLINE1.valI(TextArr(DeviceLast, 14))
                ' Column 15 "1" marks the device active; any other value leaves it inactive.
                xDevice(DeviceLast).AkStatus = If(TextArr(DeviceLast, 15) = "1", True, False)
                xDevice(DeviceLast).EpromType = ""
                xDevice(DeviceLast).Index = DeviceLast
                ' Type-specific setup; a failed SPS or KDS lookup ends the whole call with False.
                Select Case xDevice(DeviceLast).DeviceTyp.Value
                    Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                        xDevice(DeviceLast).SPS_ConfigNr = SPS.Get_SPS_ConfigNr(xDevice(DeviceLast).DeviceTyp.Value, xDevice(DeviceLast).DeviceNr, d)
                        If d Then
                            TextArr = Nothing
                            GoTo FinishRefresh
                        End If
                    Case "17"
                        XXX_KDS_DEVICES = True
                        If Not KDS_MIO.Get_KDS_IO_ZE_Zuordnung(xDevice(DeviceLast)) Then
                            TextArr = Nothing
                            GoTo FinishRefresh
                        End If
                    Case "18"
                        ' PTG handling is enabled only when PTG_AVAILABLE, and the reader type
                        ' codes switch to "18" with blank remaining slots.
                        XXX_PTG_DEVICES = PTG_AVAILABLE
                        TYP_UM_RDR1 = "18"
                        TYP_UM_RDR2 = "  "
                        TYP_UM_RDR3 = "  "
                        TYP_UM_RDR4 = "  "
                        xDevice(DeviceLast).EpromType = TextArr(DeviceLast, 18)
                End Select
                ' Types 0A and 0B never count as online; all others follow AkStatus and add to
                ' LastActive.
                Select Case xDevice(DeviceLast).DeviceTyp.Value
                    Case "0A", "0B"
                        xDevice(DeviceLast).OnlineStatus = False
                    Case Else
                        If xDevice(DeviceLast).AkStatus Then
                            xDevice(DeviceLast).OnlineStatus = True
                            LastActive += 1
                        Else
                            xDevice(DeviceLast).OnlineStatus = False
                        End If
                End Select
                ' Runtime fields start from fixed values; door status and version are restored
                ' from the snapshot further down when the device existed before.
                xDevice(DeviceLast).OfflineStatus = 4
                xDevice(DeviceLast).CheckForMsg = 0
                xDevice(DeviceLast).RepeatCmdCnt = -1
                xDevice(DeviceLast).TuerStatus = ""
                xDevice(DeviceLast).DeviceVersion = ""
                ' ----------------- gerätespezifische Tuer-Besetzung ----------------------
                If Set_TuerStat(xDevice(DeviceLast).DeviceNr, "'FFFF'", False) Then
                    Msg = True
                Else
                    d = True
                    Exit For
                End If
                ' Remembers the row of the requested device for the status messages after the
                ' loop.
                If xDevice(DeviceLast).DeviceNr = DeviceNr Then
                    FoundDeviceDx = DeviceLast
                End If

                ' ----------------- Sendegeräte ---------------
                If xDevice(DeviceLast).OnlineStatus = True Then
                    If SendDeviceAnz > 0 Then
                        If SendDeviceAll Then
                            xDevice(DeviceLast).IsSendDevice = True
                        Else
                            xDevice(DeviceLast).IsSendDevice = False
                            ' Compares the device number case-insensitively with each entry
                            ' sDevice(1) to sDevice(SendDeviceAnz).
                            For Dy = 1 To SendDeviceAnz
                                If UCase(xDevice(DeviceLast).DeviceNr) = UCase(sDevice(Dy)) Then
                                    xDevice(DeviceLast).IsSendDevice = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    xDevice(DeviceLast).IsRandomDevice = CheckIsRandomDevice(xDevice(DeviceLast).DeviceNr)
                    xDevice(DeviceLast).IsVisitor1DayDevice = CheckIsVisitor1DayDevice(xDevice(DeviceLast).DeviceNr)
                Else
                    xDevice(DeviceLast).IsSendDevice = False
                    xDevice(DeviceLast).IsRandomDevice = False
                    xDevice(DeviceLast).IsVisitor1DayDevice = False
                End If

                ' Stays empty for devices without a usable key, so the file record below gets an
                ' empty key.
                UdpKeyA32 = ""
                If xDevice(DeviceLast).IsUdp2Device Or xDevice(DeviceLast).IsUdp3Device Then
                    ' THK_AESIndex is set to this row before its key buffers are written below.
                    dalbevio.THK_AESIndex = DeviceLast
                    If xDevice(DeviceLast).IsUdp2Device Then
                        If DeviceLine = 0 Then
                            incrI(Udp2DeviceCnt, 1)
                        ElseIf Not OldUdp2 Then
                            incrI(Udp2DeviceCnt, 1)
                        End If
                    End If
                    If xDevice(DeviceLast).IsUdp3Device Then
                        If DeviceLine = 0 Then
                            incrI(Udp3DeviceCnt, 1)
                        ElseIf Not OldUdp3 Then
                            incrI(Udp3DeviceCnt, 1)
                        End If
                    End If
                    ' --------------- Theklatyp ermitteln -------------------

                    If Len(TextArr(DeviceLast, 20)) = 46 Then
                        xDevice(DeviceLast).TheklaTyp.Value = Mid$(TextArr(DeviceLast, 20), 1, 2)
                        xDevice(DeviceLast).TheklaSNr.Value = Mid$(TextArr(DeviceLast, 20), 3, 8)
                        UdpKeyA32 = Mid(TextArr(DeviceLast, 20), 15, 32)
                        dalbevio.THK_SetAESKeyBuf32(UdpKeyA32, True)
                        THREADS1.THREADS1_SetAESKeyBuf32(DeviceLast, UdpKeyA32, True)
                        xDevice(DeviceLast).AESKeyOk = True
                    Else
                        ' 14 characters carry type and serial without a key; any other length
                        ' fills type and serial with "F".
                        If Len(TextArr(DeviceLast, 20)) = 14 Then
                            xDevice(DeviceLast).TheklaTyp.Value = Mid$(TextArr(DeviceLast, 20), 1, 2)
                            xDevice(DeviceLast).TheklaSNr.Value = Mid$(TextArr(DeviceLast, 20), 3, 8)
                        Else
                            xDevice(DeviceLast).TheklaTyp.Value = StringS("F", 2)
                            xDevice(DeviceLast).TheklaSNr.Value = StringS("F", 8)
                        End If
                        ' Without a key an active device is forced offline and removed from
                        ' LastActive; AESKeyOk = False later adds the lg(180) warning.
                        If xDevice(DeviceLast).AkStatus Then
                            xDevice(DeviceLast).AkStatus = False
                            xDevice(DeviceLast).OnlineStatus = False
                            LastActive -= 1
                        End If
                        dalbevio.THK_SetAESKeyBuf32(StringS("0", 32), False)
                        THREADS1.THREADS1_SetAESKeyBuf32(DeviceLast, StringS("0", 32), False)
                        xDevice(DeviceLast).AESKeyOk = False
                    End If
                End If
                ' One file record per device index, written for every row.
                WriteRalvaVelFile(DeviceLast, UdpKeyA32)

                ' -------------------- Device hinzufügen -------------------

                If DeviceLine > 0 Then  ' Gerät wird refreshed
                    AddPSrvFileAtom()
                    SetTheklaStatus(DeviceLast, xDevice(DeviceLast).AkStatus)

                ElseIf DeviceLast = RecAnz Then
                    WriteRalvaVelFile(DeviceLast + 1, "EOF")
                    AddPSrvFileAtom()
                End If

                ' Looks up the same DeviceNr in the old table (from index 1) and restores door
                ' status, version and other runtime fields.
                If Change Then
                    For Dy = 1 To iniDx
                        If ReadDeviceCfg(Dy).DeviceNr = xDevice(DeviceLast).DeviceNr Then
                            AkTSta = ReadDeviceCfg(Dy).TuerStatus
                            ' Only a door status of exactly 4 characters is written back.
                            If Len(AkTSta) = 4 Then
                                If Set_TuerStat(xDevice(DeviceLast).DeviceNr, AddHk(AkTSta), False) Then
                                    xDevice(DeviceLast).TuerStatus = AkTSta
                                    Msg = True
                                Else
                                    d = True
                                    ' Exit For here only ends the search in the old table; d still
                                    ' makes the call return False.
                                    Exit For
                                End If
                            End If
                            AktDevice = ReadDeviceCfg(Dy).DeviceVersion
                            If AktDevice <> "" Then
                                If Set_DeviceVersion(xDevice(DeviceLast).DeviceNr, AktDevice, False) Then
                                    xDevice(DeviceLast).DeviceVersion = AktDevice
                                    Msg = True
                                Else
                                    d = True
                                    Exit For
                                End If
                            End If
                            xDevice(DeviceLast).EpromType = ReadDeviceCfg(Dy).EpromType
                            xDevice(DeviceLast).LowHighLevelDone = ReadDeviceCfg(Dy).LowHighLevelDone
                            xDevice(DeviceLast).TuerStatDbg.Value = ReadDeviceCfg(Dy).TuerStatDbg.Value
                            xDevice(DeviceLast).CheckForMsg = ReadDeviceCfg(Dy).CheckForMsg
                            xDevice(DeviceLast).LastStatusTime = ReadDeviceCfg(Dy).LastStatusTime
                            Exit For
                        End If
                    Next
                End If
            Next

            If DeviceLine = 0 Then
                ' Passes the row count and whether this is the full listing call (DeviceNr = 0).
                CheckForAreaInOutDevices(RecAnz, DeviceNr = 0)
            End If

            ' All door-status and version writes of this call are committed together; on failure
            ' they are rolled back and the result becomes False.
            If Msg Then
                If Not WSQLLINE.Commit() Then
                    d = True
                    WSQLLINE.Rollback()
                End If
            End If
        Else       ' keine Device für diesen Leser vorhanden
            ' No rows: the old table is still saved so its devices can be reported as gone, and
            ' the table shrinks to a single entry.
            If ActiveDevices > 0 Then
                ReDim ReadDeviceCfg(ActiveDevices)
                For DeviceLast = 0 To ActiveDevices
                    ReadDeviceCfg(DeviceLast).Initialize()
                    ReadDeviceCfg(DeviceLast) = xDevice(DeviceLast)
                Next
                iniDx = ActiveDevices
                Change = True
            End If
            ReDim xDevice(1)
            THREADS1.THREADS1_Initialize()
            dalbevio.THK_AESCount = 0
            Udp2DeviceCnt = 0
            Udp3DeviceCnt = 0
            Udp4DeviceCnt = 0
            ' With no devices the EOF record is written at index 1.
            WriteRalvaVelFile(1, "EOF")
            AddPSrvFileAtom()
        End If
        TextArr = Nothing
        ' RecAnz is the total row count in both the single and the full case, so ActiveDevices
        ' stays the table size.
        ActiveDevices = RecAnz  ' gefundene Deviceanzahl

        TextX3 = using2I(ONLINE1.lg(12), ActiveDevices, LastActive)
        onlineF.stb2.Items(0).Text = TextX3
        onlineF.AddToText(vbTab + TextX3, 2, False, False)
        ' Full listing: each device is written with a display code, 0 for active, 1 for an
        ' inactive 0A/0B device that the stored status reports online, 12 otherwise.
        If DeviceNr = 0 Then
            For Dx = 1 To ActiveDevices
                SearchDeviceNr = LeserNameX(xDevice(Dx))
                If Not xDevice(Dx).AkStatus Then

                    Select Case xDevice(Dx).DeviceTyp.Value ' Devices mit der Leser-Device-History prüfen, ob ein Setback erfolgte
                        Case "0A", "0B"
                            If Get_DeviceStatusOnline(xDevice(Dx).DeviceNr, f, AkErrLogOffline) Then
                                iT = 1
                            Else
                                iT = 12
                            End If
                        Case Else
                            iT = 12
                    End Select
                Else
                    iT = 0
                End If

                ' Appends markers for random, one-day visitor and send devices to the listed name.
                If xDevice(Dx).IsRandomDevice Then
                    SearchDeviceNr &= " " & Chr(174)
                End If
                If xDevice(Dx).IsVisitor1DayDevice Then
                    SearchDeviceNr &= " " & Chr(177)
                End If
                If xDevice(Dx).IsSendDevice Then
                    SearchDeviceNr &= " ~"
                End If
                ' Inactive devices get a warning marker, plus lg(180) when a UDP device has no
                ' valid key.
                If iT = 12 Then
                    SearchDeviceNr &= " - <!>"
                    If (xDevice(Dx).IsUdp2Device Or xDevice(Dx).IsUdp3Device) AndAlso Not xDevice(Dx).AESKeyOk Then
                        SearchDeviceNr &= " - " & lg(180) & " - <!>"
                    End If
                End If
                onlineF.AddToText(vbTab + SearchDeviceNr, iT, False, False)
            Next
        Else
            ' Single device still in the table: a message is logged only when its status changed
            ' from the one captured before the reload.
            If FoundDeviceDx > 0 Then
                Dx = FoundDeviceDx
                SearchDeviceNr = LeserNameX(xDevice(Dx))
                AktStatOnline = xDevice(Dx).AkStatus
                If AktStatOnline Then
                    If Not AkDeviceStatus Then
                        TextX3 = using1S(ONLINE1.lg(93), SearchDeviceNr)
                        onlineF.AddToText(vbTab + TextX3, 9, False, False)
                    End If
                    ' CheckForMsg by type: 3 for 11, 12 and 13, 2 for the other listed types, 0
                    ' for the rest (e.g. 0A, 0B, 17).
                    Select Case xDevice(Dx).DeviceTyp.Value
                        Case "11", "12", "13"
                            xDevice(Dx).CheckForMsg = 3
                        Case "14", "15", "16", "18", "22", "32", "34"
                            xDevice(Dx).CheckForMsg = 2
                        Case "36", "3C", "3E", "3F", "4B", "4F"
                            xDevice(Dx).CheckForMsg = 2
                        Case Else
                            xDevice(Dx).CheckForMsg = 0
                    End Select
                Else
                    If AkDeviceStatus Then
                        TextX3 = using1S(ONLINE1.lg(94), SearchDeviceNr)
                        onlineF.AddToText(vbTab + TextX3, 9, False, False)
                        If (xDevice(Dx).IsUdp2Device Or xDevice(Dx).IsUdp3Device) AndAlso Not xDevice(Dx).AESKeyOk Then
                            SearchDeviceNr &= " - <!>"
                            SearchDeviceNr &= " - " & lg(180) & " - <!>"
                            onlineF.AddToText(vbTab + SearchDeviceNr, 12, False, False)
                        End If
                    End If
                End If
            Else
                ' Device not in the new list: SearchDeviceNr is non-empty only if it was in the
                ' old table, and lg(325) or lg(94) is chosen by the error-log offline flag.
                If SearchDeviceNr <> "" Then
                    If AkErrLogOffline Then
                        TextX3 = using1S(ONLINE1.lg(325), SearchDeviceNr)
                    Else
                        TextX3 = using1S(ONLINE1.lg(94), SearchDeviceNr)
                    End If
                    onlineF.AddToText(vbTab + TextX3, 9, False, False)
                End If
            End If
        End If
        If ErrorReg Then
            ' Pass control is restarted only if nothing has failed so far; a failed start makes
            ' the result False.
            If XXX_PTG_DEVICES = True Or XXX_ACM_DEVICES = True Then
                If Not d AndAlso PTG_ACM_RDR.Init_PassControl() = False Then
                    d = True
                End If
            End If
            ' Recounted over the whole table, since the row loop only counts UDP2 and UDP3
            ' devices.
            Udp4DeviceCnt = 0
            For kx = 1 To ActiveDevices
                If xDevice(kx).IsUdp4Device Then
                    Udp4DeviceCnt += 1
                End If
            Next
            If ProgDeviceWaiting Then
                ProgDeviceWaiting = 0
                ProgGeraetDX = Nothing
                ProgModemDX = Nothing
            End If

            ' Each device of the old table with no DeviceNr match in the new one is reported as
            ' gone.
            If Change Then
                For kx = 1 To iniDx
                    SearchedDeviceNr = ReadDeviceCfg(kx).DeviceNr
                    FoundDevice = False
                    For ky = 1 To ActiveDevices
                        If xDevice(ky).DeviceNr = SearchedDeviceNr Then
                            FoundDevice = True
                            Exit For
                        End If
                    Next
                    If FoundDevice = False Then
                        SearchDeviceNr = LeserNameX(ReadDeviceCfg(kx))
                        AktStatOnline = Get_DeviceStatusOnline(SearchedDeviceNr, f, AkErrLogOffline)
                        If AkErrLogOffline Then
                            ' The requested device was already reported above, so it is not logged
                            ' twice.
                            If DeviceNr <= 0 OrElse SearchedDeviceNr <> DeviceNr Then
                                TextX3 = using1S(ONLINE1.lg(325), SearchDeviceNr)
                                onlineF.AddToText(vbTab + TextX3, 9, False, False)
                            End If
                        Else
                            ' f = 0 gives lg(94); any other value is shown in lg(326) together
                            ' with the name.
                            If f = 0 Then
                                TextX3 = using1S(ONLINE1.lg(94), SearchDeviceNr)
                            Else
                                TextX3 = using2S(ONLINE1.lg(326), SearchDeviceNr, CStr(f))
                            End If
                            onlineF.AddToText(vbTab + TextX3, 9, False, False)
                        End If
                    End If
                Next
                ReadDeviceCfg = Nothing
            End If
        End If
        ' True only if no step set d; the early exits above leave the result as it was.
        If Not d Then
            Read_Devices = True
        End If
' Common exit for every early return.
FinishRefresh:
        Exit Function
    End Function

End Module
