' Reads each active device's firmware version and EPROM type through the dalbevio link, keeps them
' in the xDevice entries and writes changes to the database. It also loads holiday, vacation,
' daylight-saving and time-zone rows from quadalin tables into dalbevio buffers. Both read
' functions work in two steps: a batch run over the DC threads when they are available, then a
' sequential pass over devices still lacking a value. The sequential pass sends to every device
' first, waits once with Do_WaitData, then sends again and uses the replies from that second
' round. The read functions share xDevice, ActiveDevices and the OnlineStatus values. They set OK
' when a database write succeeds and commit those writes at the end, and they set erg to make the
' function return False.
Partial Module DEVICE1

    ''' <summary>
    ''' Returns False only when a database write of a version or a follow-up status read reports
    ''' failure; devices that do not answer are marked offline instead of failing the call.
    ''' </summary>
    Public Function Read_Version_All() As Boolean
        '******************************************************************
        'Get Versions All active Devices
        '******************************************************************
        Dim erg As Boolean
        Dim RecvData As String
        Dim DevCount As Integer
        Dim LastDev As Integer
        Dim OK As Boolean
        Dim Zeile As String
        Dim Msg As String
        Dim ok1 As Boolean
        Dim ErrCode As Integer
        Dim Version As String
        Dim Versio2 As String
        Dim Jahr As String
        Dim LeserName As String
        Dim DevX As Integer
        Dim VColor As Boolean
        Dim VKontrast As Boolean
        Dim VUnbesetzt As Boolean
        Dim VAbfuellen As Boolean
        Dim VTracer As Boolean


        ' With no active devices, no message is shown, nothing is sent and no database work is
        ' done.
        If ActiveDevices = 0 Then
            Return True
        End If

        LeserName = ""
        RecvData = ""
        Versio2 = ""
        Jahr = ""


        ' Counts the reachable devices that still have no version. LeserName keeps the name of the
        ' last one counted and is used only when exactly one device is counted.
        For DevX = 1 To ActiveDevices
            If SetOnlineOnlineOk(xDevice(DevX).DeviceTyp.Value, xDevice(DevX).OnlineStatus, ErrCode) Then
                If xDevice(DevX).DeviceVersion = "" Then
                    LeserName = LeserNameX(xDevice(DevX))
                    incrI(DevCount, 1)
                End If
            End If
        Next

        ' One device gets message lg(256) with its name, several get lg(257). Jahr keeps the
        ' matching name or "<lg(267)>" for the closing message lg(268).
        If DevCount > 0 Then
            If DevCount = 1 Then
                Msg = USINGX.using1S(lg(256), LeserName) & "..."
                Jahr = LeserName
            Else
                Msg = lg(257) & "..."
                Jahr = "<" & lg(267) & ">"
            End If
            My.Forms.onlineF.AddToText(Msg, 3, False, False)
        End If

        '1.Step: Use Threads
        Zeile = "Q"
        ErrCode = 0

        ' Step 1 asks all pending devices at once. Any device that answers here gets a version and
        ' is then skipped by step 2, because step 2 only handles empty versions.
        If DCThreadsAvailable(False) Then
            dalbevio.Set_EpromAddr(0, -1)

            ' The order is needed: send data is reset, a "Q" request is queued per pending device,
            ' the threads run, and only after that are the results read.
            SetDCThreadsSendDataAll()
            For DevX = 1 To ActiveDevices
                If SetOnlineOnlineOk(xDevice(DevX).DeviceTyp.Value, xDevice(DevX).OnlineStatus, ErrCode) Then
                    If xDevice(DevX).DeviceVersion = "" Then
                        SetDCThreadSendStruc(DevX, Zeile, -1, False)
                    End If
                End If
            Next

            RunDCThreads(False, 1, False)

            For DevX = 1 To ActiveDevices
                If GetDCThreadResult(DevX) = 0 Then  '0:ok
                    RecvData = GetDCThreadRecvData(DevX)
                    ' An unchanged reply causes no database write, so OK stays False when nothing
                    ' new was learned.
                    If xDevice(DevX).DeviceVersion = RecvData Then
                    Else
                        xDevice(DevX).DeviceVersion = RecvData
                        ' A failed database write jumps straight to ReadVersionEnd, skipping step
                        ' 2. Earlier successful writes are still committed there, and the function
                        ' returns False.
                        If Set_DeviceVersion(xDevice(DevX).DeviceNr, RecvData, False) Then  'Set DatenbankDaten
                            OK = True
                        Else
                            erg = True
                            GoTo ReadVersionEnd
                        End If
                    End If
                End If
            Next
        End If

        '2.Step: without threads
        LastDev = 0
        ErrCode = 0
        ' First round of step 2. LastDev ends up as the highest index whose send succeeded, not as
        ' a count.
        For DevX = 1 To ActiveDevices
            If SetOnlineOnlineOk(xDevice(DevX).DeviceTyp.Value, xDevice(DevX).OnlineStatus, ErrCode) Then
                If xDevice(DevX).DeviceVersion = "" Then
                    If Send_DalbeVio(xDevice(DevX), Zeile, -1, 1, RecvData, False) Then
                        LastDev = DevX
                        xDevice(DevX).Step1Done = True
                    Else
                        ' A device that fails to take the command gets OnlineStatus 0 when the
                        ' modem program is active and 1 otherwise. Either value drops it from the
                        ' second round, which checks for -1.
                        If ModemProgIsActive Then
                            xDevice(DevX).OnlineStatus = 0
                        Else
                            xDevice(DevX).OnlineStatus = 1
                        End If
                    End If
                End If
            End If
            If CancelProgram Then Exit For
        Next
        '---------
        If LastDev > 0 Then
            ' Waits once for the whole batch, after all first sends, instead of once per device.
            Do_WaitData(Zeile, LastDev)
        End If

        ' Second round over indexes 1 to LastDev. Type "17" is skipped, and only devices still at
        ' OnlineStatus -1 with an empty version are asked again.
        For DevX = 1 To LastDev
            If xDevice(DevX).DeviceTyp.Value = "17" Then
                'Modem
            Else
                If xDevice(DevX).OnlineStatus = -1 Then
                    If xDevice(DevX).DeviceVersion = "" Then
                        ok1 = True
                        ' Type "16" is sent "0" before "Q", and a failure of that send counts as a
                        ' failed read for the device.
                        If xDevice(DevX).DeviceTyp.Value = "16" Then
                            ok1 = Send_DalbeVio(xDevice(DevX), "0", -1, 2, Versio2, False)
                        End If

                        If ok1 Then
                            ok1 = Send_DalbeVio(xDevice(DevX), Zeile, -1, 2, RecvData, False)
                        End If

                        If ok1 Then
                            If xDevice(DevX).DeviceTyp.Value = "16" Then
                                ' For type "16", when the last two characters of the Q reply give
                                ' a number above 3, a "9" read with argument 71 is added to build
                                ' a combined version text.
                                If valB(Right(RecvData, 2)) > 3 Then
                                    dalbevio.Set_EpromAddr(0, -1)
                                    ok1 = Send_DalbeVio(xDevice(DevX), "9", 71, 2, Versio2, False)

                                    If ok1 Then
                                        ' The first two character codes of the "9" reply fill
                                        ' "V#.#". For example, codes 2 and 5 give "V2.5". The last
                                        ' eight characters of the Q reply are appended after " -
                                        ' ".
                                        Version = USINGX.using2I("V#.#", Asc(Mid(Versio2, 1, 1)), Asc(Mid(Versio2, 2, 1)))
                                        Versio2 = Right(RecvData, 8)
                                        RecvData = Version & " - " & Versio2
                                    End If
                                End If
                            End If
                        End If

                        If ok1 Then
                            xDevice(DevX).DeviceVersion = RecvData
                            If Set_DeviceVersion(xDevice(DevX).DeviceNr, RecvData, False) Then
                                OK = True

                                ' Event and battery status are also read for types 22, 36, 3C, 3E,
                                ' 3F, 4B and 4F, but not while the modem program is active.
                                If Not ModemProgIsActive Then
                                    Select Case xDevice(DevX).DeviceTyp.Value
                                        Case "22"
                                            Read_EventStat_Idx(DevX, VColor, erg)
                                            ' Exit For here leaves the whole device loop, not just
                                            ' the Select, so later devices are not read.
                                            If erg = True Then Exit For
                                            Read_BatteryStat_Idx(DevX, VKontrast, erg)
                                            If erg = True Then Exit For

                                        Case "36", "3C", "3E", "3F"
                                            Read_EventStat_Idx(DevX, VUnbesetzt, erg)
                                            If erg = True Then Exit For

                                        Case "4B", "4F"
                                            Read_EventStat_Idx(DevX, VAbfuellen, erg)
                                            If erg = True Then Exit For
                                            Read_BatteryStat_Idx(DevX, VTracer, erg)
                                            If erg = True Then Exit For

                                    End Select
                                End If
                            Else
                                ' A failed version write stops the second round. Versions already
                                ' written are still committed at the end.
                                erg = True
                                Exit For
                            End If

                        Else
                            If ModemProgIsActive Then
                                xDevice(DevX).OnlineStatus = 0
                            Else
                                xDevice(DevX).OnlineStatus = 1
                            End If

                        End If
                    End If
                End If
            End If
            If CancelProgram Then Exit For
        Next

