Imports skctrl4

Friend Class transpondernrF
    Inherits System.Windows.Forms.Form

    Dim TransponderTyp As String
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Dim PtgDeisterTrsp As Boolean

    '''<summary>***** Unload</summary>
    Sub Unload()
        Me.Tag = ""
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    '''<summary>***** transponderNrF_Clear_Fields</summary>
    Private Sub transpondernrF_Clear_Fields()
        txtTrspTyp.Text = ""
        txtTrspNr.Text = ""
        lblInfo.Text = ""        'nur um ev. übereinstimmende Texte, die in Vorbereitung des irrtümlichen Löschens auf MB erscheinen würden, zu leeren. 
        lblTrspNr.Text = ""
    End Sub

    '''<summary>***** cmdEsc_Click</summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click

        Me.Tag = "cancel"
        transpondernrF_Clear_Fields()
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    '''<summary>***** cmdOk_Click</summary>
    'nur für transponderTypen Deister 2 und 3 
    'Tag=ok wenn Cardnr OK
    'TransponderSNR wird gesetzt in LogonsF.instUsrF_Result_Rec
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim TrspNr As String
        Dim intNr As Int32

        TrspNr = Trim(txtTrspNr.Text)

        If TransponderTyp = "0A" Then
            intNr = valHexStrI(TrspNr)
            ' Only 1 to &H7CF6 is accepted for type 0A; anything else becomes -1, the shared
            ' failure marker checked below.
            If intNr < 1 Or intNr > &H7CF6 Then 'keine OCX setzt voraus! (nur bis 1FF6) 
                intNr = -1
            Else
                ' Pads to 8 characters, e.g. intNr = &H1A gives "0000" & "001A" = "0000001A".
                TrspNr = StringS("0", 4) & hex0(intNr, 4)
            End If
        ElseIf PtgDeisterTrsp Then
            'TrspNr-Eingabe erfolgt dezimal
            intNr = valI(TrspNr)
            ' Decimal entry for these types; the upper bound comes from DC.dalbevio.Max_Ptg_CardNr,
            ' not from the field length.
            If intNr < 1 Or intNr > DC.dalbevio.Max_Ptg_CardNr Then
                intNr = -1
            Else
                'transponderCodecheck erfolgt nicht hier, sondern in 'getusermask'
                'das Transponder-Code wird also nach Eingabe des 2.QCODE generiert
                TrspNr = PTG_CUSTOM_DATA & hex0(intNr, 4)
            End If
        Else
            intNr = valHexStrI(TrspNr)
            ' Zero is rejected here as well, so every branch reports failure only through -1.
            If intNr = 0 Then intNr = -1
        End If

        ' On failure the dialog stays open with Tag unchanged, so callers never see "ok" for a
        ' rejected number.
        If intNr = -1 Then
            MsgBox1(LG(405), MsgBoxStyle.Exclamation, "")
            txtTrspNr.Focus()
            Exit Sub
        End If

        Me.Tag = "ok"
        ' The value must be taken before the fields are cleared on the next line, because clearing
        ' empties txtTrspNr.
        stamm.TransponderSNr.Value = str0S(TrspNr, 8) 'TrspNr übernehmen, im Ctrl_Txt_Validate wird direkt auf Transpondernr validiert.
        transpondernrF_Clear_Fields()
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    '''<summary>*****  para_KeyDown</summary>
    Private Sub transpondernrF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Modified keys are skipped, so for example Shift+F1 does not open help.
        If e.Shift Or e.Control Or e.Alt Then Exit Sub  'TASTENKOMBINATIONEN nicht bearbeiten 
        Select Case e.KeyCode
            Case Keys.F1
                els4F.ShowHelpContextID(HelpContextIDEnum._ELS4_hid_ff10_jump00_transpondernr)  'ruft html Helpfile auf
        End Select
        Exit Sub
    End Sub


    '''<summary>*****  para_KeyPress</summary>
    Private Sub transpondernrF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' /////////////////////////////////////////
        ' Form akzeptiert nur ENTER, TAB, BACKSPACE, CTRL X,C,V,A
        '(ESC hier nicht abbrechbar!)
        'entspricht tabulatorverhalten; keycode=0: TAB verzweigt nicht auf den Command-Button OK
        '/////////////////////////////////////////
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Select Case KeyAscii
            Case Keys.Return
                'ENTER Return-Taste, in Textfeldern mit Multiline, Accept = True, CancelButton = CommandButton-Name, AcceptButton = CommandButton-Name
                SendKeys.SendWait("{Tab}")
                pause(100)
                cmdOk_Click(cmdOK, New System.EventArgs())
                ' Stops the Enter character from reaching the focused control.
                e.Handled = True
                Exit Sub
        End Select
        Exit Sub
    End Sub


    '''<summary>*****  transponderNrF_Shown</summary>
    Private Sub transpondernrF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim ImageIndex_ As Int32

        ' The type is read from stamm on every Shown, so a reused dialog follows the current
        ' record.
        TransponderTyp = stamm.TransponderTyp.Value
        txtTrspTyp.Text = TransponderTyp & "."
        Me.Text = Format2(LG(158), stamm.TransponderTypDesc)
        ImageIndex_ = Select_Trsp_Icon(TransponderTyp, False)
        pic.Image = els4F.imgLargeIcons.Images(ImageIndex_)
        'TrspTyp 02/03:  PtgDeister (Idf)
        PtgDeisterTrsp = XXX_PTG_DEVICES And (TransponderTyp = "02" Or TransponderTyp = "03")
        ' Type 0A takes 4 hex digits, PtgDeister types 5 decimal digits, all other types 8 hex
        ' digits.
        If TransponderTyp = "0A" Then
            txtTrspNr.MaxLength = 4
            txtTrspNr.HexLength = 4
            txtTrspNr.KeyCheck = ctrl_txt.KeyCheckEnum.Check_Hex
        ElseIf PtgDeisterTrsp Then
            txtTrspNr.MaxLength = 5       'eingegebene Trspnr ist dezimal 
            txtTrspNr.HexLength = 0        'eingegebene Trspnr ist dezimal 
            txtTrspNr.KeyCheck = ctrl_txt.KeyCheckEnum.Check_Dec
        Else                           'übriges trspTypen
            txtTrspNr.MaxLength = 8      'eingegebene Trspnr ist hex 
            txtTrspNr.HexLength = 8        'eingegebene Trspnr ist hex 
            txtTrspNr.KeyCheck = ctrl_txt.KeyCheckEnum.Check_Hex
        End If

        If PtgDeisterTrsp Then
            lblInfo.Text = LG(521)
            lblTrspNr.Text = LG(12) & " :"
        Else
            ' The Tag values hold the default texts set in Load; they are restored here because
            ' Clear_Fields empties both labels.
            lblInfo.Text = lblInfo.Tag
            lblTrspNr.Text = lblTrspNr.Tag
        End If

        xSetFocus(txtTrspNr, False)

        UnloadMode = UnloadModeEnum.ulUser
    End Sub


    '''<summary>*****  transponderNrF_Load</summary>
    Private Sub transpondernrF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is reset only in Disposed, so this setup runs once per form instance.
        If transpondernrF_loaded Then Exit Sub          'bei erneutem Eintritt (f.e. nach ShowDialog)
        transpondernrF_loaded = True
        UnloadMode = UnloadModeEnum.ulLoading

        Me.CenterToParent()
        Me.Text = LG(158)

        'Label
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Text = ""

        lblInfo.Tag = LG(159)
        lblTrspNr.Tag = LG(160) & " :"

        txtTrspTyp.Text = ""
        txtTrspNr.Text = ""
        txtTrspTyp.Enabled = False

        cmdOK.Text = LG(9)
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub transpondernrF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        transpondernrF_loaded = False
    End Sub


End Class
