' A dialog for writing or removing quadalin.Device_Rechte rows. Each item selected in a second
' list view is paired with each device selected in lvDevices, using the entry picked in
' lvZeitzonen. Load builds the columns and captions, and Shown fills both lists, reading the
' device count from Me.Tag. OK passes the source list, chosen by cmdOk.Tag, to cmdOk_lv2. That
' method commits or rolls back and reports through Me.Tag ("ok"/"cancel"), cmdOk.Tag (changed
' count) and cmdEsc.Tag (skipped count). A nonzero MousePointer doubles as a busy flag, which
' blocks Esc and closing while work runs.
#Region "Imports"
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms

#End Region

Friend Class granteditF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' f1 serves lvDevices and f2 serves lvZeitzonen; Find_lv fills them in the xStartFind handlers
    ''' and Unload releases them.
    ''' </summary>
    Private f1 As findlvF                                                       ' findF1
    Private f2 As findlvF                                                       ' findF2
#Region "Form_Handling"

    ''' <summary>
    ''' FormClosing treats ulUser as a plain user close and marks it as a cancel; every other path
    ''' sets its own mode first.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser

    Private FormMousePtr As Integer
    ''' <summary>
    ''' Guards Load and Unload against running twice; Disposed resets it.
    ''' </summary>
    Private FormLoaded As Boolean


    ''' <summary>
    ''' Clears cmdOk.Tag so neither the mode string nor a stale count survives, and sets ulUnload
    ''' before Close so FormClosing leaves Me.Tag alone.
    ''' </summary>
    Sub Unload()

        ' do not unload forms twice
        If FormLoaded = False Then Exit Sub

        lvZeitzonen.Clear(True)
        lvDevices.Clear(True)
        UnloadNewFindLvF(f1)                                            ' dispose findF1
        UnloadNewFindLvF(f2)                                            ' dispose findF2

        cmdOk.Tag = ""
        UnloadMode = UnloadModeEnum.ulUnload

        ' -> Form_Unload
        Me.Close()

    End Sub

    ''' <summary>
    ''' Only 0, 11 and 13 are accepted; any other value raises error 5. Any value other than 0 means
    ''' the form is busy.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value

            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' handle unknown mousepointer as an error
                    Err.Raise(5)

            End Select
        End Set
    End Property



    ''' <summary>
    ''' KeyOffset is where StammNr starts in each lv2 item Name. Any failure sets Cancel, leaves
    ''' both loops and rolls back everything done in this run.
    ''' </summary>
    Private Sub cmdOk_lv2(ByVal lv2 As skctrl4.ctrl_lv, ByVal KeyOffset As Integer, ByVal RefreshStamm As Boolean)

        Dim Cancel As Boolean
        Dim AnzTeileges As Integer
        Dim AnzTeileRefreshed As Integer
        Dim newgueltig As Boolean
        Dim gelöscht, eingefügt, geändert As Boolean
        Dim TeilegesProz As Integer
        Dim SetTeilAnz As Integer
        Dim f As String
        Dim zid, akt, dummy As String
        Dim aktProz, StammNr As Integer
        Dim updateFlag, vvalid As Boolean
        Dim iv1, iv2, ZonenNr, StammAnz, SetZonenNr As Integer
        Dim lvi1, lvi2 As System.Windows.Forms.ListViewItem
        Dim CancelMultiTrp() As Boolean
        Dim warningmsg As String


        ' Total pairs for the progress figure, e.g. 3 items × 4 devices = 12. When either count is
        ' 0 the loops never run, so the division below is never reached.
        AnzTeileges = lv2.SelectCount * lvDevices.SelectCount

        ' "---" is the first entry Shown adds; choosing it makes SetZonenNr 0, which switches the
        ' loop to deleting.
        If CStr(lvZeitzonen.SelectedItem.Tag) = "---" Then
            SetZonenNr = 0
        Else
            SetZonenNr = valI(lvZeitzonen.SelectedItem.Tag)
        End If

        f = "quadalin.Device_Rechte"
        zid = "ZeitzonenNr"

        ' One slot per selected device, addressed by iv2 starting at 1, so each device uses the
        ' same slot for every item of lv2; MaxI keeps slot 1 present.
        ReDim CancelMultiTrp(MaxI(1, lvDevices.SelectCount))

        lblInfo.Text = using1I("( # % )", TeilegesProz)
        lblInfo.Refresh()

        For iv1 = 0 To lv2.SelectCount - 1
            lvi1 = lv2.SelectedItems(iv1)
            ' Items whose Name has "FF" at positions 3–4 are skipped only when setting; they are
            ' counted in StammAnz, which ends up in cmdEsc.Tag.
            akt = Mid(lvi1.Name, 3, 2)

            If akt = "FF" And SetZonenNr > 0 Then
                incrI(StammAnz, 1)
            Else
                StammNr = valI(Mid(lvi1.Name, KeyOffset))

                iv2 = 0
                For iv1b As Integer = 0 To lvDevices.SelectCount - 1
                    lvi2 = lvDevices.SelectedItems(iv1b)

                    incrI(iv2, 1)
                    ZonenNr = valI(lvi2.Tag)

                    updateFlag = False
                    ' lvi2.Tag is the xdevice index stored by Shown. The where clause selects the
                    ' stored ZeitzonenNr for this StammNr/DeviceNr pair.
                    warningmsg = "where StammNr=" & StammNr & " and DeviceNr=" & xdevice(ZonenNr).DeviceNr

                    dummy = Get_Field(f, zid, warningmsg, Cancel, False)
                    ' Exit For here leaves only the device loop; the check after Next iv1b leaves
                    ' the outer loop too.
                    If Cancel Then Exit For

                    vvalid = Check_Stamm_Gueltig(StammNr, Cancel)
                    If Cancel Then Exit For
                    If SetZonenNr > 0 Then
                        ' An empty result means no stored value, so Check_MaxTransponder decides.
                        ' Otherwise the row is rewritten only if the value differs: stored 3 with
                        ' selection 3 does nothing, stored 2 with selection 3 changes it.
                        If dummy = "" Then
                            newgueltig = Check_MaxTransponder(xdevice(ZonenNr).DeviceNr, StammNr, CancelMultiTrp(iv2))
                        Else
                            newgueltig = (valI(dummy) <> SetZonenNr)
                        End If
                        If newgueltig Then
                            If Not Insert_Device_Rechte(StammNr, xdevice(ZonenNr).DeviceNr, SetZonenNr, _
                                            bediener, xdevice(ZonenNr).DeviceMndt, False, True, vvalid, False, eingefügt, geändert) Then

                                Cancel = True
                                Exit For
                            End If
                            ' A pair counts only when the insert reports a real insert or change.
                            If eingefügt Or geändert Then
                                incrI(SetTeilAnz, 1)
                                updateFlag = True
                            End If
                        End If
                    Else
                        ' Delete mode only touches pairs that already have a stored value.
                        newgueltig = (dummy <> "")
                        If newgueltig Then
                            If Not Delete_Device_Rechte(StammNr, xdevice(ZonenNr).DeviceNr, bediener, xdevice(ZonenNr).DeviceMndt, False, vvalid, True, False, gelöscht) Then
                                Cancel = True
                                Exit For
                            End If
                            incrI(SetTeilAnz, 1)
                            updateFlag = True
                        End If
                    End If

                    ' A pair that changed updates its stamm record, and its row in els4F.lv2 when
                    ' RefreshStamm is set.
                    If updateFlag Then
                        Update_StammAenderung(StammNr, bediener, False)
                        If RefreshStamm Then Refresh_Stamm_lv12(Nothing, lvi1, StammNr, False)
                    End If

                    ' teileGes_Proz anzeigen
                    incrI(AnzTeileRefreshed, 1)
                    ' Integer percent, e.g. 5 of 12 pairs gives 500 \ 12 = 41. The label is
                    ' redrawn only when the whole percent changes; otherwise DoEvents keeps the
                    ' window responsive.
                    aktProz = (AnzTeileRefreshed * 100) \ AnzTeileges
                    If aktProz <> TeilegesProz Then
                        TeilegesProz = aktProz
                        lblInfo.Text = using1I("( # % )", TeilegesProz)
                        lblInfo.Refresh()
                        pause(30)
                    Else
                        DoEvents(False)
                    End If
                Next iv1b
                If Cancel Then Exit For
            End If
        Next iv1

        Erase CancelMultiTrp
        If Cancel Then
            Rollback()
            Me.Tag = "cancel"
            Exit Sub
        End If

        Me.Tag = "ok"
        ' Commit runs only if something changed; a failed commit is rolled back and reported as
        ' "cancel".
        If SetTeilAnz > 0 Then
            If Not Commit() Then
                Rollback()
                Me.Tag = "cancel"
                Exit Sub
            End If
        End If

        cmdOk.Tag = CStr(SetTeilAnz)
        cmdEsc.Tag = CStr(StammAnz)

    End Sub

#End Region

#Region "Button_Click"
    ''' <summary>
    ''' While busy, DialogResult None keeps the dialog open.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If MousePointer <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            Me.Tag = "cancel"
            UnloadMode = UnloadModeEnum.ulCancel
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Needs a lvZeitzonen selection. DialogResult is OK even when cmdOk_lv2 cancelled, so callers
    ''' must read Me.Tag.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        If lvZeitzonen.SelectedItem Is Nothing Then
            BeepZ()
            lvZeitzonen.Focus()
            Exit Sub
        End If
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        cmdEsc.Enabled = False

        ' "Key_Stamms" uses els4F.lv2 with key offset 6 and refreshes its rows; anything else uses
        ' cardshowF.lvCardShow with offset 15. cmdOk_lv2 then overwrites cmdOk.Tag with the count.
        If CStr(cmdOk.Tag) = "Key_Stamms" Then
            cmdOk_lv2(els4F.lv2, 6, True)
        Else
            cmdOk_lv2(cardshowF.lvCardShow, 15, False)
        End If

        System.Windows.Forms.Application.DoEvents()
        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Selects every device and scrolls to the last one.
    ''' </summary>
    Private Sub cmdSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetAll.Click
        Dim nummern As Integer

        With lvDevices
            .SelectAll()
            nummern = .ListItems.Count

            If nummern > 0 Then

                .ListItems.Item(nummern - 1).EnsureVisible()
                .ListItems.Item(nummern - 1).Focused = True
            End If
        End With

    End Sub

    ''' <summary>
    ''' Clears the device selection and scrolls back to the first one.
    ''' </summary>
    Private Sub cmdUnSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnSetAll.Click
        Dim nummern As Integer

        With lvDevices
            .UnSelectAll()
            nummern = .ListItems.Count

            If nummern > 0 Then
                .ListItems.Item(0).EnsureVisible()
                .ListItems.Item(0).Focused = True
            End If
        End With

    End Sub

