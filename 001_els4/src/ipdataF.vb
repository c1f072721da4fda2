''' <summary>
''' Dialog that edits a device's IPv4 address, subnet mask and gateway. Load fills the three text
''' boxes from ELS_4.device and marks the form Tag "cancel". OK validates each field and rewrites it
''' through IpToLong/LongToIP, resolving a hostname with Get_RemoteIP. When the address differs from
''' IPv4_Addr, it asks LINE1 whether another device already uses it, and only then sets Tag "ok" and
''' DialogResult OK. MousePointer doubles as a busy flag: while it is nonzero, OK and Esc clicks are
''' ignored, and UnloadMode records why the form is closing.
''' </summary>
Friend Class ipdataF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only when the resolved address differs from this value does OK run the duplicate-address
    ''' check.
    ''' </summary>
    Public IPv4_Addr As String

    ''' <summary>
    ''' Set to ulLoading in Load, ulUser once shown, and ulOk, ulCancel or ulUnload by the buttons
    ''' and Unload.
    ''' </summary>
    Dim UnloadMode As ELS4.CONSTS.UnloadModeEnum = ELS4.CONSTS.UnloadModeEnum.ulUser
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Set on the first Load and cleared on Disposed; it stops Load from running twice and makes
    ''' Unload do nothing before the form has loaded.
    ''' </summary>
    Dim FormLoaded As Boolean

    Public Sub Unload()
        If Not FormLoaded Then Return

        UnloadMode = ELS4.CONSTS.UnloadModeEnum.ulUnload

        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps cursor codes 0 (default), 11 (wait) and 13 (app starting); any other value raises error
    ''' 5. A nonzero value means the OK handler is still working.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value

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

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                                          Handles cmdEsc.Click
        ' While busy, resetting DialogResult to None keeps this click from closing the dialog.
        If (Me.MousePointer <> 0) Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If

        UnloadMode = ELS4.CONSTS.UnloadModeEnum.ulCancel

        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                                         Handles cmdOk.Click

        Dim s As String
        Dim sIPAddr_Active As String
        Dim newIP_done As Boolean
        Dim DeviceNr As Integer
        Dim SocketNr As Integer
        Dim rc As Boolean
        Dim bError As Boolean = False

        If (Me.MousePointer <> 0) Then Return

        ' Every path below ends at Exit_cmdOk_Click, which puts the pointer back to 0 so the
        ' buttons respond again.
        Me.MousePointer = 11

        Dim ipFct As New IP_FCT

        ' IP-Adresse
        s = DATABASE.CheckSql(txtIPAddr.Text, True)
        ' An empty result from CheckSql is treated as invalid input.
        If (s = "") Then
            ' Error "Ungültige Eingabe!"
            ELS4_FCT.xSetFocus(txtIPAddr, False)
            ELS4_FCT.BeepZ()
            GoTo Exit_cmdOk_Click
        End If

        If (ipFct.IsIpAddr(s)) Then
            ' IP-Adresse ok
            sIPAddr_Active = ipFct.LongToIP(ipFct.IpToLong(s))
            txtIPAddr.Text = sIPAddr_Active

        ElseIf (ipFct.IsInvalidHostname(s)) OrElse (ipFct.IsIncompleteIpAddr(s)) Then
            ELS4_FCT.xSetFocus(txtIPAddr, False)
            ELS4_FCT.BeepZ()
            GoTo Exit_cmdOk_Click

        Else
            ' using hostname

            ' Check
            sIPAddr_Active = ipFct.Get_RemoteIP(s, 0)
            If (sIPAddr_Active = "") Then
                LINE1.Display_HostnameErrorMsg(s, True)
                ELS4_FCT.xSetFocus(txtIPAddr, False)
                ELS4_FCT.BeepZ()
                GoTo Exit_cmdOk_Click
            End If

            newIP_done = True
        End If

        ' Subnettmaske
        s = txtIPMask.Text
        If (s = "") Then
            ' Error "Ungültige Eingabe!"
            ELS4_FCT.xSetFocus(txtIPMask, False)
            ELS4_FCT.BeepZ()
            GoTo Exit_cmdOk_Click
        End If
        If ipFct.IsIpAddr(s) = False Then
            ' Error "Ungültige Eingabe!"
            ELS4_FCT.xSetFocus(txtIPMask, False)
            ELS4_FCT.BeepZ()
            GoTo Exit_cmdOk_Click
        End If
        s = ipFct.LongToIP(ipFct.IpToLong(s))
        txtIPMask.Text = s

        ' Gateway
        s = txtGateway.Text
        If (s = "") Then
            ' Error "Ungültige Eingabe!"
            ELS4_FCT.xSetFocus(txtGateway, False)
            ELS4_FCT.BeepZ()
            GoTo Exit_cmdOk_Click
        End If
        If ipFct.IsIpAddr(s) = False Then
            ' Error "Ungültige Eingabe!"
            ELS4_FCT.xSetFocus(txtGateway, False)
            ELS4_FCT.BeepZ()
            GoTo Exit_cmdOk_Click
        End If
        s = ipFct.LongToIP(ipFct.IpToLong(s))
        txtGateway.Text = s

        ' IP-Adresse checken
        If (sIPAddr_Active <> IPv4_Addr) Then
            ' A True result means the address is already in use. DeviceNr and SocketNr are read
            ' afterwards as the device and socket holding it, and bError aborts without closing.
            rc = LINE1.CheckForDoubleIPAddress(sIPAddr_Active, ELS_4.device.DeviceNr, _
                                  DeviceNr, SocketNr, bError)
            If (bError) Then GoTo Exit_cmdOk_Click

            If (rc = False) Then
                ' For a hostname with no hit on its resolved address, the check is repeated with
                ' the hostname text itself. sIPAddr_Active then holds that text, which the message
                ' below shows beside it.
                If (newIP_done) Then
                    sIPAddr_Active = txtIPAddr.Text
                    rc = LINE1.CheckForDoubleIPAddress(sIPAddr_Active, ELS_4.device.DeviceNr, _
                                                  DeviceNr, SocketNr, bError)
                    If (bError) Then GoTo Exit_cmdOk_Click
                End If
            End If

            If (rc) Then
                ' Make sure if it's re-used by this Slave
                Dim SocketCount As Integer

                ' Reads the DX_S0 column of the current device's row as its socket count.
                SocketCount = ELS_4.Get_Result("quadalin.Devices", "DX_S0", _
                                    DEVICE2.WhereDeviceNr(ELS_4.device.DeviceNr), _
                                    bError)
                If (bError) Then GoTo Exit_cmdOk_Click

                Dim IsSlaveOfTouch As Boolean
                IsSlaveOfTouch = (ELS_4.device.DeviceTyp.Value = "16")

                Dim DoOK As Boolean = False

                ' And binds tighter than Or, so this reads SocketCount = 2 Or (SocketCount = 3 And
                ' touch slave). For example, count 3 with device type "16" always warns. Count 3
                ' on another type accepts the conflict only when it is on socket 3.
                If (SocketCount = 2 Or SocketCount = 3 And IsSlaveOfTouch = True) Then
                    ' DoOK stays False

                ElseIf (SocketCount = 1) Then
                    DoOK = (SocketNr = 1)

                ElseIf (SocketCount = 3) Then
                    DoOK = (SocketNr = 3)

                ElseIf (SocketCount = 4) AndAlso (ELS_4.RFNM_eXtendedDevices) Then
                    DoOK = (SocketNr = 4)
                End If

                ' The warning is shown either way. Outside debug mode OK is aborted and the dialog
                ' stays open.
                If (DoOK = False) Then
                    ELS4_FCT.xSetFocus(txtIPAddr, False)
                    If (newIP_done) Then
                        s = ELS_4.LG(209) & ": " & sIPAddr_Active & " (" & txtIPAddr.Text & ")"
                    Else
                        s = ELS_4.LG(209) & ": " & sIPAddr_Active
                    End If

                    ' Error "IP-Nummer bereits vergeben \n (%1)"
                    s = ELS4_FCT.using1S(ELS_4.LG(178), s) & vbNewLine

                    ' (%1)
                    s = s & "(" & DEVICE1.Get_LeserName20(DeviceNr) & ")" & vbNewLine & vbNewLine

                    ' Wollen Sie den Vorgang trotzdem fortsetzen?
                    s = s & ELS_4.LG(405)

                    Call ELS4_FCT.MsgBox1(s, MsgBoxStyle.Exclamation, "")

                    If (ELS_4.DO_DEBUGMODE) Then
                        ' INFO:!
                        s = "INFO: " & _
                        "Continued, because DebugMode.!"

                        Call ELS4_FCT.MsgBox1(s, MsgBoxStyle.Information, "")
                    Else
                        GoTo Exit_cmdOk_Click
                    End If
                End If
            End If
        End If

        ' Load set this to "cancel", so only a fully validated OK leaves "ok".
        Me.Tag = "ok"

        UnloadMode = ELS4.CONSTS.UnloadModeEnum.ulOk

        Me.DialogResult = Windows.Forms.DialogResult.OK

Exit_cmdOk_Click:
        ipFct = Nothing

        ' Restores the default cursor and clears the busy state for both the success and the error
        ' paths.
        Me.MousePointer = 0

    End Sub

    Private Sub ipdataF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                                                                           Handles Me.KeyDown
        ' F1 für Anwender nicht unterdrücken.
        If (e.Shift) Or (e.Control) Or (e.Alt) Then Return

        ' Key presses with Shift, Ctrl or Alt are ignored above. Plain F1 opens help context 0.
        Select Case e.KeyCode
            Case Keys.F1
                ' F1=Help
                Call els4F.ShowHelpContextID(0)
        End Select

    End Sub

    Private Sub ipdataF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Ends the ulLoading phase set in Load.
        UnloadMode = ELS4.CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub ipdataF_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                                               Handles Me.Load
        If (FormLoaded = True) Then Return
        FormLoaded = True

        UnloadMode = ELS4.CONSTS.UnloadModeEnum.ulLoading

        Call Me.CenterToParent()

        ' Text
        Me.Text = ELS_4.LG(1331) & " ..."

        Me.Tag = "cancel"

        frmIP.Text = ""

        lblIPAddr.Text = ELS_4.LG(209) & " :"
        lblIPMask.Text = ELS_4.LG(1301) & " :"
        lblGateway.Text = ELS_4.LG(1302) & " :"

        ' Each text box keeps the device's stored value in its Tag as well as its Text.
        txtIPAddr.Tag = ELS_4.device.IP_Adresse
        txtIPMask.Tag = ELS_4.device.IP_SubnetMask
        txtGateway.Tag = ELS_4.device.IP_Gateway
        txtIPAddr.Text = CStr(txtIPAddr.Tag)
        txtIPMask.Text = CStr(txtIPMask.Tag)
        txtGateway.Text = CStr(txtGateway.Tag)

        cmdOk.Text = ELS_4.LG(9)
        cmdEsc.Text = ELS_4.LG(10)

    End Sub

    Private Sub ipdataF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                                           Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
