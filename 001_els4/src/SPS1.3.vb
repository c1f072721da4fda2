' Handles three jobs for a device list indexed by dIdx: checking the three-byte ID of a type "16"
' device, pushing database settings into a counter, and validating and saving SPS parameters
' entered on deviceF. The first two share module state with progdev: the xEpromLen, xEpromAdr and
' xEpromBuf globals describe the transfer, and OnlineStatus reports whether it worked. Each
' progdev call is preceded by setting OnlineStatus to -3, and a status of 0 afterwards is handled
' as a failure that marks DeviceTypDesc as "error". The SPS check compares form text with each
' box's Tag and hands accepted values to Insert_SPS_Config_Zuo.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports sknetconf4.NetConfig

Partial Module SPS1
    
    
    ''' <summary>
    ''' Does work only for device type "16"; any other type returns at once without touching the
    ''' label, progress bar or status.
    ''' </summary>
    Public Sub Send_Logout(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar)
        Dim errmsg As String
        Dim DevLabel As String
        Dim GoOn As Boolean
        Dim Info As String
        Dim ProgressMax As Integer
        Dim ProgressVal As Integer
        Dim ObjectIdNew As String
        Dim BeforeConfig As Boolean
        
        BeforeConfig = False
        
        Select Case xdevice(dIdx).DeviceTyp.Value
            Case "16" 'OPTILAN
                
                Info = DEVICE1.LeserName(xdevice(dIdx).DeviceNr, xdevice(dIdx).LeserNr, xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbNewLine
                errmsg = LG(290) & " / " & LG(1250) & " .........."
                lblProgdevInfo.Text = Info & errmsg
                ELS4_FCT.pause(200)
                ' The bar's value and maximum are saved so they can be put back after the two-step
                ' ID sequence; the early error exits below return before that and leave the bar at
                ' the two-step range.
                ProgressVal = pbProgdev.Value
                ProgressMax = pbProgdev.Maximum
                pbProgdev.Value = 0
                pbProgdev.Maximum = 2
                ELS4_FCT.pause(200)
                ' Setting -3 first means that a status of 0 after the call can only come from this
                ' progdev call, not from an earlier one.
                xdevice(dIdx).OnlineStatus = -3
                progdev(1, "0", TaggedDevices, BeforeConfig, pbProgdev, -1)
                If xdevice(dIdx).OnlineStatus = 0 Then
                    xdevice(dIdx).DeviceTypDesc = "error"
                    Exit Sub
                End If
                
                ' Asks for three bytes from address 136; clearing the buffer first keeps an old
                ' reply from passing the length check below.
                xEpromLen = 3
                xEpromAdr = 136
                xEpromBuf = ""
                xdevice(dIdx).OnlineStatus = -3
                progdev(1, "C", TaggedDevices, BeforeConfig, pbProgdev, -1)
                If xdevice(dIdx).OnlineStatus = 0 Then
                    xdevice(dIdx).DeviceTypDesc = "error"
                    Exit Sub
                End If
                
                ' Six characters are three two-character pairs whose order is reversed before
                ' comparing, so a buffer of "A1B2C3" becomes "C3B2A1", which must equal
                ' OBJECT_ID6.
                If Len(xEpromBuf) = 6 Then
                    ObjectIdNew = Mid(xEpromBuf, 5, 2) & Mid(xEpromBuf, 3, 2) & Mid(xEpromBuf, 1, 2)
                    GoOn = ObjectIdNew = OBJECT_ID6
                Else
                    ObjectIdNew = "<?>"
                    GoOn = False
                End If
                
                If GoOn Then
                    ELS4_FCT.pause(400)
                Else
                    ' ButIdProgOk chooses between a plain information box and a debug box that
                    ' shows the ID that was read next to the expected one.
                    If Not ButIdProgOk Then
                        errmsg = ELS4_FCT.Format2(xDeviceTypen(22), xdevice(dIdx).DeviceDesc) & vbNewLine
                        errmsg = errmsg & LG(1262) & vbNewLine & vbNewLine
                        errmsg = errmsg & LG(1253)
                        ELS4_FCT.MsgBox1(errmsg, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "")
                    Else
                        Info = xDeviceTypen(22) & ELS4_FCT.using2S(" (#): '#'", xdevice(dIdx).DeviceDesc, ObjectIdNew)
                        DevLabel = ELS4_FCT.using2S(LG(1256), Info, ELS4_FCT.AddHk(OBJECT_ID6))
                        errmsg = DevLabel & vbNewLine & vbNewLine & LG(1262)
                        ELS4_FCT.MsgBoxDbg(errmsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
                    End If
                    ' Both mismatch branches mark the device as failed but still fall through, so
                    ' the progress bar is restored.
                    xdevice(dIdx).DeviceTypDesc = "error"
                End If
                
                pbProgdev.Value = 0
                pbProgdev.Maximum = ProgressMax
                pbProgdev.Value = ProgressVal
            
                ' The status is reset to 0 whether or not the ID matched.
                xdevice(dIdx).OnlineStatus = 0
                
        End Select
        
    End Sub
    ''' <summary>
    ''' Writes test-station and pulse settings from quadalin.Devices into the counter's EEPROM for
    ''' types "11", "13" and "16". Only a failed read sets DbError; a missing row exits quietly
    ''' without writing.
    ''' </summary>
    Sub Config_TTyp2(ByVal dIdx As Integer, _
                     ByVal TaggedDevices As Integer, _
                     ByVal lblProgdevInfo As System.Windows.Forms.Label, _
                     ByVal pbProgdev As System.Windows.Forms.ProgressBar, _
                     ByRef DbError As Boolean)
        Dim lngValue As Integer 'As Long
        Dim ok, cfgModeA As Boolean
        Dim cfgDelay As Integer
        Dim nrows As Integer
        Dim zz2 As String
        Dim zz1 As String
        Dim zMode As String
        Dim zDelay As String
        Dim progNumbers As Boolean
        Dim TeststationVal As Integer
        Dim fieldx, recx As Integer
        Dim valStr() As String
        
        Dim dummy_ As String
        Dim tsp0 As Integer
        Dim Info As String
         
        zz2 = ""
        zz1 = ""
                
        progNumbers = False
        
        Select Case xdevice(dIdx).DeviceTyp.Value
            Case "11", "13", "16"      '"Counter TSK"
                fieldx = 2 : recx = 1
                ' The bounds (1, 2) let row 1, columns 1 and 2 receive DX_S1 and DX_C2; index 0 is
                ' not read here.
                Dim resultx(recx, fieldx) As String
                Dim sFieldz As String = "DX_S1,DX_C2"
                Dim sCriteriaz As String = "where DeviceNr=" & CStr(xdevice(dIdx).DeviceNr)
                If Not ReadXRowsXFields("quadalin.Devices", sFieldz, sCriteriaz, "", fieldx, recx, resultx, 100, nrows, ok, 0, 0) Then
                    resultx = Nothing
                    DbError = True
                    Exit Sub
                End If
                ' No row for this DeviceNr is not handled as a database error, so DbError stays as
                ' the caller passed it.
                If nrows = 0 Then
                    resultx = Nothing
                    Exit Sub
                End If
                
                Info = DEVICE1.LeserName(xdevice(dIdx).DeviceNr, xdevice(dIdx).LeserNr, xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbNewLine
                If xdevice(dIdx).DeviceTyp.Value = "16" Then
                    dummy_ = ELS4_FCT.Format2(LG(494), LG(1237) & "/" & LG(84))
                Else
                    dummy_ = LG(1164)
                End If

                lblProgdevInfo.Text = Info & dummy_ & " .........."
                ELS4_FCT.pause(200)
                
                ' The same DX_S1 value is used three ways: as a raw byte for type "11", as a
                ' yes/no choice for "13", and as bit flags for "16".
                TeststationVal = ELS4_FCT.valI(resultx(1, 1))           'Value Teststation
                If xdevice(dIdx).DeviceTyp.Value = "16" Then
                    ' DX_C2 must split into exactly two fields; anything else uses the defaults
                    ' below.
                    valStr = Split(resultx(1, 2), ";", -1, CompareMethod.Text)  'HalfDurationT v ... HalfDurationT h
                    If UBound(valStr) = 1 Then
                        ' Each field is scaled by 10 and clamped to 10..250, so a leading number
                        ' of 7 gives 70, 30 gives 300 and is cut to 250, and 0 is raised to 10.
                        lngValue = ELS4_FCT.GetLeftNumeric(valStr(0), 6) * 10  'Wegpuls v
                        If lngValue < 10 Then lngValue = 10
                        If lngValue > 250 Then lngValue = 250
                        zz2 = ELS4_FCT.hex0(CLng(lngValue), 2)                 'Wegpuls v
                        lngValue = ELS4_FCT.GetLeftNumeric(valStr(1), 1) * 10  'Wegpuls h
                        If lngValue < 10 Then lngValue = 10
                        If lngValue > 250 Then lngValue = 250
                        zz1 = ELS4_FCT.hex0(CLng(lngValue), 2)
                    Else
                        'default wert
                        zz2 = ELS4_FCT.hex0(60, 2)
                        ' These fixed values stand in for both pulse values when DX_C2 does not
                        ' hold exactly one semicolon.
                        zz1 = ELS4_FCT.hex0(10, 2)
                    End If
                    ' dummy_ no longer holds the label text from above; it now becomes the first
                    ' piece of the four-byte buffer.
                    dummy_ = ELS4_FCT.hex0(1, 2)
                    ' tsp0 is set only for type "16", and only the type "16" branch reads it.
                    tsp0 = TeststationVal
                End If
                resultx = Nothing
                If xdevice(dIdx).DeviceTyp.Value = "11" Then
                    'Modus(Teststation)
                    xEpromLen = 1 : xEpromAdr = 25
                    xEpromBuf = ELS4_FCT.hex0(TeststationVal, 2)
                ElseIf xdevice(dIdx).DeviceTyp.Value = "13" Then
                    'Modus(Teststation)
                    xEpromLen = 1 : xEpromAdr = 24
                    ' Type "13" uses a separate address from "11", and only a teststation value of
                    ' exactly 1 gives "0A"; every other value, including 0, gives "5A".
                    If TeststationVal = 1 Then
                        xEpromBuf = "0A"
                    Else
                        xEpromBuf = "5A"
                    End If
                Else
                    cfgModeA = True
                    ' Bit 64 selects mode "03". The delay starts at 4 when bit 16 is set, and bits
                    ' 4 and 1 add 1 and 2, so tsp0 = 21 (16+4+1) gives 7 and tsp0 = 5 gives 3.
                    If (tsp0 And 64) = 0 Then cfgModeA = False
                    cfgDelay = 4
                    If (tsp0 And 16) = 0 Then cfgDelay = 0
                    If (tsp0 And 4) = 4 Then cfgDelay = cfgDelay + 1
                    If (tsp0 And 1) = 1 Then cfgDelay = cfgDelay + 2
                    
                    zDelay = ELS4_FCT.str0(cfgDelay, 2)
                    If cfgModeA Then
                        zMode = "03"
                    Else
                        zMode = "00"
                    End If
                    xEpromLen = 4 : xEpromAdr = 57
                    
                    ' The four pieces fill addresses 57 to 60 in this order, matching xEpromLen =
                    ' 4.
                    xEpromBuf = dummy_ & zz2 & zMode & zDelay
                End If
                pbProgdev.Value = 0
                pbProgdev.Maximum = 1
                ELS4_FCT.pause(200)
                xdevice(dIdx).OnlineStatus = -3
                ' progNumbers is always False here, and the same "B" call is used for the single
                ' byte of type "11" or "13".
                progdev(1, "B", TaggedDevices, progNumbers, pbProgdev, -1)
                If xdevice(dIdx).OnlineStatus = 0 Then
                    xdevice(dIdx).DeviceTypDesc = "error"
                    Exit Sub
                End If
                ' The second pulse value goes in a separate one-byte transfer at address 73, and
                ' only after the first transfer succeeded.
                If xdevice(dIdx).DeviceTyp.Value = "16" Then
                    'Wegpuls h
                    xEpromLen = 1 : xEpromAdr = 73
                    xEpromBuf = zz1
                    pbProgdev.Value = 0
                    pbProgdev.Maximum = 1
                    ELS4_FCT.pause(200)
                    xdevice(dIdx).OnlineStatus = -3
                    progdev(1, "B", TaggedDevices, progNumbers, pbProgdev, -1)
                    If xdevice(dIdx).OnlineStatus = 0 Then
                        xdevice(dIdx).DeviceTypDesc = "error"
                        Exit Sub
                    End If
                End If
                xdevice(dIdx).OnlineStatus = 0
                ELS4_FCT.pause(200)
        End Select 'Counter
        Exit Sub
    End Sub
    ''' <summary>
    ''' Returns True only after reaching the end; an unsupported type, an out-of-range entry or a
    ''' failed insert all return False.
    ''' </summary>
    Function Check_SPS_Config_deviceF(ByVal DeviceTyp As String, ByRef SPS_ConfigNr As Integer, ByRef zx() As Integer, ByRef SPS_changed As Boolean) As Boolean
        Dim configChanged As Boolean
        Dim tempval As String
        Dim valOE, changesE(4) As String
        Dim Updated, isIo1209Module, isIo1212Module, isIo45Module As Boolean
        Dim i As Short
        Dim xMin1() As Integer
        Dim xMax1() As Integer
        Dim cbSpsConfigSelected As String
        Dim zx_ As Integer
        Dim changesDd As Boolean

        isIo1209Module = (DeviceTyp = "15")
        isIo1212Module = (DeviceTyp = "12")
        Dim DeviceTyP_ As String = DeviceTyp
        Select Case DeviceTyP_
            Case "32", "34", "36", "3C", "3E", "3F" '45
                isIo45Module = True
        End Select
        ' This exit comes before SPS_changed is cleared, so the caller's value stays unchanged for
        ' an unsupported type.
        If Not isIo1209Module And Not isIo1212Module And Not isIo45Module Then
            ELS4_FCT.BeepX()
            Exit Function
        End If
        SPS_changed = False
            
        'Min/Max/Change check setup
        If isIo45Module Then
            'Default value for Input Module SPS parameter
            ReDim xMin1(4)
            ' The limits line up with txtEdit(8)..txtEdit(12); for the type "32"-style modules,
            ' field 0 stops at 255 and fields 1 and 2 may be 0.
            xMin1(0) = 1 : xMin1(1) = 0 : xMin1(2) = 0 : xMin1(3) = 1 : xMin1(4) = 0
            'Max value
            ReDim xMax1(4)
            xMax1(0) = 255 : xMax1(1) = 999 : xMax1(2) = 999 : xMax1(3) = 999
            xMax1(4) = 31
        Else
            ReDim xMin1(4)
            xMin1(0) = 1 : xMin1(1) = 1 : xMin1(2) = 1 : xMin1(3) = 1 : xMin1(4) = 0
            'Max value
            ReDim xMax1(4)
            xMax1(0) = 999 : xMax1(1) = 999 : xMax1(2) = 999 : xMax1(3) = 999
            xMax1(4) = 31
        End If
        
        With My.Forms.deviceF
            'Check user input for errors and changes
            For i = 0 To 4
                ' Tag holds the text last saved, so only enabled fields whose trimmed text differs
                ' from it are range-checked; unchanged values pass even if they lie outside the
                ' limits.
                If .txtEdit(8 + i).Enabled Then
                    changesE(i) = Trim(.txtEdit(8 + i).Text)
                    changesDd = (changesE(i) <> CStr(.txtEdit(8 + i).Tag))
                    If changesDd Then
                        Updated = True
                        tempval = changesE(i)
                        zx_ = ELS4_FCT.valI(tempval)
                        ' With the type "32" limits, entering 300 in the first box beeps and puts
                        ' focus back there, and the function returns False before anything is
                        ' saved.
                        If zx_ < xMin1(i) Or zx_ > xMax1(i) Then
                            ELS4_FCT.BeepZ()
                            .txtEdit(8 + i).Focus()
                            Exit Function
                        End If
                    End If
                End If
            Next
            
            'Check changes in cbSPSConfig select or Parameter value
            cbSpsConfigSelected = Trim(CStr(Compatibility.VB6.GetItemData(My.Forms.deviceF.cbSPSConfig, My.Forms.deviceF.cbSPSConfig.SelectedIndex)))
            ' The selected entry's item data is its config number, compared with SPS_ConfigNr; the
            ' entry's text goes to the insert as valOE.
            valOE = Trim(CStr(Compatibility.VB6.GetItemString(My.Forms.deviceF.cbSPSConfig, My.Forms.deviceF.cbSPSConfig.SelectedIndex)))
            configChanged = (cbSpsConfigSelected <> CStr(SPS_ConfigNr))

            For i = 0 To 4
                If i = 4 Then
                    ' The first four values are stored times 10 and the fifth as entered, so 25
                    ' becomes 250 while 31 stays 31; zx is filled even when nothing changed.
                    zx(i) = ELS4_FCT.valI(changesE(i))
                Else
                    zx(i) = ELS4_FCT.valI(changesE(i)) * 10
                End If
            Next
        
            If Updated Or configChanged Then
                ' When the insert fails, the Tags and SPS_ConfigNr keep their old values, so the
                ' same edits still count as changes on the next check.
                If Not Insert_SPS_Config_Zuo(DeviceTyp, CInt(cbSpsConfigSelected), valOE, device, zx, configChanged) Then
                    Exit Function
                End If
                'Save current setup in txtEdit().Tag
                For i = 0 To 4
                    ' Copying the accepted text into Tag makes the next check compare against
                    ' these saved values.
                    .txtEdit(8 + i).Tag = changesE(i)
                Next
                SPS_changed = True
                SPS_ConfigNr = CInt(cbSpsConfigSelected)
            End If
        End With
        
        ' Also reached when nothing changed, in which case SPS_changed stays False.
        Check_SPS_Config_deviceF = True
        
    End Function
    
End Module
