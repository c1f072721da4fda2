' Handles the picture storage of this person record dialog, the copy and paste of card fields,
' group assignments, access zones and picture between records, and the buttons that open helper
' dialogs. Insert_PicUser turns the picture into hex text and writes it in chunks inside one
' transaction that it commits itself; given "-", it only deletes the stored picture. cmdCopy_Click
' fills the shared arrays arX, grX and zuX and a temp picture file for the session. cmdPaste_Click
' reads these back and replays the differences through the form's own assignment button handlers,
' so copy must come first. Activating and Deactivating make some handlers ignore events while the
' form loads or unloads, and paste sets ExecutingPaste while it runs.
Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Valid_Picture is cleared at the start of every paste; Deactivating makes the mandant and
    ''' chkSetToFF handlers return at once.
    ''' </summary>
    Private Valid_Picture As Boolean : Private Deactivating As Boolean


    ''' <summary>
    ''' Replaces the picture stored for StammNr and returns True only after Commit succeeds; any
    ''' failing statement rolls back and returns False. A filename of "-" skips all file work and
    ''' only deletes existing rows. Otherwise the image comes from the file itself when it opens and
    ''' is at most 32768 bytes, else from what picUser currently shows, rendered into a temp file.
    ''' </summary>
    Private Function Insert_PicUser(ByVal StammNr As Integer, ByVal filename As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim maxstrlen As Integer, HilfsLen As Integer
        Dim halblen As Integer, halblen2 As Integer, b As Byte
        Dim kpl As Boolean, Wort As String
        Dim Found As Boolean, rowsFound As Integer
        Dim PicLen As Integer, j As Integer
        Dim v As String, BinData() As Byte, XRetV As Boolean
        Dim Deleted As Boolean
        Dim aa As String, rowX As Integer, fldX As Integer
        Dim Feld As String
        Dim Er As String, ret As Integer
        Dim erg() As String, ergX(,) As String
        Dim bm As String, Bedingung As String, w As Integer
        Dim tbl As String, fld As String
        Dim rowsX As Integer

        Insert_PicUser = False : v = ""

        ' Delete-only mode: the jump skips reading any image and goes straight to the lookup of
        ' existing rows.
        XRetV = (filename = "-")
        If XRetV Then ReDim BinData(0) : GoTo h0

        ' Each hex row holds maxstrlen characters, which is halblen bytes. HilfsLen is the row
        ' count needed for the 32768-byte limit: 32768/3000 rounds up to 11, and 32768/4096 is
        ' exactly 8.
        If USE_MSSQL Or USE_FBSQL Then
            maxstrlen = 6000 : HilfsLen = 11
        Else
            maxstrlen = 8192 : HilfsLen = 8
        End If
        halblen = maxstrlen \ 2

        ' The file is opened only to measure it; an open error, a size above 32768 bytes or the
        ' word "clipboard" leaves v empty, so the displayed picture is used instead.
        If filename <> "clipboard" Then
            w = FreeFile()
            On Error Resume Next
            FileOpen(w, filename, OpenMode.Binary)
            ret = Err.Number : Er = "<" & Err.Description & ">"
            On Error GoTo 0
            If ret = 0 Then
                PicLen = CInt(LOF(w)) : FileClose(w)
                If PicLen <= 32768 Then v = filename
            End If
        End If
        If v = "" Then
            ' Renders picUser as drawn on screen and turns the system Control colour transparent
            ' so the background is not stored. The result is saved to a temp file for the session,
            ' and that path is then read like any other file.
            Dim r As New Rectangle : r.Size = picUser.Size
            Dim bmp As New Bitmap(picUser.Width, picUser.Height)
            picUser.DrawToBitmap(bmp, r)
            bmp.MakeTransparent(System.Drawing.SystemColors.Control)
            picUser.Image = New Bitmap(bmp)
            bmp.Dispose()
            v = AppDir & TS_SESSION_ID & "PicData1.$$$"
            picUser.Image.Save(Replace(v, "\", "/"))   ' GDI+ (libgdiplus) takes no "\" path
        End If
        ' Whichever file was chosen is measured again, because the rendered bitmap can also exceed
        ' 32768 bytes; that case is refused with a message before anything changes in the
        ' database.
        w = FreeFile()
        FileOpen(w, v, OpenMode.Binary)
        PicLen = CInt(LOF(w))
        If PicLen > 32768 Then
            FileClose(w)
            MsgBox1(lg(503) & vbCrLf & lg(504), MsgBoxStyle.Exclamation, "") '' "Bildergröße zu groß !"
            GoTo ende
        End If
        ReDim BinData(PicLen - 1)
        FileGet_bArray(w, BinData)
        FileClose(w)

h0: '-----------------------------------------------------------------------
        ' Looks for an existing header row of this StammNr; a failed lookup aborts before anything
        ' is deleted.
        Bedingung = "where StammNr=" & CStr(StammNr)
        tbl = "quadalin.Stamm_PicData" : fld = "StammNr" : bm = ""
        rowsX = 1 : fldX = 1 : ReDim ergX(rowsX, fldX)
        If Not ReadXRowsXFields(tbl, fld, Bedingung, bm, fldX, rowsX, ergX, 100, rowsFound, Found, 0, 0) Then ergX = Nothing : BinData = Nothing : GoTo ende
        ' An existing picture is deleted first. The card name and mandant number go with the
        ' delete only in delete-only mode; on a replace they are empty and -1, and the mandant
        ' number goes with the first chunk below instead.
        If rowsFound > 0 Then
            If XRetV Then
                v = Get_KartenName20(StammNr)
                w = MandantNr
            Else
                v = "" : w = -1
            End If
            aa = "delete from " & tbl & " where StammNr=" & CStr(StammNr)
            If Not SQL_ExecDeleteStatement(TBL_BILDDATEN, "", v, aa, 100, Deleted, bediener, w, False) Then ergX = Nothing : BinData = Nothing : GoTo ende
        End If
        ergX = Nothing
        ' In delete-only mode nothing is written and the delete is committed at once.
        If XRetV Then GoTo 2222
        ' Each erg row starts as the "0" fill from StringS, and each byte is written as two hex
        ' digits at fldX. Byte 0 writes nothing and keeps "00". Bytes 1 to 15 give a single digit,
        ' which is written into the second position, so 10 becomes "0A" while 200 becomes "C8".
        ' erg is used 1-based.
        ReDim erg(HilfsLen) : rowX = 1 : fldX = 1 : erg(rowX) = StringS("0", maxstrlen)
        For j = 1 To PicLen : b = BinData(j - 1)
            Select Case b
                Case 0 'Kein unsichtbares Zeichen in einem String !
                Case 1 To 15
                    Mid$(erg(rowX), fldX + 1, 1) = Hex(b)
                Case Else
                    Mid$(erg(rowX), fldX, 2) = Hex(b)
            End Select
            ' A new row starts after every halblen bytes, but not after the last byte, so a
            ' picture of exactly 6000 bytes on MS SQL fills two rows and leaves fldX at 6001.
            If j Mod halblen = 0 AndAlso j < PicLen Then rowX = rowX + 1 : erg(rowX) = StringS("0", maxstrlen) : fldX = 1 Else fldX = fldX + 2
        Next j
        ' halblen2 is the hex length of the last row. For example, 7000 bytes on MS SQL fill rows
        ' of 3000, 3000 and 1000 bytes, fldX ends at 2001, and halblen2 is 2000.
        halblen2 = fldX - 1

        BinData = Nothing

        ' The header row keeps the file name through EncloseOrNull, the byte length, the change
        ' time and the user; the mandant number goes with it only when no picture existed before.
        fld = " (StammNr,PicFile_Name,PicFile_Len,LetzteAenderung_am,LetzteAenderung_von) "
        Feld = CStr(StammNr) & ","
        Feld = Feld & EncloseOrNull(filename) & ","
        Feld = Feld & CStr(PicLen) & ",now(*)," & AddHk(bediener)

        v = Get_KartenName20(StammNr)
        aa = "insert into " & tbl & fld & "values(" & Feld & ")"
        If rowsFound > 0 Then w = -1 Else w = MandantNr
        If Not SQL_ExecInsertStatement(TBL_BILDDATEN, "", v, aa, 0, Deleted, Bediener, w, False) Then Rollback() : GoTo ende

        ' kpl is True when the last row is full, as with 6000 bytes on MS SQL; then the whole row
        ' is written, otherwise only its first halblen2 characters.
        kpl = (PicLen Mod halblen = 0)

        ' MS SQL and Firebird store each hex row as its own Stamm_PicDataX row, keyed by StammNr
        ' and the sequence number 1, 2 and so on. Other databases write each row into column
        ' picdata_ plus str0 of the row number on the header row just inserted.
        If USE_MSSQL Or USE_FBSQL Then
            'pic_loop1
            tbl = "quadalin.Stamm_PicDataX"
            For fldX = 1 To rowX
                Feld = CStr(StammNr) & "," & CStr(fldX) & ","
                If fldX = rowX And Not kpl Then
                    Feld = Feld & AddHk(Mid$(erg(fldX), 1, halblen2))
                Else
                    Feld = Feld & AddHk(erg(fldX))
                End If
                aa = using2S("insert into # values (#)", tbl, Feld)
                ' Exactly one statement per save carries the mandant number: the header when the
                ' picture is new, or this first chunk when an old one was replaced.
                If fldX = 1 Then
                    If rowsFound > 0 Then w = MandantNr Else w = -1
                Else
                    w = -1
                End If
                If Not SQL_ExecInsertStatement(TBL_BILDDATEN, "", v, aa, 0, Deleted, Bediener, w, False) Then Rollback() : GoTo ende
            Next fldX
        Else
            'pic_loop1
            For fldX = 1 To rowX
                If fldX = rowX And kpl = False Then
                    Feld = using2S("picdata_#='#'", str0(fldX, 2), Mid$(erg(fldX), 1, halblen2))
                Else
                    Feld = using2S("picdata_#='#'", str0(fldX, 2), erg(fldX))
                End If
                aa = using2S("update # set # ", tbl, Feld)
                ' The updates target the header row through this where clause, so the header
                ' insert above must have succeeded first.
                Wort = "where StammNr=" & CStr(StammNr)
                aa = aa & Wort
                If fldX = 1 Then
                    If rowsFound > 0 Then w = MandantNr Else w = -1
                Else
                    w = -1
                End If
                If Not SQL_ExecUpdateStatement(TBL_BILDDATEN, "", v, aa, 0, Deleted, bediener, w, False) Then Rollback() : GoTo ende
            Next fldX
        End If

2222:
        ' The deletes, the header and every chunk become visible together; a failed commit is
        ' rolled back.
        If Not Commit() Then Rollback() : GoTo ende
        Insert_PicUser = True : GoTo ende

ende:
        erg = Nothing
    End Function

    ''' <summary>
    ''' Reloads the device and group rights for StammNr when the mandant changes, except while the
    ''' form is activating or deactivating.
    ''' </summary>
    Private Sub cbMandant_ClickX() Handles cbMandant.ClickX
        If Activating Or Deactivating Then Exit Sub
        Get_Device_Rechte_All(StammNr) : Get_Gruppen_Rechte_All(StammNr)
    End Sub

    Private Sub chkGesperrt_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkGesperrt.CheckStateChanged
        picGesperrt.Visible = (chkGesperrt.CheckState = CheckState.Checked)
        ' During activation the initial state is only kept in Tag. A later user change checks the
        ' blocked and validity state again and disables the print and Hitag check buttons.
        If Activating Then
            chkGesperrt.Tag = CStr(chkGesperrt.CheckState) : Exit Sub
        End If
        CheckGesperrtAndGueltig()
        cmdForm01.Enabled = False : cmdHTSPrgChk.Enabled = False
    End Sub

    ''' <summary>
    ''' Unchecked shows tab pages 1 to 3 again, and checked removes them. TabStammTabVisible records
    ''' which pages are in the control, so no page is inserted or removed twice.
    ''' </summary>
    Private Sub chkSetToFF_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSetToFF.CheckStateChanged
        Dim v As Boolean
        If Deactivating Then Exit Sub
        v = (chkSetToFF.CheckState = CheckState.Unchecked)

        If v Then
            ' Pages are inserted in ascending order so each target index already exists; page 3 is
            ' never shown while V10_VERSION is set.
            If Not TabStammTabVisible(1) Then
                TabStamm.TabPages.Insert(1, _TabStamm_TabPage1) : TabStammTabVisible(1) = True
            End If
            If Not TabStammTabVisible(2) Then
                TabStamm.TabPages.Insert(2, _TabStamm_TabPage2) : TabStammTabVisible(2) = True
            End If
            If Not TabStammTabVisible(3) Then
                If Not V10_VERSION Then
                TabStamm.TabPages.Insert(3, _TabStamm_TabPage3) : TabStammTabVisible(3) = True
                End If
            End If
        Else
            If TabStammTabVisible(3) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage3) : TabStammTabVisible(3) = False
            End If
            If TabStammTabVisible(2) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage2) : TabStammTabVisible(2) = False
            End If
            If TabStammTabVisible(1) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage1) : TabStammTabVisible(1) = False
            End If
        End If

        ' chkGesperrt copies the state of chkSetToFF and can be changed by the user only while
        ' chkSetToFF is unchecked.
        chkGesperrt.CheckState = chkSetToFF.CheckState : chkGesperrt.Enabled = v
    End Sub

    ''' <summary>
    ''' Opens the department list with the current text in its Tag and, on OK, puts the selected
    ''' entry into txtEdit(5); the button stays disabled while the dialog is open.
    ''' </summary>
    Private Sub cmdAbt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbt.Click
        MousePointer = 11
        xSetFocus(cmdEsc, False)
        cmdAbt.Enabled = False
        abteilungF.Tag = txtEdit(5).Text
        DoEvents(False)
        Dim dlgRetVal As DialogResult = abteilungF.ShowDialog()
        DoEvents(False)
        If dlgRetVal = Windows.Forms.DialogResult.OK Then
            With abteilungF
                txtEdit(5).Text = .lstFound.List(.lstFound.ListIndex)
            End With
        End If
        xSetFocus(txtEdit(5), False)
        cmdAbt.Enabled = True : MousePointer = 0
    End Sub

    ''' <summary>
    ''' Copies the parts picked in ChooseCopy into the shared arrays that cmdPaste_Click reads; a
    ''' result of 0 cancels without touching them.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy.Click
        Dim Cpy_Card As Boolean, Cpy_Groups As Boolean, v As String, Cpy_Zones As Boolean
        Dim Rez As Integer : Dim Cpy_Pic As Boolean
        Dim row As Integer : Dim maxA As Integer
        Dim i As Integer
        If picUser.Visible Then Cpy_Pic = True
        v = NameVorname(txtEdit(1).Text, txtEdit(2).Text)
        Rez = ChooseCopy(v, Cpy_Card, Cpy_Groups, Cpy_Zones, Cpy_Pic)
        If Rez = 0 Then Exit Sub
        cmdPaste.Enabled = False : cmdCopy.Enabled = False
        ' arX layout: slot 0 is the card flag, 1 to 6 and 8 to 11 hold the text fields, 12 the
        ' remark, 13 and 14 the check states, 15 the picture flag and 16 the cbDADZ index; slot 7
        ' is not filled.
        My.Computer.Clipboard.Clear() : ReDim arX(16)
        '---------------------------------------------------------------------------------------
        If Cpy_Card Then
            arX(0) = "1" : arX(1) = txtEdit(1).Text : arX(2) = txtEdit(2).Text : arX(3) = txtEdit(3).Text : arX(4) = txtEdit(4).Text
            arX(5) = txtEdit(5).Text : arX(6) = txtEdit(6).Text : arX(8) = txtEdit(8).Text : arX(9) = txtEdit(9).Text
            arX(10) = txtEdit(10).Text : arX(11) = txtEdit(11).Text
            arX(12) = txtBemerk.Text
            arX(13) = CStr(chkZEBuc.CheckState) : arX(14) = CStr(chkGesperrt.CheckState)
            arX(16) = CStr(cbDADZ.ListIndex)
            ' The card fields also go to the system clipboard as tab-separated text, with fields 8
            ' and 9, and fields 10 and 11, joined by spaces.
            v = NameVorname(arX(1), arX(2)) & vbTab
            v = v & arX(3) & vbTab : v = v & arX(4) & vbTab : v = v & arX(5) & vbTab : v = v & arX(6) & vbTab
            v = v & arX(8) & " " : v = v & arX(9) & vbTab
            v = v & arX(10) & " " : v = v & arX(11) & vbTab
            v = v & arX(12)
            My.Computer.Clipboard.SetText(v)
        Else : arX(0) = "0"
        End If
        '---------------------------------------------------------------------------------------
        If Cpy_Groups Then
            ' grX is 1-based: grX(n) is the group number from column 1 of the n-th assigned group,
            ' and a bare grX(0) means no groups were copied.
            With _lvGroup_1
                maxA = .Count : ReDim grX(maxA)
                For row = 1 To maxA
                    grX(row) = valI(.ListItems(row - 1).SubItems(1).Text)
                Next row
            End With
        Else : ReDim grX(0)
        End If
        '--------------------------------------------------------------------------------------
        If Cpy_Zones Then
            ' zuX(n, 1) holds the number of the access right from column 1, and zuX(n, 2) holds
            ' its zone number from column 3.
            With lvRechte : maxA = .Count : ReDim zuX(maxA, 2)
                For row = 1 To maxA
                    zuX(row, 1) = valI(.ListItems(row - 1).SubItems(1).Text)
                    zuX(row, 2) = valI(.ListItems(row - 1).SubItems(3).Text)
                Next row
            End With
        Else : ReDim zuX(0, 0)
        End If
        '--------------------------------------------------------------------------------------
        arX(15) = "0"
        If Not Cpy_Pic Then Exit Sub
        v = AppDir & TS_SESSION_ID & "PicData2.$$$"
        If Not KillX(v) Then GoTo ende 'Delete vorhandene File!
        On Error GoTo Ere
        picTemp.Image.Save(Replace(v, "\", "/"))   ' GDI+ (libgdiplus) takes no "\" path
        My.Computer.Clipboard.SetImage(picTemp.Image)
        arX(15) = "1"
        GoTo ende

Ere: i = Err.Number : v = Err.Description : Resume ende
ende: Exit Sub

    End Sub

    ''' <summary>
    ''' Applies what cmdCopy_Click stored, in this order: card fields, group changes, zone changes,
    ''' then the picture. Changes are made by selecting list entries and calling the form's own
    ''' assignment handlers, and a ZuoErr from any of them skips the rest up to err1.
    ''' </summary>
    Private Sub cmdPaste_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPaste.Click
        Dim orderX() As Integer
        Dim obererNr As Integer, uniqueNr As Integer, groupNr As Integer
        Dim saveUniqueNr As Integer
        Dim maxC As Integer
        Dim i As Integer, rowStr As String, row As Integer, j As Integer, Rez As String
        Dim Found As Boolean : Dim Ok As Boolean
        MousePointer = 11
        cmdCopy.Enabled = False : cmdPaste.Enabled = False
        ExecutingPaste = True : Valid_Picture = False
        If arX(0) = "1" Then 'arX() "0" = Kein Cardseite ausgewählt ! "1" = Cardseite ausgewählt !
            txtEdit(1).Text = arX(1) : txtEdit(2).Text = arX(2)
            txtEdit(3).Text = arX(3) : txtEdit(4).Text = arX(4)
            txtEdit(5).Text = arX(5) : txtEdit(6).Text = Trim(txtEdit(6).Text)
            ' Card number rule: an empty current number takes the copied one, and an empty copied
            ' number keeps the current one. Two different numbers are replaced only when the user
            ' answers Yes, with No as the default.
            If txtEdit(6).Text = "" Then : Ok = True
            Else
                If arX(6) = "" Then : Ok = False
                Else
                    If txtEdit(6).Text <> arX(6) Then
                        TabStamm.SelectedTab = _TabStamm_TabPage0
                        rowStr = "( " & lg(1004) & "... )" & vbCrLf
                        Rez = karte & " : " & AddHk(txtEdit(6).Text)
                        Ok = (MsgBox1(rowStr & using2S(lg(1001), Rez, AddHk(arX(6))), _
                                      MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
                                      "") = MsgBoxResult.Yes)
                    End If
                End If
            End If
            If Ok Then txtEdit(6).Text = arX(6)
            ' The booking flag is set only when KOMGEH is on and the flag was copied as checked.
            If KOMGEH And arX(13) = "1" Then chkZEBuc.CheckState = CheckState.Checked Else chkZEBuc.CheckState = CheckState.Unchecked
            If chkGesperrt.Enabled Then
                If arX(14) = "1" Then chkGesperrt.CheckState = CheckState.Checked Else chkGesperrt.CheckState = CheckState.Unchecked
            End If
            ' Calling the handler directly refreshes picGesperrt and the validity state even when
            ' the check state did not change.
            chkGesperrt_CheckStateChanged(chkGesperrt, New System.EventArgs())
            txtEdit(8).Text = arX(8) : txtEdit(9).Text = arX(9)
            txtEdit(10).Text = arX(10) : txtEdit(11).Text = arX(11)
            Check_Gueltig(False)
            txtBemerk.Text = arX(12)
        End If
        '---------------------------------------------------------------------------------------
        maxC = UBound(grX)
        If TabStammTabVisible(1) And maxC > 0 Then
            _lvGroup_1.UnSelectAll()
            ' orderX is a working copy of grX, so matched entries can be zeroed without changing
            ' grX for a later paste.
            ReDim orderX(maxC) : System.Array.Copy(grX, orderX, grX.Length)
            With _lvGroup_1 'TabPage Gruppen
                i = 1
                ' Assigned groups that are not in the copy are passed to cmdGrpZuo(1). In that
                ' case i is not advanced, so the entry now at position i is examined next. Matched
                ' entries are zeroed in orderX.
                Do While i <= .Count
                    groupNr = valI(.ListItems(i - 1).SubItems(1).Text)
                    xSetFocused(.ListItems(i - 1), True) ' _lvGroup_1
                    Found = False
                    For row = 1 To maxC
                        obererNr = orderX(row)
                        If obererNr = groupNr Then Found = True : orderX(row) = 0 : Exit For
                    Next row
                    If Not Found Then
                        cmdGrpZuo_Click(cmdGrpZuo(1), New System.EventArgs())
                        If Not ZuoErr Then Continue Do Else GoTo err1
                    End If
                    .ListItems(i - 1).Selected = False
                    i = i + 1
                Loop
            End With
            '---------------------------------------------------------------
            _lvGroup_0.UnSelectAll()
            With _lvGroup_0 'TabPage Abteilungen
                i = 1
                ' Any available group whose number is still left in orderX, meaning it was copied
                ' but is not yet assigned, is passed to cmdGrpZuo(0), again without advancing i.
                Do While i <= .Count
                    groupNr = valI(.ListItems(i - 1).SubItems(1).Text)
                    '----------------------------------------------------
                    xSetFocused(.ListItems(i - 1), True) ' _lvGroup_0
                    Found = False
                    For row = 1 To maxC
                        obererNr = orderX(row)
                        If obererNr = groupNr Then Found = True : Exit For
                    Next row
                    '----------------------------------------------------
                    If Found Then
                        cmdGrpZuo_Click(cmdGrpZuo(0), New System.EventArgs())
                        If Not ZuoErr Then Continue Do Else GoTo err1
                    End If
                    .ListItems(i - 1).Selected = False
                    i = i + 1
                Loop
            End With
            '---------------------------------------------------------------
        End If
        maxC = UBound(zuX)
        ' For each existing access right, the copied row with the same number supplies the zone.
        ' If that zone differs, the matching lvZzone entry is selected and cmdZzoneZuo is applied
        ' before moving on to the next right. Rights that are not already in the list are not
        ' added.
        If TabStammTabVisible(2) And maxC > 0 Then
            lvRechte.UnSelectAll() : lvZzone.UnSelectAll() 'TabPage Zutrittsrechte
            With lvRechte
                For i = 1 To .Count
                    saveUniqueNr = valI(.ListItems(i - 1).SubItems(1).Text)
                    groupNr = valI(.ListItems(i - 1).SubItems(3).Text)
                    xSetFocused(.ListItems(i - 1), True) ' lvRechte
                    For row = 1 To maxC
                        uniqueNr = zuX(row, 1)
                        obererNr = zuX(row, 2)
                        If uniqueNr = saveUniqueNr Then
                            If obererNr = groupNr Then Exit For
                            With lvZzone
                                For j = 1 To .Count
                                    groupNr = valI(.ListItems(j - 1).SubItems(1).Text)
                                    If groupNr = obererNr Then
                                        xSetFocused(.ListItems(j - 1), True)
                                        cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
                                        .ListItems(j - 1).Selected = False
                                        If Not ZuoErr Then GoTo s3 Else GoTo err1
                                    End If
                                Next j
                            End With
                            Exit For
                        End If
                    Next row
