''' <summary>
''' Checks modem devices recorded in the quadalin database, prepares them for connection and lists
''' the devices assigned to them. Prepare_Modem reads one quadalin.VDevices row into a ModemType.
''' When asked to open communication for a modem without an IP address, it closes xComm1, saves the
''' old port values in the ModemType and switches to the line port held in xxCOM(3). Redo_Comm later
''' undoes that switch. Connect_Modem checks the modem, stores the line's COM port in xxCOM(3) and
''' opens modemconnectF. Get_ModemDevices_lvX fills a list view with the modem's assigned devices,
''' and Is_Modem and Get_ModemTypes classify devices by the type codes 0A and 0B.
''' </summary>
Module MODEM1

    Sub Connect_Modem(ByVal ModemNr As Integer)
        Dim DbError As Boolean
        Dim LineNr As Integer
        Dim ComPort As Integer
        Dim Msg As String

        Dim ThisModem As CONSTS.ModemType
        ThisModem = New CONSTS.ModemType
        ThisModem.Initialize()

        ' With InitComm False, Prepare_Modem only loads the device fields and leaves the serial
        ' port alone; when no matching row exists it returns False and the sub ends without a
        ' message.
        If Not Prepare_Modem(ThisModem, ModemNr, False) Then Exit Sub
        Msg = LG(833) & vbCrLf & vbCrLf & LG(1072) & ": "
        Msg = Msg & ThisModem.DeviceDesc & _
            vbCrLf & " -> "
        LineNr = Get_LineNr(ModemNr, DbError)
        If DbError Then Exit Sub
        ' With no line number while MultiLine or SingleLine is set, the device status check and
        ' all line checks are skipped.
        Dim Test_LXCOM4 As Boolean = (LineNr = 0 And (MultiLine Or SingleLine))
        Dim ConStat As Integer = Get_Device_Status(ModemNr, DbError)
        If DbError Then Exit Sub
        ' A status of 0 stops the connection with a message, except in the case flagged just
        ' above.
        If ConStat = 0 And Not Test_LXCOM4 Then
            MsgBox1(Msg & LG(248), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        If ThisModem.DialNumber = "" Then
            MsgBox1(Msg & LG(837), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If
        'Verbindungs-Com-Nr. in der quadalin-Datenbank ----- Lines.LX_S2
        If Test_LXCOM4 Then
            '[0... ELS4 startet als LX-COM4]
        ElseIf MultiLine Then
            If LineNr = 0 Then
                MsgBox1(Msg & LG(1117) & ": " & "0", MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
            Dim LineWhere As String = "where LineNr=" & LineNr
            Dim LineSel As String = "LX_S2"
            Dim s1 As String = Get_Field("quadalin.Lines", LineSel, LineWhere, DbError, False)
            If DbError Then Exit Sub
            ComPort = StringToInt(s1, 0, 0, 9)
            ' A stored value of 9 is treated as 0, so both stop the connection with the message
            ' below.
            If ComPort = 9 Then ComPort = 0
            If ComPort = 0 Then
                MsgBox1(Msg & LG(1121) & ": " & "0", MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
            ' Prepare_Modem copies this line port into xxCOM(2) and xComm1.CommPort when it opens
            ' communication, so it must be set before that call.
            xxCOM(3) = ComPort
            '1a) MultiLine - Check PC_Name - Lines.PC_Name ------------------------------------
            LineSel = "PC_Name"
            s1 = Get_Field("quadalin.Lines", LineSel, LineWhere, DbError, False)
            If DbError Then Exit Sub
            ' An empty PC_Name puts no limit on the line; otherwise it must match this PC's name
            ' or the connection is refused.
            If s1 <> "" Then
                If StrUnEqual(s1, PC_NAME) Then
                    MsgBox1(Msg & LG(1119) & ": " & s1, MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
            End If
        End If

        ' The modem number reaches modemconnectF as a string in its Tag, and the main form is
        ' hidden while that form is shown.
        modemconnectF.Tag = CStr(ModemNr)
        els4F.Visible = False
        modemconnectF.Show()
    End Sub
    ''' <summary>
    ''' Returns a quoted, comma-separated list of type codes: '0A' if any 0A device exists,
    ''' otherwise '0B' if any 0B exists, otherwise '0A','0B'. A database error returns an empty
    ''' string.
    ''' </summary>
    Function Get_ModemTypes(ByRef DbError As Boolean) As String
        Dim Sql_where As String
        Dim DeviceC As Integer


        Sql_where = using1S("where DeviceTyp='#'", "0A")
        DeviceC = Get_Count("quadalin.Devices", Sql_where, 0, DbError)
        If DbError Then Return ""
        If DeviceC > 0 Then
            Get_ModemTypes = "'0A'"
        Else
            Sql_where = using1S("where DeviceTyp='#'", "0B")
            DeviceC = Get_Count("quadalin.Devices", Sql_where, 0, DbError)
            If DbError Then Return ""
            If DeviceC > 0 Then
                Get_ModemTypes = "'0B'"
            Else
                Get_ModemTypes = "'0A','0B'"
            End If

        End If
    End Function
    'gefundene Transponder/Logs physikalisches Device
    Function Get_ModemDevices_lvX(ByVal ModemNr As Integer, ByVal lvX As skctrl4.ctrl_lv) As Boolean
        Dim DBerror As Boolean
        Dim ReadError As Boolean
        Dim ReadCount As Integer

        Dim DEVICES As New ZuoDeviceType
        DEVICES.Initialize()
        Dim LItem As ListViewItem = Nothing
        Dim LItemIdx As Integer

        Dim lvRecCount As Integer
        Dim TN_Array(,) As String
        Dim lvIdx As Integer
        Dim IconIdx As Integer

        Dim ReadFlds As String
        Dim SortStr As String
        Dim LineWhere As String
        Dim tmp_TN As String
        Dim m As Integer

        Dim VirtualDevice As String
        Dim DevNoSql As String
        Dim Online_Linked As String

        ' Any runtime error goes to ex2, which shows a debug message and resumes at ex1, so the
        ' function returns False and the list may be left partly filled.
        On Error GoTo ex2
        lvX.Clear(False)
        lvX.FitColumnWidth1(1, 2100)

        VirtualDevice = "quadalin.VDevices"
        ' The subquery picks the device numbers assigned to this modem, so only those VDevices
        ' rows are counted and read.
        DevNoSql = using2S("select DeviceNr from # where HandheldNr=#", _
                      "quadalin.Device_Zuordnung", CStr(ModemNr))
        LineWhere = using1S("where DeviceNr in (#)", DevNoSql)

        lvRecCount = Get_Count(VirtualDevice, LineWhere, 1, DBerror)
        If DBerror Then Return False
        ReadFlds = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr," & _
                  "Beschreibung,DX_C2,Max_Transponder"
        SortStr = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        'VDevices
        '1        2         3               4              5       6            7     8
        'DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,Beschreibung,DX_C2,Max_Transponder
        m = 8
        ' Rows and columns are used from index 1, and columns 1 to 8 follow the ReadFlds order.
        ReDim TN_Array(lvRecCount, m)
        If Not ReadXRowsXFields(VirtualDevice, ReadFlds, LineWhere, SortStr, m, lvRecCount, TN_Array, 100, ReadCount, ReadError, 0, 0) Then GoTo ex1
        For lvIdx = 1 To ReadCount
            Dim DeviceNr As Integer = valI(TN_Array(lvIdx, 1))
            Dim DeviceTyp As String = TN_Array(lvIdx, 2)
            ' The item key joins type and number; for example, type 0A with device number 17 gives
            ' "D-0A-17".
            tmp_TN = "D-" & DeviceTyp & "-" & CStr(DeviceNr)
            IconIdx = IconIdx_Device(DeviceTyp)
            LItem = lvX.ListItems.Add(tmp_TN, TN_Array(lvIdx, 6), IconIdx)
            LItemIdx = LItem.Index
            ' The type description is replaced by Check_XL's result, which uses the
            ' Max_Transponder column, before it is shown.
            TN_Array(lvIdx, 3) = Check_XL(DeviceTyp, TN_Array(lvIdx, 3), TN_Array(lvIdx, 8))
            lvX.xSubItems(LItemIdx, 1) = Format2(TN_Array(lvIdx, 3), SplitField(TN_Array(lvIdx, 7), DeviceTyp))
            lvX.xSubItems(LItemIdx, 2) = TN_Array(lvIdx, 1)
            Dim sIdx As Integer
            ' DBA users get an extra type.serial column, which shifts every later column by one.
            ' sIdx is raised before each write, so the reader number lands in column 3 or 4, the
            ' online version in 4 or 5, and the status in 5 or 6 plus the next column.
            If UserIsDBA Then
                lvX.xSubItems(LItemIdx, 3) = DeviceTyp & "." & TN_Array(lvIdx, 4)
                sIdx = 3
            Else
                sIdx = 2
            End If
            incrI(sIdx, 1) '3,4
            lvX.xSubItems(LItemIdx, sIdx) = strSpaceS(TN_Array(lvIdx, 5), LeserNrLen)
            Online_Linked = Get_OnlineVersion(DeviceNr, DBerror)
            If DBerror Then GoTo ex1
            incrI(sIdx, 1)
            lvX.xSubItems(LItemIdx, sIdx) = Online_Linked
            Online_Linked = Get_OnlineStat(DeviceNr, DBerror)
            If DBerror Then GoTo ex1
            incrI(sIdx, 1)

            ' Both status columns show dots and are overwritten by Set_DevStat only when the
            ' online status is exactly four characters long.
            lvX.xSubItems(LItemIdx, sIdx) = ".........."
            lvX.xSubItems(LItemIdx, sIdx + 1) = ".........."
            If Len(Online_Linked) = 4 Then
                Set_DevStat(DeviceTyp, Online_Linked, LItem, sIdx)
            End If
        Next

        ' A single listed device is preselected; with no rows no item is selected.
        If ReadCount = 1 Then LItem.Selected = True
        Get_ModemDevices_lvX = True

