' Reads stored events from the devices listed in the form's Tag and writes them to the database,
' showing progress and a summary count. The Shown handler drives the whole run. It records the
' last sequence number in xLfdNr and, when AUSSENSTELLEN is set, first dials each listed modem
' (Read_ModemDevices → DialAndRead → Read_TaggedDevices). It then reads the tagged devices.
' Read_TaggedDevices hands handhelds and some single devices to Get_Handheld_Events; other devices
' are read in repeated two-step Get_Events cycles. Both paths share CancelRequest, pbX and pbCnt,
' and set xLfdNr to -1 when nothing new was stored.
Option Strict Off
Option Explicit On

Imports skwcomm4.Wappcom
Imports skwcomm4.Wcomm

Friend Class eventF
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Controls whether FormClosing lets the form close: ulLoading (set in Load) blocks every
    ''' close, while ulOk (end of Shown) and ulUnload (Unload) let it through.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser

    ''' <summary>
    ''' Closes the form from code: removes the extra progress bars that Load_NextPb created and
    ''' switches UnloadMode so FormClosing does not cancel the close.
    ''' </summary>
    Public Sub Unload()
        ' FormLoaded is cleared in Disposed, so a second call after disposal, or a call before
        ' Load, does nothing.
        If Not FormLoaded Then Exit Sub
        pbX = Nothing
        If pbCnt > 0 Then
            Dim i As Short
            ' Only the bars at indexes pbCnt down to 1 are unloaded; the bar at index 0 belongs to
            ' the form and stays.
            For i = pbCnt To 1 Step -1
                pbEvents.Unload(i)
            Next i
            pbCnt = 0
        End If
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
	
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Maps numeric cursor codes to WinForms cursors: 0 is default, 11 is wait, 13 is app-starting.
    ''' Any other value raises error 5. FormClosing reads back 13 to tell that a read is running.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal Cursor As Integer)
            FormMousePtr = Cursor
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
	
    ''' <summary>
    ''' Number of entries filled into xdevice by Get_TaggedDevices or Get_ZuodevDevicesOrAreas;
    ''' every device loop runs from 1 to this value.
    ''' </summary>
    Private TaggedDevices As Integer
    ''' <summary>
    ''' Count of extra progress bars stacked by Load_NextPb, from 0 to 10.
    ''' </summary>
    Private pbCnt As Short
    ''' <summary>
    ''' Set by InitCancel and polled after each transfer and between steps; when it is True, reads
    ''' stop and Read_TaggedDevices returns False.
    ''' </summary>
    Private CancelRequest As Boolean
    ''' <summary>
    ''' Progress bar that read loops currently advance; it starts as bar 0 and is replaced each time
    ''' Load_NextPb stacks a new bar.
    ''' </summary>
    Private pbX As ProgressBar
    ''' <summary>
    ''' Set when any modem dial-and-read fails, and reset at the start of Shown.
    ''' </summary>
    Private ModemError As Boolean

    ''' <summary>
    ''' Called when the current bar is full: stacks a new bar 4 pixels right and 3 down, grows the
    ''' form and moves Esc by the same step, and makes the new bar current. Example: 3 devices × 375
    ''' blocks gives a new maximum of 1125.
    ''' </summary>
    Private Sub Load_NextPb(ByVal SelectedDevices As Integer, ByVal LastBlock As Integer)
        Const MAX_ELEMENTE As Integer = 32000
        ' After 10 stacked bars nothing changes, pbX stays full, and further blocks no longer move
        ' any bar.
        If pbCnt = 10 Then Exit Sub
        Me.Width = Me.Width + 4
        Me.Height = Me.Height + 3
        cmdEsc.Left = cmdEsc.Left + 2
        cmdEsc.Top = cmdEsc.Top + 3
        pbCnt = pbCnt + 1
        pbEvents.Load(pbCnt)
        pbEvents.Item(pbCnt).Left = pbEvents.Item(pbCnt - 1).Left + 4
        pbEvents.Item(pbCnt).Top = pbEvents.Item(pbCnt - 1).Top + 3
        pbEvents.Item(pbCnt).Visible = True
        pbEvents.Item(pbCnt).BringToFront()
        pbX = pbEvents.Item(pbCnt)
        pbX.Value = 0
        pbX.Maximum = MinI(SelectedDevices * LastBlock, MAX_ELEMENTE)
        ' Starts at 1 because the caller skipped its own increment for the block that triggered
        ' this call.
        pbX.Value = 1
        Pause(100)
    End Sub
	
    ''' <summary>
    ''' Returns True only when the device has a newest event date in "quadalin.Ereignisse", and that
    ''' date is not later than now or the user answers Yes to continue.
    ''' </summary>
    Private Function ReadMaxEventDateDb(ByVal i As Integer, ByVal xxdev As String) As Boolean
        'Ereignisse checken
        Dim Is_Null As Boolean
        Dim r_MaxDate As String = Get_Field("quadalin.Ereignisse", "max(ereignisdatum)", "where DeviceNr=" & xdevice(i).DeviceNr, Is_Null, False)
        If Is_Null Then Exit Function
        ' The newest stored date is kept on the device record as a number so that it can be
        ' compared with the current time.
        xdevice(i).MaxEventDateDb = DateTimeDbToDouble(r_MaxDate)
        Dim NowDate As Double = DateTimeDbToDouble(DateTimeToDB)
        ' When the database already holds an event dated after now, the user must confirm.
        ' Answering No returns False, and the caller then leaves Get_Handheld_Events.
        If xdevice(i).MaxEventDateDb > NowDate Then
            Dim s As String = xxdev & vbCrLf
            s = s & using1S(LG(975), DateTimeDbToGr(r_MaxDate)) & vbCrLf
            s = s & "( ELS internal name: Device.MaxEventDateDb )" & vbCrLf & vbCrLf
            s = s & LG(575)
            If MsgBoxDbg(s, MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") = MsgBoxResult.No Then Exit Function
        End If
        Return True
    End Function

    ''' <summary>
    ''' Block-wise event reader. With IsHandheld, xdevice(1) is a handheld: the devices whose events
    ''' it holds are listed and the user picks some of them. Otherwise exactly one directly
    ''' reachable device is read. Per-family settings fix the block count, record length and
    ''' full-block size. Each device's blocks are then requested from number 0 until a short block
    ''' or the block limit, collected in xevent and stored with Insert_EventBlock. A summary message
    ''' follows.
    ''' </summary>
    Private Sub Get_Handheld_Events(ByVal IsHandheld As Boolean)
        Dim i, DevList, Status, logNr, EventsInBlock, EventLastPivot, BlockCount, TotalInserted, aktualisiert As Integer
        Dim ok, was8, wasHH, wasDC20, wasI, wasJ, wasIV, wasVIII, wasDC60, wasB8 As Boolean
        Dim EventsPerBlock, MaxBlocks, MaxErrors As Integer
        Dim xxevcmd, xxdev, xx, xevent As String
        Dim bb8, cx1, cx2, r_Elock As Byte
        Dim r_pointer, w_pointer, EventCount As Integer
        Dim TooFewEvents As Boolean
        Dim waitForLogout As Boolean = False
        Dim boxLines, r_who As Integer
        Dim s8, s_Tmsg As String
        Dim evType, BlockLength, handheldVersion As Integer
        Dim DevX As DeviceType : DevX.Initialize()
        Dim xxz1, xxz2, xxz3, cx As Integer
        Dim Errmsg As String = ""
        Dim ewqDC20 As Boolean = True
        Dim XmitOk As Boolean
        Dim F8HexDta() As Byte
        Dim c2 As Color

        If IsHandheld Then
            ' The handheld is always the first entry and stays in DevX, which supplies the address
            ' and port for every later transfer, even when other devices are read through it.
            DevX = xdevice(1)
            'we have to start communication anyway to prevent ,,communication error (ok)"
            dalbevio.Set_HandheldDevice(valHexStrB(DevX.DeviceTyp.Value), valHexStrI(DevX.DeviceSNr.Value))
            xx = using1S("<#>", DevX.DeviceDesc) & vbCrLf
            SetLabelCaption(lblEventInfo, xx & LG(1066) & "..........")
            ' Types "08" and "09" count as stored-on-handheld (wasHH). Types "06" and "07" take
            ' the B8 list and use the wasDC60 block settings.
            wasDC20 = (DevX.DeviceTyp.Value = "08") Or (DevX.DeviceTyp.Value = "09")
            If wasDC20 Then wasHH = True
            wasB8 = (DevX.DeviceTyp.Value = "06") Or (DevX.DeviceTyp.Value = "07")
            If wasB8 Then
                xx = Read_Handheld_EventDevices(DevX, "B8", TooFewEvents)
                SetLabelCaption(lblEventInfo, vbCrLf & "..........")
                ' Every early exit sets xLfdNr to -1, which tells the rest of the form that no new
                ' events arrived.
                If TooFewEvents Then xLfdNr = -1 : Exit Sub
                If xx = "" Then MsgBox1(LG(1065), MsgBoxStyle.Information, "") : xLfdNr = -1 : Exit Sub
                TaggedDevices = 0
                CheckMandant = True
                Get_TaggedDevices(xx, TaggedDevices, was8, ok, TooFewEvents, False)
                If TooFewEvents Then xLfdNr = -1 : Exit Sub
                xxevcmd = LG(309) & " ..."
                xxdev = Format2(LG(93), DevX.DeviceDesc)
                DevList = ChooseDevices_lv(TaggedDevices, 6210, xxevcmd, xxdev, 0, 0, False)
                If DevList = 0 Then xLfdNr = -1 : Exit Sub
                wasDC60 = True
            Else
                handheldVersion = Get_HandheldVersion2(DevX, TooFewEvents)
                If TooFewEvents Then xLfdNr = -1 : Exit Sub
                xxevcmd = LG(309) & " ..."
                ' Handhelds of version 28 or higher, and types "08"/"09", use the "O8"
                ' event-device list; older ones use Read_HandheldDevices with a different caption.
                If handheldVersion >= 28 Or wasDC20 Then
                    xx = Read_Handheld_EventDevices(DevX, "O8", TooFewEvents)
                    xxdev = Format2(LG(93), DevX.DeviceDesc)
                Else
                    xx = Read_HandheldDevices(DevX, TooFewEvents)
                    xxdev = Format2(LG(67), DevX.DeviceDesc)
                End If
                SetLabelCaption(lblEventInfo, vbCrLf & "..........")
                If TooFewEvents Then xLfdNr = -1 : Exit Sub
                TaggedDevices = 0
                CheckMandant = True
                Get_TaggedDevices(xx, TaggedDevices, was8, ok, TooFewEvents, False)
                If TooFewEvents Then xLfdNr = -1 : Exit Sub
                DevList = ChooseDevices_lv(TaggedDevices, 6210, xxevcmd, xxdev, 0, 0, False)
                If DevList = 0 Then xLfdNr = -1 : Exit Sub
            End If
        Else
            ' Direct path: only xdevice(1) is read, so one device is counted for progress.
            DevList = 1
            wasDC60 = False
            wasVIII = False
            wasI = False
            wasIV = False
            wasJ = False

            ' Family flags choose the block parameters below. Type "18" and unlisted codes leave
            ' every flag False, so they fall to the final Else with the "J" command.
            Select Case xdevice(1).DeviceTyp.Value
                Case "14" ' BasicTime mit eigenem Speicher
                    wasDC60 = True
                Case "15" ' TraceTime
                    wasVIII = True
                Case "16" ' C-Line Basic
                    wasI = True
                Case "18" ' EvPro
                Case "20", "21", "22"
                    wasJ = True
                    ' For these types ewqDC20 follows DO_EVENTX; for every other type it stays
                    ' True. It is passed on to Insert_EventBlock.
                    ewqDC20 = DO_EVENTX
                Case "32", "34", "36", "3C", "3E", "3F"
                    wasIV = True
                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    wasJ = True
                    ewqDC20 = DO_EVENTX
            End Select

            wasHH = (wasVIII Or wasI Or wasIV Or wasJ)
            DevX = xdevice(1)
        End If
        ' Cursor code 13 marks a running read, so an attempt to close the form now triggers
        ' InitCancel instead.
        pbX = pbEvents.Item(0) : MousePointer = 13 : Application.DoEvents()
        If wasDC60 Then
            ' xxz1 is the expected block count per device and drives both progress and the stop
            ' rule. BlockLength is the characters per event record. MaxBlocks bounds the header
            ' pivot. MaxErrors is the length of a full block, and a shorter block ends a device.
            xxz1 = 63 : BlockLength = 10 : MaxBlocks = 10
            MaxErrors = 80 'Bytes
            pbX.Maximum = DevList * xxz1
            xxevcmd = "I"
        ElseIf wasHH Then
            If wasVIII Or wasIV Then
                ' xxz2 (3 × 375 = 1125 blocks) applies when the device's Max_Transponder is 3000;
                ' otherwise xxz3 (375) applies.
                xxz1 = 375 : xxz3 = 375 : xxz2 = xxz3 * 3 : BlockLength = 10
                MaxBlocks = 0
                MaxErrors = 80 'Bytes
            ElseIf wasI Then
                xxz1 = 351 : BlockLength = 10
                MaxBlocks = 0
                MaxErrors = 100 'Bytes
            ElseIf wasJ Then
                xxz1 = 200 : BlockLength = 14
                MaxBlocks = 0
                MaxErrors = 140 'Bytes
            Else ' 18
                BlockLength = 10
                MaxBlocks = 0
                MaxErrors = 80 'Bytes
                xxz1 = 0
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        Select Case xdevice(i).DeviceTyp.Value
                            Case "11", "12", "13" 'EvPro
                                xxz1 = MaxI(xxz1, 194)
                            Case "15"
                                xxz1 = MaxI(xxz1, 375)
                            Case "16"
                                xxz1 = MaxI(xxz1, 438)
                            Case "20", "21", "22"
                                xxz1 = MaxI(xxz1, 200)
                            Case "32", "34", "36", "3C", "3E", "3F"
                                xxz1 = MaxI(xxz1, 375)
                            Case "40", "41", "42", "49", "4B", "4D", "4F"
                                xxz1 = MaxI(xxz1, 200)
                        End Select
                    End If
                Next i
                If xxz1 = 0 Then xxz1 = 438
            End If
            pbX.Maximum = MinI(DevList * xxz1, 32000)
            ' The J family uses "I°"; the other handheld cases use "I".
            If wasJ Then xxevcmd = "I°" Else xxevcmd = "I"
        Else
            xxz1 = 97 : BlockLength = 8
            MaxBlocks = 16
            MaxErrors = 64 'Bytes
            pbX.Maximum = DevList * xxz1
            ' Starts with "J"; the outer Do later switches to "I" and runs a second pass over the
            ' same devices.
            xxevcmd = "J"
        End If

        If wasI Then
            'S/N Coupler einlesen
            'zuerst mit '§'-Bit 3/2 kontrollieren, wenn = ok dann '0x18' übertragen
            SPS1.Send_Logout(1, TaggedDevices, lblEventInfo, pbX)
            If xdevice(1).DeviceTypDesc <> "ok" Then xLfdNr = -1 : Exit Sub
            ' The "V" reply must be exactly BlockLength characters. Its first 8 characters are
            ' four hex bytes: read pointer low and high, then write pointer low and high.
            If Not Send_DalbeVio(DevX.IP_Adresse, DevX.IP_Port, xdevice(1).DeviceTyp.Value, xdevice(1).DeviceSNr.Value, _
                               xdevice(1).DeviceDesc, "V", -1, 2, IsHandheld, Errmsg) Then _
                               xLfdNr = -1 : Exit Sub
            If Len(Errmsg) <> BlockLength Then MsgBoxDbg(using1S("GET_EVENTS: R/W-PTR-ERROR (#)", Errmsg), _
                     MsgBoxStyle.Critical, "") : xLfdNr = -1 : Exit Sub
            s8 = Mid(Errmsg, 1, 8)
            cx1 = valHexStrB(Mid(s8, 1, 2))
            cx2 = valHexStrB(Mid(s8, 3, 2))
            ' Example: "3412785600" gives r_pointer = 0x1234 and w_pointer = 0x5678. Both are
            ' below 28000, so the check passes.
            r_pointer = 256 * cx2 + cx1
            bb8 = valHexStrB(Mid(s8, 5, 2))
            r_Elock = valHexStrB(Mid(s8, 7, 2))
            w_pointer = 256 * r_Elock + bb8
            If r_pointer >= 28000 Or w_pointer >= 28000 Then MsgBoxDbg(using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", _
                        hex0(r_pointer, 4), hex0(w_pointer, 4)), MsgBoxStyle.Critical, "") : xLfdNr = -1 : Exit Sub
            ' Copies the write-pointer characters over the read-pointer characters (in the example
            ' s8 becomes "78567856"), so reading starts where writing stands, and passes the
            ' string to dalbevio.
            Mid(s8, 1, 4) = Mid(s8, 5, 4)
            r_pointer = w_pointer
            dalbevio.Set_EpromAddr(4, -1)
            dalbevio.Set_EpromHexBuf(s8)
        End If
        If wasJ Then '20
            xx = using1S("<#>", xdevice(1).DeviceDesc) & vbCrLf
            SetLabelCaption(lblEventInfo, xx & LG(1066) & "..........")
            DoEvents(False)
            'S/N Coupler einlesen
            'zuerst mit '§'-Bit 3/2 kontrollieren, wenn = ok dann '0x18' übertragen
            If DO_EVENTX Then
                If Not Send_DalbeVio(DevX.IP_Adresse, DevX.IP_Port, xdevice(1).DeviceTyp.Value, xdevice(1).DeviceSNr.Value, _
                                   xdevice(1).DeviceDesc, "J°", -1, 2, IsHandheld, Errmsg) Then _
                xLfdNr = -1 : Exit Sub
            End If
            If Not Send_DalbeVio(DevX.IP_Adresse, DevX.IP_Port, xdevice(1).DeviceTyp.Value, xdevice(1).DeviceSNr.Value, _
                               xdevice(1).DeviceDesc, "E8°", -1, 2, IsHandheld, Errmsg) Then xLfdNr = -1 : Exit Sub
            ' The first hex byte of the reply is the low byte. Example: "2B01" gives 43 + 256 =
            ' 299 events, rounded up to 300, so the bar gets 30 steps.
            cx2 = valHexStrB(Mid(Errmsg, 1, 2))
            cx1 = valHexStrB(Mid(Errmsg, 3, 2))
            EventCount = CInt(cx1) * 256 + cx2
            If EventCount <> 0 Then
                Do While EventCount Mod 10 <> 0 : EventCount = EventCount + 1 : Loop
                pbX.Maximum = EventCount \ 10
            Else
                MsgBox1(LG(623), MsgBoxStyle.Information, "") : xLfdNr = -1 : Exit Sub
            End If
        End If
        Pause(100)

        ' Runs once for every command except "J", which is followed by an "I" pass.
        Do
            For i = 1 To TaggedDevices
                If xdevice(i).DeviceTypDesc = "ok" Then
                    xx = LeserName(xdevice(i).DeviceNr, xdevice(i).LeserNr, xdevice(i).DeviceDesc, _
                                           xdevice(i).DeviceTyp.Value) & vbCrLf
                    ' A False date check leaves the sub at once, with no summary and without
                    ' changing xLfdNr.
                    If xxevcmd = "J" Then
                        SetLabelCaption(lblEventInfo, xx & LG(619) & " ..........")
                        If Not ReadMaxEventDateDb(i, xx) Then Exit Sub
                    ElseIf wasDC60 Or wasHH Then
                        SetLabelCaption(lblEventInfo, xx & LG(93) & " ..........")
                        If Not ReadMaxEventDateDb(i, xx) Then Exit Sub
                    Else
                        SetLabelCaption(lblEventInfo, xx & LG(618) & " ..........")
                    End If
                    Pause(100)

                    ' BlockCount starts at -1 so that the first request is for block 0.
                    BlockCount = -1 : xevent = "" : EventsPerBlock = 0
                    Do
                        BlockCount = BlockCount + 1
                        If pbX.Value < pbX.Maximum Then
                            pbX.Value = pbX.Value + 1
                        Else
                            Load_NextPb(DevList, xxz1)
                        End If
                        XmitOk = Send_DalbeVio(DevX.IP_Adresse, DevX.IP_Port, xdevice(i).DeviceTyp.Value, xdevice(i).DeviceSNr.Value, _
                                             xdevice(i).DeviceDesc, xxevcmd, BlockCount, 0, IsHandheld, Errmsg)
                        If CancelRequest Then xLfdNr = -1 : Exit Sub
                        ' A failed transfer at block 22 ends this device normally and takes back
                        ' its progress step. Any other failure sets waitForLogout, which abandons
                        ' all remaining devices.
                        If Not XmitOk And BlockCount = 22 Then
                            If pbX.Value > 0 Then pbX.Value = pbX.Value - 1
                            Exit Do
                        End If
                        If Not XmitOk Then waitForLogout = True : Exit Do
                        ' "<NODATA>" on block 0 shows a notice for two seconds. Progress skips the
                        ' device's remaining share (capped at Maximum). The device is marked
                        ' "done" and removed from DevList.
                        If BlockCount = 0 AndAlso Errmsg = "<NODATA>" Then
                            If xxevcmd = "I" Then
                                s_Tmsg = xx & LG(620)
                            Else
                                s_Tmsg = xx & LG(621)
                            End If
                            pbX.Value = MinI(pbX.Value + (xxz1 - 1), pbX.Maximum)
                            lblEventInfo.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC0)
                            SetLabelCaption(lblEventInfo, s_Tmsg)
                            Pause(2000)
                            lblEventInfo.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC00000)
                            SetLabelCaption(lblEventInfo, vbCrLf & "..........")
                            Pause(100)
                            If CancelRequest Then xLfdNr = -1 : Exit Sub
                            DecrI(DevList, 1)
                            xdevice(i).DeviceTypDesc = "done" : Exit Do
                        End If
                        ' EventsInBlock counts characters, not events; the block must be a whole
                        ' number of records. Example: with BlockLength 10, 80 characters pass and
                        ' 85 raise MOD-ERROR.
                        EventsInBlock = Len(Errmsg)
                        If EventsInBlock Mod BlockLength Then
                            MsgBoxDbg("GET_EVENTS: MOD-ERROR", MsgBoxStyle.Exclamation, "") : waitForLogout = True : Exit Do
                        End If
                        ' The first block of a non-handheld read carries a 16-character header.
                        ' Its first character code, doubled, is an offset that must not exceed
                        ' MaxBlocks (10 for BasicTime, 16 for the "J" read) and must leave the
                        ' two count bytes inside the header.
                        If (BlockCount = 0) And (Not wasHH) Then
                            ' Index 0 is left unused so that indexes match Mid positions 1 to 16.
                            ReDim F8HexDta(16)
                            For r_who = 1 To 16
                                F8HexDta(r_who) = Asc(Mid(Errmsg, r_who, 1))
                            Next r_who
                            EventLastPivot = 2 * F8HexDta(1)
                            If EventLastPivot > MaxBlocks OrElse 4 + EventLastPivot > UBound(F8HexDta) Then
                                MsgBoxDbg("GET_EVENTS: POINTER-ERROR" & vbCrLf & xx, MsgBoxStyle.Exclamation, "")
                                ' With more than one device left, only this device is skipped; the
                                ' last remaining device aborts the read.
                                If DevList > 1 Then
                                    DecrI(DevList, 1)
                                    xdevice(i).DeviceTypDesc = "done" : Exit Do
                                Else
                                    waitForLogout = True : Exit Do
                                End If
                            End If
                            If wasDC60 Then
                                ' The count is the little-endian 16-bit value divided by 10, and
                                ' data begins at character 11. Example with pivot 2: bytes 5 and 6
                                ' of 0x2C and 0x01 give 300 \ 10 = 30.
                                EventsPerBlock = (CInt(F8HexDta(3 + EventLastPivot)) + CInt(F8HexDta(4 + EventLastPivot)) * 256) \ 10
                                xevent = xevent & Mid(Errmsg, 11)
                            Else
                                ' This equals the little-endian 16-bit value divided by 8, because
                                ' high × 32 is high × 256 / 8. Example: 0x40, 0x01 gives 8 + 32 =
                                ' 40. Data begins at character 17.
                                EventsPerBlock = CInt(F8HexDta(3 + EventLastPivot) \ 8 + F8HexDta(4 + EventLastPivot) * 32)
                                xevent = xevent & Mid(Errmsg, 17)
                            End If
                        Else
                            xevent = xevent & Errmsg
                            ' A block shorter than MaxErrors is the last one. J-family types also
                            ' accept 100 characters as a full block: with MaxErrors 140, a
                            ' 100-character block continues and a 60-character block ends.
                            If Len(Errmsg) <> MaxErrors Then
                                Select Case xdevice(i).DeviceTyp.Value
                                    Case "20", "21", "22"
                                        If Len(Errmsg) <> 100 Then Exit Do
                                    Case "40", "41", "42", "49", "4B", "4D", "4F"
                                        If Len(Errmsg) <> 100 Then Exit Do
                                    Case Else
                                        Exit Do
                                End Select
                            End If

                        End If
                        ' These families stop at a fixed block count. GoTo LG06 skips the wasHH
                        ' check below, which would otherwise stop at xxz1 - 1 = 374 even when 1125
                        ' blocks are due.
                        If wasVIII Or wasIV Then
                            If xdevice(i).Max_Transponder = 3000 Then
                                If BlockCount = (xxz2 - 1) Then Exit Do Else GoTo LG06
                            Else
                                If BlockCount = (xxz3 - 1) Then Exit Do Else GoTo LG06
                            End If
                        End If

                        If wasI Then
                            ' Stops at block xxz1 - 2 (349). Otherwise the last two characters of
                            ' the block are the read pointer, low then high, with 0x80 set in the
                            ' high byte.
                            If BlockCount = (xxz1 - 2) Then Exit Do
                            cx1 = Asc(Mid(Errmsg, EventsInBlock - 1, 1))
                            cx2 = Asc(Mid(Errmsg, EventsInBlock, 1))
                            If cx2 - &H80 < 0 Then MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", _
                                                       hex0(cx2, 2) & hex0(cx1, 2)), MsgBoxStyle.Critical, "") : waitForLogout = True : Exit Do
                            cx2 = cx2 - &H80
                            r_pointer = 256 * cx2 + cx1
                            If r_pointer >= 28000 Then MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", _
                                                      hex0(r_pointer, 4)), MsgBoxStyle.Critical, "") : waitForLogout = True : Exit Do
                            ' Advances the pointer pair, wraps it to 0 at 28000, and writes it
                            ' back together with the saved write-pointer bytes for the next
                            ' request.
                            dalbevio.IncrLoHi(cx1, cx2, 8)
                            r_pointer = 256 * cx2 + cx1
                            If r_pointer >= 28000 Then cx1 = 0 : cx2 = 0 : r_pointer = 0
                            s8 = hex0(cx1, 2) & hex0(cx2, 2) & hex0(bb8, 2) & hex0(r_Elock, 2)
                            dalbevio.Set_EpromAddr(4, -1)
                            dalbevio.Set_EpromHexBuf(s8)
                        End If

                        If wasHH Then
                            If BlockCount = (xxz1 - 1) Then Exit Do
                        End If
LG06:
                    Loop

                    If waitForLogout Then Exit For

                    If xevent <> "" Then
                        ' Fills the bar up to this device's full share. Example: xxz1 200 with the
                        ' loop stopped at block 50 adds up to 149 steps, capped at Maximum.
                        If BlockCount < xxz1 - 1 Then
                            Do
                                BlockCount = BlockCount + 1
                                If BlockCount = xxz1 Then Exit Do
                                If pbX.Value >= pbX.Maximum Then Exit Do
                                pbX.Value = pbX.Value + 1
                                DoEvents(False)
                            Loop
                            Pause(200)
                        End If
                        SetLabelCaption(lblEventInfo, xx & LG(622) & " ..........")
                        ' The bar's value, maximum and colour are saved. During the insert the bar
                        ' shows insert progress in orange and Esc is disabled, and the saved state
                        ' is restored afterwards.
                        aktualisiert = pbX.Value : boxLines = pbX.Maximum : c2 = pbX.ForeColor
                        pbX.Value = 0 : pbX.Maximum = xxz1 : pbX.ForeColor = Color.OrangeRed : MousePointer = 11 : cmdEsc.Enabled = False
                        Pause(200)
                        ' Success adds logNr to TotalInserted; failure sets waitForLogout. Status
                        ' and evType are read again after the loops.
                        If Insert_EventBlock(wasDC20, xdevice(i), pbX, EventsPerBlock, BlockLength, xevent, _
                                logNr, Status, evType, ewqDC20) Then TotalInserted = TotalInserted + logNr _
                        Else waitForLogout = True
                        pbX.Value = 0 : pbX.Maximum = boxLines : pbX.Value = aktualisiert
                        pbX.ForeColor = c2 : MousePointer = 13 : cmdEsc.Enabled = True : xSetFocus(cmdEsc, False) : DoEvents(False)
                    End If
                    If waitForLogout Then Exit For
                End If
            Next i
            If waitForLogout Then Exit Do
            If xxevcmd <> "J" Then Exit Do Else xxevcmd = "I"
        Loop

        ' handheldVersion stays 0 on the direct path, so only handheld reads send this. For every
        ' device still "ok", its type and serial are appended after "04", and batches of up to 10
        ' devices are sent with "C8". The address argument is the string length in bytes
        ' (characters / 2).
        If Not waitForLogout AndAlso (handheldVersion >= 28 Or wasB8 Or wasDC20) Then
            s8 = "04" : cx = 0
            For i = 1 To TaggedDevices
                If xdevice(i).DeviceTypDesc = "ok" Then
                    s8 = s8 & xdevice(i).DeviceTyp.Value & xdevice(i).DeviceSNr.Value
                    IncrI(cx, 1)
                End If
                If cx = 10 Or i = TaggedDevices Then
                    dalbevio.Set_EpromAddr(CByte(Len(s8) \ 2), -1)
                    dalbevio.Set_EpromHexBuf(s8)
                    XmitOk = Send_DalbeVio(DevX.IP_Adresse, DevX.IP_Port, DevX.DeviceTyp.Value, DevX.DeviceSNr.Value, _
                             DevX.DeviceDesc, "C8", -1, 0, True, Errmsg)
                    If Not XmitOk Then Exit For
                    s8 = "04" : cx = 0
                End If
            Next i
        End If
        ' evType and Status get their own message lines and are added to TotalInserted. eMax
        ' subtracts them again, so it equals the sum of logNr. Example: 12 + 2 + 1 gives
        ' TotalInserted 15 and eMax 12.
        If evType = 0 Then
            s_Tmsg = ""
        Else
            s8 = DateIntegerToGr(xValidDate) & "..." & DateIntegerToGr(xActualDate)
            If evType = 1 Then
                s_Tmsg = vbCrLf & using1S(LG(947), s8)
            Else
                s_Tmsg = vbCrLf & using2S(LG(948), CStr(evType), s8)
            End If
            TotalInserted = TotalInserted + evType
        End If
        If Status > 0 Then
            If Status = 1 Then
                s_Tmsg = s_Tmsg & vbCrLf & LG(949)
            Else
                s_Tmsg = s_Tmsg & vbCrLf & using1I(LG(950), Status)
            End If
            TotalInserted = TotalInserted + Status
        End If
        Dim eMax As Integer = TotalInserted - evType - Status
        If eMax > 0 Then
            If eMax = 1 Then
                s_Tmsg = s_Tmsg & vbCrLf & LG(951)
            Else
                s_Tmsg = s_Tmsg & vbCrLf & using1I(LG(952), eMax)
            End If
        Else
            ' No stored event lines means xLfdNr is set to -1.
            xLfdNr = -1
        End If
        ' Devices with EventsOutOfDate entries add up to a count, and the message then points to
        ' the EventLogs folder under AppDir.
        If (evType > 0) Then
            aktualisiert = 0
            For i = 1 To TaggedDevices
                If xdevice(i).EventsOutOfDate Then IncrI(aktualisiert, xdevice(i).EventsOutOfDate)
            Next i
            If aktualisiert > 0 Then
                s8 = AppDir & "EventLogs"
                s_Tmsg = s_Tmsg & vbCrLf & vbCrLf
                s_Tmsg = s_Tmsg & using2S(LG(1348), CStr(aktualisiert), s8)
            End If
        End If
        If TotalInserted = 0 Then
            If (Not waitForLogout) AndAlso _
               Get_Ok_Devices(TaggedDevices) > 0 Then MsgBox1(LG(623) & s_Tmsg, MsgBoxStyle.Information, "")
            xLfdNr = -1
        ElseIf TotalInserted = 1 Then
            MsgBox1(LG(624) & s_Tmsg, MsgBoxStyle.Information, "")
        Else
            MsgBox1(using1I(LG(625), TotalInserted) & s_Tmsg, MsgBoxStyle.Information, "")
        End If
    End Sub

    ''' <summary>
    ''' Fills xdevice from DeviceList and reads the tagged devices. Handhelds and some single
    ''' devices go to Get_Handheld_Events. Every other device takes part in repeated cycles: Step1
    ''' starts Get_Events on each device, Do_WaitData waits, and Step2 collects. Returns True only
    ''' when the fertisch end is reached without a cancel or a device failure; every early Exit
    ''' Function, including the Get_Handheld_Events dispatch, returns False.
    ''' </summary>
    Private Function Read_TaggedDevices(ByVal DeviceList As String) As Boolean
        Dim i, EventsAllDevices, CntPlace, N, EventsSummary, EventsBuf As Integer
        Dim ok, Out8, wasHH As Boolean
        Dim xxevcmd, xxdev, Tmsg As String
        Dim AllRoutines As Boolean
        Dim s_Tmsg As String
        Dim kpt As Integer
        Dim insertedSummary, insertedSummaryBuf As Integer
        Dim fail, waitForLogout As Boolean
        Dim DevType As DeviceType : DevType.Initialize()

        CancelRequest = False : xxevcmd = ""

        TaggedDevices = 0
        Get_TaggedDevices(DeviceList, TaggedDevices, Out8, wasHH, ok, False)
        ' Here ok comes back True when the list cannot be used, and the function ends.
        If ok Then Exit Function

        If TaggedDevices = 0 Then MsgBox1(LG(312), MsgBoxStyle.Information, "") : Exit Function
        If Out8 Then Get_Handheld_Events(True) : Exit Function

        ' A single device is handed to the block reader when it is of the J family, or of any type
        ' other than "18" when DO_EVENTX is set.
        If TaggedDevices = 1 Then
            Select Case xdevice(1).DeviceTyp.Value
                Case "20", "21", "22"
                    Get_Handheld_Events(False) : Exit Function
                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    Get_Handheld_Events(False) : Exit Function
                Case Else
                    If DO_EVENTX Then
                        If xdevice(1).DeviceTyp.Value <> "18" Then ' EvPro
                            Get_Handheld_Events(False) : Exit Function
                        End If
                    End If
            End Select
        End If

        If wasHH Then
            DevType = xdevice(1)

            ' Replaces the tagged list with the devices or areas of the device in xdevice(1). If
            ' that fails or finds nothing, the code jumps to fertisch, and declining the choice
            ' counts as a cancel.
            Get_ZuodevDevicesOrAreas(False, DevType, 0, TaggedDevices, ok)
            If (ok) Or (TaggedDevices = 0) Then GoTo fertisch

            xxevcmd = LG(309) & " ..."
            xxdev = using1S(LG(612), DevType.DeviceDesc)
            If ChooseDevices_lv(TaggedDevices, 6110, xxevcmd, xxdev, 0, 0, False) = 0 Then
                CancelRequest = True : GoTo fertisch
            End If
        ElseIf DC.ModemProgIsActive And (modemconnectF_active) Then
            ' While a modem connection is active, every tagged device is reached through the
            ' modem's address and port.
            modemconnectF.Get_Modem_IP_Data(DevType.IP_Adresse, DevType.IP_Port)
            For i = 1 To TaggedDevices
                xdevice(i).IP_Adresse = DevType.IP_Adresse
                xdevice(i).IP_Port = DevType.IP_Port
            Next i
        End If

        s_Tmsg = Build_xxDev(TaggedDevices)
        SetLabelCaption(lblEventInfo, s_Tmsg & LG(626) & vbCrLf & LG(611))
        pbEvents.Item(0).Value = 0 : pbX = pbEvents.Item(0) : MousePointer = 13

        Application.DoEvents()
        If TaggedDevices > 0 Then
            ' kpt is the number of "ok" devices, at least 1, and scales the bar maximum.
            kpt = MaxI(1, Get_Ok_Devices(TaggedDevices))
            If TaggedDevices = 1 Then
                Select Case xdevice(1).DeviceTyp.Value
                    Case "14" ' BasicTime mit eigenem Speicher
                        CntPlace = 63
                        pbX.Maximum = CntPlace 'EventsInSelectedArea
                        xxevcmd = "V"
                    Case "15" ' TraceTime
                        CntPlace = 375
                        pbX.Maximum = CntPlace 'EventsInSelectedArea
                        xxevcmd = "V"
                    Case "16" ' C-Line Basic
                        CntPlace = 350
                        pbX.Maximum = CntPlace 'EventsInSelectedArea
                        xxevcmd = "V"
                    Case "18" ' EvPro
                        CntPlace = 500
                        pbX.Maximum = CntPlace 'EventsInSelectedArea
                        xxevcmd = "V"
                    Case "20", "21", "22"
                        CntPlace = 200
                        pbX.Maximum = CntPlace 'EventsInSelectedArea
                        xxevcmd = "I°"
                    Case "32", "34", "36", "3C", "3E", "3F"
                        CntPlace = 375
                        pbX.Maximum = CntPlace 'EventsInSelectedArea
                        xxevcmd = "V"
                    Case "40", "41", "42", "49", "4B", "4D", "4F"
                        CntPlace = 200
                        pbX.Maximum = CntPlace 'EventsInSelectedArea
                        xxevcmd = "I°"
                    Case Else
                        If xdevice(1).Max_Transponder = 3000 Then
                            CntPlace = 97
                        Else
                            CntPlace = 22
                        End If
                        pbX.Maximum = CntPlace
                        xxevcmd = "W"
                End Select
            Else
                ' Several devices: CntPlace is the largest per-type block count, and the maximum
                ' is kpt × CntPlace capped at 32000. Example: 2 "ok" devices with largest count
                ' 375 give 750.
                For i = 1 To TaggedDevices
                    Select Case xdevice(i).DeviceTyp.Value
                        Case "14" ' BasicTime mit eigenem Speicher
                            CntPlace = MaxI(CntPlace, 63)
                        Case "15" ' TraceTime
                            CntPlace = MaxI(CntPlace, 375)
                        Case "16" ' C-Line Basic
                            CntPlace = MaxI(CntPlace, 350)
                        Case "18" ' EvPro
                            CntPlace = MaxI(CntPlace, 500)
                        Case "20", "21", "22"
                            CntPlace = MaxI(CntPlace, 200)
                        Case "32", "34", "36", "3C", "3E", "3F"
                            CntPlace = MaxI(CntPlace, 375)
                        Case "40", "41", "42", "49", "4B", "4D", "4F"
                            CntPlace = MaxI(CntPlace, 200)
                        Case Else
                            If xdevice(i).Max_Transponder = 3000 Then
                                CntPlace = MaxI(CntPlace, 97)
                            Else
                                CntPlace = MaxI(CntPlace, 22)
                            End If
                    End Select
                Next i
                pbX.Maximum = MinI(kpt * CntPlace, 32000)
                xxevcmd = "W"
            End If
        End If

        'Ereignisdaten lesen
        Tmsg = lblEventInfo.Text

        ' Each "ok" device is logged out before reading. The label text saved above is restored
        ' afterwards.
        For i = 1 To TaggedDevices
            If xdevice(i).DeviceTypDesc = "ok" Then
                '1 Einlesen der S/N vom Coupler
                SPS1.Send_Logout(i, TaggedDevices, lblEventInfo, pbX)
                If CancelRequest Then Exit For
            End If
        Next i

        SetLabelCaption(lblEventInfo, Tmsg)

        If CancelRequest Then GoTo fertisch
        AllRoutines = False
        ' Devices left "done" are reset to "ok". If no device is "ok", there is nothing to read.
        For i = 1 To TaggedDevices
            Select Case xdevice(i).DeviceTypDesc
                Case "done"
                    xdevice(i).DeviceTypDesc = "ok" : AllRoutines = True
                Case "ok"
                    AllRoutines = True
            End Select
        Next i
        If Not AllRoutines Then GoTo fertisch

        'x.Loop durch Devices

        Do
            'Step1
            N = 0
            For i = 1 To TaggedDevices
                'Step1
                If xdevice(i).DeviceTypDesc = "ok" Then
                    If pbX.Value < pbX.Maximum Then
                        pbX.Value = pbX.Value + 1
                    Else
                        Load_NextPb(kpt, CntPlace)
                    End If
                    AllRoutines = Get_Events(1, xdevice(i), xxevcmd, EventsSummary, EventsBuf, EventsAllDevices)
                    ' N holds the last device whose Step1 succeeded and is passed to Do_WaitData.
                    ' IPDeviceIncluded becomes True once any successful device has an IP address.
                    If AllRoutines Then N = i : xdevice(i).Step1Done = True : If Not IPDeviceIncluded Then IPDeviceIncluded = (xdevice(i).IP_Adresse <> "")
                    If CancelRequest Then
                        xLfdNr = -1 : GoTo fertisch
                    Else
                        If Not AllRoutines Then
                            ' A failed device is marked "error" so that later loops skip it, and
                            ' waitForLogout makes the function return False.
                            waitForLogout = True : xdevice(i).DeviceTypDesc = "error"
                            s_Tmsg = Build_xxDev(TaggedDevices)
                            SetLabelCaption(lblEventInfo, s_Tmsg & LG(626) & vbCrLf & LG(611))
                            Application.DoEvents()
                        End If
                    End If
                End If
            Next i
            Do_WaitData(xxevcmd, N)
            'Step2
            fail = False
            For i = 1 To TaggedDevices
                If xdevice(i).DeviceTypDesc = "ok" Then
                    AllRoutines = Get_Events(2, xdevice(i), xxevcmd, EventsSummary, EventsBuf, EventsAllDevices)
                    If CancelRequest Then xLfdNr = -1 : GoTo fertisch
                    If AllRoutines Then
                        ' A nonzero EventsSummary means the device delivered events, so the whole
                        ' cycle repeats. A device with zero is marked "done" and drops out.
                        If EventsSummary <> 0 Then
                            fail = True : IncrI(insertedSummary, EventsSummary) : IncrI(insertedSummaryBuf, EventsBuf)
                        Else
                            xdevice(i).DeviceTypDesc = "done"
                        End If
                    Else
                        waitForLogout = True : xdevice(i).DeviceTypDesc = "error"
                        s_Tmsg = Build_xxDev(TaggedDevices)
                        SetLabelCaption(lblEventInfo, s_Tmsg & LG(626) & vbCrLf & LG(611))
                        DoEvents(False)
                    End If
                End If
            Next i
            ' When no device delivered anything, a "W" run resets "done" devices to "ok" and does
            ' one more round of cycles with "V". After that the loop ends as soon as a cycle
            ' delivers nothing.
            If fail Then Continue Do
            If xxevcmd <> "W" Then Exit Do
            'Logout -> R/W-Sycle auf neu
            AllRoutines = False
            For i = 1 To TaggedDevices
                Select Case xdevice(i).DeviceTypDesc
                    Case "done"
                        xdevice(i).DeviceTypDesc = "ok" : AllRoutines = True
                    Case "ok"
                        AllRoutines = True
                End Select
            Next i
            If Not AllRoutines Then Exit Do
            xxevcmd = "V"
        Loop
        SetLabelCaption(lblEventInfo, vbCrLf & "..........")
        If insertedSummary = 0 Then
            If (Not waitForLogout) Or (Get_Ok_Devices(TaggedDevices) > 0) Then
                MsgBox1(LG(623), MsgBoxStyle.Information, "")
            End If
            xLfdNr = -1
        Else
            If insertedSummary = 1 Then
                Tmsg = LG(624)
            Else
                Tmsg = using1I(LG(625), insertedSummary)
            End If
            ' CntPlace is reused here as the count of events not counted in insertedSummaryBuf.
            ' The date-range line is added only when that count is above 1.
            CntPlace = insertedSummary - insertedSummaryBuf
            If CntPlace > 0 Then
                If CntPlace = 1 Then
                    Tmsg = Tmsg & vbCrLf & LG(627)
                Else
                    Tmsg = Tmsg & vbCrLf & using1I(LG(628), CntPlace)
                    If EventsAllDevices > 0 Then
                        s_Tmsg = DateIntegerToGr(xValidDate) & "..." & DateIntegerToGr(xActualDate)
                        If EventsAllDevices = 1 Then
                            Tmsg = Tmsg & vbCrLf & using1S(LG(947), s_Tmsg)
                        Else
                            Tmsg = Tmsg & vbCrLf & using2S(LG(948), CStr(EventsAllDevices), s_Tmsg)
                        End If
                    End If
                End If
            End If
            MsgBox1(Tmsg, MsgBoxStyle.Information, "")
            ' Even with events counted, xLfdNr becomes -1 when insertedSummaryBuf is 0.
            If insertedSummaryBuf = 0 Then
                xLfdNr = -1
            End If
        End If
        If EXTERN_KOMGEH Then AppendLogZutritt()