s3:                 .ListItems(i - 1).Selected = False
                Next i
            End With
        End If
        ' The picture is reloaded from the temp file that cmdCopy_Click wrote. On success its path
        ' is kept in picUser.Tag; otherwise Tag is cleared and cmdPicUser is shown again.
        If arX(15) = "1" Then 'picUser
            rowStr = AppDir & TS_SESSION_ID & "PicData2.$$$"
            If FileExists(rowStr, False) Then
                picUser.Image = Nothing : cmdPicUser.Visible = False
                pause(100)
                If STAMM1.Load_Picture(picTemp, picUser, rowStr, False) Then
                    picUser.Visible = True : picUser.Tag = rowStr
                Else : picUser.Tag = "" : cmdPicUser.Visible = True
                End If
            End If
        End If
' Also reached after a ZuoErr. chkSetToFF can be changed only while no groups and no access rights
' are assigned.
err1:
        If chkSetToFF.Visible Then
            chkSetToFF.Enabled = ((_lvGroup_1.Count = 0) And (ZutrittsRechteCount = 0))
        End If
        ExecutingPaste = False : MousePointer = 0
    End Sub

    ''' <summary>
    ''' Closes the dialog as cancelled and remembers the active tab in LastTabIndex.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        LastTabIndex = TabStamm.SelectedIndex : Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel : Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub cmdGUX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGUX.Click
        ' A busy mouse pointer means a click is already being handled, so repeat clicks are
        ' ignored. Validity data is refreshed before and after the dialog.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        ActualizeGueltig()
        Dim f As New gueltigxF
        f.Tag = CStr(StammMandant) : f.ShowDialog() : DoEvents(False) : f.Unload() : f = Nothing
        ActualizeGueltig()
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Opens badge printing for StammNr; errors while disposing the dialog are ignored.
    ''' </summary>
    Private Sub cmdBadge_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBadge.Click
        MousePointer = 11
        xSetFocus(cmdEsc, False) : cmdBadge.Enabled = False
        Dim f As New printbadgeF
        f.Tag = StammNr : DoEvents(False) : f.ShowDialog() : DoEvents(False)
        cmdBadge.Enabled = True : xSetFocus(cmdBadge, False) : MousePointer = 0
        On Error Resume Next
        f.Dispose() : f = Nothing
    End Sub

    ''' <summary>
    ''' Opens the print form for access rights of StammNr; errors during cleanup are ignored.
    ''' </summary>
    Private Sub cmdForm01_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdForm01.Click '01.04.06 Zutrittsberechtigungen drucken
        MousePointer = 11 : xSetFocus(cmdEsc, False) : cmdForm01.Enabled = False
        Dim f As New printform01F : f.Tag = StammNr : DoEvents(False) : f.ShowDialog() : DoEvents(False)
        cmdForm01.Enabled = True : xSetFocus(cmdForm01, False) : MousePointer = 0
        On Error Resume Next : f.Unload() : f.Dispose() : f = Nothing
    End Sub

    Private Sub cmdHTSPrgChk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHTSPrgChk.Click
        Dim Msg As String = "" : Dim ReturnCode As Integer = 0
        MousePointer = 11 : xSetFocus(cmdEsc, False) : cmdHTSPrgChk.Enabled = False

        ' ReturnCode 0 shows Msg as information and a negative code shows it as a warning. A
        ' positive code writes Msg to a text file for the session, relative to the current
        ' directory, and opens it in Notepad. A False result from the check shows nothing.
        If HitagSTrsProgCheck(StammNr, True, Msg, ReturnCode) Then
            If ReturnCode = 0 Then MsgBox1(Msg, MsgBoxStyle.Information, "") : GoTo j1
            If ReturnCode < 0 Then MsgBox1(Msg, MsgBoxStyle.Exclamation, "") : GoTo j1

            Dim flName As String = TS_SESSION_ID & "HitagSTrsProgCheck.txt"

            Try
                Dim FreeF As Integer = FreeFile() : FileOpen(FreeF, flName, OpenMode.Output)
                Print(FreeF, Msg) : FileClose(FreeF)
                StartProgramm(Me, "Notepad.exe", " " & flName, True) : pause(1000)
            Catch ex As Exception
                Msg = flName & vbCrLf & "(" & ex.Message & ")" : MsgBox1(Msg, MsgBoxStyle.Exclamation, "")
            End Try

        End If

j1:     cmdHTSPrgChk.Enabled = True : xSetFocus(cmdHTSPrgChk, False) : MousePointer = 0
    End Sub

    ''' <summary>
    ''' Works like cmdAbt_Click, but for the function list and txtEdit(4).
    ''' </summary>
    Private Sub cmdFkt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFkt.Click
        MousePointer = 11
        xSetFocus(cmdEsc, False)
        cmdFkt.Enabled = False
        funktionF.Tag = txtEdit(4).Text
        DoEvents(False)
        Dim dlgRetVal As DialogResult = funktionF.ShowDialog()
        DoEvents(False)
        If dlgRetVal = Windows.Forms.DialogResult.OK Then
            With funktionF
                txtEdit(4).Text = .lstFound.List(.lstFound.ListIndex)
            End With
        End If
        cmdFkt.Enabled = True
        xSetFocus(txtEdit(4), False) : MousePointer = 0

    End Sub


End Class
