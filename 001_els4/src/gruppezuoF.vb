' A dialog that lists the time zones in a list view, taking its column headers from another form's
' zone list. Load fills a combo box with the zones, then copies each entry into the list view and
' selects the last one. The UnloadMode field records how the dialog ends: set to loading during
' Load, to user in Shown, to ok or cancel by the buttons, and to unload by Unload. FormClosing
' reads it, so closing the window any other way counts as a cancel.
Imports skctrl4
Imports hlmlib4
Imports hms_datenbank_verwaltung
Imports els4.ELS_4
Imports GeneralTools
Imports CONSTS


Partial Friend Class gruppezuoF
Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Search form for lvZeitzonen; it is handed to Find_lv on each search and released in Unload.
    ''' </summary>
    Dim f1 As findlvF

    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Dim FormLoaded As Boolean 'Flag: Wird verwendet, um festzustellen, ob das Sub Form_Unload bereits ausgeführt wurde


    ''' <summary>
    ''' Does nothing unless Load has run and Disposed has not yet reset the flag; it sets ulUnload
    ''' before Close so FormClosing leaves Tag unchanged.
    ''' </summary>
    Sub Unload()

        If Not FormLoaded Then Exit Sub

        ELS4_FCT.UnloadNewFindLvF(f1)

        pic(2).Image = Nothing
        pic(1).Image = Nothing
        pic(0).Image = Nothing

        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()

    End Sub


    Private Sub cmdEsc_Click(ByVal cmdEventSender As System.Object, ByVal cmdEventArgs As System.EventArgs) Handles cmdEsc.Click

        ' Setting DialogResult closes a dialog shown modally, so Tag and UnloadMode are set first.
        Me.Tag = "cancel"

        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel


    End Sub

    Private Sub cmdOk_Click(ByVal cmdEventSender As System.Object, ByVal cmdEventArgs As System.EventArgs) Handles cmdOk.Click

        Me.Tag = "ok"

        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub


    Private Sub gruppezuoF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Any held modifier disables the shortcut, so Shift+F1 or Ctrl+F1 opens no help.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        Select Case KeyCode

            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(0)

        End Select

    End Sub

    Private Sub gruppezuoF_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown

        ' Only from here on does a close count as a user close in FormClosing.
        UnloadMode = UnloadModeEnum.ulUser

    End Sub

    Private Sub gruppezuoF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim pic_bmp As Bitmap
        Dim j As Integer

        ' Stops a second Load from adding the headers and list items twice.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading

        Me.CenterToParent()

        Me.Text = ELS4_INFO & LG(1088) & "..."

        pic_bmp = els4F.imgSmallIcons.Images(18)
        Me.Icon = IconOfBitmap(pic_bmp)

        'Haeckchen:
        pic(1).Image = els4F.imgLargeIcons.Images(2)

        'Harlekin
        pic(2).Image = els4F.imgLargeIcons.Images(18)



        lvZeitzonen.SmallIcons = els4F.imgSmallIcons

        '------------------------------------------
        'Spaltenueberschriften in lvZeistzonen austauschen:
        Dim lvZ As ctrl_lv
        stammF.LoadForm()                   ' its columns are read here, as gruppeF_Load reads them
        lvZ = stammF.lvZzone

        Dim cHeader As System.Windows.Forms.ColumnHeader
        Dim k As Integer
        For k = 0 To lvZ.ColumnHeaders.Count - 1
            cHeader = lvZ.ColumnHeaders.Item(k)

            lvZeitzonen.ColumnHeaders.Add(cHeader.Text, cHeader.Width, cHeader.TextAlign)

        Next
        ' The first column is set to 181 pixels whatever width was copied from the source.
        lvZeitzonen.ColumnHeaders.Item(0).Width = 181

        '------------------------------------------
        ZEITZONE1.Get_Zeitzonen_cb(-2, cbZzone)

        '------------------------------------------
        'Zeitzonen anzeigen
        With lvZeitzonen

            Dim itmX As System.Windows.Forms.ListViewItem = Nothing

            ' The guard also keeps itmX from being Nothing when it is selected below.
            If cbZzone.ListCount > 0 Then

                Dim li As System.Windows.Forms.ListView.ListViewItemCollection
                li = lvZeitzonen.ListItems

                For j = 0 To cbZzone.ListCount - 1

                    ' Mid is 1-based, so the first five characters are dropped, e.g. a 9-character
                    ' entry keeps only its last 4.
                    itmX = li.Add(Mid(cbZzone.List(j), 6), 2)

                    itmX.SubItems.Add(CStr(cbZzone.ItemData(j)))           'SubItem(2,1)=ZonenNr

                    itmX.Tag = itmX.SubItems(1).Text

                Next j

                ' itmX still holds the last item added, so the last zone ends up selected.
                itmX.Selected = True
                itmX.EnsureVisible()

                'UPGRADE_NOTE: Das Objekt itmX wurde möglicherweise nicht zerstört. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                itmX = Nothing

            End If

        End With
		'------------------------------------------

        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

	End Sub

    Private Sub gruppezuoF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' A close from the title bar or Alt+F4 leaves ulUser set and is turned into a cancel.
        If UnloadMode = UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
            UnloadMode = UnloadModeEnum.ulCancel
        End If

    End Sub

    Private Sub gruppezuoF_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed

        FormLoaded = False

    End Sub


    Private Sub lvZeitzonen_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind

        Call TVLV_FCT.Find_lv(Me, f1, lvZeitzonen, FindNext)

        ' The ByRef flag is set to True after every search, whatever Find_lv found.
        findlvF_loaded = True

    End Sub

End Class
