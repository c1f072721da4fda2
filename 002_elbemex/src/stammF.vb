''' <summary>
''' Shows one record in a small bordered window and logs its acknowledgement. On the first Shown
''' event it splits the fixed-width Tag string into slot, area, minutes, timestamp and description,
''' and fills the labels from them. It then rebuilds the record's picture: it reads the picture
''' length, fetches the hex-encoded blocks from the database, writes the decoded bytes to a
''' temporary file and loads that file into picUser. cmdOk writes a summary line to onlineF and
''' closes the form. stammF_Count goes up once on the first Shown and down on FormClosed.
''' </summary>
Friend Class stammF
    Inherits System.Windows.Forms.Form

    Private xareaDesc As String
    Private StammDesc As String
    Private erDatum As String
    Private Minuten As Int32

    ''' <summary>
    ''' The image is copied into a new Bitmap and the original is disposed, because Image.FromFile
    ''' keeps the file locked until its image is disposed. On failure it logs the error to onlineF
    ''' and returns False.
    ''' </summary>
    Private Function Load_Picture(ByVal FileName As String) As Boolean
        On Error GoTo L1
        Dim b As System.Drawing.Bitmap = CType(System.Drawing.Image.FromFile(FileName), Bitmap)
        picUser.Image = CType(New Bitmap(b), Image)
        b.Dispose()
        Load_Picture = True
L0:     Exit Function
L1:
        Dim t As String = lg(145) & ": " & FileName & " - <" & Err.Description & ">"
        onlineF.AddToText(t, 12, False, False)
        Resume L0
    End Function
    ''' <summary>
    ''' Returns False instead of raising when the delete fails, for example when the file does not
    ''' exist.
    ''' </summary>
    Private Function KillX(ByVal f As String) As Boolean
        On Error GoTo L1
        Kill(f)
        KillX = True
L0:     Exit Function
L1:     Dim errnr As Int32 = Err.Number, err0 As String = (Err.Description)
        Resume L0
    End Function
    Private Function Get_PicData(ByVal StammNr As Int32) As Boolean
        Dim gt As Boolean, recs As Int32, more As Boolean
        'PicData_01..PicData_30
        Dim BLKSIZE, PICBLOCKS As Int32, PicLen As Int32
        Dim Blocks As Int32, i As Int32, BlockBytes As Int32
        Dim d4X As String, Val0 As String, k As Int32, d4 As String
        Dim l As Int32, fd As Int32
        ' The block size differs by backend, and it decides both the block count and the size of
        ' the last block below.
        If USE_MSSQL Or USE_FBSQL Then
            'Picture Size+HD auf 23100bytes+BlockSize
            BLKSIZE = 3000 '2/2015
        Else
            BLKSIZE = 4096
        End If
        Dim xsum As Int32 = 1, xmax As Int32 = 1
        Dim xdata(,) As String
        ReDim xdata(xmax, xsum)
        Dim dbx, fldx, features As String
        dbx = "quadalin.Stamm_PicData"
        fldx = "picfile_len"
        features = "where StammNr=" & StammNr
        If Not ReadXRowsXFields(dbx, fldx, features, "", xsum, xmax, xdata, 100, gt, recs, more, 0) Then
            xdata = Nothing : Exit Function
        End If

        ' When no length row is found, the result is False, no picture is loaded and no file is
        ' written.
        If recs = 0 Then xdata = Nothing : Exit Function
        PicLen = valI(xdata(1, 1))
        ' Example with PicLen 7000 and BLKSIZE 3000: 7000\3000+1 gives 3 blocks, and the last
        ' block holds 1000 bytes. With PicLen 6000 there are also 3, but the last remainder is 0,
        ' so the loop leaves before reading block 3.
        PICBLOCKS = PicLen \ BLKSIZE + 1 '!
        Dim fn As String = AppDir & "PicData1.$$$"
        KillX(fn)
        On Error GoTo L1
        fd = FreeFile()
        FileOpen(fd, fn, OpenMode.Binary, , , )
        ' On the SQL backends each block is its own row, selected by BlockNr. Otherwise each block
        ' is a numbered column of a single row.
        If USE_MSSQL Or USE_FBSQL Then
            dbx = "quadalin.Stamm_PicDataX"
        Else
            dbx = "quadalin.Stamm_PicData"
        End If
        For Blocks = 1 To PICBLOCKS
            If USE_MSSQL Or USE_FBSQL Then
                fldx = "PicData"
                features = using2I("where StammNr=# and BlockNr=#", StammNr, Blocks)
            Else
                fldx = USINGX.using1S("PicData_#", str0(Blocks, 2))
            End If

            Select Case Blocks
                Case PICBLOCKS
                    ' Every byte is stored as two hex characters, so the buffer is twice the byte
                    ' count.
                    BlockBytes = (PicLen Mod BLKSIZE) * 2
                    If BlockBytes = 0 Then PICBLOCKS = PICBLOCKS - 1 : Exit For
                    d4X = New String((vbNullChar), BlockBytes) 'Chr(0)
                Case Else
                    BlockBytes = BLKSIZE * 2
                    d4X = New String((vbNullChar), BlockBytes) 'Chr(0)
            End Select
            'bytes 2x
            If Not Read_BinData(dbx, fldx, features, d4X, _
            BlockBytes, 0, gt) Then FileClose(fd) : Exit Function
            'save as bytes
            d4 = New String((vbNullChar), BlockBytes \ 2)
            l = 1
            For k = 1 To BlockBytes Step 2
                ' Each hex pair becomes one character of d4, which is filled in place by position
                ' l.
                Val0 = "&H" & Mid(d4X, k, 2) : i = CInt(Val0)
                Mid(d4, l, 1) = Chr(i) : l = l + 1
                ' Every 500 bytes the message loop runs. If the form has been hidden meanwhile,
                ' the file is closed and True is returned without loading the picture.
                If l Mod 500 = 0 Then
                    If Me.Visible Then
                        System.Windows.Forms.Application.DoEvents()
                    Else 'close
                        FileClose(fd)
                        Get_PicData = True : Exit Function
                    End If
                End If
            Next k

            ' Blocks are written in order, so the file holds the bytes in block order.
            FilePut(fd, d4)
        Next Blocks
        FileClose(fd)
        If Load_Picture(fn) Then Get_PicData = True
L0:     Exit Function
' fd is 0 only when the error came before FreeFile, so an open file is always closed here.
L1:     If fd <> 0 Then FileClose(fd)
        Dim t As String = lg(145) & ": " & fn & " - <" & Err.Description & ">"
        onlineF.AddToText(t, 12, False, False)
        Resume L0
    End Function

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim t As String
        t = ">>> " & lg(194) & "  >>> " & xareaDesc & " - "
        ' Minuten values -9, -8 and -7 select fixed texts. Any other value is formatted as a
        ' duration by hm60.
        If Minuten = -9 Then
            t = t & lg(226)
        ElseIf Minuten = -8 Then
            t = t & lg(224)
        ElseIf Minuten = -7 Then
            t = t & lg(212)
        Else
            t = t & lg(18) & " >>> " & hm60(Minuten)
        End If
        t = t & " - " & StammDesc
        onlineF.AddToText(t, 4, False, True)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Draws a 1-pixel red frame inset by one pixel from the client edge.
    ''' </summary>
    Private Sub stammF_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim p As New Pen(Color.Red, 1)
        Dim rect As New Rectangle
        rect.X = 1 : rect.Y = 1
        rect.Height = Me.ClientRectangle.Height - 2
        rect.Width = Me.ClientRectangle.Width - 2
        e.Graphics.DrawRectangle(p, rect)
        p.Dispose()
    End Sub


    Private ActivateDone As Boolean
    Private Sub stammF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        ' Shown can occur more than once, and this flag stops the counter from being incremented
        ' twice.
        If ActivateDone Then Exit Sub
        ActivateDone = True
        Dim t As String, m1 As Int32, slot As Int32, areaX As Int32
        ' Tag layout: characters 1-6 slot, 7-8 area, 9-12 minutes, 13-31 timestamp, 32 onward
        ' description.
        Dim s As String = CType(Me.Tag, String)
        slot = valI(Mid(s, 1, 6))
        areaX = valI(Mid(s, 7, 2))
        Minuten = valI(Mid(s, 9, 4))
        erDatum = Mid(s, 13, 19) 'lastupdate
        StammDesc = Mid(s, 32)
        xareaDesc = AreaCtrl_AreaDesc(areaX)
        lblName.Text = StammDesc
        t = ""

        ' The formatted timestamp goes into the caption only when SelectMinutesToNow returns a
        ' nonzero value.
        m1 = SelectMinutesToNow(erDatum)
        If m1 <> 0 Then
            t = DateTimeDbToGr(erDatum, False)
        End If
        If Minuten = -9 Then
            lblZeit.Text = lg(226) & ".!"
        ElseIf Minuten = -8 Then
            lblZeit.Text = lg(224) & ".!"
        ElseIf Minuten = -7 Then
            lblZeit.Text = lg(228) & ".!"
        Else
            lblZeit.Text = lg(18) & " >>> " & hm60(Minuten)
        End If
        frmInfo.Text = " " & Format2(xareaDesc, t) & " "
        ' The result is ignored, so picUser is shown even when no picture was loaded.
        Get_PicData(slot)
        picUser.Visible = True
        lblDateTime.Text = TagDatumZeit(False)
        Me.TopMost = True
        ' Paired with the decrement in stammF_FormClosed.
        incrI(stammF_Count, 1)
    End Sub

    Private Sub stammF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        frmInfo.Text = ""
        frmInfo.BackColor = System.Drawing.ColorTranslator.FromOle(&HE0FFFF)
        lblName.Text = ""
        lblName.BackColor = System.Drawing.ColorTranslator.FromOle(&HE0FFFF)
        lblZeit.Text = ""
        lblZeit.BackColor = System.Drawing.ColorTranslator.FromOle(&HE0FFFF)
        lblDateTime.Text = ""
        lblDateTime.BackColor = System.Drawing.ColorTranslator.FromOle(&HE0FFFF)
        cmdOk.Text = lg(194) '7/2013
    End Sub

    Private Sub stammF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Undoes the increment made in stammF_Shown.
        incrI(stammF_Count, -1)
    End Sub

End Class
