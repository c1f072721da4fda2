' Configures reader devices and polls their event, battery and door status, combining database
' lookups with device commands sent through progdev, progdev1 and DC.Send_DalbeVio. Each
' programming step loads an address and hex payload into dalbevio, sets OnlineStatus to -3, sends
' a command and checks ProgFailed; a failure records a "CS" failed command through
' DC.Insert_OnlineCmdFailed. Group IDs for intelligent transponder mode live in the DX_S4 column
' of a handheld's Devices row and are allocated by PRO_AssignGroupID. Index and blacklist
' programming fill dalbevio key buffers from query rows and send them in packages of 20. The
' polling routines only touch devices whose OnlineStatus is -1, write without committing, and
' commit or roll back once per pass.
Option Strict Off
Option Explicit On
Module PROTECTOR

    ''' <summary>
    ''' Holds the HH:MM time chosen by SetProBatteryCheckTime; it stays empty until that sub has
    ''' run.
    ''' </summary>
    Public ProBatteryCheckTime As String = ""

    ''' <summary>
    ''' Codes 0 to 3 map to "&lt;++&gt;", "&lt;+&gt;", "&lt;-&gt;" and "&lt;--&gt;", and any higher
    ''' code maps to "&lt;?&gt;"; the result is the label lg(307), the code passed through hex0 with
    ''' width 2, and that marker.
    ''' </summary>
    Public Function RFQualityString(ByVal q As Byte) As String
        Dim xq As String
        Select Case q
            Case 0
                xq = "<++>"
            Case 1
                xq = "<+>"
            Case 2
                xq = "<->"
            Case 3
                xq = "<-->"
            Case Else
                xq = "<?>"
        End Select
        RFQualityString = lg(307) & ": " & hex0(q, 2) & " " & xq
    End Function

    ''' <summary>
    ''' The number is appended without quotes, so the clause compares DeviceNr as a number; every
    ''' Devices, Device_Zuordnung and Device_Rechte lookup here builds its filter with this.
    ''' </summary>
    Public Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
        WhereDeviceNr = "where DeviceNr=" & DeviceNr
    End Function

    ''' <summary>
    ''' Types "0A", "0B" and "FF" are answered from text resources without a query; any other type
    ''' reads Beschreibung from Device_Typen, and only that path can set DbError.
    ''' </summary>
    Public Function Get_DeviceTypDesc(ByVal DeviceTyp As String, ByRef DbError As Boolean) As String
        Dim xfield, xwhere As String
        Select Case DeviceTyp
            Case "0A", "0B"
                Get_DeviceTypDesc = lg(279)
            Case "FF"
                Get_DeviceTypDesc = lg(280)
            Case Else
                xfield = "Beschreibung"
                xwhere = "where DeviceTyp=" & AddHk(DeviceTyp)
                Get_DeviceTypDesc = Get_Field("quadalin.Device_Typen", xfield, xwhere, DbError)
        End Select
    End Function

    ''' <summary>
    ''' Returns the Beschreibung column of the Devices row for DeviceNr; DbError is set by
    ''' Get_Field.
    ''' </summary>
    Public Function Get_DeviceDesc(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
        Dim xfield, xwhere As String
        xfield = "Beschreibung"
        xwhere = WhereDeviceNr(DeviceNr)
        Get_DeviceDesc = Get_Field("quadalin.Devices", xfield, xwhere, DbError)
    End Function

    ''' <summary>
    ''' Sorts an index rather than the rows: column xcol of rows xmi..xrows is copied into xdata,
    ''' IndexArray receives the row numbers, and Array.Sort reorders both together by key, leaving
    ''' xarray unchanged. Afterwards IndexArray(k) is the row holding the k-th smallest key. Row 0
    ''' takes part only when IncludeIndex0 is True, and IndexArray needs at least xrows+1 elements.
    ''' Example: keys "C", "A", "B" in rows 1 to 3 give IndexArray(1..3) = 2, 3, 1.
    ''' </summary>
    Public Sub SortStringArray(ByVal xcol As Integer, ByVal xrows As Integer, ByRef xarray(,) As String, ByRef IndexArray() As Integer, Optional ByVal IncludeIndex0 As Boolean = False)
        Dim r, xmi As Integer
        Dim xdata(xrows) As String
        If IncludeIndex0 = False Then xmi = 1
        For r = xmi To xrows
            xdata(r) = xarray(r, xcol)
            IndexArray(r) = r
        Next
        ' The length xrows+1-xmi covers rows xmi..xrows inclusive; with xmi=1 and xrows=3 the sort
        ' starts at index 1 and covers 3 items.
        Array.Sort(xdata, IndexArray, xmi, xrows + 1 - xmi)
        xdata = Nothing
    End Sub

    ''' <summary>
    ''' Picks digits at fixed positions (1-4, 6-7, 9-10, 12-13, 15-16) from text shaped like
    ''' "YYYY-MM-DD HH:NN", so separators and any seconds are dropped and the result is the number
    ''' YYYYMMDDHHNN, which orders chronologically. Text shorter than 16 characters returns 0.
    ''' </summary>
    Public Function DateTimeDbToDouble(ByVal d16 As String) As Double
        Dim xd As String
        If Len(d16) >= 16 Then
            xd = Mid(d16, 1, 4) & Mid(d16, 6, 2) & Mid(d16, 9, 2)
            Dim xt As String
            xt = Mid(d16, 12, 2) & Mid(d16, 15, 2)
            DateTimeDbToDouble = valD(xd & xt)
        End If
    End Function

    ''' <summary>
    ''' Builds "update Devices set field=value where DeviceNr=n". The literal string "null" writes
    ''' SQL NULL; any other value is quoted through AddHk. Returns True only when
    ''' SQL_ExecUpdateStatement succeeds, and DoCommit decides whether that call commits.
    ''' </summary>
    Public Function UpdateX_DeviceFeldX(ByVal DeviceNr As Integer, ByVal xfield As String, ByVal xset As String _
        , ByVal DoCommit As Boolean) As Boolean
        Dim DbError As Boolean
        Dim xfrom, xwhere, xset1, q As String
        xfrom = "quadalin.Devices"
        xwhere = PROTECTOR.WhereDeviceNr(DeviceNr)
        If xset = "null" Then
            xset1 = USINGX.using1S("#=null", xfield)
        Else
            xset1 = USINGX.using2S("#=#", xfield, AddHk(xset))
        End If
        q = USINGX.using2S("update # set # ", xfrom, xset1)
        q = q & xwhere
        If SQL_ExecUpdateStatement(TBL_LESER, "", q, 0, DbError, "", -1, DoCommit) = False Then Exit Function
        UpdateX_DeviceFeldX = True
    End Function

    ''' <summary>
    ''' Upper limit for group IDs under the current PRO_TRSCONFIG: 0 gives 260, 1 gives 160 and 2
    ''' gives 80. Any other value gives 0, which makes PRO_AssignGroupID give up.
    ''' </summary>
    Private Function Get_MaxGroupIDs() As Integer
        Select Case PRO_TRSCONFIG
            Case 0
                Get_MaxGroupIDs = 65 * 4
            Case 1
                Get_MaxGroupIDs = 40 * 4
            Case 2
                Get_MaxGroupIDs = 20 * 4
            Case Else
                Get_MaxGroupIDs = 0
        End Select
    End Function

    ''' <summary>
    ''' Resolves the group through the assigned handheld: HandheldNr comes from Device_Zuordnung,
    ''' then the DX_S4 value of that handheld's Devices row is read. A HandheldNr of 0 yields group
    ''' 0. A stored value below 1 triggers a new allocation for the handheld. Every DbError exit
    ''' returns 0.
    ''' </summary>
    Private Function PRO_GetGroupID(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim xfrom, xfield, xwhere As String
        Dim HhNr, GrpId As Integer
        xfrom = "quadalin.Device_Zuordnung"
        xfield = "HandheldNr"
        xwhere = WhereDeviceNr(DeviceNr)
        HhNr = Get_Result(xfrom, xfield, xwhere, DbError)
        If DbError Then Exit Function
        If HhNr = 0 Then
            PRO_GetGroupID = 0
            Exit Function
        End If
        xfrom = "quadalin.Devices"
        xfield = "DX_S4"
        xwhere = WhereDeviceNr(HhNr)
        GrpId = Get_Result(xfrom, xfield, xwhere, DbError)
        If DbError Then Exit Function
        If GrpId < 1 Then
            GrpId = PRO_AssignGroupID(HhNr, DbError)
            If DbError Then Exit Function
        End If
        PRO_GetGroupID = GrpId
    End Function

    ''' <summary>
    ''' Allocates a group ID for ZuoDeviceNr. The first choice is the highest DX_S4 among "FF"
    ''' devices plus one. If that exceeds the limit, it marks every ID still held, releases IDs of
    ''' handhelds with no reader attached, and takes the lowest free ID from 1 upward. Example with
    ''' limit 80: highest 79 assigns 80 directly, while highest 80 gives 81 and starts the search.
    ''' Returns 0 outside intelligent mode, for an unsupported configuration, when nothing is free,
    ''' or on error.
    ''' </summary>
    Private Function PRO_AssignGroupID(ByVal ZuoDeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim ZuoTyp As String
        Dim ZuoDesc, DescP, dbf As String
        Dim i, gz, HhNr, GrpId, zCnt As Integer
        Dim isAssigned() As Boolean
        Dim xFrom, xwhere, xField, xOrderBy As String
        Dim xValue As String
        Dim retrows, qry1, retrows1 As Integer
        Dim qryData1(,) As String
        Dim DbErr, qEof As Boolean
        Dim hIdx As Integer

        If PRO_TRSMODE_INTELLIGENT = False Then Exit Function
        Select Case PRO_TRSCONFIG
            Case 0, 1, 2
            Case Else
                Exit Function
        End Select

        xFrom = "quadalin.Devices"
        xField = "max(DX_S4)"
        xValue = AddHk("FF")
        xwhere = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", xValue)
        GrpId = Get_Result(xFrom, xField, xwhere, DbError)
        If DbError Then Exit Function

        gz = Get_MaxGroupIDs()
        If gz = 0 Then Exit Function

        ' Nächste GruppenID = höchste + 1
        GrpId = GrpId + 1
        ' Only the overflow case pays for the full scan; otherwise the next ID is written without
        ' checking for gaps.
        If GrpId > gz Then
            ' Freie GruppenID suchen
            ReDim isAssigned(gz)
            xFrom = "quadalin.Devices"
            xValue = AddHk("FF")
            xwhere = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", xValue)
            ' The count sizes qryData1; ReadXRowsXFields reports in retrows1 how many rows it
            ' actually delivered.
            retrows = Get_Count(xFrom, xwhere, 0, DbError)
            If DbError Then Exit Function
            If retrows > 0 Then
                xField = "DeviceNr,DX_S4"
                xOrderBy = ""
                qry1 = 2
                ReDim qryData1(retrows, qry1)
                If ReadXRowsXFields(xFrom, xField, xwhere, xOrderBy, qry1, retrows, qryData1, 0, DbErr, retrows1, qEof, 0) = False Then
                    DbError = True
                    Exit Function
                End If

                ' A handheld counts as in use while VDevice_Zuordnung still lists a reader of one
                ' of the eight quoted types for it. A handheld with no such reader has its DX_S4
                ' set to NULL, committed at once, so its former ID becomes free.
                For i = 1 To retrows1
                    HhNr = valI(qryData1(i, 1))
                    GrpId = valI(qryData1(i, 2))
                    xwhere = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(HhNr), "'22','36','3F','41','49','4B','4D','4F'")
                    zCnt = Get_Count("quadalin.VDevice_Zuordnung", xwhere, 0, DbError)
                    If DbError Then Exit Function
                    If zCnt = 0 Then
                        If UpdateX_DeviceFeldX(HhNr, "DX_S4", "null", True) = False Then
                            DbError = True
                            Exit Function
                        End If
                        GrpId = 0
                        ' With hIdx 0, a released handheld marks only slot 0, which the search
                        ' from 1 never reads; held IDs must lie in 1..gz to be marked.
                        hIdx = 0
                    Else
                        hIdx = 1
                    End If
                    ' IDs outside the range are ignored, so they neither overrun isAssigned nor
                    ' block a slot.
                    If GrpId >= hIdx And GrpId <= gz Then isAssigned(GrpId) = True
                Next
            End If

            ' Freier Platz ab 1
            For i = 1 To gz
                If isAssigned(i) = False Then
                    GrpId = i
                    ' Freie GruppenID gefunden
                    Exit For
                End If
            Next

            ' If the loop finds no free slot, i ends as gz+1. In that case a debug entry records
            ' the limit and the descriptions of the requesting device, and nothing is written.
            If i > gz Then
                ' KEINE freie GruppenID gefunden
                ZuoTyp = Get_DeviceTyp(ZuoDeviceNr, DbError)
                If DbError Then Exit Function
                DescP = Get_DeviceTypDesc(ZuoTyp, DbError)
                If DbError Then Exit Function
                ZuoDesc = Get_DeviceDesc(ZuoDeviceNr, DbError)
                If DbError Then Exit Function
                dbf = using1I(lg(281), gz) & vbCrLf
                dbf = dbf & using2S(lg(282), DescP, ZuoDesc)
                WriteDebugFile(dbf)
                PRO_AssignGroupID = 0
                Exit Function
            End If
        End If

        ' Neue GruppenID zugewiesen
        If UpdateX_DeviceFeldX(ZuoDeviceNr, "DX_S4", CStr(GrpId), True) = False Then
            DbError = True
            Exit Function
        End If
        PRO_AssignGroupID = GrpId
    End Function

    ''' <summary>
    ''' Programs types 22, 4B and 4F; every other type returns True untouched. The steps run in this
    ''' order: address 1 receives the mode byte ("H8°"), address 12 receives the 24-character block
    ''' ("U8°"), an optional 12-character block at address 6 is compared and written, address 0 is
    ''' read back ("R8°"), the new RF block is written ("Q8°"), and "X" follows only when something
    ''' changed. An early database exit returns False; a device failure returns the result of
    ''' recording the failed command.
    ''' </summary>
    Public Function Config_PRO_IO(ByVal dIdx As Integer) As Boolean
        Dim DbError, Chg1Complete As Boolean
        Dim ErrInfo, rsdb As String
        Dim n As Integer
        Dim rrAndTsRF As String
        Dim tsRF As String
        Dim newtsRF As String
        Dim bl As String
        Dim SaveShutDownRF As Boolean
        Dim AllChangedFlag As Boolean
        Dim LoadSlotcount As Integer
        Dim IsTyp22 As Boolean
        Dim DeviceNr As Integer
        Dim LeserNameStr As String
        Dim IdxHex As String
        Dim nActeprByte As String

        Chg1Complete = True
        LeserNameStr = LeserNameX20(xDevice(dIdx))
        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "22"
                IsTyp22 = True
            Case "4B", "4F"
            Case Else
                Config_PRO_IO = True
                Exit Function
        End Select

        ' ShutDownRF stays False while programming and is restored only if nothing changed;
        ' otherwise it remains False.
        SaveShutDownRF = DC.ShutDownRF
        DC.ShutDownRF = False

        DeviceNr = xDevice(dIdx).DeviceNr
        n = Get_Result("quadalin.Devices", "DX_S4", WhereDeviceNr(DeviceNr), DbError)
        If DbError Then Exit Function
        ' A DX_S4 value of 0 falls back to 1280 before being formatted with hex0 to four digits.
        If n = 0 Then
            n = 1280
        End If
        rrAndTsRF = hex0(n, 4)

        n = Get_Result("quadalin.Devices", "DX_I4", WhereDeviceNr(DeviceNr), DbError)
        If DbError Then Exit Function
        tsRF = hex0(n, 8)

        LoadSlotcount = Get_Result("quadalin.Devices", "DX_S3", WhereDeviceNr(DeviceNr), DbError)
        If DbError Then Exit Function

        ErrInfo = using1S(lg(181), LeserNameStr)
        onlineF.AddToText(ErrInfo, 9, False, False)

        dalbevio.Set_EpromAddr(1, -1)

        ' The mode selects both the byte for address 1 and the block for address 12. Indexed mode
        ' uses ANLAGEN_NR, ten "F" and OBJECT_PWD (widths 6+10+8). Intelligent mode places
        ' DeviceNr and the group in the middle (widths 6+6+4+8). Any other mode sends 24 "F".
        ' Chg1Complete is always True at this point.
        If PRO_TRSMODE_INDIZIERT And Chg1Complete Then
            rsdb = str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 10) & hex0(OBJECT_PWD, 8)
            dalbevio.Set_EpromHexBuf(hex0(1, 2))
        ElseIf PRO_TRSMODE_INTELLIGENT And Chg1Complete Then
            n = PRO_GetGroupID(DeviceNr, DbError)
            If DbError Then Exit Function
            ' The device receives the group minus one, so group 1 is written as 0.
            bl = hex0(n - 1, 4)
            rsdb = str0(ANLAGEN_NR, 6) & str0(DeviceNr, 6) & bl & hex0(OBJECT_PWD, 8)
            dalbevio.Set_EpromHexBuf(hex0(2, 2))
        Else
            rsdb = StringS(UCase("f"), 24)
            dalbevio.Set_EpromHexBuf(hex0(0, 2))
        End If
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "H8°", -1)
        If ProgFailed(dIdx) Then
            Config_PRO_IO = DC.Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
            Exit Function
        End If

        dalbevio.Set_EpromAddr(12, -1)
        dalbevio.Set_EpromHexBuf(rsdb)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "U8°", -1)
        If ProgFailed(dIdx) Then
            Config_PRO_IO = DC.Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
            Exit Function
        End If

        ' This applies only to non-22 types with at least 25 load slots and a DXOD_S1 value for
        ' LeserIdx 200. Config C6 must be 48 characters long, four blocks of 12; indexes 0 to 3
        ' select a block, for example index 2 selects characters 25 to 36, and any other index
        ' uses a fixed default. The block is written only if the device's current data differs.
        If IsTyp22 = False AndAlso LoadSlotcount >= 25 Then

            Dim ValidSet1, RedStatClear1, Cwd_RedSet1 As String
            Dim empf As String

            ValidSet1 = ""
            ' A database failure here returns False without recording a failed command.
            If Get_DeviceOtherData(DeviceNr, 200, "DXOD_S1", ValidSet1) = False Then Exit Function

            If Not ValidSet1 = "" Then
                Cwd_RedSet1 = Read_VarConfig("C6", DbError)
                If DbError Then Exit Function
                ' A C6 value of any other length skips the whole block without an error.
                If Cwd_RedSet1.Length = 12 * 4 Then
                    Dim cwdIdx As Integer = valI(ValidSet1)
                    Select Case cwdIdx
                        Case 0, 1, 2, 3
                            RedStatClear1 = Mid(Cwd_RedSet1, 1 + cwdIdx * 12, 12)
                        Case Else
                            RedStatClear1 = "001000000000"
                    End Select

                    Dim EeprHex1 As Integer = &H81

                    dalbevio.Set_EpromAddr(6, -1)

                    empf = ""
                    ' progdev1 does not set ProgFailed, so it is set here before the failure is
                    ' recorded.
                    If progdev1(dIdx, "D8°", EeprHex1, empf, False) = False Then
                        ProgFailed(dIdx) = True
                        Config_PRO_IO = DC.Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                        Exit Function
                    End If

                    If Not empf = RedStatClear1 Then

                        dalbevio.Set_EpromAddr(6, -1)
                        dalbevio.Set_EpromHexBuf(RedStatClear1)

                        empf = ""
                        If progdev1(dIdx, "C8°", EeprHex1, empf, False) = False Then
                            ProgFailed(dIdx) = True
                            Config_PRO_IO = DC.Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
                            Exit Function
                        End If
                        AllChangedFlag = True
                    End If
                End If

            End If
        End If

        IdxHex = "FF"
        ' For type 22 with at least 33 slots and an RF value starting "03" or "04", the index byte
        ' comes from DXOD_S2: values 1 to 31 are used as they are and anything else becomes 32. In
        ' every other case it stays "FF".
        If IsTyp22 AndAlso LoadSlotcount >= 33 Then
            Select Case Mid(tsRF, 1, 2)
                Case "03", "04"
                    Dim OtherData2 As String
                    Dim IdxNr As Integer
                    OtherData2 = ""
                    If Get_DeviceOtherData(DeviceNr, 200, "DXOD_S2", OtherData2) = False Then Exit Function
                    IdxNr = valI(OtherData2)
                    Select Case IdxNr
                        Case 1 To 31
                            IdxHex = hex0(IdxNr, 2)
                        Case Else
                            IdxHex = hex0(32, 2)
                    End Select
            End Select
        End If

        dalbevio.Set_EpromAddr(0, -1)

        xDevice(dIdx).OnlineStatus = -3
        ' The current content at address 0 is read back so its last RF byte can be compared before
        ' overwriting.
        nActeprByte = progdev(1, "R8°", -1)
        If ProgFailed(dIdx) Then
            Config_PRO_IO = DC.Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
            Exit Function
        End If

        ' Layout: 4 characters from DX_S4, 8 from DX_I4, 2 for the index and 10 "F", 24 in total.
        ' Characters 11-12 are therefore the last byte of the DX_I4 part.
        newtsRF = rrAndTsRF & tsRF & IdxHex & StringS(UCase("f"), 10)

        If Not Mid(nActeprByte, 11, 2) = Mid(newtsRF, 11, 2) Then
            AllChangedFlag = True
        End If

        If AllChangedFlag = False Then DC.ShutDownRF = SaveShutDownRF

        dalbevio.Set_EpromAddr(12, -1)
        dalbevio.Set_EpromHexBuf(newtsRF)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "Q8°", -1)
        If ProgFailed(dIdx) Then
            Config_PRO_IO = DC.Insert_OnlineCmdFailed(dIdx, "CS", DeviceNr, 0, "")
            Exit Function
        End If

        ' A failing "X" does not fail the configuration: ProgFailed is cleared and OnlineStatus
        ' goes back to -1.
        If AllChangedFlag Then
            dalbevio.Set_EpromAddr(0, -1)
            xDevice(dIdx).OnlineStatus = -3
            progdev(1, "X", -1)
            If ProgFailed(dIdx) Then
                ProgFailed(dIdx) = False
                xDevice(dIdx).OnlineStatus = -1
            End If
        End If
        Config_PRO_IO = True
    End Function

    ''' <summary>
    ''' Returns True without changes outside intelligent mode or when the transponder has no
    ''' blacklist row. An event older than the row's LetzteAenderung_am is ignored. Otherwise
    ''' DeInitialisiert and BL_TS are updated. Comparison is to the minute, so an event in the same
    ''' minute as the last change still updates. Returns False only on a database error.
    ''' </summary>
    Public Function DeInit_StammBlacklisted(ByVal tTypSNr10 As String, ByVal DeInitFlag As Integer _
        , ByVal erDatum As String, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        If Not PRO_TRSMODE_INTELLIGENT Then
            DeInit_StammBlacklisted = True
            Exit Function
        End If

        Const TBL_BL As String = "quadalin.Stamm_Blacklist"
        Dim xwhere As String
        Dim xbldat, st As String
        Dim xero_bldat As Double
        Dim xbl_bldat As Double
        Dim DbError As Boolean

        xbldat = Get_Field(TBL_BL, "LetzteAenderung_am", "where TransponderTypSNr=" & AddHk(tTypSNr10), DbError)
        If DbError Then Exit Function
        If xbldat = "" Then
            ' Nicht vorhanden
            DeInit_StammBlacklisted = True
            Exit Function
        End If
        xero_bldat = DateTimeDbToDouble(erDatum)
        xbl_bldat = DateTimeDbToDouble(xbldat)
        If xero_bldat < xbl_bldat Then
            ' Schon aktualisiert
            DeInit_StammBlacklisted = True
            Exit Function
        End If

        st = "DeInitialisiert=" & DeInitFlag
        st = st & ",BL_TS=" & Convert_DateTime(erDatum)
        xwhere = USINGX.using2S("update # set # ", TBL_BL, st) & "where TransponderTypSNr=" & AddHk(tTypSNr10)
        ' DoCommit is passed through, so the caller decides whether this update is committed now.
        If SQL_ExecUpdateStatement(TBL_BL, "", xwhere, 0, DbError, "", -1, DoCommit) = False Then Exit Function
        DeInit_StammBlacklisted = True
    End Function

    ''' <summary>
    ''' Runs only when DC.ShutDownRF_Ok is set and for types 22, 4B and 4F. It clears DC.ShutDownRF
    ''' and sends "G8°" without checking ProgFailed; xdIdx always equals dIdx.
    ''' </summary>
    Public Sub PRO_ShutDownRF(ByVal dIdx As Integer)
        Dim xdIdx As Integer

        If Not DC.ShutDownRF_Ok Then Exit Sub

        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "22"
                xdIdx = dIdx
            Case "4B", "4F"
                xdIdx = dIdx
            Case Else
                Exit Sub
        End Select

        DC.ShutDownRF = False
        xDevice(xdIdx).OnlineStatus = -3
        progdev(1, "G8°", -1)

    End Sub

    ''' <summary>
    ''' For types 22, 36, 4B and 4F, "F8°" is sent first, and a failure stops here. The rights
    ''' loaded are unlocked rows of transponder type "0C" with ST_S2 &gt;= 0, ordered by ST_S2. The
    ''' unfiltered Device_Rechte count sizes the buffer. Each row supplies ST_S2, ZeitzonenNr,
    ''' sBytes parsed as hex, and ST_I1 to key slot i of device buffer 1, and the keys are sent with
    ''' "M°".
    ''' </summary>
    Public Sub PRO_IndexProg(ByVal dIdx As Integer)
        Dim xridx As Integer
        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "22"
                xridx = dIdx
            Case "36"
                xridx = dIdx
            Case "4B", "4F"
                xridx = dIdx
            Case Else
                Exit Sub
        End Select

        Dim LeserNameStr As String = LeserNameX20(xDevice(xridx))
        onlineF.AddToText(using1S(lg(283), LeserNameStr), 9, False, False)
        xDevice(xridx).OnlineStatus = -3
        progdev(1, "F8°", -1)
        If ProgFailed(xridx) Then Exit Sub

        onlineF.AddToText(using1S(lg(284), LeserNameStr), 9, False, False)

        Dim DbError, DbErr As Boolean
        Dim qxfrom, qwhere, qfields, qOrderby As String
        Dim qEof As Boolean
        Dim retrows, qry1, retrows1 As Integer
        Dim qryData1(,) As String

        qxfrom = "quadalin.Device_Rechte"
        qwhere = WhereDeviceNr(xDevice(xridx).DeviceNr)
        retrows = Get_Count(qxfrom, qwhere, 1, DbError)
        If DbError Then Exit Sub

        qxfrom = "quadalin.VDevice_Rechte"
        qfields = "Transpondertyp,ST_S2,ZeitzonenNr,ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
        qwhere = qwhere & " and (ST_S2 >= 0)"
        qwhere = qwhere & " and gesperrt=0"
        Dim qTType As String = AddHk("0C")
        qwhere = qwhere & using1S(" and TransponderTyp in (#)", qTType)
        qry1 = 8
        qOrderby = "order by ST_S2"
        ReDim qryData1(retrows, qry1)
        ' A read failure or an empty result ends without sending "M°", so the device keeps only
        ' what "F8°" left.
        If ReadXRowsXFields(qxfrom, qfields, qwhere, qOrderby, qry1, retrows, qryData1, 100, DbErr, retrows1, qEof, 0) = False Then
            qryData1 = Nothing
            Exit Sub
        End If

        If retrows1 < 1 Then
            qryData1 = Nothing
            Exit Sub
        End If

        Dim i, tid, ts As Integer
        Dim buf As Integer
        Dim bytes As Byte
        Dim tcntMax As Integer
        Dim packages As Integer
        dalbevio.DeviceCount = 1
        dalbevio.KeyCount = retrows1
        dalbevio.Set_DevKeyCntBuf(1, retrows1)
        For i = 1 To retrows1
            ts = valI(qryData1(i, 2))
            bytes = valB(qryData1(i, 3))
            buf = valHexStrI(qryData1(i, 7))
            tid = valI(qryData1(i, 8))
            dalbevio.Set_KeyBuf(1, i, 255, ts, bytes)
            dalbevio.Set_KeyBuf_OEM(1, i, 255, 0, 0, buf, tid)
        Next
        qryData1 = Nothing
        tcntMax = 20
        ' Packages are rounded up to whole blocks of 20: 45 keys give 2 full packages plus a
        ' remainder of 5, so 3 are sent.
        packages = retrows1 \ tcntMax
        If Not retrows1 Mod tcntMax = 0 Then packages = packages + 1
        dalbevio.KeyDevice = 1
        xDevice(xridx).OnlineStatus = -3
        progdev(packages, "M°", -1)

    End Sub

    ''' <summary>
    ''' For types 22, 36, 4B and 4F, "W°" is sent first, and a failure stops here. Only active
    ''' entries are loaded: not deinitialised and with Prog_Gueltig_bis in the future. The newest
    ''' entries up to the capacity are kept, sorted by TransponderTypSNr, and sent with "V°" in
    ''' packages of 20.
    ''' </summary>
    Public Sub PRO_BlacklistProg(ByVal dIdx As Integer)
        Dim xridx As Integer
        Select Case xDevice(dIdx).DeviceTyp.Value
            Case "22"
                xridx = dIdx
            Case "36"
                xridx = dIdx
            Case "4B", "4F"
                xridx = dIdx
            Case Else
                Exit Sub
        End Select
        Dim LeserNameStr As String = LeserNameX20(xDevice(xridx))
        onlineF.AddToText(using1S(lg(285), LeserNameStr), 9, False, False)
        xDevice(xridx).OnlineStatus = -3
        progdev(1, "W°", -1)
        If ProgFailed(xridx) Then Exit Sub

        ' Reserved slots default to 200 and are otherwise clamped to 30..600. The capacity is 2600
        ' minus the reserve: 200 gives 2400, and 1000 clamps to 600, giving 2000.
        Dim dbf As String = SearchIniString(ELS4_Inifile, "Settings", "Blacklist_Reserved", "")
        Dim BlacklistReservedSlots As Integer
        If dbf = "" Then
            BlacklistReservedSlots = 200
        Else
            BlacklistReservedSlots = valI(dbf)
            BlacklistReservedSlots = MaxI(30, BlacklistReservedSlots)
            BlacklistReservedSlots = MinI(600, BlacklistReservedSlots)
        End If
        Dim maxbl As Integer = 2600 - BlacklistReservedSlots

        onlineF.AddToText(using1S(lg(286), LeserNameStr), 9, False, False)

        Dim xfrom, xwhere, fields, xOrderBy As String
        Dim DbError, DbErr, qEof As Boolean
        Dim RefsCnt, retrows1, qry1 As Integer
        xfrom = "quadalin.Stamm_Blacklist"
        xwhere = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
        RefsCnt = Get_Count(xfrom, xwhere, 1, DbError)
        If DbError Then Exit Sub

        Dim DeleteBlCnt As Integer
        ' Rows are read newest first by LetzteAenderung_am, so cutting at maxbl drops the oldest
        ' entries; DeleteBlCnt counts them.
        If RefsCnt > maxbl Then
            DeleteBlCnt = RefsCnt - maxbl
            RefsCnt = maxbl
        End If

        Dim qryData1(,) As String
        Dim xsort() As Integer

        fields = "TransponderTypSNr"
        xOrderBy = "order by LetzteAenderung_am DESC"
        qry1 = 1
        ReDim qryData1(RefsCnt, qry1)
        If ReadXRowsXFields(xfrom, fields, xwhere, xOrderBy, qry1, RefsCnt, qryData1, 100, DbErr, retrows1, qEof, 0) = False Then
            qryData1 = Nothing
            Exit Sub
        End If

        If retrows1 < 1 Then
            qryData1 = Nothing
            Exit Sub
        End If

        ' The last row read is the oldest entry kept, and its timestamp is logged with the total,
        ' reserve and capacity. If the ini had no value, the default 200 is written to it.
        If DeleteBlCnt > 0 Then
            fields = "LetzteAenderung_am"
            xwhere = "where TransponderTypSNr=" & AddHk(qryData1(retrows1, 1))
            Dim TagFirstDelete As String = Get_Field(xfrom, fields, xwhere, DbError)
            If DbError Then
                qryData1 = Nothing
                Exit Sub
            End If

            Dim dpt As String = using1I(lg(287), maxbl + DeleteBlCnt) & vbCrLf
            dpt = dpt & using2I(lg(288), BlacklistReservedSlots, maxbl) & vbCrLf
            dpt = dpt & using1S(lg(289), DateTimeDbToGr(TagFirstDelete, False))
            WriteDebugFile(dpt)
            If dbf = "" Then
                WriteIniString(ELS4_Inifile, "Settings", "Blacklist_Reserved", BlacklistReservedSlots)
            End If
        End If

        Dim i As Integer
        ReDim xsort(retrows1)
        ' Keys are sent in ascending string order of TransponderTypSNr, via the index xsort; the
        ' newest-first order served only for the cutoff.
        SortStringArray(1, retrows1, qryData1, xsort, False)

        Dim tIdx As Integer
        Dim tOption As Byte
        Dim tID As String
        Dim tTyp9 As String
        Dim tTyp As Byte
        Dim tSNr As Integer
        dalbevio.DeviceCount = xridx
        dalbevio.KeyCount = retrows1
        tOption = 0
        dalbevio.Set_DevKeyCntBuf(xridx, retrows1)
        For i = 1 To retrows1
            tIdx = xsort(i)
            ' The first 2 characters are parsed as a hex type byte and the next 8 as a hex serial
            ' number; every key uses option 0.
            tTyp9 = Mid(qryData1(tIdx, 1), 1, 2)
            tID = Mid(qryData1(tIdx, 1), 3, 8)
            tTyp = valHexStrB(tTyp9)
            tSNr = valHexStrI(tID)
            dalbevio.Set_KeyBuf(xridx, i, tTyp, tSNr, tOption)
        Next
        qryData1 = Nothing
        Dim tcntMax, packages As Integer
        tcntMax = 20
        packages = retrows1 \ tcntMax
        If Not retrows1 Mod tcntMax = 0 Then packages = packages + 1
        xDevice(xridx).OnlineStatus = -3
        progdev(packages, "V°", -1)

    End Sub

    ''' <summary>
    ''' Only type "3C" is programmed: mode byte 1 is written at address 1 ("J8³"), then "00",
    ''' PTG_CUSTOM_DATA and 18 "F" at address 12 ("M8³"). Other types return True.
    ''' </summary>
    Public Function Config_ACM3C(ByVal dIdx As Integer) As Boolean
        Dim DeviceTyp, ErrInfo, rsdb As String
        Dim LeserNameStr As String = LeserNameX20(xDevice(dIdx))
        DeviceTyp = xDevice(dIdx).DeviceTyp.Value
        Select Case DeviceTyp
            Case "3C"
            Case Else
                Config_ACM3C = True
                Exit Function
        End Select
        ErrInfo = using1S(lg(181), LeserNameStr)
        onlineF.AddToText(ErrInfo, 9, False, False)

        dalbevio.Set_EpromAddr(1, -1)
        dalbevio.Set_EpromHexBuf(hex0(1, 2))
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "J8³", -1)
        If ProgFailed(dIdx) Then
            Config_ACM3C = DC.Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
            Exit Function
        End If

        rsdb = "00" & PTG_ACM_RDR.PTG_CUSTOM_DATA & StringS(UCase("f"), 18)
        dalbevio.Set_EpromAddr(12, -1)
        dalbevio.Set_EpromHexBuf(rsdb)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "M8³", -1)
        If ProgFailed(dIdx) Then
            Config_ACM3C = DC.Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
            Exit Function
        End If
        Config_ACM3C = True
    End Function

    ''' <summary>
    ''' Types 36, 3E and 3F follow the same two writes as Config_PRO_IO. In intelligent mode, 3E and
    ''' 3F get mode 0 and ten "F" in place of device and group, while 36 gets its group. Afterwards
    ''' 3E and 3F also receive input data from IO_Device_InputDesc (Eingang=-123): 6 characters at
    ''' address 3 or 40 at address 20, with fixed defaults when the length differs, sent with "3³".
    ''' </summary>
    Public Function Config_ACM3(ByVal dIdx As Integer) As Boolean
        Dim DbError, Is3E, Is3F As Boolean
        Dim DeviceTyp, ErrInfo, rsdb, xfield, xwhere As String
        Dim LeserNameStr As String = LeserNameX20(xDevice(dIdx))
        DeviceTyp = xDevice(dIdx).DeviceTyp.Value
        Dim bl As String
        Dim GrpId As Integer
        Dim InpData3E, InpData3F As String
        Select Case DeviceTyp
            Case "36"
            Case "3E"
                Is3E = True
            Case "3F"
                Is3F = True
            Case Else
                Config_ACM3 = True
                Exit Function
        End Select
        ErrInfo = using1S(lg(181), LeserNameStr)
        onlineF.AddToText(ErrInfo, 9, False, False)

        dalbevio.Set_EpromAddr(1, -1)
        If PRO_TRSMODE_INDIZIERT Then
            rsdb = str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 10) & hex0(OBJECT_PWD, 8)
            dalbevio.Set_EpromHexBuf(hex0(1, 2))
        ElseIf PRO_TRSMODE_INTELLIGENT Then
            If Is3E Or Is3F Then
                rsdb = str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & hex0(OBJECT_PWD, 8)
                dalbevio.Set_EpromHexBuf(hex0(0, 2))
            Else
                GrpId = PRO_GetGroupID(xDevice(dIdx).DeviceNr, DbError)
                If DbError Then Exit Function
                bl = hex0(GrpId - 1, 4)
                rsdb = str0(ANLAGEN_NR, 6) & str0(xDevice(dIdx).DeviceNr, 6) & bl & hex0(OBJECT_PWD, 8)
                dalbevio.Set_EpromHexBuf(hex0(2, 2))
            End If
        Else
            rsdb = StringS(UCase("f"), 24)
            dalbevio.Set_EpromHexBuf(hex0(0, 2))
        End If
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "J8³", -1)
        If ProgFailed(dIdx) Then
            Config_ACM3 = DC.Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
            Exit Function
        End If

        dalbevio.Set_EpromAddr(12, -1)
        dalbevio.Set_EpromHexBuf(rsdb)
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "M8³", -1)
        If ProgFailed(dIdx) Then
            Config_ACM3 = DC.Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
            Exit Function
        End If

        ' Non-intelligent modes and type 36 are finished after the address 12 write.
        If Not PRO_TRSMODE_INTELLIGENT OrElse (Not Is3E AndAlso Not Is3F) Then
            Config_ACM3 = True
            Exit Function
        End If

        xwhere = WhereDeviceNr(xDevice(dIdx).DeviceNr) & " and Eingang=-123"
        xfield = "Beschreibung"
        If Is3E Then
            InpData3E = Get_Field("quadalin.IO_Device_InputDesc", xfield, xwhere, DbError)
            If DbError Then Exit Function
            If Len(InpData3E) <> 6 Then
                InpData3E = "001732"
            End If
            dalbevio.Set_EpromAddr(3, -1)
            dalbevio.Set_EpromHexBuf(InpData3E)
        Else
            InpData3F = Get_Field("quadalin.IO_Device_InputDesc", xfield, xwhere, DbError)
            If DbError Then Exit Function
            If Len(InpData3F) <> 40 Then
                InpData3F = "0017320100173201001732010017320100173201"
            End If
            dalbevio.Set_EpromAddr(20, -1)
            dalbevio.Set_EpromHexBuf(InpData3F)
        End If
        xDevice(dIdx).OnlineStatus = -3
        progdev(1, "3³", -1)
        If ProgFailed(dIdx) Then
            Config_ACM3 = DC.Insert_OnlineCmdFailed(dIdx, "CS", xDevice(dIdx).DeviceNr, 0, "")
            Exit Function
        End If
        Config_ACM3 = True
    End Function

    ''' <summary>
    ''' Runs only for devices with OnlineStatus -1. The version number is built from characters 2
    ''' and 4 of DeviceVersion, so those characters being "3" and "4" give 34. Type 22 always
    ''' qualifies, 36/3C/3E/3F need 34 or more, and all others need 21 or more. The reply to "4³"
    ''' sets character 16 of SP_EreigLogs in the database and SP_EreigLogs(15) in memory. The update
    ''' passes DoCommit False, leaving the commit to the caller.
    ''' </summary>
    Public Sub Read_EventStat_Idx(ByVal dIdx As Integer, ByRef done As Boolean, ByRef DbError As Boolean)
        Dim SqlError As Boolean
        Dim retinfo As String = ""
        Dim xIdx As Integer = dIdx
        If xDevice(xIdx).OnlineStatus <> -1 Then Exit Sub
        Dim ok As Boolean
        Dim VersionNr As Integer
        Dim xVersion As String = xDevice(xIdx).DeviceVersion
        VersionNr = valI(Mid(xVersion, 2, 1) & Mid(xVersion, 4, 1))
        Dim IsKnown As Boolean
        Dim NewFlag As String
        Dim IsChanged As Boolean
        Dim EreigLogs, xfield, xwhere, q As String
        Select Case xDevice(xIdx).DeviceTyp.Value
            Case "22"
            Case "36", "3C", "3E", "3F"
                If VersionNr < 34 Then Exit Sub
            Case Else
                If VersionNr < 21 Then Exit Sub
        End Select

        dalbevio.Set_EpromAddr(0, -1)
        ok = DC.Send_DalbeVio(xDevice(xIdx), "4³", -1, 2, retinfo, False)
        If ok Then
            ' Reply "01" writes "F" and stores 0 in memory, "02" writes "0" and stores 0, and any
            ' other reply writes "1" and stores 1. IsChanged compares the reply against the cached
            ' value.
            Select Case retinfo
                Case "01"
                    IsChanged = xDevice(xIdx).SP_EreigLogs(15) = 1
                    IsKnown = True
                    NewFlag = UCase("f")
                Case "02"
                    IsChanged = Not (xDevice(xIdx).SP_EreigLogs(15) = 0)
                    IsKnown = True
                    NewFlag = "0"
                Case Else
                    IsChanged = Not (xDevice(xIdx).SP_EreigLogs(15) = 1)
                    IsKnown = False
                    NewFlag = "1"
            End Select
            ' An unknown reply while the cached flag is already 1 skips the database completely.
            If IsKnown OrElse IsChanged Then
                xfield = "SP_EreigLogs"
                xwhere = WhereDeviceNr(xDevice(xIdx).DeviceNr)
                EreigLogs = Get_Field("quadalin.Devices", xfield, xwhere, DbError)
                If DbError Then Exit Sub
                ' Only 16-character values are updated; the flag at position 16 is rewritten when
                ' the cache changed or the stored character differs.
                If Len(EreigLogs) = 16 Then
                    If IsChanged OrElse Mid(EreigLogs, 16, 1) <> NewFlag Then
                        Mid(EreigLogs, 16, 1) = NewFlag
                        q = using2S("update # set SP_EreigLogs='#' ", "quadalin.Devices", EreigLogs) & xwhere
                        If SQL_ExecUpdateStatement(TBL_LESER, "", q, 0, SqlError, "", -1, False) = False Then
                            DbError = True
                            Exit Sub
                        End If
                        Select Case NewFlag
                            Case "1"
                                xDevice(xIdx).SP_EreigLogs(15) = 1
                            Case Else
                                xDevice(xIdx).SP_EreigLogs(15) = 0
                        End Select
                        done = True
                    End If
                End If
            End If
        Else
            ' A failed send sets OnlineStatus to 1, which excludes the device from later polling
            ' until it is set back to -1.
            xDevice(xIdx).OnlineStatus = 1
        End If
    End Sub

    ''' <summary>
    ''' Polls only devices with OnlineStatus -1 whose TuerStatus starts with "FF"; an empty value or
    ''' "----" counts as "FFFF". DC.ShutDownRF is True only for the duration of the "S8°" call. The
    ''' reply's first byte is a state and the second a percentage; both are packed into the first
    ''' status byte, and the rest of TuerStatus is kept.
    ''' </summary>
    Public Sub Read_BatteryStat_Idx(ByVal dIdx As Integer, ByRef done As Boolean, ByRef DbError As Boolean)
        Dim retinfo As String = ""
        Dim xIdx As Integer = dIdx
        If xDevice(xIdx).OnlineStatus <> -1 Then Exit Sub
        Dim ok As Boolean
        Dim TuerStat As String = xDevice(xIdx).TuerStatus
        If TuerStat = "" OrElse TuerStat = "----" Then
            TuerStat = "FFFF"
        End If
        Dim BatPercent6, BatPercent, StatByte, BatState, BatBits As Integer
        Select Case Left(TuerStat, 2)
            Case "FF"
                DC.ShutDownRF = True
                ok = DC.Send_DalbeVio(xDevice(xIdx), "S8°", 1, 2, retinfo, False)
                DC.ShutDownRF = False
                If ok Then
                    BatState = valHexStrI(Mid(retinfo, 1, 2))
                    BatPercent = valHexStrI(Mid(retinfo, 3, 2))
                    ' The state goes into the top two bits (×64, mask 192) and the percentage is
                    ' scaled to 0..63. State 2 and 50% give 128 + (50*63)\100 = 128 + 31 = 159;
                    ' 100% gives 63.
                    BatBits = BatState * 64
                    BatPercent6 = (BatPercent * 63) \ 100
                    StatByte = (BatBits And 192) Or (BatPercent6 And 63)
                    Mid(TuerStat, 1, 2) = hex0(StatByte, 2)
                    ' Set_TuerStat is called with commit False, and the in-memory status is
                    ' updated only after the database write succeeds.
                    If Set_TuerStat(xDevice(xIdx).DeviceNr, AddHk(TuerStat), False) Then
                        done = True
                    Else
                        DbError = True
                        Exit Sub
                    End If
                    xDevice(xIdx).TuerStatus = TuerStat
                Else
                    xDevice(xIdx).OnlineStatus = 1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns True immediately with no active devices or while modem programming runs. Otherwise
    ''' it polls types 22, 4B and 4F and stops on a database error or CancelProgram. It rolls back
    ''' and returns False on error, and commits once if any device was written.
    ''' </summary>
    Public Function Read_BatteryStat_All() As Boolean
        Dim DbError, done As Boolean
        If ActiveDevices = 0 OrElse DC.ModemProgIsActive Then
            Read_BatteryStat_All = True
            Exit Function
        End If
        Dim dIdx As Integer
        For dIdx = 1 To ActiveDevices
            Select Case xDevice(dIdx).DeviceTyp.Value
                Case "22", "4B", "4F"
                    Read_BatteryStat_Idx(dIdx, done, DbError)
                    If DbError Then Exit For
            End Select
            If CancelProgram Then Exit For
        Next
        If DbError Then
            WSQLLINE.Rollback()
            Exit Function
        End If
        If done AndAlso WSQLLINE.Commit() = False Then
            WSQLLINE.Rollback()
            Exit Function
        End If
        Read_BatteryStat_All = True
    End Function

    ''' <summary>
    ''' Accepts only five characters with ":" in the middle, hour 0..23 and minute 0..59, then
    ''' rewrites t5 through str0. On any failure t5 is left unchanged and the result is False.
    ''' </summary>
    Private Function TimeCheck5(ByRef t5 As String) As Boolean
        If Len(t5) <> 5 OrElse Mid(t5, 3, 1) <> ":" Then Exit Function
        Dim hh As Integer = valI(Mid(t5, 1, 2))
        If hh < 0 OrElse hh > 23 Then Exit Function
        Dim nn As Integer = valI(Mid(t5, 4, 2))
        If nn < 0 OrElse nn > 59 Then Exit Function
        t5 = str0(hh, 2) & ":" & str0(nn, 2)
        TimeCheck5 = True
    End Function

    Public Sub SetProBatteryCheckTime()
        Dim t5 As String = SearchIniString(LINE_Inifile, "Settings", "ProBatteryCheckTime", "")
        If TimeCheck5(t5) = False Then
            Select Case (xLineNr - 1) Mod 16
                Case 1
                    t5 = "04:25"
                Case 2
                    t5 = "04:30"
                Case 3
                    t5 = "04:35"
                Case 4
                    t5 = "04:40"
                Case 5
                    t5 = "04:50"
                Case 6
                    t5 = "04:55"
                Case 7
                    t5 = "05:00"
                Case 8
                    t5 = "05:05"
                Case 9
                    t5 = "05:10"
                Case 10
                    t5 = "05:20"
                Case 11
                    t5 = "05:25"
                Case 12
                    t5 = "05:30"
                Case 13
                    t5 = "05:35"
                Case 14
                    t5 = "05:40"
                Case 15
                    t5 = "05:50"
                Case Else
                    t5 = "04:20"
            End Select
            WriteIniString(LINE_Inifile, "Settings", "ProBatteryCheckTime", AddChr34(t5))
        End If
        ProBatteryCheckTime = t5
    End Sub

    ''' <summary>
    ''' Resetting the first byte to "FF" makes the next Read_BatteryStat_Idx query these devices
    ''' again; empty and "----" values are left alone because that routine already treats them as
    ''' "FF". Online devices also set ReadVersionRequired.
    ''' </summary>
    Public Sub ClearProBatteryStatusFlag()
        Dim dIdx As Integer
        For dIdx = 1 To ActiveDevices
            Select Case xDevice(dIdx).DeviceTyp.Value
                Case "22", "4B", "4F"
                    If xDevice(dIdx).TuerStatus <> "" AndAlso xDevice(dIdx).TuerStatus <> "----" Then
                        Mid(xDevice(dIdx).TuerStatus, 1, 2) = "FF"
                    End If
                    If xDevice(dIdx).OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reads door status for devices that are Udp2 but not Udp4, online, and with an empty or
    ''' "----" status. A threaded pass runs first when DC threads are available, and a sequential
    ''' pass follows for devices still unknown. The status is the first two reply characters plus
    ''' "00". Commit and rollback work as in Read_BatteryStat_All.
    ''' </summary>
    Public Function Read_TuerStatus_Udp2() As Boolean
        Dim DbError, done As Boolean
        If ActiveDevices = 0 OrElse DC.ModemProgIsActive Then
            Read_TuerStatus_Udp2 = True
            Exit Function
        End If
        Dim dIdx As Integer
        Dim ok As Boolean
        Dim TuerStat, recvData, retinfo As String

        If DCThreadsAvailable(False) Then
            dalbevio.Set_EpromAddr(0, -1)
            SetDCThreadsSendDataAll()
            For dIdx = 1 To ActiveDevices
                If (xDevice(dIdx).IsUdp2Device And Not xDevice(dIdx).IsUdp4Device) AndAlso xDevice(dIdx).OnlineStatus = -1 Then
                    If xDevice(dIdx).TuerStatus = "" OrElse xDevice(dIdx).TuerStatus = "----" Then
                        SetDCThreadSendStruc(dIdx, "R²", -1, False)
                    End If
                End If
            Next
            RunDCThreads(False, 1, False)
            For dIdx = 1 To ActiveDevices
                ' Every device whose thread result is 0 is stored, regardless of which devices
                ' were queued.
                If GetDCThreadResult(dIdx) = 0 Then
                    recvData = GetDCThreadRecvData(dIdx)
                    TuerStat = Mid(recvData, 1, 2) & "00"
                    If Set_TuerStat(xDevice(dIdx).DeviceNr, AddHk(TuerStat), False) Then
                        done = True
                    Else
                        DbError = True
                        Exit For
                    End If
                    xDevice(dIdx).TuerStatus = TuerStat
                End If
            Next
        End If

        ' Devices filled by the threaded pass are skipped now, because their TuerStatus is no
        ' longer empty.
        If DbError = False Then
            TuerStat = ""
            For dIdx = 1 To ActiveDevices
                If (xDevice(dIdx).IsUdp2Device And Not xDevice(dIdx).IsUdp4Device) AndAlso xDevice(dIdx).OnlineStatus = -1 Then
                    If xDevice(dIdx).TuerStatus = "" OrElse xDevice(dIdx).TuerStatus = "----" Then
                        retinfo = ""
                        ok = DC.Send_DalbeVio(xDevice(dIdx), "R²", -1, 0, retinfo, False)
                        If ok Then
                            TuerStat = Mid(retinfo, 1, 2) & "00"
                            If Set_TuerStat(xDevice(dIdx).DeviceNr, AddHk(TuerStat), False) Then
                                done = True
                            Else
                                DbError = True
                                Exit For
                            End If
                            xDevice(dIdx).TuerStatus = TuerStat
                        Else
                            xDevice(dIdx).OnlineStatus = 1
                        End If
                    End If
                End If
                If CancelProgram Then Exit For
            Next
        End If

        If DbError Then
            WSQLLINE.Rollback()
            Exit Function
        End If
        If done AndAlso WSQLLINE.Commit() = False Then
            WSQLLINE.Rollback()
            Exit Function
        End If
        Read_TuerStatus_Udp2 = True
    End Function

    ''' <summary>
    ''' Returns True when the send succeeds. On failure it sets OnlineStatus to 0 during modem
    ''' programming and to 1 otherwise, and returns False; setting ProgFailed is left to the caller.
    ''' </summary>
    Public Function progdev1(ByVal dIdx As Integer, ByVal cmd As String, ByVal block As Integer, ByRef retinfo As String, Optional ByVal DisableTcpEvents As Boolean = False) As Boolean
        If DC.Send_DalbeVio(xDevice(dIdx), cmd, block, 2, retinfo, DisableTcpEvents) Then
            progdev1 = True
            Exit Function
        End If
        If DC.ModemProgIsActive Then
            xDevice(dIdx).OnlineStatus = 0
        Else
            xDevice(dIdx).OnlineStatus = 1
        End If
    End Function

    ''' <summary>
    ''' Reads one field of Device_OtherData for the device and LeserIdx. It returns True unless the
    ''' database fails, and xdata receives whatever Get_Field returns, an empty value included.
    ''' </summary>
    Public Function Get_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, ByRef xdata As String) As Boolean
        Dim DbError As Boolean
        Dim xfrom, xwhere As String
        xfrom = "quadalin.Device_OtherData"
        xwhere = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & LeserIdx
        xdata = Get_Field(xfrom, xfield, xwhere, DbError)
        If DbError Then Exit Function
        Get_DeviceOtherData = True
    End Function

End Module
