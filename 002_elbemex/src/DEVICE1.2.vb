' Reads and writes device data held in the quadalin tables. It loads the handheld device numbers
' into the module-level hDevice array and looks up a device's handheld assignment. It updates
' status and version rows in quadalin.OnlineStat, falling back to an insert when no row exists,
' and mirrors a short version code into Devices.DX_S3. Refresh_Device reloads a device's
' configuration from quadalin.VDevices into the caller's DeviceType, recomputes its UDP flags and
' counters, and for online devices triggers reprogramming and reloads key buffers. Refresh2_Device
' and Refresh3_Device turn a device number into its index and hand off to status and parameter
' routines.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports DALVOBEX.FUNCTIONS.clsAESub
Imports DALVOBEX.FUNCTIONS.clsSafeString


Partial Module DEVICE1


    ''' <summary>
    ''' Fills hDevice(1..Rows) with the numbers of devices whose DeviceTyp is '04' or '05', in
    ''' ascending order, and sets HandheldCount to match. The count is reset to 0 first, so a failed
    ''' read, an empty result or USE_AREA_ZUO leaves it at zero.
    ''' </summary>
    Function Get_Handhelds_hDevice() As Boolean
        Dim OK As Boolean
        Dim i As Integer
        Dim EoF As Boolean
        Dim RdFields, RdRows As Integer
        Dim Rows As Integer

        HandheldCount = 0
        If USE_AREA_ZUO = True Then Return True

        '-----------------------------
        'find all Handhelds
        RdFields = 1
        ' At most MAX_LESER rows are requested. TabValue runs from 0 to RdRows and from 0 to
        ' RdFields, and the results are read from index 1 on.
        RdRows = MAX_LESER
        Dim TabValue(RdRows, RdFields) As String
        OK = ReadXRowsXFields("quadalin.Devices", "DeviceNr", USING1S("where DeviceTyp in (#)", "'04','05'"), "order by DeviceNr asc", RdFields, RdRows, TabValue, 100, EoF, Rows, False, 0)
        If OK = False Then
            TabValue = Nothing
            ' Exit Function returns the default False, which tells the caller the read failed.
            Exit Function
        End If
        '----------------------------
        If Rows = 0 Then
            'if no Handheld
            TabValue = Nothing
            Return True
        End If

        ' ReDim drops any earlier contents, and index 0 stays unused so hDevice(i) matches result
        ' row i. For example, handhelds 7, 9 and 12 give hDevice(1..3) = 7, 9, 12 and
        ' HandheldCount = 3.
        ReDim hDevice(Rows)
        For i = 1 To Rows
            hDevice(i) = valI(TabValue(i, 1))
        Next i

        TabValue = Nothing
        HandheldCount = Rows
        Return True

    End Function
    ''' <summary>
    ''' Returns True only when exactly one Device_Zuordnung row came back for the device. It returns
    ''' False on a read failure and when there is no row. HandheldNr is filled from cell (1,1) even
    ''' when Rows is 0, so callers should use it only after a True result.
    ''' </summary>
    Function IsHandheldDevice(ByVal DeviceNr As Integer, ByRef HandheldNr As Integer) As Boolean
        Dim i As Integer
        Dim OK As Boolean
        Dim EoF As Boolean
        Dim RdFields, RdRows As Integer
        Dim Rows As Integer

        RdFields = 1
        RdRows = 1
        Dim TabValue(RdRows, RdFields) As String

        OK = ReadXRowsXFields("quadalin.Device_Zuordnung", "HandheldNr", USING1I("where DeviceNr=#", DeviceNr), "", RdFields, RdRows, TabValue, 100, EoF, Rows, False, 0)
        If OK = False Then
            TabValue = Nothing
            Exit Function
        End If

        HandheldNr = valI(TabValue(1, 1))
        TabValue = Nothing

        Return Rows = 1

    End Function

    ''' <summary>
    ''' Writes the timestamp and Status into OnlineStat. DeviceNr 0 updates every device of line
    ''' xLineNr through a subquery and never inserts. A specific device gets an update, or an insert
    ''' when the update reports NoUpdate or the ODBC lookup found no row.
    ''' </summary>
    Function Set_TuerStat(ByVal DeviceNr As Integer, ByVal stat As String, ByVal DoCommit As Boolean) As Boolean
        Dim SQLcmd, Felder As String
        Dim NoUpdate As Boolean
        Dim NoRecord As Boolean
        Dim Where, ret As String

        Felder = USING1S("Datum=now(*),Status=#", stat)
        SQLcmd = USING2S("update # set #", "quadalin.OnlineStat", Felder)
        If DeviceNr = 0 Then
            ret = USING2S("select DeviceNr from # where LineNr=#", "quadalin.Devices", CStr(xLineNr))
            ' The select text is placed inside the IN clause, so the database resolves the line's
            ' devices in the same statement.
            SQLcmd = SQLcmd & USING1S(" where DeviceNr in (#)", ret)
        Else
            Where = "where DeviceNr=" & DeviceNr
            SQLcmd = SQLcmd & " " & Where

            If USE_ODBC Then
                ' Under ODBC, the row's existence is checked first. An empty result skips the
                ' update and goes straight to the insert. A NoUpdate flag from this lookup makes
                ' the function return False.
                ret = Get_Field("quadalin.OnlineStat", "DeviceNr", Where, NoUpdate)
                If NoUpdate = True Then Exit Function
                NoRecord = ret = ""
            End If
        End If

        '----------------------------
        If Not NoRecord Then _
            If SQL_ExecUpdateStatement(TBL_ONLINESTAT, "", SQLcmd, 100100, NoUpdate, "", -1, DoCommit) = False Then Exit Function
        ' DeviceNr 0, meaning all devices of the line, and negative numbers stop here because
        ' there is no single row to insert.
        If DeviceNr < 1 Then Return True

        If NoUpdate Or NoRecord Then 'kein Record vorhanden
            ' Insert values follow the column order: device number, timestamp, status (or null
            ' when stat is empty), then null. For example, device 5 with stat "A" gives 5, now(*),
            ' AddHk("A"), null.
            Felder = CStr(DeviceNr) & ",now(*),"
            If stat = "" Then
                Felder = Felder & "null,null"
            Else
                Felder = Felder & AddHk(stat) & ",null"
            End If

            SQLcmd = USING2S("insert into # values(#)", "quadalin.OnlineStat", Felder)
            If SQL_ExecInsertStatement(TBL_ONLINESTAT, "", SQLcmd, 0, NoUpdate, "", -1, DoCommit) = False Then Exit Function
        End If

        Return True

    End Function
    ''' <summary>
    ''' Follows the same update-or-insert pattern as Set_TuerStat for the Version column. An
    ''' inserted row here carries null status and the version in the fourth position, the reverse of
    ''' Set_TuerStat.
    ''' </summary>
    Function Set_DeviceVersion(ByVal DeviceNr As Integer, ByVal version As String, ByVal DoCommit As Boolean) As Boolean
        Dim Felder, SQLcmd As String
        Dim NoUpdate As Boolean
        Dim NoField As Boolean
        Dim NoRecord As Boolean
        Dim Where, ret As String
        Dim LeserVersionX As Integer

        If version = "" Then
            Felder = "Version=null"
        Else
            Felder = "Version=" & AddHk(version)
        End If

        SQLcmd = USING2S("update # set # ", "quadalin.OnlineStat", Felder)
        Where = "where DeviceNr=" & DeviceNr
        ' Where is kept on its own because the existence lookup and the DX_S3 read and update
        ' below reuse it.
        SQLcmd = SQLcmd & Where

        If USE_ODBC Then
            ret = Get_Field("quadalin.OnlineStat", "DeviceNr", Where, NoField)
            If NoField = True Then Exit Function
            NoRecord = ret = ""
        End If
        '----------------------------
        'daten schreiben
        If Not NoRecord Then _
            If SQL_ExecUpdateStatement(TBL_ONLINESTAT, "", SQLcmd, 100100, NoUpdate, "", -1, DoCommit) = False Then Exit Function

        '----------------------------
        If NoUpdate Or NoRecord Then 'kein Record vorhanden
            Felder = CStr(DeviceNr) & ",now(*),null,"
            If version = "" Then
                Felder = Felder & "null"
            Else
                Felder = Felder & AddHk(version)
            End If
            SQLcmd = USING2S("insert into # values(#)", "quadalin.OnlineStat", Felder)
            If SQL_ExecInsertStatement(TBL_ONLINESTAT, "", SQLcmd, 0, NoUpdate, "", -1, DoCommit) = False Then Exit Function
        End If

        ret = Get_Field("quadalin.Devices", "DX_S3", Where, NoField)
        If NoField = True Then Exit Function

        ' Joins the 2nd and 4th characters of the version; for example, "V1.2" gives "12", which
        ' is passed to valI. Only a positive result is written, and only when it differs from the
        ' stored DX_S3 text.
        LeserVersionX = valI(Mid$(version, 2, 1) & Mid$(version, 4, 1))
        If LeserVersionX > 0 Then
            If ret <> CStr(LeserVersionX) Then
                Felder = "DX_S3=" & LeserVersionX
                SQLcmd = USING2S("update # set # ", "quadalin.Devices", Felder)
                SQLcmd = SQLcmd & Where
                If SQL_ExecUpdateStatement(TBL_LESER, "", SQLcmd, 0, NoUpdate, "", -1, DoCommit) = False Then Exit Function

            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Writes xAddOnInfo into Devices.DX_I4 for one device and returns False only when the update
    ''' call fails. The NoUpdate output lands in ok and is not looked at.
    ''' </summary>
    Private Function Set_DeviceAddOnInfo(ByVal DeviceNr As Integer, ByVal xAddOnInfo As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim SQLcmd, Felder As String
        Dim ok As Boolean

        Felder = "DX_I4=" & xAddOnInfo
        SQLcmd = "update " & "quadalin.Devices" & " set " & Felder & " where DeviceNr=" & DeviceNr
        If SQL_ExecUpdateStatement(TBL_LESER, "", SQLcmd, 100, ok, "", -1, DoCommit) = False Then Exit Function

        Return True

    End Function
    ''' <summary>
    ''' Makes the same single update as Set_DeviceAddOnInfo, for the Max_Transponder column.
    ''' </summary>
    Private Function Set_DeviceTransponder(ByVal DeviceNr As Integer, ByVal MaxTransponder As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim SQLcmd, Felder As String
        Dim ok As Boolean

        Felder = "Max_Transponder=" & MaxTransponder
        SQLcmd = "update " & "quadalin.Devices" & " set " & Felder & " where DeviceNr=" & DeviceNr
        If SQL_ExecUpdateStatement(TBL_LESER, "", SQLcmd, 100, ok, "", -1, DoCommit) = False Then Exit Function

        Return True

    End Function


    ''' <summary>
    ''' Reloads sixteen VDevices fields into xdev, which is ByRef, so the caller's entry changes in
    ''' place. It returns False on a read failure or on the early exits in the type checks. A
    ''' missing row leaves xdev as it was and still returns True. DeviceIsOnline = False skips
    ''' reprogramming, key loading and status changes, but the AESKeyOk check at the end still runs.
    ''' </summary>
    Private Function Refresh_Device(ByRef xdev As CONFIG.DeviceType, Optional ByVal DeviceIsOnline As Boolean = True) As Boolean
        Dim sx, p1 As String
        Dim i, Err, Cnt As Integer
        Dim EoF, sOK, ok As Boolean
        Dim TabValue(,) As String
        Dim RdFields, rd2, RdRows As Integer
        Dim Row As Integer
        Dim AES_Key As String = ""
        Dim TransponderCfg As Integer
        Dim IsUdp2_x As Boolean, IsUdp3_x As Boolean
        Dim where, ret, xfields, orderby, s1 As String
        Dim LeserName As String


        'zeige an
        LeserName = LeserNameX(xdev)
        sx = USING1S(lg(154), LeserName)
        onlineF.AddToText(sx, LogWarn_Yellow, False, False)
        sx = vbTab & lg(155)
        onlineF.AddToText(sx, LogWarn_Blue, False, False) 'Server Wait-Meldung

        '----------------------------
        'read Device-Record
        where = "where DeviceNr=" & xdev.DeviceNr
        ' The order of this list fixes the column indexes below: 11 = DX_S1, 12 = FTagKalenderNr,
        ' 13 = DX_I4, 14 = DX_C1, 15 = DX_S0, 16 = DX_C3.
        xfields = "DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,ZE_Buchung,SP_EreigLogs,SP_Ereignis,Max_Transponder,MandantNr,DX_S1,FTagKalenderNr,DX_I4,DX_C1,DX_S0,DX_C3"
        ret = ""
        RdFields = 16
        RdRows = 1
        Dim TabValue_X(RdRows, RdFields) As String
        sOK = ReadXRowsXFields("quadalin.VDevices", xfields, where, ret, RdFields, RdRows, TabValue_X, 100, EoF, Row, False, 0)

        If sOK = False Then
            TabValue_X = Nothing
            Exit Function
        End If
        '-------------------------------

        If Row > 0 Then
            ' DX_S0 = "4" marks a UDP4 device, which also counts as UDP2. PRO_AESKey32 is
            ' decrypted only for UDP4 with a 32-character DX_C1; in every other case it is set to
            ' 32 zeros.
            xdev.IsUdp4Device = TabValue_X(1, 15) = "4"
            If xdev.IsUdp4Device Then
                If Len(TabValue_X(1, 14)) = 32 Then
                    xdev.PRO_AESKey32.Value = DecryptELS2(TabValue_X(1, 14))
                Else
                    xdev.PRO_AESKey32.Value = StringS("0", 32)
                End If
            Else
                xdev.PRO_AESKey32.Value = StringS("0", 32)
            End If


            ' The old flags are saved so the counters go up only when a device newly becomes
            ' UDP2/3. They also let a device that stops being UDP2/3 have its key data cleared
            ' further down.
            IsUdp2_x = xdev.IsUdp2Device
            IsUdp3_x = xdev.IsUdp3Device
            xdev.IsUdp2Device = TabValue_X(1, 15) = "2" Or xdev.IsUdp4Device
            xdev.IsUdp3Device = TabValue_X(1, 15) = "3"

            xdev.AddOnInfo = valI(TabValue_X(1, 13))
            xdev.FTagKalenderNr = valI(TabValue_X(1, 12))
            xdev.DeviceSNr.Value = str0S(TabValue_X(1, 1), 8)
            xdev.LeserNr = TabValue_X(1, 2)
            xdev.IP_Adresse = TabValue_X(1, 3)
            xdev.Port = TabValue_X(1, 4)
            xdev.DeviceDesc = TabValue_X(1, 5)
            xdev.ZE_Buchung = valI(TabValue_X(1, 6))
            String1ToArray(TabValue_X(1, 7), xdev.SP_EreigLogs, 15)
            String1ToArray(TabValue_X(1, 8), xdev.SP_Ereignis, 255)
            xdev.Max_Transponder = valI(TabValue_X(1, 9))
            xdev.DeviceMndt = valI(TabValue_X(1, 10))

            Dim LeserName_x As String = LeserNameX(xdev)
            ' The name is logged again only when the reloaded fields changed it.
            If LeserName <> LeserName_x Then
                sx = vbTab & USING1S(lg(156), LeserName_x)
                onlineF.AddToText(sx, LogWarn_Blue, False, False)
            End If

            xdev.Wochentag = 0
            xdev.IO_Description = ""


            ' This function only increases these counters; a device that leaves UDP2/3 is not
            ' subtracted here.
            If xdev.IsUdp2Device = True And IsUdp2_x = False Then incrI(Udp2DeviceCnt, 1)
            If xdev.IsUdp3Device = True And IsUdp3_x = False Then incrI(Udp3DeviceCnt, 1)

            'vorbereitung zum Schreiben der Logs (auch zb. Config)
            If DeviceIsOnline Then

                ' Types "11", "13" and "16" compare DX_S1 with the cached TransponderCfg. The SPS
                ' group compares the configuration number. Any mismatch reprograms the device. If
                ' Get_SPS_ConfigNr returns ok = True, the refresh returns False.
                Select Case xdev.DeviceTyp.Value
                    Case "11", "13", "16"
                        TransponderCfg = valI(TabValue_X(1, 11))
                        If (xdev.TransponderCfg = TransponderCfg) = False Then
                            Call Prog_tTyp2_Config(xdev.DeviceNr)
                        End If

                    Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                        Dim SPS_ConfigNr As Integer
                        SPS_ConfigNr = Get_SPS_ConfigNr(xdev.DeviceTyp.Value, xdev.DeviceNr, ok)
                        If ok Then
                            TabValue_X = Nothing
                            Exit Function
                        End If
                        If (xdev.SPS_ConfigNr = SPS_ConfigNr) = False Then
                            Call Prog_SPS_Config(xdev.DeviceNr, True)
                        End If
                    Case "17"
                        If Get_KDS_IO_ZE_Zuordnung(xdev) = False Then
                            TabValue_X = Nothing
                            Exit Function

                        End If
                    Case "18"
                        ' Type "18" compares the cached EpromType with DX_C1 (column 14).
                        If xdev.EpromType <> TabValue_X(1, 14) Then
                            Call Prog_SPS_Config(xdev.DeviceNr, False)
                        End If
                End Select

                ' Any type not listed gets 0. UDP2/3 devices are set to 0 again further down.
                Select Case xdev.DeviceTyp.Value
                    Case "11", "12", "13"
                        xdev.CheckForMsg = 3
                    Case "14", "15", "16", "18", "22", "32", "34"
                        xdev.CheckForMsg = 2
                    Case "36", "3C", "3E", "3F", "4B", "4F"
                        xdev.CheckForMsg = 2
                    Case Else
                        xdev.CheckForMsg = 0
                End Select

                ' The index is assigned before the key-buffer calls that follow.
                dalbevio.THK_AESIndex = xdev.Index

                'get Config-Info
                If xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                    ' A 46-character DX_C3 gives the type (characters 1-2), the serial (3-10) and
                    ' the 32-character key (from 15). Length 14 gives only type and serial. Any
                    ' other length fills both with "F". Without a key, both buffers get 32 zeros
                    ' and False.
                    If Len(TabValue_X(1, 16)) = 46 Then
                        xdev.TheklaTyp.Value = Mid$(TabValue_X(1, 16), 1, 2)
                        xdev.TheklaSNr.Value = Mid$(TabValue_X(1, 16), 3, 8)
                        AES_Key = Mid$(TabValue_X(1, 16), 15, 32)
                        dalbevio.THK_SetAESKeyBuf32(AES_Key, True)
                        THREADS1_SetAESKeyBuf32(xdev.Index, AES_Key, True)
                    Else
                        If Len(TabValue_X(1, 16)) = 14 Then

                            xdev.TheklaTyp.Value = Mid$(TabValue_X(1, 16), 1, 2)
                            xdev.TheklaSNr.Value = Mid$(TabValue_X(1, 16), 3, 8)

                        Else
                            xdev.TheklaTyp.Value = StringS("F", 2)
                            xdev.TheklaSNr.Value = StringS("F", 8)

                        End If

                        dalbevio.THK_SetAESKeyBuf32(StringS("0", 32), False)
                        THREADS1_SetAESKeyBuf32(xdev.Index, StringS("0", 32), False)
                    End If

                    ' The file is written first with the key, which is empty when DX_C3 had none,
                    ' then with "CLS", and then AddPSrvFileAtom is called.
                    WriteRalvaVelFile(xdev.Index, AES_Key)
                    WriteRalvaVelFile(xdev.Index, "CLS")
                    AddPSrvFileAtom()
                    xdev.CheckForMsg = 0

                    ' CheckTheklaPara runs only when a key was taken from DX_C3, and its result is
                    ' ignored.
                    If AES_Key <> "" Then
                        CheckTheklaPara(xdev.Index, ok)
                    End If

                ElseIf IsUdp2_x Or IsUdp3_x Then

                    ' Handles a device that was UDP2/3 before the reload but no longer is. Type
                    ' and serial become spaces, the buffers get zeros, and the same file sequence
                    ' runs with an empty key.
                    AES_Key = ""
                    xdev.TheklaTyp.Value = StringS(" ", 2)
                    xdev.TheklaSNr.Value = StringS(" ", 8)
                    dalbevio.THK_SetAESKeyBuf32(StringS("0", 32), False)
                    THREADS1_SetAESKeyBuf32(xdev.Index, StringS("0", 32), False)

                    WriteRalvaVelFile(xdev.Index, AES_Key)
                    WriteRalvaVelFile(xdev.Index, "CLS")
                    AddPSrvFileAtom()
                End If

                ' After an online refresh, any status ranked above DX_online is lowered to
                ' Warnung.
                If xdev.OnlineStatus > OnlineStatus.DX_online Then
                    xdev.OnlineStatus = OnlineStatus.Warnung
                End If

            End If

            If xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                ' AESKeyOk is True only when DX_C3 has 46 characters; otherwise a red line is
                ' logged. Non-UDP2/3 devices get False with no message.
                xdev.AESKeyOk = Len(TabValue_X(1, 16)) = 46
                If xdev.AESKeyOk = False Then
                    sx = LeserName_x & " - <!>" & lg(180) & " - <!>"
                    onlineF.AddToText(sx, LogWarn_Red, False, False)
                End If
            Else
                xdev.AESKeyOk = False
            End If

        End If

        Erase TabValue_X

        Return True

    End Function

    ''' <summary>
    ''' Returns False for an unknown device number (index 0). CmdPara "1" selects lg(93) and passes
    ''' True to SetTheklaStatus; any other value selects lg(94) and passes False. The result of
    ''' SetTheklaStatus is returned.
    ''' </summary>
    Private Function Refresh2_Device(ByVal DeviceNr As Integer, ByVal CmdPara As String) As Boolean

        Dim DeviceIndex As Integer
        Dim ret As String
        Dim sOK As Boolean

        '----------------------------
        DeviceIndex = Get_DeviceIndex(DeviceNr)
        If DeviceIndex = 0 Then Exit Function
        '----------------------------

        If CmdPara = "1" Then 'send: ok received: status
            ret = USING1S(lg(93), LeserNameX(xDevice(DeviceIndex)))
        Else
            ret = USING1S(lg(94), LeserNameX(xDevice(DeviceIndex)))
        End If
        onlineF.AddToText(ret, 9, False, False)

        '----------------------------

        sOK = SetTheklaStatus(DeviceIndex, CmdPara = "1")

        '----------------------------
        Return sOK

    End Function
    ''' <summary>
    ''' Returns False for an unknown device number. Otherwise it returns CheckTheklaPara's result
    ''' and discards its ok output.
    ''' </summary>
    Private Function Refresh3_Device(ByVal DeviceNr As Integer) As Boolean
        Dim ok, sOK As Boolean
        Dim DeviceIndex As Integer

        DeviceIndex = Get_DeviceIndex(DeviceNr)
        If DeviceIndex = 0 Then Exit Function
        '----------------------------

        sOK = CheckTheklaPara(DeviceIndex, ok)

        Return sOK

    End Function

End Module
