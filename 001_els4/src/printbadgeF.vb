' Builds a card-sized badge for one record, shows it on this form and sends it to a printer. Load
' sizes the form from the INI card dimensions and fills the caption tables, and Shown then runs
' ShowBadge and PrintBadge in that order. ShowBadge layers a background image, a screen capture of
' the filled RTF template and an optional photo, placing the photo where the template's marker
' character sat. The fields ximage1, ximage3, ximage2, xpos, ypos and PicPosFound carry these
' layers to pd_PrintPage. FormClosing stores the chosen printer and disposes the images.
#Region "Imports block"
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
#End Region

Friend Class printbadgeF
    Private gImage2 As Graphics
    Private gImage3 As Graphics
    Private gImage4 As Graphics
    Private ximage1 As Image
    Private ximage2 As Image
    Private ximage3 As Image
    Private ximage4 As Image
    ''' <summary>
    ''' Slots 1 to 14 are used (0 stays empty). dbField(i) names the placeholder and column i of the
    ''' record query, and txField(i) holds the matching caption, already RTF-escaped.
    ''' </summary>
    Private dbField(14) As String
    Private txField(14) As String

    Private NameVorname As String
    Private LastUsedPrinterName As String
    Private StammNr As Integer
    Private StammTypNr As Integer
    Private picW As Integer
    Private picH As Integer
    Private pic2W As Integer
    Private pic2H As Integer
    Private xpos As Integer
    Private ypos As Integer
    ''' <summary>
    ''' Set only when ShowBadge finds the marker. It gates photo drawing on screen and on paper.
    ''' </summary>
    Private PicPosFound As Boolean


    ''' <summary>
    ''' Reads the record named by StammNr, reformats its dates, and replaces every "$(field)" with
    ''' the caption and every "#(field)" with the value in rtb1's RTF. Returns False when the read
    ''' fails or finds no row.
    ''' </summary>
    Private Function ConvertRTF(ByVal f As String) As Boolean
        ' The column order here must stay in step with dbField(1..14), because the loop below
        ' pairs column i with dbField(i).
        Const xstammVORFELD = "StammNr,ST_Beschreibung,TT_Beschreibung,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,Gueltig_von,Gueltig_bis,Bemerkung,now(*),date(now(*))"
        Const xstammNACHFELD = ""
        Dim xwhere As String = "where StammNr=" & StammNr
        Dim xstammMODE As Boolean
        Dim xstammANZ As Integer
        Dim xstammx(,) As String
        Dim s As String

        Dim xstammFELDER As Integer = 14
        Dim xdsANZ As Integer = 1
        ReDim xstammx(xdsANZ, xstammFELDER)
        Dim i As Integer

        '' the two validate dates are needed for printing of the badge
        If Not ReadXRowsXFields("quadalin.VStamms", xstammVORFELD, xwhere, xstammNACHFELD, _
        xstammFELDER, xdsANZ, xstammx, 100, xstammANZ, xstammMODE, 0, 0) Then
            Return False
        End If
        If xstammANZ = 0 Then
            MsgBoxDbg("quadalin.VStamms." & using1I(LG(518), StammNr), MsgBoxStyle.Exclamation, "")
            Return False
        End If
        '' pre-evaluation step
        '' - merging Name and Surname into 1 field
        '' - convert Date- and DateTime-Fields from DB- to local Format
        If xstammx(1, 6) = "" Then
            NameVorname = xstammx(1, 5)
        Else
            NameVorname = xstammx(1, 5) & ", " & xstammx(1, 6)
        End If
        ' Mid$(…,1,10) keeps only the date part of the validity columns before conversion to the
        ' local format.
        xstammx(1, 10) = DateDbToGr(Mid$(xstammx(1, 10), 1, 10))
        xstammx(1, 11) = DateDbToGr(Mid$(xstammx(1, 11), 1, 10))
        xstammx(1, 13) = DateTimeDbToGr(xstammx(1, 13))
        xstammx(1, 14) = DateDbToGr(xstammx(1, 14))

        '' replace field-text from "dbField.txField" array wenn not standard
        txField(2) = StringToRTF(xFeld(StammTypNr, 4))
        txField(7) = StringToRTF(xFeld(StammTypNr, 1))
        txField(8) = StringToRTF(xFeld(StammTypNr, 2))
        txField(9) = StringToRTF(xFeld(StammTypNr, 3))


        s = rtb1.Rtf
        For i = 1 To 14
            Dim f0 As String = "$(" & dbField(i) & ")" 'title
            ' CompareMethod.Text makes placeholder matching case-insensitive, and count -1
            ' replaces every occurrence.
            s = Replace(s, f0, txField(i), 1, -1, CompareMethod.Text)
            f0 = "#(" & dbField(i) & ")" 'data
            Dim d0 As String = StringToRTF(xstammx(1, i))
            s = Replace(s, f0, d0, 1, -1, CompareMethod.Text)
        Next
        Dim tmpStr As String = "\'a0" ' Chr(160) as RTF writes it (Mono reads a bare one as "?")
        ' Only the first "#(BILD)" is replaced, matched case-sensitively. ShowBadge later looks
        ' for this character 160 to place the photo.
        s = Replace(s, "#(BILD)", tmpStr, 1, 1, CompareMethod.Binary)

        rtb1.Rtf = s
        Return True

    End Function

    ''' <summary>
    ''' Escapes text for insertion into RTF. Codes below 32, above 122 and the backslash become \'hh
    ''' with two lowercase hex digits, and everything else is copied. For example "{" (123) becomes
    ''' \'7b and "\" (92) becomes \'5c.
    ''' </summary>
    Private Function StringToRTF(ByVal s As String) As String
        Dim t As String = ""
        Dim i0 As Integer
        Dim i As Integer

        For i = 1 To Len(s)
            i0 = Asc(Mid$(s, i, 1))
            ' Values above 122 include the RTF braces, so these, the backslash and control characters
            ' are written as \'hh escapes.
            If i0 < 32 Or i0 > 122 Or i0 = 92 Then
                t = t & "\'" & LCase$(hex0(i0, 2))
            Else
                t = t & Chr(i0)
            End If
        Next
        StringToRTF = t

    End Function

    ''' <summary>
    ''' Prints one page in three layers at the page origin. First the background stretched to picW x
    ''' picH, then the transparent-white text capture over the same rectangle, then the photo at
    ''' (xpos, ypos). Page units are taken to match the screen pixels of those sizes.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)
        Dim dest As Rectangle = New Rectangle
        Dim src As Rectangle = New Rectangle

        ' Mono draws in points, where the page counts in hundredths of an inch (set anew: every page has the same Graphics)
        If Type.GetType("Mono.Runtime") IsNot Nothing Then ev.Graphics.ResetTransform() : ev.Graphics.ScaleTransform(0.72, 0.72)
        src.Location = New Point(0, 0)
        src.Size = ximage1.Size
        dest.Location = New Point(0, 0)
        dest.Size = New Size(picW, picH)
        ev.Graphics.DrawImage(ximage1, dest, src, GraphicsUnit.Pixel)

        src.Size = ximage3.Size
        ev.Graphics.DrawImage(ximage3, dest, src, GraphicsUnit.Pixel)

        If PicPosFound AndAlso Not ximage2 Is Nothing Then
            src.Size = ximage2.Size
            ' Crops the photo's source height so it ends at the card's bottom edge. With picH 203,
            ' ypos 150 and a photo 117 high, only 53 rows are drawn.
            If ypos + src.Height > picH Then
                src.Height = picH - ypos
            End If
            dest.Size = src.Size
            dest.Location = New Point(xpos, ypos)
            ev.Graphics.DrawImage(ximage2, dest, src, GraphicsUnit.Pixel)
        End If
        '' Indicate that all of the print has been done.
        src = Nothing
        dest = Nothing
        ev.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Lets the user pick a printer, then prints one landscape page with zero margins. Cancelling
    ''' or an error still records the printer name in the cleanup at L999.
    ''' </summary>
    Private Sub PrintBadge()
        Dim dr As DialogResult
        Dim ev1 As PrintDocument = Nothing
        Dim PrD As PrintDialog = Nothing

        '' In case no Badge is generated
        If pic1.Image Is Nothing Then
            BeepZ()
            Return
        End If

        Try
            ev1 = New PrintDocument
            ev1.DocumentName = NameVorname
            ' Pre-selects the printer kept from the last run. Load only restores a name that is
            ' still among the installed printers.
            If LastUsedPrinterName <> "" Then ev1.PrinterSettings.PrinterName = LastUsedPrinterName
            ev1.DefaultPageSettings.Landscape = True
            ev1.PrinterSettings.FromPage = 1
            ev1.PrinterSettings.ToPage = 1
            ev1.DefaultPageSettings.Margins.Left = 0
            ev1.DefaultPageSettings.Margins.Top = 0
            ev1.DefaultPageSettings.Margins.Right = 0
            ev1.DefaultPageSettings.Margins.Bottom = 0

            PrD = New PrintDialog
            PrD.Document = ev1
            dr = PrD.ShowDialog
            DoEvents(False)
            If dr <> DialogResult.OK Then GoTo L999 'DialogResult.None means cancel that must not give a msgBox
            ' The page handler is attached only after OK, and the cleanup removes it again, so a
            ' repeated print from a double-click starts with a single handler.
            AddHandler ev1.PrintPage, AddressOf pd_PrintPage
            Application.DoEvents()
            ev1.Print()
        Catch ex As Exception
            MsgBox1("An error occurred while printing.!" & vbNewLine & ex.ToString, MsgBoxStyle.Exclamation, "")
        End Try
L999:
        If Not ev1 Is Nothing Then
            Try
                LastUsedPrinterName = ev1.PrinterSettings.PrinterName
                RemoveHandler ev1.PrintPage, AddressOf pd_PrintPage
                PrD = Nothing
                ev1 = Nothing
            Catch ex As Exception
                MsgBox1("An error occurred while disposing the PrintDocument.!" & vbNewLine & ex.ToString, MsgBoxStyle.Exclamation, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the record's photo as a session-specific temporary file from hex text stored in
    ''' blocks. It first reads the total byte length, then reads and decodes each block in turn.
    ''' Returns False if there is no row or any block read fails.
    ''' </summary>
    Private Function Get_PicData() As Boolean
        Const xPicVORFELD = "picfile_len,letzteaenderung_am"
        Const xPicNACHFELD = ""
        Dim xwhere As String
        Dim xstammFELDER As Integer = 2
        Dim xdsANZ As Integer = 1
        Dim xstammx(xdsANZ, xstammFELDER) As String
        Dim xstammANZ As Integer
        Dim xstammMODE As Boolean
        Dim xbinMODE As Boolean
        Dim bufLen As Integer
        Dim buf As String = ""
        Dim hv As Integer
        Dim dpos As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim s As String
        Dim dd As String
        Dim xlen As Integer
        Dim fnr As Integer
        Dim maxlen As Integer = 0
        Dim y As String
        Dim x As String

        ' Block size in bytes depends on the database backend. Each block arrives as hex text of
        ' twice that many characters.
        If USE_MSSQL Or USE_FBSQL Then
            maxlen = 3000
        Else
            maxlen = 4096
        End If

        '' Step 1
        '' determine the bytes-length and
        '' the number of blocks to be read in loop at Step 2

        xwhere = "where StammNr=" & StammNr
        If Not ReadXRowsXFields("quadalin.Stamm_PicData", xPicVORFELD, xwhere, xPicNACHFELD, _
        xstammFELDER, xdsANZ, xstammx, 100, xstammANZ, xstammMODE, 0, 0) Then
            xstammx = Nothing
            GoTo nodata
        End If
        If xstammANZ = 0 Then
            xstammx = Nothing
            GoTo nodata
        End If
        xlen = valI(xstammx(1, 1))
        ' Block count plus one for the remainder. For xlen 10000 and maxlen 4096, j is 3: two full
        ' blocks of 4096 bytes and a last one of 1808 bytes.
        j = (xlen \ maxlen) + 1


        '' Step 2
        '' Read BinData in predefined maxlen-chunks
        s = AppDir & TS_SESSION_ID & "photo.$$$"
        ' The old temporary file is removed first so a shorter photo cannot leave stale trailing
        ' bytes from a previous one.
        KillX(s)
        fnr = FreeFile()
        FileOpen(fnr, s, OpenMode.Binary)

        If USE_MSSQL Or USE_FBSQL Then
            x = "quadalin.Stamm_PicDataX"
        Else
            x = "quadalin.Stamm_PicData"
        End If
        ' The MSSQL/FB path reads column PicData with a BlockNr condition, while the other path
        ' keeps the StammNr condition and picks columns PicData_01, PicData_02 and so on.
        For i = 1 To j
            If USE_MSSQL Or USE_FBSQL Then
                y = "PicData"
                xwhere = using2I("where StammNr=# and BlockNr=#", StammNr, i)
            Else
                y = using1S("PicData_#", str0(i, 2))
            End If
            Select Case i
                Case j 'last BufferLength
                    bufLen = (xlen Mod maxlen) * 2
                    ' When xlen is an exact multiple of maxlen (for example 8192), the extra last
                    ' block is empty and the loop stops without reading it.
                    If bufLen = 0 Then j -= 1 : Exit For
                    buf = StrDup(bufLen, ChrW(0))
                Case Else
                    bufLen = maxlen * 2
                    buf = StrDup(bufLen, ChrW(0))
            End Select

            If Not Read_BinData(x, y, xwhere, buf, CShort(bufLen), 0, xbinMODE) Then
                FileClose(fnr)
                GoTo nodata 'no entry
            End If

            ' Each pair of hex characters becomes one byte, so a buffer of 3616 characters yields
            ' 1808 characters written as bytes by FilePut.
            dd = StringC(ChrW(0), bufLen \ 2)
            dpos = 1
            For k = 1 To bufLen Step 2
                hv = valHexStrB(Mid$(buf, k, 2))
                Mid$(dd, dpos, 1) = Chr(hv)
                dpos += 1
            Next
            FilePut(fnr, dd)

        Next
        FileClose(fnr)
        Return True