' Both the normal path and the failure jump from step 1 arrive here.
ReadVersionEnd:
        ' Any device left at OnlineStatus -2 is set back to -1 before returning.
        For DevX = 1 To ActiveDevices
            If xDevice(DevX).OnlineStatus = -2 Then
                xDevice(DevX).OnlineStatus = -1
            End If
        Next

        ' The closing message is skipped on cancel and when no device needed a version.
        If Not CancelProgram AndAlso DevCount > 0 Then
            Msg = USINGX.using1S(lg(268), Jahr)
            My.Forms.onlineF.AddToText(Msg, 2, False, False)
        End If

        ' Commit runs only if at least one write succeeded. A failed commit is rolled back, and
        ' the return value depends only on erg.
        If OK Then
            If Not Commit() Then
                Rollback()
            End If
        End If

        If erg Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sets EpromType, Max_Transponder and AddOnInfo for online devices with no EPROM type yet.
    ''' Returns False when a database write fails.
    ''' </summary>
    Public Function Read_EpromType_All() As Boolean
        '******************************************************************
        'Get EpromType All active Devices
        '******************************************************************
        Dim erg As Boolean
        Dim RecvData As String
        Dim ok1 As Boolean
        Dim Version As String
        Dim Element As Integer
        Dim OK As Boolean
        Dim KontraktNr As Integer
        Dim Transponder As Integer
        Dim EpromType As String
        Dim y3 As String
        Dim y4 As String
        Dim y5 As String
        Dim Zeile As String
        Dim Msg As String
        Dim ok0 As Boolean
        Dim cmp2 As String
        Dim DevX As Integer
        Dim DevY As Integer
        Dim AddOnInfo As Integer
        Dim AddOnInfoS As String

        ' With no active devices, nothing is sent and True is returned.
        If ActiveDevices = 0 Then
            Return True
        End If

        '1.Step: Use Threads
        cmp2 = "S8X"


        ' In step 1, every device at OnlineStatus -1 with an empty EpromType is sent "S8X" in one
        ' threaded run. Unlike step 2, this step has no type "17" exclusion.
        If DCThreadsAvailable(False) Then
            dalbevio.Set_EpromAddr(0, -1)

            SetDCThreadsSendDataAll()
            For DevX = 1 To ActiveDevices
                If xDevice(DevX).OnlineStatus = -1 Then
                    If xDevice(DevX).EpromType = "" Then
                        SetDCThreadSendStruc(DevX, cmp2, -1, False)
                    End If
                End If
            Next

            RunDCThreads(False, 1, False)

            For DevX = 1 To ActiveDevices
                If GetDCThreadResult(DevX) = 0 Then  '0:ok
                    RecvData = GetDCThreadRecvData(DevX)
                    ' Reply layout: characters 1-2 are the EPROM type, 3-4 are read but not
                    ' stored, and 5-14 carry AddOnInfo.
                    y3 = Mid(RecvData, 1, 2)
                    y4 = Mid(RecvData, 3, 2)
                    y5 = Mid(RecvData, 5, 10)   'AddOnInfo
                    xDevice(DevX).EpromType = y3
                    ' Sets the transponder limit by device type. Type 36 depends on the
                    ' transponder mode flags: indexed gives 32000, intelligent gives 300, and
                    ' otherwise 3000. Every other type gets 1000 in this step.
                    Select Case xDevice(DevX).DeviceTyp.Value
                        Case "3C"
                            Transponder = 32000
                        Case "3E"
                            Transponder = 3000
                        Case "3F"
                            Transponder = 3000
                        Case "36"
                            If PRO_TRSMODE_INDIZIERT Then
                                Transponder = 32000
                            ElseIf PRO_TRSMODE_INTELLIGENT Then
                                Transponder = 300
                            Else
                                Transponder = 3000
                            End If
                        Case Else
                            Transponder = 1000
                    End Select

                    ' The limit is written to the database and to xDevice only when it differs
                    ' from the stored value.
                    If xDevice(DevX).Max_Transponder = Transponder Then
                    Else
                        If Set_DeviceTransponder(xDevice(DevX).DeviceNr, Transponder, False) Then 'Set DatenbankDaten
                            xDevice(DevX).Max_Transponder = Transponder
                            OK = True
                        Else
                            erg = True
                            ' A transponder write failure jumps past step 2, but changes already
                            ' made are still committed.
                            GoTo ReadEpromEnd
                        End If
                    End If

                    ' Trailing nulls are removed before the number is parsed, so a padded
                    ' ten-character field still converts.
                    AddOnInfoS = RemoveEndingNull(y5)
                    AddOnInfo = valI(AddOnInfoS)

                    If AddOnInfo = xDevice(DevX).AddOnInfo Then
                    Else
                        If Set_DeviceAddOnInfo(xDevice(DevX).DeviceNr, AddOnInfo, False) Then 'Set DatenbankDaten
                            xDevice(DevX).AddOnInfo = AddOnInfo
                            OK = True
                        Else
                            erg = True
                            ' This failure only leaves the thread loop, so step 2 still runs and
                            ' the function later returns False.
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        '2.Step: without threads
        y3 = ""
        RecvData = ""
        y5 = ""
        ' Step 2 uses the "C" command. DevCount is reused as the highest index whose send
        ' succeeded, not as a count.
        Zeile = "C"
        Dim DevCount As Integer = 0

        For DevX = 1 To ActiveDevices
            If xDevice(DevX).DeviceTyp.Value = "17" Then
                'Modem
            Else
                If xDevice(DevX).OnlineStatus = -1 Then
                    If xDevice(DevX).EpromType = "" Then
                        ' The EPROM address is set before each "C" send, because the second round
                        ' changes it for some device types.
                        dalbevio.Set_EpromAddr(1, 4)
                        If Send_DalbeVio(xDevice(DevX), Zeile, -1, 1, y3, False) Then
                            DevCount = DevX
                            xDevice(DevX).Step1Done = True
                        Else
                            If ModemProgIsActive Then
                                xDevice(DevX).OnlineStatus = 0
                            Else
                                xDevice(DevX).OnlineStatus = 1
                            End If
                        End If
                    End If
                End If
            End If
            If CancelProgram Then Exit For
        Next
        '---------
        If DevCount > 0 Then
            Do_WaitData(Zeile, DevCount)
        End If

        ' The second round runs up to the last device that accepted "C". Devices that failed are
        ' no longer at -1 and are skipped.
        For DevX = 1 To DevCount
            If xDevice(DevX).DeviceTyp.Value = "17" Then
                'Modem
            Else
                If xDevice(DevX).OnlineStatus = -1 Then
                    If xDevice(DevX).EpromType = "" Then
                        Select Case xDevice(DevX).DeviceTyp.Value
                            Case "15", "32", "34", "36", "3C", "3E", "3F"
                                ' Type 15 with a "V1…" version is asked with "C" again and gets no
                                ' AddOnInfo part, because y5 is emptied.
                                If xDevice(DevX).DeviceTyp.Value = "15" And Left(xDevice(DevX).DeviceVersion, 2) = "V1" Then
                                    dalbevio.Set_EpromAddr(1, 4)
                                    ok1 = Send_DalbeVio(xDevice(DevX), Zeile, -1, 2, y3, False)
                                    y4 = ""
                                    y5 = ""
                                Else
                                    ' The other types in this group are asked with "S8X". On
                                    ' failure, 20 "0" characters are parsed instead, but ok1 stays
                                    ' False, so the device is still marked offline below.
                                    ok1 = Send_DalbeVio(xDevice(DevX), "S8X", -1, 2, RecvData, False)
                                    If Not ok1 Then
                                        RecvData = StringS("0", 20)
                                    End If

                                    y3 = Mid(RecvData, 1, 2)
                                    y4 = Mid(RecvData, 3, 2)
                                    y5 = Mid(RecvData, 5, 10) 'AddOnInfo
                                End If

                            Case "16"
                                ' Type 16 reads "C" at address 56 instead of 4.
                                dalbevio.Set_EpromAddr(1, 56)
                                ok1 = Send_DalbeVio(xDevice(DevX), Zeile, -1, 2, y3, False)

                            Case "22", "4B", "4F"
                                ' Types 22, 4B and 4F are not asked. They get EPROM type "FF"
                                ' directly.
                                y3 = "FF"
                                ok1 = True

                            Case Else
                                dalbevio.Set_EpromAddr(1, 4)
                                ok1 = Send_DalbeVio(xDevice(DevX), Zeile, -1, 2, y3, False)


                        End Select

                        If ok1 Then
                            xDevice(DevX).EpromType = y3
                            ' KontraktNr keeps the current limit, so the Case Else below can leave
                            ' the limit unchanged and the comparison can skip the database write.
                            KontraktNr = xDevice(DevX).Max_Transponder
                            Select Case xDevice(DevX).DeviceTyp.Value
                                ' This group uses the same type mapping as step 1, and types 15,
                                ' 32 and 34 fall to 1000. Its AddOnInfo is saved only here.
                                Case "15", "32", "34", "36", "3C", "3E", "3F"
                                    Select Case xDevice(DevX).DeviceTyp.Value
                                        Case "3C"
                                            Transponder = 32000
                                        Case "3E"
                                            Transponder = 3000
                                        Case "3F"
                                            Transponder = 3000
                                        Case "36"
                                            If PRO_TRSMODE_INDIZIERT Then
                                                Transponder = 32000
                                            ElseIf PRO_TRSMODE_INTELLIGENT Then
                                                Transponder = 300
                                            Else
                                                Transponder = 3000
                                            End If
                                        Case Else
                                            Transponder = 1000
                                    End Select
                                    AddOnInfoS = RemoveEndingNull(y5)
                                    AddOnInfo = valI(AddOnInfoS)

                                    If AddOnInfo = xDevice(DevX).AddOnInfo Then
                                    Else
                                        If Set_DeviceAddOnInfo(xDevice(DevX).DeviceNr, AddOnInfo, False) Then 'Set DatenbankDaten
                                            xDevice(DevX).AddOnInfo = AddOnInfo
                                            OK = True
                                        Else
                                            erg = True
                                            Exit For
                                        End If
                                    End If

                                ' The "FF" set here is after EpromType was stored, so it does not
                                ' change the stored value.
                                Case "16"
                                    Transponder = 32000
                                    y3 = "FF"

                                Case "22", "4B", "4F"
                                    If PRO_TRSMODE_INDIZIERT Then
                                        Transponder = 32000
                                    ElseIf PRO_TRSMODE_INTELLIGENT Then
                                        Transponder = 300
                                    Else
                                        Transponder = 3000
                                    End If

                                Case Else
                                    ' For other types, the limit follows the EPROM type. For
                                    ' example, type "14" with EPROM "08" gives 10, and EPROM "32"
                                    ' gives 3000. Any other EPROM keeps the current limit.
                                    Select Case y3
                                        Case "08"
                                            Select Case xDevice(DevX).DeviceTyp.Value
                                                Case "12"
                                                    Transponder = 1000
                                                Case "14"
                                                    Transponder = 10
                                                Case Else
                                                    Transponder = 500
                                            End Select
                                        Case "32"
                                            Transponder = 3000
                                        Case Else
                                            Transponder = KontraktNr
                                    End Select
                            End Select

                            ' The write happens only on change. A failed write stops the loop and
                            ' makes the function return False.
                            If Transponder = KontraktNr Then
                            Else
                                If Set_DeviceTransponder(xDevice(DevX).DeviceNr, Transponder, False) Then 'Set DatenbankDaten
                                    xDevice(DevX).Max_Transponder = Transponder
                                    OK = True
                                Else
                                    erg = True
                                    Exit For
                                End If
                            End If

                        Else
                            If ModemProgIsActive Then
                                xDevice(DevX).OnlineStatus = 0
                            Else
                                xDevice(DevX).OnlineStatus = 1
                            End If
                        End If
                    End If
                End If
            End If
            If CancelProgram Then Exit For
        Next