#End Region

#Region "Form_Events"

    ''' <summary>
    ''' F1 opens help only when no Shift, Ctrl or Alt is held.
    ''' </summary>
    Private Sub granteditF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1 ' HELP
                els4F.ShowHelpContextID(0)

        End Select
    End Sub

    ''' <summary>
    ''' Skips refilling when Shown fires while a find dialog is active.
    ''' </summary>
    Private Sub granteditF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown

        If findF_Active Then Exit Sub           ' shown event hapend inside selecting item
        MousePointer = 11
        Me.Refresh()

        Dim i As Integer
        Dim lvi As System.Windows.Forms.ListViewItem
        Dim IdxSps As Integer
        Dim SetDeviceNrs As Integer
        Dim SelectAll As Boolean

        ' init lvDevices
        SetDeviceNrs = valI(Me.Tag)
        ' Me.Tag "7" lists and selects devices 1–7; "12" lists 12 and selects none unless
        ' lvDevices.Tag is "1".
        SelectAll = (SetDeviceNrs < 10) Or (CStr(lvDevices.Tag) = "1")
        With lvDevices
            For i = 1 To SetDeviceNrs
                IdxSps = IconIdx_Device(xdevice(i).DeviceTyp.Value)
                lvi = lvDevices.ListItems.Add(xdevice(i).DeviceDesc, IdxSps)
                lvi.Tag = CStr(i)
                lvi.SubItems.Add(xdevice(i).LeserNr)
                lvi.SubItems.Add(CStr(xdevice(i).DeviceNr))
            Next i
        End With

        If SelectAll Then cmdSetAll_Click(cmdSetAll, New System.EventArgs())

        ' Zeitzonen eintragen
        Get_Zeitzonen_cb(-2, cbZzone)

        ' The delete entry comes first, tagged "---". Each cbZzone entry follows, with its item
        ' data as tag, and the last one receives focus.
        With lvZeitzonen.ListItems
            lvi = .Add(LG(540), 9)  ' lösch-symbol
            lvi.SubItems.Add("---")
            lvi.Tag = lvi.SubItems(1).Text

            If cbZzone.ListCount > 0 Then
                For i = 1 To cbZzone.ListCount
                    ' Mid from position 6 drops the first five characters of the combo text.
                    lvi = .Add(Mid(cbZzone.List(i - 1), 6), 2)  ' clock-symbol
                    lvi.SubItems.Add(VB6.GetItemData(cbZzone, i - 1))
                    lvi.Tag = lvi.SubItems(1).Text
                    If i = cbZzone.Items.Count Then
                        xSetFocused(lvi, True)
                    End If
                Next
            End If
        End With

        cmdEsc.Enabled = True

        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulUser

    End Sub

    ''' <summary>
    ''' Esc stays disabled until Shown finishes filling the lists.
    ''' </summary>
    Private Sub granteditF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Return if form was loaded already
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = UnloadModeEnum.ulLoading

        Me.CenterToParent() ' center this form

        Dim titel As String
        ' Zeitplan
        titel = LG(380)

        ' "Änderung von zeit &: ("
        Me.Text = using1S(LG(607), titel)

        With lvDevices
            .SmallIcons = els4F.imgSmallIcons
            .ColumnHeaders.Add(LG(255), 140)
            ' Width is the larger of 80 and LeserNrLen × 7, e.g. LeserNrLen 15 gives 105.
            .ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(169), 50, System.Windows.Forms.HorizontalAlignment.Center)
            .FitColumnWidth0(0, 140)
        End With

        With lvZeitzonen
            .SmallIcons = els4F.imgSmallIcons
            .ColumnHeaders.Add(LG(149), 180)
            .ColumnHeaders.Add(LG(539), 47, System.Windows.Forms.HorizontalAlignment.Center)
            .FitColumnWidth0(0, 180)
        End With

        lblInfo.Text = LG(608)

        cmdUnSetAll.Text = LG(7)
        cmdSetAll.Text = LG(8)
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)
        'Disable for this form.
        cmdEsc.Enabled = False

    End Sub

    ''' <summary>
    ''' Closing is refused while busy; a plain user close is recorded as "cancel".
    ''' </summary>
    Private Sub granteditF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If MousePointer <> 0 Then
            eventArgs.Cancel = True
            Exit Sub
        End If
        If Me.UnloadMode = UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
        End If

    End Sub

#End Region

    Private Sub granteditF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' Both find handlers report findlvF_loaded as True after Find_lv runs.
    ''' </summary>
    Private Sub lvDevices_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvDevices.xStartFind
        Find_lv(Me, f1, lvDevices, FindNext)
        findlvF_loaded = True
    End Sub

    Private Sub lvZeitzonen_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind
        Find_lv(Me, f2, lvZeitzonen, FindNext)
        findlvF_loaded = True
    End Sub
End Class