' Every path that reaches this label removes the stacked progress bars before the result is
' computed.
fertisch:
        pbX = Nothing
        If pbCnt > 0 Then
            For i = pbCnt To 1 Step -1
                pbEvents.Unload(i)
            Next i
            pbCnt = 0
        End If
        Read_TaggedDevices = Not (CancelRequest Or waitForLogout)
    End Function

    ''' <summary>
    ''' Dials one modem with "&amp;", reads its devices through Read_TaggedDevices, then hangs up
    ''' with "%". Timer1 advances bar 0 once per second to show elapsed time. Returns the read
    ''' result, or False when preparing, dialing or an early cancel stops the run.
    ''' </summary>
    Private Function DialAndRead(ByVal ModemNr As Integer, ByVal Wait8s As Boolean) As Boolean
        Dim ok As Boolean
        Dim MdType As ModemType : MdType.Initialize()
        Dim retData As String = ""
        CancelRequest = False

        If Not Prepare_Modem(MdType, ModemNr, True) Then GoTo ErrorExit
        SetLabelCaption(lblEventInfo, vbCrLf & using1S(LG(832), MdType.DeviceDesc) & "..." & vbCrLf & MdType.DialNumber)
        ' CInt(True) is -1 in VB, so with Wait8s the maximum is 60 + 8 = 68 seconds; otherwise it
        ' is 60.
        pbEvents.Item(0).Value = 0 : pbEvents.Item(0).Maximum = 60 + 8 * Math.Abs(CInt(Wait8s))
        Timer1.Interval = 1000 : Timer1.Enabled = True
        Application.DoEvents()

        If Wait8s Then
            ' Read_ModemDevices passes Wait8s for every modem after the first, which puts an
            ' 8-second wait before dialing.
            dalbevio.WaitCancel(8000)
            If CancelRequest Then
                Timer1.Enabled = False
                GoTo ErrorExit
            End If
        End If

        ok = Send_DalbeVio(MdType.xIP, MdType.xPort, MdType.DeviceTyp, MdType.DeviceSNumber, MdType.DeviceDesc, "&", _
                    0, 0, False, retData)
        If Not ok Then
            Timer1.Enabled = False
            GoTo ErrorExit
        End If
        ' A cancel after a successful dial still goes through HangUp, so the line is released.
        If CancelRequest Then Timer1.Enabled = False : GoTo HangUp
        SetLabelCaption(lblEventInfo, retData)
        ' Settling time after the dial: 2 seconds for modem type "0B", 4 seconds for the others.
        If MdType.DeviceTyp = "0B" Then
            dalbevio.WaitCancel(2000)
        Else
            dalbevio.WaitCancel(4000)
        End If
        Timer1.Enabled = False
        If CancelRequest Then GoTo HangUp
        ' Set only while Read_TaggedDevices runs for this modem, whose number is passed as the
        ' device list.
        ModemProgIsActive = True
        DialAndRead = Read_TaggedDevices(CStr(ModemNr))
        ModemProgIsActive = False
HangUp:
        SetLabelCaption(lblEventInfo, vbCrLf & using1S(LG(834), MdType.DeviceDesc) & "...")
        'Modem is Hanging up...
        pbEvents.Item(0).Value = 0 : pbEvents.Item(0).Maximum = 60 : Timer1.Interval = 1000 : Application.DoEvents()
        ' During hang-up the form is disabled and Esc is hidden, so this step cannot be cancelled.
        Me.Enabled = False : cmdEsc.Visible = False : Application.DoEvents()
        ok = Send_DalbeVio(MdType.xIP, MdType.xPort, MdType.DeviceTyp, MdType.DeviceSNumber, MdType.DeviceDesc, "%", _
                0, 0, False, retData)
        If ok Then
            SetLabelCaption(lblEventInfo, vbCrLf & RemoveDblCrLf(retData))
            ' Cleared before the final one-second wait.
            dalbevio.Cancel_Request = False
            dalbevio.WaitCancel(1000)
        End If
        Timer1.Enabled = False : cmdEsc.Visible = True : Me.Enabled = True
ErrorExit:
        SetLabelCaption(lblEventInfo, vbCrLf & "..........")
        ' RedoComm set by Prepare_Modem asks for Redo_Comm on every exit path, including failed
        ' ones.
        If MdType.RedoComm Then
            Redo_Comm(MdType)
        End If
        pbEvents.Item(0).Value = 0
    End Function

    ''' <summary>
    ''' Dials and reads each modem number in selectF.lvX in turn. On the first failure that is not
    ''' on the last modem, the user is asked once whether to stop; Yes sets CancelRequest. Returns
    ''' False when the user stops or the last modem fails, and True for an empty list. The list is
    ''' cleared afterwards.
    ''' </summary>
    Private Function Read_ModemDevices() As Boolean
        Dim i, ModemNr As Integer
        Dim noModemErrMsg As Boolean
        Read_ModemDevices = True

        'Process List of tagged modem devices
        If selectF.lvX.ListItems.Count = 0 Then Exit Function
        With selectF.lvX
            For i = 1 To .ListItems.Count
                ModemNr = valI(.ListItems.Item(i - 1).Text)
                If Not DialAndRead(ModemNr, i > 1) Then
                    ModemError = True
                    If i >= .ListItems.Count Then
                        Read_ModemDevices = False 'last modem, continue also if error
                    Else
                        If Not noModemErrMsg Then
                            If MsgBox1(LG(830), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                                CancelRequest = True : Read_ModemDevices = False : Exit For
                            End If
                            noModemErrMsg = True
                        End If
                    End If
                End If
            Next i
            .Clear(False)
        End With
    End Function

    Private Sub InitCancel()
        ' The cancel request is set in three places: DC_CancelRequest, this form's CancelRequest
        ' and dalbevio.Cancel_Request.
        DC_CancelRequest = True : CancelRequest = True : MousePointer = 11
        If Not dalbevio.Cancel_Request Then dalbevio.Cancel_Request = True 'brach dalbevio ab
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        InitCancel()
        System.Windows.Forms.Application.DoEvents()
        ' Resetting DialogResult to None keeps a modal form from closing on this click.
        Me.DialogResult = System.Windows.Forms.DialogResult.None
    End Sub

    Private Sub eventF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only an unmodified F1 opens help topic 6210, the same id passed to ChooseDevices_lv.
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case Keys.F1
                els4F.ShowHelpContextID(6210)
        End Select
    End Sub

    ''' <summary>
    ''' Runs the whole read once the form is visible. Without AUSSENSTELLEN, the Tag list is read
    ''' directly. Otherwise the modem list goes first. If it returns False, the Tag list is still
    ''' read only when nothing was cancelled, the Tag is not empty, and the user does not answer Yes
    ''' to LG(830).
    ''' </summary>
    Private Sub eventF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ModemError = False
        CancelRequest = False
        SetLabelCaption(lblEventInfo, vbCrLf & "..........")
        Me.Refresh()
        MousePointer = 11
        xLfdNr = Get_Last_LfdNr()

        If (Not AUSSENSTELLEN) OrElse Read_ModemDevices() OrElse _
           ((Not CancelRequest) AndAlso (CStr(Me.Tag) <> "") AndAlso _
            (MsgBox1(LG(830), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes)) Then
            If CStr(Me.Tag) <> "" Then Read_TaggedDevices(CStr(Me.Tag))
        End If

        ' When the last sequence number did not change, nothing new was stored and xLfdNr becomes
        ' -1.
        If xLfdNr <> -1 Then
            If Get_Last_LfdNr() = xLfdNr Then xLfdNr = -1
        End If

        MousePointer = 0 : Pause(200)
        ' ulOk has to be set before DialogResult, because setting DialogResult closes the form and
        ' FormClosing cancels any close while UnloadMode is ulLoading.
        UnloadMode = UnloadModeEnum.ulOk : Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Dim FormLoaded As Boolean
    ''' <summary>
    ''' The guard keeps a repeated Load from resetting state. ulLoading makes FormClosing refuse
    ''' every close until Shown finishes.
    ''' </summary>
    Private Sub eventF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If FormLoaded Then Exit Sub
        FormLoaded = True : UnloadMode = UnloadModeEnum.ulLoading
        Me.CenterToParent() : Me.Top = Me.Top - 40
        Me.Text = ELS4_INFO & LG(629)
        lblEventInfo.Text = ""
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub eventF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Select Case UnloadMode
            Case UnloadModeEnum.ulLoading
                ' A close attempt during a read (cursor code 13) raises the cancel flags, but the
                ' close itself is always refused in this mode.
                If MousePointer = 13 Then InitCancel()
                e.Cancel = True
        End Select
    End Sub

    Private Sub eventF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' Moves bar 0 one step per tick during dial and hang-up, and switches the timer off when the
    ''' bar is full.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Timer1.Enabled Then
            If pbEvents.Item(0).Value < pbEvents.Item(0).Maximum Then
                pbEvents.Item(0).Value = pbEvents.Item(0).Value + 1
            Else
                Timer1.Enabled = False
            End If
        End If
    End Sub

End Class
