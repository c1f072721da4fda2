' Code behind a device form: it closes the form either directly or through a timer, maps numeric
' pointer codes to cursors, and keeps a help context ID. It also draws a battery or status bar
' from a four-hex-digit status, and opens a configuration dialog chosen by device type.
' Check_EvtXMode reads the event-mode word from the device, writes the result into character 16 of
' ar(SP_L_IDX), and shows or hides the picSF icon to match.
Imports skctrl4.CONSTS
Imports skctrl4.NETCONST
Imports skctrl4.GLOBs
Imports skctrl4.ELS4_FCT
Imports skctrl4.ELS_4
Imports skctrl4.NETFCT
Imports els4.GLOB2
Imports els4.MODULE2
Imports els4.sql_els4


Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

#Region "Vom Windows Form Designer generierter Code "
#End Region 

    '---- Allgemeines zum Unload -----------------------------------------------
    '21.07.08
    '21.07.08
    Private Sub StartUnloadTimer()
        ' Arms UnloadTimer at 40 ms and records unload mode, so the close is deferred rather than
        ' done inside this call.
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub
    '21.07.08
    Overloads Sub Unload()
        ' The selected tab is saved before the references are cleared and the form closes, so
        ' LastTabIndex still holds it afterwards.
        LastTabIndex = TabX.SelectedIndex
        IPF = Nothing
        ZuoDev = Nothing
        deviceX = Nothing
        Me.Tag = ""
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub   '21.07.08

    '----- MousPonterAPI --------------------------------------------------
    Public Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)

            FrmMousePtr = Value
            ' Only codes 0, 11 and 13 map to a cursor; any other value raises runtime error 5
            ' after FrmMousePtr has already been stored.
            Select Case FrmMousePtr
                Case 0 '//-- Default
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 '//-- Hourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    '----- HelpSysAPI (siehe GLOB1) ---------------------------------------
    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)

            FormHelpContextID = Value
        End Set
    End Property

    Private Sub DisplayBatteryStatus(ByVal bStatus As String)

        _lblEdit_5.Text = LG(1468) & " :"
        _txtEdit_4.Text = "" : _txtEdit_4.ForeColor = System.Drawing.SystemColors.WindowText
        _lblEdit_6.Text = ""
        pause(100)
        ' An empty bStatus means the status is read online. The reply must be four hex digits,
        ' otherwise it is shown raw. In its first byte the top two bits give the state and the low
        ' six bits give a level scaled to 0..100; for example x = &H9F gives m = 2, k =
        ' (31*100)\63 = 49, and bStatus = hex0(2,2) & hex0(49,2).
        If bStatus = "" Then
            _lblEdit_5.Visible = True : _txtEdit_4.Visible = True : _lblEdit_6.Visible = True
            Dim hasFault As Boolean
            Dim readStat As String = Get_OnlineStat(device.DeviceNr, hasFault)

            If Len(readStat) <> 4 OrElse Not IsNumeric("&H" & readStat) Then
                _txtEdit_4.Text = " " & readStat
                Exit Sub
            End If

            Dim x As Integer
            x = valHexStrI(Mid(readStat, 1, 2))
            ' A first byte of 255 shows the LG(351) text and stops before any bar is drawn.
            If x = 255 Then
                _txtEdit_4.Text = " " & LG(351) : Exit Sub
            Else
                Dim m As Integer = (x And &HC0) \ &H40, k As Integer
                k = ((x And &H3F) * 100) \ &H3F
                bStatus = hex0(m, 2) & hex0(k, 2)
            End If

        End If
        Dim b As Integer, s As Integer
        ' s is the state byte and b is the level, both parsed as hex from the four-character
        ' status.
        s = valHexStrI(Mid(bStatus, 1, 2))
        b = valHexStrI(Mid(bStatus, 3, 2))
        Dim drinfo As String
        If s = 0 Then
            If b > 50 Then
                drinfo = LG(1468) & ": " & LG(9)
            Else
                drinfo = Format2(LG(1468) & ": ", LG(9))
            End If
        Else : drinfo = using1I(LG(1469), s)
        End If
        ' Clamps the level to at least 2, so a normal state always has a non-empty bar.
        If b < 2 Then b = 2
        Select Case s
            Case 0 ' immernoch normal
                ' In the normal state the level is rounded up into steps of 100, 75, 50 or
                ' DXC1_IDX; 50 and below turns the label yellow.
                If b > 75 Then
                    b = 100
                ElseIf b > 50 Then
                    b = 75
                ElseIf b > DXC1_IDX Then
                    b = 50
                Else : b = DXC1_IDX
                End If
                If b <= 50 Then
                    _lblEdit_6.ForeColor = System.Drawing.Color.Yellow
                Else : _lblEdit_6.ForeColor = System.Drawing.Color.Green
                End If
            ' Every other known state ignores the level and uses a fixed bar length and colour.
            Case 1 ' Batt-Low -> Tech.Info = ID-Card expired
                b = DXS3_IDX
                _lblEdit_6.ForeColor = System.Drawing.Color.DarkRed

            Case 2 ' Micro-Stopp -> Tech.Info = invalid Card
                b = MTRA_IDX
                _lblEdit_6.ForeColor = System.Drawing.Color.DarkViolet

            Case 3  ' immer low?
                b = 5
                _lblEdit_6.ForeColor = System.Drawing.Color.Red
            Case Else
                ' An unknown state shows the raw data in blue, and s < 4 below then skips the bar.
                drinfo = using1S(LG(1469), "?")
                drinfo = drinfo & vbCrLf & using1S("(Data: 0x#)", bStatus)
                _lblEdit_6.ForeColor = System.Drawing.Color.Blue


        End Select

        If s < 4 Then
            ' A yellow label leaves the bar in the default text colour; every other state colours
            ' the bar like the label.
            If _lblEdit_6.ForeColor = System.Drawing.Color.Yellow Then
                _txtEdit_4.ForeColor = System.Drawing.SystemColors.WindowText

            Else : _txtEdit_4.ForeColor = _lblEdit_6.ForeColor
            End If
            ' Scales the level to at most 64 bar characters, e.g. b = 75 gives z = 48.
            Dim z As Integer = (b * 64) \ 100
            _txtEdit_4.Text = StringS("|", z)

        End If

        _lblEdit_6.Height = 64
        _lblEdit_6.Text = drinfo
    End Sub

    Private Function TabPageExists(ByVal xTabPage As TabPage) As Boolean
        ' A name lookup that fails jumps to error1, so the function returns its default False.
        On Error GoTo error1
        Dim zx As String
        zx = Me.TabX.TabPages.Item(xTabPage.Name).Text()
        TabPageExists = True
        Exit Function