nodata:
        Return False

    End Function
    ''' <summary>
    ''' Returns the pixel width of s in xfont, rounded down and reduced by one. For example 57.6
    ''' becomes 56. On any error it falls back to 7 pixels per character (10 characters give 70),
    ''' with a message only in debug mode.
    ''' </summary>
    Private Function TextWidth(ByVal g As System.Drawing.Graphics, ByVal xfont As System.Drawing.Font, ByVal s As String) As Integer
        On Error GoTo ErrorHandler
L010:
        Dim s1 As String
        Dim WRes As Integer
        Dim textSize As SizeF = New SizeF
        ' Spaces are measured as periods so that they, trailing ones included, count toward the
        ' width.
        s1 = Replace(s, " ", ".")
        textSize = g.MeasureString(s1, xfont)
        WRes = CInt(textSize.Width * 100) \ 100 - 1
L999:
        TextWidth = WRes
        Exit Function

ErrorHandler:
        If DO_DEBUGMODE Then
            Dim s0 As String
            Dim s2 As String
            s0 = Err.Description
            s2 = using1S("Error in function TextWidth(#)", s) & vbNewLine & s0
            MsgBox1(s2, MsgBoxStyle.Exclamation, "DEBUG")
        End If
        WRes = Len(s) * 7
        Resume L999

    End Function

    ''' <summary>
    ''' Builds the on-screen badge and the print layers, and returns False only when ConvertRTF
    ''' fails. The order matters: the marker must be found and removed before the screen capture,
    ''' and d and h from the scan become the photo position.
    ''' </summary>
    Private Function ShowBadge() As Boolean
        Dim x As Integer
        Dim c As Integer
        Dim s As String
        Dim d As Integer
        Dim u As System.Drawing.Bitmap
        Dim l As Integer
        Dim g As Graphics
        Dim h As Integer
        Dim z As System.Drawing.Size

        '' load back-image and display it
        u = CType(Image.FromFile(Replace(AppDir & "badge.png", "\", "/")), System.Drawing.Bitmap)
        ximage1 = DirectCast(u.Clone(), Image) 'clone image from file
        u.Dispose() 'dispose handle from file
        pic1.SizeMode = PictureBoxSizeMode.StretchImage
        pic1.Image = New Bitmap(ximage1)

        Dim pic1Location As Rectangle
        pic1Location.Size = pic1.Size
        Dim bm As Bitmap = New Bitmap(picW, picH)
        ' Captures the stretched picture box at card size, so pic1 holds the background already
        ' scaled to picW x picH.
        pic1.DrawToBitmap(bm, pic1Location)
        pic1.Image = New Bitmap(bm)
        bm.Dispose()

        '' load print-template into rtf-box, add data, find picture-apply pos
        s = AppDir & "badge.rtf"
        rtb1.LoadFile(s)
        If Not ConvertRTF(s) Then Return False
        Application.DoEvents()

        '' scan rtf-data to locate graphics-position
        g = lbl1.CreateGraphics
        ' Scans the plain text for the first character 160. Each line feed before it adds the
        ' height of that line-feed's font to h, and l remembers where the marker's line starts.
        ' With no line feed before the marker, h and l stay 0.
        For x = 1 To rtb1.Text.Length
            c = Asc(Mid$(rtb1.Text, x, 1))
            Select Case c
                Case 10
                    '' select single LineFeed char
                    rtb1.SelectionStart = x - 1
                    rtb1.SelectionLength = 1
                    '' sum up linefeed height
                    h += rtb1.SelectionFont.Height
                    '' this is the start-location of the textblock
                    l = x
                Case 160
                    '' get the coordinates to right bottom
                    rtb1.SelectionStart = l 'only until marker, next char !!
                    ' Selects from the line start up to the character before the marker (0-based l
                    ' to x-2), so d is the width of the text to the left of the marker.
                    rtb1.SelectionLength = x - (l + 1)
                    lbl1.Font = rtb1.SelectionFont
                    lbl1.Text = rtb1.SelectedText
                    '' get width to this location
                    d = TextWidth(g, lbl1.Font, lbl1.Text)
                    '' remove the marker char (160) from the doc
                    ' The marker is taken out of the document so it does not show up in the screen
                    ' capture below.
                    rtb1.SelectionStart = x - 1
                    rtb1.SelectionLength = 1
                    rtb1.SelectedText = ""
                    PicPosFound = True
                    Exit For
            End Select
        Next
        g.Dispose()
        g = Nothing

        rtb1.SelectionStart = 0
        rtb1.SelectionLength = 0
        rtb1.Visible = True
        rtb1.Refresh()
        ' Gives the now visible text box time to paint before its screen area is copied.
        pause(150)

        '' Copy the rtb-box area & save to a Bitmap image.
        ximage3 = New Bitmap(picW, picH)
        gImage3 = System.Drawing.Graphics.FromImage(ximage3)
        z = New System.Drawing.Size(picW, picH)
        ' Copies the screen area where rtb1 sits, offset from the form's top-left corner, into a
        ' card-sized bitmap. White then becomes transparent so that only the text remains.
        gImage3.CopyFromScreen(Me.Left + rtb1.Left, Me.Top + rtb1.Top, 0, 0, z)
        DirectCast(ximage3, Bitmap).MakeTransparent(Color.White)

        '' Combine the captured text with a copy of the displayed badge.
        ximage4 = New Bitmap(pic1.Image)
        gImage4 = Graphics.FromImage(ximage4)
        ' The text layer, white made transparent, keeps the badge where the screen was white and
        ' covers it where there is text, which gives the on-screen preview.
        gImage4.DrawImage(ximage3, 0, 0, picW, picH)
        pic1.Image = New Bitmap(ximage4)

        ' A photo is added only when the template had the marker and the photo file could be
        ' rebuilt.
        If PicPosFound Then
            If Get_PicData() Then
                ximage2 = New Bitmap(ximage4)

                gImage2 = Graphics.FromImage(ximage2)
                Dim bmp As System.Drawing.Bitmap
                ' Same temporary file name that Get_PicData writes.
                bmp = CType(Image.FromFile(Replace(AppDir & TS_SESSION_ID & "photo.$$$", "\", "/")), System.Drawing.Bitmap)
                pic2.SizeMode = PictureBoxSizeMode.Zoom
                pic2.Image = New Bitmap(bmp)
                bmp.Dispose()

                Dim pic2Location As Rectangle
                pic2Location.Size = pic2.Size
                Dim bm2 As Bitmap = New Bitmap(pic2W, pic2H)
                pic2.DrawToBitmap(bm2, pic2Location)
                ' Zoom mode leaves control-coloured bands around a photo whose aspect ratio
                ' differs from pic2. Making that colour transparent stops the bands from covering
                ' the badge.
                bm2.MakeTransparent(SystemColors.Control)
                pic2.Image = New Bitmap(bm2)
                bm2.Dispose()

                ' Draws the photo at the marker position, with d to the right of the line start
                ' and h below the lines above it.
                gImage2.DrawImage(pic2.Image, d, h)
                pic1.Image = New Bitmap(ximage2)
                ' For printing, ximage2 now holds only the photo, which pd_PrintPage draws over
                ' the other layers at xpos, ypos.
                ximage2 = pic2.Image

                xpos = d
                ypos = h
            End If
        End If

        rtb1.Visible = False
        pic1.Visible = True
        pic1.Refresh()
        DoEvents(False)

        Return True

    End Function

    ''' <summary>
    ''' Runs the whole job once the form is visible, with the record number taken from Tag. The
    ''' result is OK after printing is attempted, and Cancel when the badge could not be built or an
    ''' error occurred. w names the current stage for the error message.
    ''' </summary>
    Private Sub printbadgeF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim w As String
        Me.Refresh()
        Application.DoEvents()
        On Error GoTo ErrorHandler
        w = "Shown"
        StammNr = CInt(Me.Tag)

        '' which StammTyp do here
        StammTypNr = valI(stamm.StammTyp.Value)

        w = "ShowBadge"
        If Not ShowBadge() Then
            Me.DialogResult = DialogResult.Cancel
            Return
        End If
        w = "PrintBadge"
        PrintBadge()

        Me.DialogResult = DialogResult.OK
        Return

ErrorHandler:
        Display_ErrMsg(Err(), Me.Name, w, CStr(StammNr), False)
        Me.DialogResult = DialogResult.Cancel
        Return

    End Sub

    ''' <summary>
    ''' Reads the card and photo sizes in millimetres from the INI file, writing the defaults back
    ''' when a key is missing. It converts them to pixels, sizes the controls and form to match, and
    ''' fills the field and caption tables.
    ''' </summary>
    Private Sub printbadgeF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        pic1.Left = 1
        pic1.Top = 1
        Dim x0 As Integer
        Dim x1 As Integer
        Dim i As Integer

        '' Get card dimensions in mm
        Dim s As String = "BadgeDefines" ' ELS4.INI Sektionsname
        Dim v As String = "CardWidth" 'CardWidth: 85
        Dim ww As String = SearchIniString(ELS4_Inifile, s, v, "")
        If ww = "" Then
            ww = CStr(85)
            WriteIniString(ELS4_Inifile, s, v, ww)
        End If
        x0 = valI(ww) 'value from ELS4.INI
        ' Card sides are clamped to 10 to 200 mm before conversion.
        If x0 < 10 Then x0 = 10
        If x0 > 200 Then x0 = 200

        v = "CardHeight" 'CardHeight: 54
        ww = SearchIniString(ELS4_Inifile, s, v, "")
        If ww = "" Then
            ww = CStr(54)
            WriteIniString(ELS4_Inifile, s, v, ww)
        End If
        x1 = valI(ww) 'value from ELS4.INI
        If x1 < 10 Then x1 = 10
        If x1 > 200 Then x1 = 200

        '' compute card dimensions in pixels
        '' Vertical resolution = 01 m = 1000 mm -> 3779,5 pixels
        ''                             01 mm = 3779,5 / 1000 pixels
        picW = (x0 * 3777) \ 1000
        picH = (x1 * 3777) \ 1000

        v = "PictureWidth" 'PictureWidth: 23
        ww = SearchIniString(ELS4_Inifile, s, v, "")
        If ww = "" Then
            ww = CStr(23)
            WriteIniString(ELS4_Inifile, s, v, ww)
        End If
        x0 = valI(ww) 'value from ELS4.INI
        If x0 < 10 Then x0 = 10
        If x0 > picW Then x0 = picW

        v = "PictureHeight" 'PictureHeight: 31
        ww = SearchIniString(ELS4_Inifile, s, v, "")
        If ww = "" Then
            ww = CStr(31)
            WriteIniString(ELS4_Inifile, s, v, ww)
        End If
        x1 = valI(ww) 'value from ELS4.INI
        If x1 < 10 Then x1 = 10
        If x1 > picH Then x1 = picH

        ' The photo box may not exceed the card. The default 23 x 31 mm gives 86 x 117 pixels.
        pic2W = Math.Min((x0 * 3777) \ 1000, picW)
        pic2H = Math.Min((x1 * 3777) \ 1000, picH)

        '' need for the rectangle
        pic1.Width = picW
        pic1.Height = picH
        pic2.Width = pic2W
        pic2.Height = pic2H

        '' Form limits larger 1 Pixel, sonst wird das
        '' bottom/right border nicht gezeichnet
        Me.ClientSize = New System.Drawing.Size(picW + 2, picH + 2)

        rtb1.Size = pic1.Size
        rtb1.Location = pic1.Location
        CenterToParent()

        LastUsedPrinterName = ""
        Dim e1 As String = GetSetting(AppTitle, "Settings", "printbadgeF_PrnDeviceName", "")
        ' The stored printer name is kept only if it is currently installed; otherwise the system
        ' default is used.
        For i = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            s = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(i)
            If s = e1 Then LastUsedPrinterName = e1
        Next

        '' Feldnamenuebersetzungen
        dbField(1) = "StammNr"
        dbField(2) = "ST_Beschreibung"
        dbField(3) = "TT_Beschreibung"
        dbField(4) = "KartenNr"
        dbField(5) = "Name"
        dbField(6) = "Vorname"
        dbField(7) = "Feld1"
        dbField(8) = "Feld2"
        dbField(9) = "Feld3"
        dbField(10) = "Gueltig_von"
        dbField(11) = "Gueltig_bis"
        dbField(12) = "Bemerkung"
        dbField(13) = "now(*)"
        dbField(14) = "date(now(*))"

        ' Default captions for the "$(…)" placeholders, escaped once here. Slot 2 and slots 7 to 9
        ' are filled per record type in ConvertRTF.
        txField(1) = StringToRTF(LG(522))  ' StammNr..
        txField(2) = ""
        txField(3) = StringToRTF(LG(523)) 'TD_TEXT
        txField(4) = StringToRTF(karte)
        txField(5) = StringToRTF(LG(3))
        txField(6) = StringToRTF(LG(509)) 'vorname
        txField(7) = ""
        txField(8) = ""
        txField(9) = ""
        txField(10) = StringToRTF(LG(525)) 'gueltig_verTEXT
        txField(11) = StringToRTF(LG(526)) 'gueltig_bisTEXT
        txField(12) = StringToRTF(LG(527)) 'bemerkungTEXT
        txField(13) = StringToRTF(LG(208)) 'now(*)
        txField(14) = StringToRTF(LG(452)) 'date(now(*))

    End Sub

    Private Sub printbadgeF_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draws a one-pixel brown frame around the form, within the two spare pixels added to
        ' ClientSize in Load.
        e.Graphics.DrawRectangle(Pens.Brown, 0, 0, Me.Width - 1, Me.Height - 1)
    End Sub

    Private Sub printbadgeF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Persists the printer chosen in the last print dialog, read back in Load.
        SaveSetting(AppTitle, "Settings", "printbadgeF_PrnDeviceName", LastUsedPrinterName)

        If Not gImage2 Is Nothing Then gImage2.Dispose()
        If Not gImage3 Is Nothing Then gImage3.Dispose()
        If Not gImage4 Is Nothing Then gImage4.Dispose()
        If Not ximage1 Is Nothing Then ximage1.Dispose()
        If Not ximage2 Is Nothing Then ximage2.Dispose()
        If Not ximage3 Is Nothing Then ximage3.Dispose()
        If Not ximage4 Is Nothing Then ximage4.Dispose()

        gImage2 = Nothing
        gImage3 = Nothing
        gImage4 = Nothing

        ximage1 = Nothing
        ximage2 = Nothing
        ximage3 = Nothing
        ximage4 = Nothing

    End Sub
    Private Sub pic1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic1.DoubleClick
        ' A double-click on the preview prints the badge again with the same layers.
        PrintBadge()
    End Sub
End Class