' Both the normal path and the jump from step 1 arrive here. Devices at -2 are set back to -1, and
' successful writes are committed.
ReadEpromEnd:
        For DevX = 1 To ActiveDevices
            If xDevice(DevX).OnlineStatus = -2 Then
                xDevice(DevX).OnlineStatus = -1
            End If
        Next

        If OK Then
            If Not Commit() Then
                Rollback()
            End If
        End If

        If erg Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Loads the dates of holiday calendar FTagKalenderNr, from the DateToDB() value onward, into
    ''' the dalbevio holiday buffer. Returns False when the table count or the read fails.
    ''' </summary>
    Public Function Prepare_Feiertage(ByVal FTagKalenderNr As Integer) As Boolean

        Dim xCount As Integer

        Dim XCOL As Integer = 1
        Dim XROW As Integer

        Dim sTab As String
        Dim sAnd As String
        Dim sOrd As String

        Dim Tabelle(,) As String

        Dim j As Integer
        Dim rowcount As Integer
        Dim KeinSatz As Boolean
        Dim OK As Boolean
        Dim KeineLeseRechte As Boolean

        Dim smon As Byte
        Dim stag As Byte
        Dim imon As Byte
        Dim itag As Byte

        Dim sQuery As String
        Dim buf() As Object


        sTab = "quadalin.Feiertage"

        XCOL = 1
        ' The array is sized by the row count of the whole table, found with an empty filter, so
        ' the filtered read always fits.
        XROW = Get_Count(sTab, "", 1, KeinSatz)  '-> Anzahl Tage

        ' KeinSatz from the count means no rows at all, and the buffer is left untouched.
        If KeinSatz Then
            Return False
        End If
        ReDim Tabelle(XROW, XCOL)

        sQuery = "Datum"

        ' Only dates of this calendar from the DateToDB() value onward are read, sorted ascending,
        ' so buffer entry 1 is the earliest.
        sAnd = USINGX.using2S("where FTagKalenderNr=# and Datum >= '#'", CStr(FTagKalenderNr), DateToDB())
        sOrd = "order by Datum asc"

        If Not ReadXRowsXFields(sTab, sQuery, sAnd, sOrd, XCOL, XROW, Tabelle, 100, KeinSatz, rowcount, KeineLeseRechte, 0) Then
            Tabelle = Nothing

            Return False
        End If

        ' FTagCount is set before the entries are filled and equals the number of rows read.
        If rowcount < 1 Then
            dalbevio.FTagCount = 0
        Else
            dalbevio.FTagCount = CShort(rowcount)
        End If


        For j = 1 To rowcount
            ' The date text is cut at characters 9-10, 6-7, 1-2 and 3-4 into four bytes. For a
            ' yyyy-mm-dd text these are day, month and the two halves of the year.
            stag = valB(Mid(Tabelle(j, 1), 9, 2))
            smon = valB(Mid(Tabelle(j, 1), 6, 2))
            itag = valB(Mid(Tabelle(j, 1), 1, 2))
            imon = valB(Mid(Tabelle(j, 1), 3, 2))
            ' Buffer entries are 1-based and follow the row order.
            dalbevio.Set_FTagBuf(CShort(j), stag, smon, itag, imon)
        Next 'j
        Tabelle = Nothing


        Return True

    End Function

    ''' <summary>
    ''' Loads the vacation ranges of calendar FTagKalenderNr into the same dalbevio buffer used for
    ''' holidays, with two entries per range.
    ''' </summary>
    Private Function Prepare_Ferien(ByVal FTagKalenderNr As Integer) As Boolean

        Dim xCount As Integer

        Dim XCOL As Integer = 2
        Dim XROW As Integer

        Dim sTab As String
        Dim sAnd As String
        Dim sOrd As String

        Dim Tabelle(,) As String

        Dim j As Integer
        Dim rowcount As Integer
        Dim KeinSatz As Boolean
        Dim OK As Boolean
        Dim KeineLeseRechte As Boolean

        Dim smon As Byte
        Dim stag As Byte
        Dim imon As Byte
        Dim itag As Byte

        Dim sQuery As String
        Dim buf() As Object
        Dim datumH As String
        Dim i As Integer
        Dim k As Integer


        sTab = "quadalin.Ferientage"

        ' As with holidays, the whole-table count sizes the array, and an empty table returns
        ' False.
        XROW = Get_Count(sTab, "", 1, KeinSatz)  '-> Anzahl Tage

        If KeinSatz Then
            Return False
        End If
        ReDim Tabelle(XROW, XCOL)

        sQuery = "DatumVon,DatumBis"

        datumH = DateToDB()
        sAnd = USINGX.using1I("where FTagKalenderNr=#", FTagKalenderNr)
        ' A range is kept when either its start or its end lies on or after the DateToDB() value,
        ' so a range already running is included.
        sAnd = sAnd & USINGX.using2S(" and ((DatumVon >= '#') or (DatumBis >= '#'))", datumH, datumH)
        sOrd = "order by DatumVon"

        If Not ReadXRowsXFields(sTab, sQuery, sAnd, sOrd, XCOL, XROW, Tabelle, 100, KeinSatz, rowcount, KeineLeseRechte, 0) Then
            Tabelle = Nothing

            Return False
        End If

        If rowcount < 1 Then
            dalbevio.FTagCount = 0
        Else
            ' Two entries per range. For example, 3 ranges give FTagCount 6.
            dalbevio.FTagCount = CShort(rowcount * 2)
        End If

        k = 0
        For j = 1 To rowcount
            stag = valB(Mid(Tabelle(j, 1), 9, 2))
            smon = valB(Mid(Tabelle(j, 1), 6, 2))
            itag = valB(Mid(Tabelle(j, 1), 1, 2))
            imon = valB(Mid(Tabelle(j, 1), 3, 2))
            ' k advances by one before each write, so range j uses entries 2j-1 (start) and 2j
            ' (end). For example, range 2 fills entries 3 and 4.
            incrI(k, 1)
            dalbevio.Set_FTagBuf(CShort(k), stag, smon, itag, imon)  'DatumVon
            stag = valB(Mid(Tabelle(j, 2), 9, 2))
            smon = valB(Mid(Tabelle(j, 2), 6, 2))
            itag = valB(Mid(Tabelle(j, 2), 1, 2))
            imon = valB(Mid(Tabelle(j, 2), 3, 2))
            incrI(k, 1)
            dalbevio.Set_FTagBuf(CShort(k), stag, smon, itag, imon)  'DatumBis
        Next 'j

        Tabelle = Nothing


        Return True

    End Function

    ''' <summary>
    ''' Loads one daylight-saving start and end from quadalin.Sommerzeit into buffer entries 1 and
    ''' 2.
    ''' </summary>
    Public Function Prepare_Sommerzeit() As Boolean

        Dim xCount As Integer

        Dim XCOL As Integer = 2
        Dim XROW As Integer = 1

        Dim sTab As String
        Dim sAnd As String
        Dim sOrd As String

        Dim Tabelle(,) As String

        Dim j As Integer
        Dim rowcount As Integer
        Dim KeinSatz As Boolean
        Dim OK As Boolean
        Dim KeineLeseRechte As Boolean

        Dim smon As Byte
        Dim stag As Byte
        Dim imon As Byte
        Dim itag As Byte

        Dim sQuery As String
        Dim buf() As Object


        ' Only one row is read, with no filter or order, so with several rows the first one
        ' returned is used.
        ReDim Tabelle(XROW, XCOL)

        sTab = "quadalin.Sommerzeit"

        sQuery = "EinDatum, AusDatum"

        sAnd = ""
        sOrd = ""

        If Not ReadXRowsXFields(sTab, sQuery, sAnd, sOrd, XCOL, XROW, Tabelle, 100, KeinSatz, rowcount, KeineLeseRechte, 0) Then
            Tabelle = Nothing

            Return False
        End If

        ' FTagCount is always set to 2, even when no row exists and the entries are not written
        ' here.
        dalbevio.FTagCount = 2

        ' Entry 1 takes EinDatum and entry 2 takes AusDatum, cut by the same character positions
        ' as the holiday dates.
        If rowcount > 0 Then
            stag = valB(Mid(Tabelle(1, 1), 9, 2))
            smon = valB(Mid(Tabelle(1, 1), 6, 2))
            itag = valB(Mid(Tabelle(1, 1), 1, 2))
            imon = valB(Mid(Tabelle(1, 1), 3, 2))
            dalbevio.Set_FTagBuf(1, stag, smon, itag, imon)
            stag = valB(Mid(Tabelle(1, 2), 9, 2))
            smon = valB(Mid(Tabelle(1, 2), 6, 2))
            itag = valB(Mid(Tabelle(1, 2), 1, 2))
            imon = valB(Mid(Tabelle(1, 2), 3, 2))
            dalbevio.Set_FTagBuf(2, stag, smon, itag, imon)
        End If
        Tabelle = Nothing


        Return True

    End Function

    ''' <summary>
    ''' Builds the 7-row and 4-row time-zone byte tables for zone zzone from its two stored strings
    ''' and passes them to dalbevio. DoDelete reports whether the zone had no row.
    ''' </summary>
    Public Function Prepare_Zeitzone(ByVal zzone As Integer, ByRef DoDelete As Boolean) As Boolean

        Dim xCount As Integer

        Dim XCOL As Integer = 2
        Dim XROW As Integer = 1

        Dim sTab As String
        Dim sAnd As String
        Dim sOrd As String

        Dim Tabelle(,) As String

        Dim rowcount As Integer
        Dim KeinSatz As Boolean
        Dim OK As Boolean
        Dim KeineLeseRechte As Boolean

        Dim sQuery As String

        Dim ZoneStr As String
        Dim ZoneStr2 As String
        Dim ZZoneBuf7(7, 3, 4) As Byte
        Dim ZZoneBuf4(4, 3, 4) As Byte
        Dim zeit As String

        Dim z1 As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer


        ReDim Tabelle(XROW, XCOL)

        zeit = "quadalin.Zeitzonen"
        sQuery = "ZeitenString,ZeitenString2"
        ' The zone number is put directly into the where clause as text.
        sAnd = "where ZeitzonenNr=" & CStr(zzone)
        sOrd = ""

        If Not ReadXRowsXFields(zeit, sQuery, sAnd, sOrd, XCOL, XROW, Tabelle, 100, KeinSatz, rowcount, KeineLeseRechte, 0) Then
            Tabelle = Nothing

            Return False
        End If

        ' When the zone has no row, DoDelete is set and both tables are filled with 255 instead of
        ' parsed values.
        DoDelete = False
        If rowcount = 0 Then
            DoDelete = True
        End If

        ' ZZoneCount is reset before either table is passed on.
        dalbevio.ZZoneCount = 0

        ' Only indexes 1 and up are filled. Index 0 in every dimension stays 0 in both tables.
        If DoDelete Then
            For i = 1 To 7
                For j = 1 To 3
                    ZZoneBuf7(i, j, 1) = 255  'DoDelete
                    ZZoneBuf7(i, j, 2) = 255  'DoDelete
                    ZZoneBuf7(i, j, 3) = 255  'DoDelete
                    ZZoneBuf7(i, j, 4) = 255  'DoDelete
                Next j
            Next i
            dalbevio.Set_ZZoneBuf7(zzone, 0, ZZoneBuf7)

            For i = 1 To 4
                For j = 1 To 3
                    ZZoneBuf4(i, j, 1) = 255  'DoDelete
                    ZZoneBuf4(i, j, 2) = 255  'DoDelete
                    ZZoneBuf4(i, j, 3) = 255  'DoDelete
                    ZZoneBuf4(i, j, 4) = 255  'DoDelete

                Next j
            Next i
            dalbevio.Set_ZZoneBuf4(0, ZZoneBuf4)
        Else
            z1 = 1
            ' ZeitenString is read as 2-character fields, 7 × 3 × 4 = 84 fields, which is 168
            ' characters, with the last index changing fastest.
            For i = 1 To 7
                For j = 1 To 3
                    ' The field start is ((i-1)*3 + (j-1))*8 + (k-1)*2 + 1. For example, i=2, j=1,
                    ' k=1 starts at character 25.
                    ZZoneBuf7(i, j, 1) = valB(Mid(Tabelle(1, 1), z1, 2))
                    z1 = z1 + 2
                    ZZoneBuf7(i, j, 2) = valB(Mid(Tabelle(1, 1), z1, 2))
                    z1 = z1 + 2
                    ZZoneBuf7(i, j, 3) = valB(Mid(Tabelle(1, 1), z1, 2))
                    z1 = z1 + 2
                    ZZoneBuf7(i, j, 4) = valB(Mid(Tabelle(1, 1), z1, 2))
                    z1 = z1 + 2
                Next j
            Next i
            dalbevio.Set_ZZoneBuf7(zzone, 0, ZZoneBuf7)

            z1 = 1
            For i = 1 To 4
                For j = 1 To 3
                    ' The length check decides for the whole table, because the string does not
                    ' change: exactly 96 characters (4 × 3 × 4 fields) are parsed, and any other
                    ' length copies values.
                    If Len(Tabelle(1, 2)) = 96 Then
                        ZZoneBuf4(i, j, 1) = valB(Mid(Tabelle(1, 2), z1, 2))
                        z1 = z1 + 2
                        ZZoneBuf4(i, j, 2) = valB(Mid(Tabelle(1, 2), z1, 2))
                        z1 = z1 + 2
                        ZZoneBuf4(i, j, 3) = valB(Mid(Tabelle(1, 2), z1, 2))
                        z1 = z1 + 2
                        ZZoneBuf4(i, j, 4) = valB(Mid(Tabelle(1, 2), z1, 2))
                        z1 = z1 + 2
                    Else
                        ' Each of the 4 rows copies row 7 of the 7-row table.
                        ZZoneBuf4(i, j, 1) = ZZoneBuf7(7, j, 1)  'wie Wochenende
                        ZZoneBuf4(i, j, 2) = ZZoneBuf7(7, j, 2)
                        ZZoneBuf4(i, j, 3) = ZZoneBuf7(7, j, 3)
                        ZZoneBuf4(i, j, 4) = ZZoneBuf7(7, j, 4)
                    End If
                Next j
            Next i
            ' Both tables are passed on only after all entries are set.
            dalbevio.Set_ZZoneBuf4(0, ZZoneBuf4)
        End If

        Tabelle = Nothing
        ZZoneBuf4 = Nothing
        ZZoneBuf7 = Nothing


        Return True

    End Function

End Module