error1:
        'nothing to do
    End Function

    Private Sub cmdValidTo_Click()
        ' Opens the modal validity dialog that matches the device type; any other device gets
        ' nothing here.
        If IsAcm3EDevice Then
            Dim validconfigFCopy As New validconfigF
            validconfigFCopy.ShowDialog()
            pause(100)
            validconfigFCopy.Dispose()
            validconfigFCopy = Nothing

        ElseIf IsAcm3FDevice Then
            Dim validconfig2FCopy As New validconfig2F
            validconfig2FCopy.ShowDialog()
            pause(100)
            validconfig2FCopy.Dispose()
            validconfig2FCopy = Nothing
        End If

    End Sub

    Private Sub cmdRFIO_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRFIO.Click
        ' ACM3E and ACM3F devices are routed to the validity dialog instead of the RFIO dialog.
        If IsAcm3EDevice OrElse IsAcm3FDevice Then
            cmdValidTo_Click()
            Exit Sub
        End If

        Dim rfioconfigFCopy As New rfioconfigF
        rfioconfigFCopy.ShowDialog()
        pause(100)
        rfioconfigFCopy.Dispose()
        rfioconfigFCopy = Nothing
    End Sub

    Private Sub DisplayComPorts()
        ' Uses the form's default instance, shown modally and then unloaded.
        comportF.ShowDialog()
        pause(100)
        comportF.Unload()
    End Sub


    'Checks the event mode in the config word (01 = ev mode, 02 = edge mode)
    Private Function Check_EvtXMode() As Boolean
        ' The EPROM address is set before sending, and a failed send makes the whole check return
        ' False.
        dalbevio.Set_EpromAddr(0, -1)

        Dim rs As String = ""
        If Not Send_DalbeVio(ar(6), ar(7), ar(2), _
                    ar(4), ar(8), "4³", -1, 2, False, rs) Then Return False
        Dim newConfZ As String
        ' Reply "01" maps to "F", "02" to "0", and anything else to "1", which means neither mode.
        Select Case rs
            Case "01" : newConfZ = UCase("f")
                ' eev-Konfig
                ToolTip1.SetToolTip(picSF, TTText(Format2(LG(1540), LG(1541))))              'konfiguriert: 18.06.2010

            Case "02" : newConfZ = "0"
                ' edge-Konfig
                ToolTip1.SetToolTip(picSF, TTText(Format2(LG(1540), LG(1542))))             'konfiguriert: 18.06.2010

            Case Else : newConfZ = "1"
        End Select

        'if current SPS-Config does not match, update SPS-Config with current configuration info (4³)
        If Mid(ar(SP_L_IDX), 16, 1) <> newConfZ Then
            ' The Mid statement replaces character 16 in place, and the log is updated only when
            ' that character changed; a failed update returns False.
            Mid(ar(SP_L_IDX), 16, 1) = newConfZ
            If Not DEVICE2.UpdateDxSPEreigLog(device.DeviceNr, ar(SP_L_IDX)) Then Return False
        End If

        picSF.Visible = Not (newConfZ = "1") 'Only show icon in ev or edge mode
        Return True 'Check_EvtXMode
    End Function


End Class