' Reached on success, on a read or database failure, and after the error handler; only the
' assignment above makes the result True.
ex1:
        LItem = Nothing
        TN_Array = Nothing
        Exit Function
ex2:
        MsgBoxDbg("Error in function: Get_ModemDevices_lvX()" & vbCrLf & _
                             Err.Description, MsgBoxStyle.Exclamation, "")
        Resume ex1
    End Function
    ''' <summary>
    ''' Returns True only for devices of type 0A or 0B; a database error or any other type leaves
    ''' the default False.
    ''' </summary>
    Function Is_Modem(ByVal DeviceNr As Integer) As Boolean
        Dim DeviceType As String
        Dim DBERROR As Boolean
        Dim SQL_WHERE As String
        '---Abfrage--------------
        SQL_WHERE = "where DeviceNr=" & CStr(DeviceNr)
        DeviceType = Get_Field("quadalin.Devices", "DeviceTyp", SQL_WHERE, DBERROR, False)
        If DBERROR Then Exit Function
        Select Case DeviceType
            Case "0A", "0B"
                Is_Modem = True
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' Returns False when the read fails or no row matches ModemNr (count of 0). Array column n is
    ''' the nth field of ReadFlds, so column 6 is Beschreibung and columns 7 and 8 are DX_C1 and
    ''' DX_C2.
    ''' </summary>
    Function Prepare_Modem(ByRef xModem As ModemType, ByVal ModemNr As Integer, _
                    ByVal InitComm As Boolean) As Boolean
        Dim DBERROR As Boolean
        Dim TN_Array(,) As String
        Dim ReadFlds As String
        Dim SortStr As String
        Dim LineWhere As String
        Dim VirtualDevice As String
        Dim xcols As Integer
        Dim xrows As Integer
        Dim xdummy As Integer
        '1) ReadComm   - read DialNumber from next Line from DB
        '2) InitComm   - open Comm with DialNumber
        '2a)           - read comm with Greeting, is enough
        '3) ConnectDev - Add2Comm(devicenumber), (polling of all devices, 11)
        '4) RunTransfer-              xdevices
        '5) CloseComm
        '--1a) ReadComm----------------------------------------------
        Const nMODEMFIELDS = 11
        VirtualDevice = "quadalin.VDevices"
        ReadFlds = "DeviceTyp,DT_Beschreibung,DeviceSerienNr,TCP_HostAdresse,TCP_HostPort," & _
            "Beschreibung,DX_C1,DX_C2,Sp_EreigLogs,SP_Ereignis,MandantNr"
        LineWhere = "where DeviceNr=" & CStr(ModemNr)
        SortStr = ""

        xcols = nMODEMFIELDS 'Spalten
        xrows = 1            'Zeilen
        ReDim TN_Array(xrows, xcols)

        If Not ReadXRowsXFields(VirtualDevice, ReadFlds, LineWhere, SortStr, xcols, xrows, _
            TN_Array, 0, xdummy, DBERROR, 0, 0) Then Return False

        If xdummy = 0 Then Return False

        'DeviceTyp,DT_Beschreibung,DeviceSerienNr
        xModem.DeviceTyp = TN_Array(1, 1)
        xModem.DT_Desc = TN_Array(1, 2)
        xModem.DeviceDesc = TN_Array(1, 6)
        xModem.DeviceSNumber = TN_Array(1, 3)
        xModem.xIP = TN_Array(1, 4)          'IP
        xModem.xPort = TN_Array(1, 5)         'Port
        xModem.DialPrefix = TN_Array(1, 7)   'G9 + C-Lines
        xModem.DialNumber = TN_Array(1, 8)   'telefonnummer
        xModem.DialDays.Value = TN_Array(1, 9)
        xModem.DialTimes.Value = TN_Array(1, 10)
        xModem.MandantNr = TN_Array(1, 11)

        ' dalbevio.DialNumber is set to prefix, space and number even when InitComm is False.
        dalbevio.DialNumber = xModem.DialPrefix & " " & xModem.DialNumber

        TN_Array = Nothing

        If Not InitComm Then Return True

        ' Only modems without an IP address use the serial port. Its old CommPort and xxCOM(2) are
        ' saved in xModem, both are switched to the line port from xxCOM(3), and RedoComm marks
        ' the change for Redo_Comm.
        If xModem.xIP = "" Then
            CloseComm(xComm1)
            xModem.xCOM1 = xComm1.CommPort
            xModem.xCOM2 = xxCOM(2)
            xxCOM(2) = xxCOM(3)
            xComm1.CommPort = xxCOM(2)
            xComm1.Settings = "9600,n,8,1"
            xComm1.Handshaking = 2
            xModem.RedoComm = True
        End If
        Return True

    End Function
    ''' <summary>
    ''' Undoes Prepare_Modem's port switch only while RedoComm is set and clears the flag, so a
    ''' second call does nothing. Port and xxCOM(2) come back from the saved values, but handshaking
    ''' and settings are set to fixed values.
    ''' </summary>
    Sub Redo_Comm(ByRef xModem As ModemType)
        If Not xModem.RedoComm Then Exit Sub

        CloseComm(xComm1)
        xxCOM(2) = xModem.xCOM2
        xComm1.Handshaking = 0
        xComm1.CommPort = xModem.xCOM1

        xComm1.Settings = "9600,e,8,1"
        xModem.RedoComm = False

    End Sub

End Module
