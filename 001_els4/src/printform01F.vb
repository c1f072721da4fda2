' Fills an RTF template with one person's master record and access-right list, then prints it,
' saves it under RTF01, or both. It works either for the record open in the edit form or for each
' item selected in the main list. Load fills the field-name and label tables and restores the
' saved printer, paper bin and check-box states. cmdOkX_Click drives a run by calling ConvertRTF
' for each record, then SaveRTF and PrintRTF according to the three-state file check box.
' ConvertRTF leaves its result both in the rich text box and in txt2, and SaveRTF writes txt2 out,
' so conversion must come first. Unload stores the choices for the next session and clears the
' buffers.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports PRN = System.Drawing.Printing
Imports System.Drawing.Printing
Imports GenTrsData

Friend Class printform01F
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' RTF control words, each with the trailing space that ends the word, so text can follow
    ''' directly.
    ''' </summary>
    Private Const tabRTF As String = "\tab "
    Private Const parRTF As String = "\par "
    ''' <summary>
    ''' Only one master row is read per record; maxcol is the number of columns in that row and the
    ''' last index of the single-record placeholders.
    ''' </summary>
    Private Const maxrec As Integer = 1
    Private Const maxcol As Integer = 14
    ''' <summary>
    ''' Number of access-right rows printed before the list is cut short with a count of the rest.
    ''' </summary>
    Private Const maxAuthLines As Integer = 40
    Dim prnDoc As PRN.PrintDocument
    ''' <summary>
    ''' Label texts that replace the $(name) placeholders, indexed like dbField 1 to 14.
    ''' </summary>
    Dim txField(maxcol) As String
    ''' <summary>
    ''' Placeholder names: 1 to 14 match the column order of the query in ConvertRTF, and 15 to 18
    ''' name the four access-list layouts.
    ''' </summary>
    Dim dbField(18) As String
    ''' <summary>
    ''' Row 1 holds the current master record, with columns in dbField order.
    ''' </summary>
    Dim [record](maxrec, maxcol) As String
    ''' <summary>
    ''' txt2 collects the finished RTF of the last converted record; txt1 is a working buffer.
    ''' </summary>
    Dim txt1, txt2 As String
    Dim xxNameVorname As String

    ''' <summary>
    ''' Set to ulOk, ulCancel or ulUnload by the buttons and Unload, and reset to ulUser once the
    ''' form is shown.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Runs only while the form is loaded, so a second call after disposal does nothing.
    ''' </summary>
    Public Overloads Sub Unload()
        If Not FormLoaded Then Exit Sub
        On Error GoTo err_Unload
        ' Stores the printer, the paper bin index, orientation, second copy and file mode, which
        ' Load and cbPrinter_ClickX read back.
        SaveSetting(AppTitle, "Settings", "printform01F_PrnDeviceName", prnDoc.PrinterSettings.PrinterName)
        Dim i As Short
        For i = 0 To 4
            If optPaperBin(i).Checked Then
                SaveSetting(AppTitle, "Settings", "printform01F_PaperBin", CStr(i))
                Exit For
            End If
        Next
        SaveSetting(AppTitle, "Settings", "printform01F_Orientation", CStr(chkOrientation.CheckState))
        SaveSetting(AppTitle, "Settings", "printform01F_SecondCopy", CStr(chkSecondCopy.CheckState))
        SaveSetting(AppTitle, "Settings", "printform01F_FileRTF", CStr(chkFileRTF.CheckState))
        ' Clears the record buffers and the template text so nothing from this run stays in memory
        ' after closing.
        rtb.Text = "" : Array.Clear(record, 0, record.Length)
        Array.Clear(dbField, 0, dbField.Length) : Array.Clear(txField, 0, txField.Length)
        txt1 = "" : txt2 = "" : prnDoc = Nothing
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
        Exit Sub
err_Unload:
        ' Each error is reported only in debug mode, and Resume Next lets the remaining settings
        ' still be saved and the form still close.
        If DO_DEBUGMODE = True Then MsgBox1(using2S("Error: # (#) in Function printform01F:Form_Unload()", CStr(Err.Number), Err.Description), MsgBoxStyle.Exclamation, "")
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps the numeric pointer codes 0, 11 and 13 to cursors; a nonzero value also marks a run as
    ''' busy for cmdOkX_Click.
    ''' </summary>
    Dim FormMousePtr As Integer
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
            Select Case FormMousePtr
                Case 0 : Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 : Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 : Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                ' Any other code raises run-time error 5.
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the combo entry names an installed printer, and assigns it to the
    ''' print document shared with the rich text box.
    ''' </summary>
    Private Function SetCbPrinter(ByVal cbIdx As Integer) As Boolean
        With Me.cbPrinter
            Dim xx As String = .List(cbIdx)
            For Each prnDev As String In PrinterSettings.InstalledPrinters
                If prnDev = xx Then
                    Me.prnDoc.PrinterSettings.PrinterName = xx
                    SetCbPrinter = True
                    Exit For
                End If
            Next
        End With
    End Function
    ''' <summary>
    ''' Builds the relative path shown on the file check box: the edited record's number, the single
    ''' selected item's number, or a pattern when several or none are selected.
    ''' </summary>
    Private Function StammNrRTF() As String
        If xxStammNr > 0 Then
            StammNrRTF = ".\RTF01\" & Format2("*", CStr(xxStammNr)) & ".rtf"
            Exit Function
        End If
        With els4F.lv1
            Dim xx As String
            Dim StammNr As String
            If .SelectCount = 1 Then
                ' The list item's Name carries the type and the number; part 2 is the master
                ' number.
                StammNr = tvlv_SplitX(.SelectedItem.Name, 2)
                xx = ".\RTF01\" & Format2("*", StammNr) & ".rtf"
            Else
                xx = ".\RTF01\* (xxxxxx).rtf"
            End If
            StammNrRTF = xx
        End With
    End Function
    ''' <summary>
    ''' Writes the converted RTF to RTF01 under the person's name and number. It returns False when
    ''' the user declines to overwrite an existing file or the write fails.
    ''' </summary>
    Private Function SaveRTF(ByVal StammNr As Integer) As Boolean
        Dim msg As String
        Dim xx As MsgBoxResult
        On Error GoTo err_MkDir
        Dim file_dir As String = AppDir & "RTF01"
        ' MkDir is attempted every time; err_MkDir ignores the error raised for a folder that
        ' already exists.
        MkDir(file_dir)
        On Error GoTo 0
        file_dir &= using1S("\#.rtf", Format2(xxNameVorname, CStr(StammNr)))
        Dim FileNr As Integer
        If FileExists(file_dir, False) Then
            msg = using1S(LG(963), file_dir) & vbCrLf
            msg = msg & LG(964)
            ' In a multi-record run the answer can hold for all remaining files: DoAll overwrites
            ' each later file without asking, and DoNone leaves the inner prompt unread so every
            ' later existing file is skipped.
            If IsMultiSelect Then
                If Not (DoAll Or DoNone) Then
                    xx = MsgBox4(msg)
                    ' A result equal to 8 from MsgBox4 sets DoAll; otherwise Cancel sets DoNone.
                    DoAll = (xx = CType(8, MsgBoxResult))
                    If Not DoAll Then DoNone = (xx = MsgBoxResult.Cancel)
                End If
            Else
                xx = MsgBox1(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "")
            End If
            ' Continues to the write only when DoAll is set or the single answer was Yes; for
            ' example, with DoNone set, xx stays at its default and the file is skipped.
            If Not (DoAll Or xx = MsgBoxResult.Yes) Then Exit Function
        End If
        On Error GoTo err_SaveRTF
        FileNr = FreeFile()
        ' Output mode replaces the existing file contents.
        FileOpen(FileNr, file_dir, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        If chkFileRTF.CheckState = CheckState.Unchecked Then
            txt1 = rtb.Rtf : Print(FileNr, txt1)
        Else
            Print(FileNr, txt2)
        End If
        FileClose(FileNr)
        SaveRTF = True
exit_SaveRTF:
        Exit Function
err_MkDir:
        ' Error 75 from MkDir on an existing folder (57 under Mono, which numbers the run-time's
        ' IOException) is ignored. Any other error falls through to the save error handler.
        If Err.Number = 75 Or Err.Number = 57 Then Resume Next
err_SaveRTF:
        Dim errnumber As Integer = Err.Number
        Dim errdescription As String = Err.Description
        MsgBoxDbg(file_dir & vbCrLf & using1I(LG(772), errnumber) & vbCrLf & errdescription, MsgBoxStyle.Exclamation, "")
        Resume exit_SaveRTF
    End Function

    ''' <summary>
    ''' Escapes a plain string for insertion into RTF. Characters with codes below 32, above 122, or
    ''' a backslash become a \' escape built from hex0's two-digit form, lowercased. Braces fall
    ''' above 122 and are escaped too. Other characters pass through unchanged; for example, in
    ''' "a\b" only the backslash is escaped.
    ''' </summary>
    Private Function StringToRTF(ByVal s As String) As String
        Dim i, n As Integer
        Dim xx As String = ""
        For i = 1 To Len(s)
            n = Asc(Mid(s, i, 1))
            If n < 32 Or n > 122 Or n = 92 Then
                xx = xx & "\'" & LCase(hex0(n, 2))
            Else
                xx = xx & Chr(n)
            End If
        Next
        StringToRTF = xx
    End Function
    ''' <summary>
    ''' Loads master record StammNr and fills the template line by line, replacing $(name) with
    ''' labels, #(name) with escaped record values, and the first line's access-list placeholder
    ''' with rows from the device rights view. The result goes to rtb.Rtf and txt2. It returns False
    ''' when a read fails, the record is missing or the template cannot be opened.
    ''' </summary>
    Private Function ConvertRTF(ByVal StammTypNr As Integer, ByVal StammNr As Integer) As Boolean
        Dim tabrtf_ As Boolean
        Dim rtbAppend As Boolean
        Dim parAppend As Boolean
        Dim boolval As Boolean
        Dim rdErr As Boolean
        Dim Qrc As Integer
        Dim tx As String = "StammNr,ST_Beschreibung,TT_Beschreibung,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,Gueltig_von,Gueltig_bis,Bemerkung,now(*),date(now(*))"
        Dim WhereClause As String = "where StammNr=" & CStr(StammNr)
        Dim ordr As String = ""
        ' Column order in tx must match dbField 1 to 14, because placeholders are resolved by that
        ' shared index.
        If Not ReadXRowsXFields("quadalin.VStamms", tx, WhereClause, ordr, maxcol, maxrec, [record], 100, Qrc, rdErr, 0, 0) Then Exit Function
        If Qrc = 0 Then MsgBoxDbg("quadalin.VStamms." & using1I(LG(518), StammNr), MsgBoxStyle.Exclamation, "") : Exit Function
        ' Only the first 10 characters of the validity dates are kept before conversion; column 13
        ' is a full timestamp.
        [record](1, 10) = DateDbToGr(Mid([record](1, 10), 1, 10))
        [record](1, 11) = DateDbToGr(Mid([record](1, 11), 1, 10))
        [record](1, 13) = DateTimeDbToGr([record](1, 13))
        [record](1, maxcol) = DateDbToGr([record](1, maxcol))
        ' These labels depend on the person type, so they are refilled for every record; Load
        ' leaves them empty.
        txField(2) = StringToRTF(xFeld(StammTypNr, 4))
        txField(7) = StringToRTF(xFeld(StammTypNr, 1))
        txField(8) = StringToRTF(xFeld(StammTypNr, 2))
        txField(9) = StringToRTF(xFeld(StammTypNr, 3))
        ' Kept for SaveRTF, which builds the file name from it.
        xxNameVorname = ValidFileName(NameVorname([record](1, 5), [record](1, 6)))
        txt2 = ""
        On Error GoTo err_RTFnotLoaded
        Dim A_RTF As String
        ' Print-only mode reads the session copy that cmdOkX_Click wrote from the rich text box.
        ' File and file-plus-print modes read the template file directly.
        If chkFileRTF.CheckState = CheckState.Unchecked Then
            A_RTF = AppDir & TS_SESSION_ID & using1S("form01#.$$$", xLG_xx(xLG_PG))
        Else
            A_RTF = AppDir & using1S("form01#.rtf", xLG_xx(xLG_PG))
        End If
        Dim rtbfilenr As Integer = FreeFile()
        FileOpen(rtbfilenr, A_RTF, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
        Dim linein, txSrch, txval As String
        Dim iFld, iPos, iTab, N As Integer
        While Not EOF(rtbfilenr)
            linein = LineInput(rtbfilenr)
            ' Lines without any "$(" skip the label loop. Matching uses text comparison, so
            ' placeholder case does not matter.
            iFld = InStr(1, linein, "$(", CompareMethod.Text)
            If iFld > 0 Then
                For iFld = 1 To maxcol
                    txSrch = "$(" & dbField(iFld) & ")"
                    txt1 = Replace(linein, txSrch, txField(iFld), 1, -1, CompareMethod.Text)
                    linein = txt1
                Next
            End If
            iFld = InStr(1, linein, "#(", CompareMethod.Text)
            If iFld > 0 Then
                For iFld = 1 To maxcol
                    txSrch = "#(" & dbField(iFld) & ")"
                    ' Record values are escaped here, while the labels in txField were already
                    ' escaped when they were set.
                    txval = StringToRTF([record](1, iFld))
                    txt1 = Replace(linein, txSrch, txval, 1, -1, CompareMethod.Text)
                    linein = txt1
                Next
                ' Once one line has held a list placeholder, later lines are no longer searched
                ' for list placeholders.
                If Not rtbAppend Then
                    For iFld = 15 To maxcol + 4
                        txSrch = "#(" & dbField(iFld) & ")"
                        iPos = InStr(1, linein, txSrch, CompareMethod.Text)
                        If iPos > 0 Then
                            ' Zeile ist eine Berechtigungszeile
                            iTab = InStr(1, linein, "\tab", CompareMethod.Text)
                            ' When the placeholder comes after a \tab on its line, each added row
                            ' starts with a tab as well, so the rows stay aligned under the first
                            ' one.
                            tabrtf_ = iTab > 0 And iTab < iPos
                            ' col 1 to 4 selects the row layout for BERECHTIGUNGEN_LISTE_1 to _4.
                            Dim col As Integer = iFld - maxcol
                            Dim tx1 As String = "DeviceNr,LeserNr,Device_Beschreibung,ZeitzonenNr,ZZonen_Beschreibung"
                            Dim m As Integer
                            Dim maxrec1, maxcol1, m1 As Integer
                            maxcol1 = 5
                            ordr = "order by DeviceTyp,Device_Beschreibung,LeserNr,DeviceNr"
                            ' The count sizes record1; an error flag from Get_Count closes the
                            ' template and fails the conversion.
                            maxrec1 = Get_Count("quadalin.Device_Rechte", WhereClause, 1, boolval)
                            If boolval Then FileClose(rtbfilenr) : Exit Function
                            Dim [record1](maxrec1, maxcol1) As String
                            If Not ReadXRowsXFields("quadalin.VDevice_Rechte", tx1, WhereClause, ordr, maxcol1, maxrec1, [record1], 100, Qrc, rdErr, 0, 0) Then
                                [record1] = Nothing
                                FileClose(rtbfilenr) : Exit Function
                            End If
                            ' With no rights, the placeholder becomes a dotted line and the row
                            ' loop below does not run.
                            If Qrc = 0 Then
                                txt1 = Replace(linein, txSrch, "..........", Count:=1, compare:=CompareMethod.Text)
                            End If
                            ' Saving to file prints every row: m = Qrc - 40 makes the limit Qrc,
                            ' even when Qrc is below 40. Printing allows up to 5 extra rows: Qrc
                            ' 43 gives m 3 and all 43 rows, while Qrc 50 gives m 10, reset to 0,
                            ' so 40 rows plus the overflow note.
                            If chkFileRTF.CheckState = CheckState.Checked Then
                                m = Qrc - maxAuthLines
                            Else
                                m = 0
                                If Qrc > maxAuthLines Then
                                    m = Qrc - maxAuthLines : If m > 5 Then m = 0
                                End If
                            End If
                            For m1 = 1 To MinI(Qrc, maxAuthLines + m)
                                ' Truncation keeps the tab columns narrow: reader number to maxcol
                                ' (14) characters, device text to 41 and zone text to 35.
                                [record1](m1, 2) = StringMaxChars([record1](m1, 2), maxcol)
                                [record1](m1, 3) = StringMaxChars([record1](m1, 3), 41)
                                [record1](m1, 5) = StringMaxChars([record1](m1, 5), 35)
                                txval = StringToRTF([record1](m1, 3))
                                ' Layouts: 1 is the device only; 2 adds the reader; 3 adds the
                                ' reader, the zone number and the zone text; 4 puts the reader in
                                ' brackets after the device, then the zone number and the zone
                                ' text.
                                Select Case col
                                    Case 1 : txval = StringToRTF([record1](m1, 3))
                                    Case 2 : txval = txval & tabRTF & StringToRTF([record1](m1, 2))
                                    Case 3
                                        txval = txval & tabRTF & StringToRTF([record1](m1, 2))
                                        txval = txval & tabRTF & StringToRTF([record1](m1, 4))
                                        txval = txval & " " & StringToRTF([record1](m1, 5))
                                    Case 4
                                        If [record1](m1, 2) <> "" Then txval = txval & " (" & StringToRTF([record1](m1, 2)) & ")"
                                        txval = txval & tabRTF & StringToRTF([record1](m1, 4))
                                        txval = txval & tabRTF & StringToRTF([record1](m1, 5))
                                End Select
                                ' The first row replaces the placeholder. A trailing \par on that
                                ' line is removed and added back after the last row, so every
                                ' added row lands inside the same paragraph run.
                                If m1 = 1 Then
                                    txt1 = Replace(linein, txSrch, txval, Count:=1, compare:=CompareMethod.Text)
                                    If StrEqual(VB.Right(txt1, 4), RTrim(parRTF)) Then
                                        txt1 = Mid(txt1, 1, Len(txt1) - 4)
                                        parAppend = True
                                    End If
                                Else
                                    ' Each later row begins a new RTF paragraph on its own source
                                    ' line.
                                    txt1 = txt1 & vbCrLf & parRTF
                                    If tabrtf_ Then txt1 = txt1 & tabRTF
                                    txt1 = txt1 & txval
                                End If
                            Next
                            ' Reached only when printing more than 45 rows. Two dotted lines, the
                            ' number of rows not shown (Qrc - 40, e.g. 10 for Qrc 50), and two
                            ' more dotted lines mark the cut.
                            If Qrc > maxAuthLines + m Then
                                For N = 1 To 2
                                    txt1 = txt1 & vbCrLf & parRTF
                                    If tabrtf_ Then txt1 = txt1 & tabRTF
                                    txt1 = txt1 & ".........."
                                Next
                                txt1 = txt1 & vbCrLf & parRTF
                                If tabrtf_ Then txt1 = txt1 & tabRTF
                                Dim txtmore As String = "(" & using1I(LG(1162), Qrc - maxAuthLines) & ")"
                                txval = StringToRTF(txtmore)
                                txt1 = txt1 & txval
                                For N = 1 To 2
                                    txt1 = txt1 & vbCrLf & parRTF
                                    If tabrtf_ Then txt1 = txt1 & tabRTF
                                    txt1 = txt1 & ".........."
                                Next
                            End If
                            [record1] = Nothing
                            If parAppend Then
                                linein = txt1 & RTrim(parRTF)
                            Else
                                linein = txt1
                            End If
                            ' Set here so no later line gets a list expansion.
                            rtbAppend = True
                        End If
                    Next
                End If
            End If
            ' Lines are joined with CRLF, and the first line has no leading break.
            If txt2 = "" Then
                txt2 = linein
            Else
                txt2 = txt2 & vbCrLf & linein
            End If
        End While
        FileClose(rtbfilenr)
        ' Assigning the whole text parses it as RTF; a malformed template raises an error that
        ' goes to err_RTFnotLoaded.
        rtb.Rtf = txt2
        ConvertRTF = True
exit_ConvertRTF:
        Exit Function
err_RTFnotLoaded:
        Dim errnumber As Integer = Err.Number
        Dim errdescription As String = Err.Description
        MsgBoxDbg(A_RTF & vbCrLf & using1I(LG(772), errnumber) & vbCrLf & errdescription, MsgBoxStyle.Exclamation, "")
        Resume exit_ConvertRTF
    End Function
    ''' <summary>
    ''' Applies the form's orientation, copy count, paper bin and 15-unit margins to the shared
    ''' print document, then prints the rich text box through SelPrint. It returns False on any
    ''' error except 380 and 483, which only skip the failing statement.
    ''' </summary>
    Private Function PrintRTF() As Boolean
        On Error GoTo err_printRTF
        Dim pgSettings As PageSettings = prnDoc.DefaultPageSettings
        If chkOrientation.CheckState = CheckState.Checked Then
            pgSettings.Landscape = True
        Else
            pgSettings.Landscape = False
        End If
        pgSettings = Nothing

        Dim prnSettings As PrinterSettings = prnDoc.PrinterSettings
        If chkSecondCopy.CheckState = CheckState.Checked Then
            prnSettings.Copies = 2
        Else
            prnSettings.Copies = 1
        End If
        prnSettings = Nothing
        Dim i As Short
        For i = 0 To 4
            If optPaperBin(i).Checked Then
                Dim paperKlasse As New PaperSource
                ' Each paper bin option's Tag holds the RawKind to request; Load sets it.
                Dim xx As Integer = valI(CStr(optPaperBin(i).Tag))
                paperKlasse.RawKind = xx
                prnDoc.DefaultPageSettings.PaperSource = paperKlasse
                Exit For
            End If
        Next
        Dim margins As Printing.Margins = prnDoc.DefaultPageSettings.Margins
        margins.Left = 15 : margins.Top = 15
        margins.Right = 15 : margins.Bottom = 15 : margins = Nothing

        ' The rich text box receives the configured document before SelPrint is called.
        rtb.PrintDocument = prnDoc
        Me.rtb.SelPrint()

        PrintRTF = True
exit_PrintRTF:
        Exit Function
err_printRTF:
        Dim errnumber As Integer = Err.Number
        Dim errdescription As String = Err.Description
        Select Case errnumber
            Case 380
                Resume Next
            Case 483
                Resume Next
        End Select
        MsgBoxDbg(using1I(LG(772), errnumber) & vbCrLf & errdescription, MsgBoxStyle.Exclamation, "")
        Resume exit_PrintRTF
    End Function
    ''' <summary>
    ''' Switches the printer, then enables bin options 1 to 4 only if the printer reports a source
    ''' with the matching RawKind. Option 0 is never disabled here. The saved bin is checked again
    ''' if it is still enabled; otherwise option 0 is checked.
    ''' </summary>
    Private Sub cbPrinter_ClickX() Handles cbPrinter.ClickX
        If cbPrinter.ListIndex = -1 Then Exit Sub
        On Error GoTo err_cbPrinter_Click
        Me.MousePointer() = 11
        Me.SetCbPrinter(cbPrinter.ListIndex)

        Dim lastPaperBin As Short = CShort(GetSetting(AppTitle, "Settings", "printform01F_PaperBin", CStr(0)))
        Dim maxcount As Integer = prnDoc.PrinterSettings.PaperSources.Count
        ' One slot more than there are sources; with no sources maxcount becomes -1, every inner
        ' loop is skipped, and options 1 to 4 are disabled.
        Dim anzPaperbins(maxcount) As Integer
        maxcount = maxcount - 1
        Dim enb As Boolean
        If maxcount >= 0 Then
            For i1 As Integer = 0 To maxcount
                Dim paperBin As PaperSource = prnDoc.PrinterSettings.PaperSources(i1)
                Dim PaperKind As Integer = paperBin.RawKind
                anzPaperbins(i1) = PaperKind
            Next
        End If
        For i As Short = 1 To 4
            enb = False
            For i1 As Integer = 0 To maxcount
                If anzPaperbins(i1) = valI(CStr(optPaperBin(i).Tag)) Then enb = True : Exit For
            Next
            optPaperBin(i).Enabled = enb
            If enb Then
                ' Setting lastPaperBin to -1 marks the saved bin as restored, so the fallback
                ' below is skipped. For example, saved index 2 is restored when the printer offers
                ' RawKind 3.
                If i = lastPaperBin Then optPaperBin(i).Checked = True : lastPaperBin = -1
            End If
        Next
        If lastPaperBin >= 0 Then optPaperBin(0).Checked = True
exit_cbPrinter_Click:
        Me.MousePointer() = 0
        Exit Sub
err_cbPrinter_Click:
        Dim iErr As Integer = Err.Number
        Dim sErr As String = Err.Description
        Select Case iErr
            ' Errors 380 and 483 leave the option disabled and continue with the next statement.
            Case 380 : enb = False : Resume Next
            Case 483 : enb = False : Resume Next
        End Select
        MsgBoxDbg(using1I(LG(772), iErr) & vbCrLf & sErr, MsgBoxStyle.Exclamation, "")
        Resume exit_cbPrinter_Click
    End Sub
    ''' <summary>
    ''' Last state handled, used to force the box through Unchecked, Checked and Indeterminate in
    ''' that order.
    ''' </summary>
    Dim xFileValue As CheckState
    Private Sub chkFileRTF_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkFileRTF.CheckStateChanged
        Dim chk As CheckBox = chkFileRTF
        ' Leaving Checked always goes to Indeterminate. Setting the state fires this handler
        ' again, which then runs the Else branch with Indeterminate.
        If xFileValue = CheckState.Checked Then
            xFileValue = CheckState.Indeterminate
            chk.CheckState = CheckState.Indeterminate
        ElseIf xFileValue = CheckState.Indeterminate And chk.CheckState = CheckState.Checked Then
            ' Mono's CheckBox goes from Indeterminate to Checked, where .NET's goes to Unchecked:
            ' that click closes the cycle here too.
            chk.CheckState = CheckState.Unchecked
        Else
            ' Unchecked prints only; Checked saves only, so the print options are disabled;
            ' Indeterminate does both and adds "[+]" to the caption.
            Select Case chk.CheckState
                Case CheckState.Unchecked
                    Me.frmPaperBin.Enabled = True
                    Me.chkOrientation.Enabled = True
                    Me.chkSecondCopy.Enabled = True
                    chk.Text = chk.Tag
                    cmdOk.Text = LG(20)
                Case CheckState.Checked
                    Me.frmPaperBin.Enabled = False
                    Me.chkOrientation.Enabled = False
                    Me.chkSecondCopy.Enabled = False
                    chk.Text = chk.Tag
                    cmdOk.Text = LG(9)
                Case CheckState.Indeterminate
                    Me.frmPaperBin.Enabled = True
                    Me.chkOrientation.Enabled = True
                    Me.chkSecondCopy.Enabled = True
                    chk.Text = chk.Tag & " [+]"
                    cmdOk.Text = LG(20)
            End Select
            xFileValue = chk.CheckState
        End If
        chk = Nothing
    End Sub
    ''' <summary>
    ''' Closes the dialog with Cancel without any conversion.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The dialog closes with OK only when the whole run succeeded; otherwise it stays open.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        If cmdOkX_Click() Then
            UnloadMode = UnloadModeEnum.ulOk
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
    ''' <summary>
    ''' Runs the conversion for the edited record or for every selected list item, and returns True
    ''' only when no step aborted.
    ''' </summary>
    Private Function cmdOkX_Click() As Boolean
        ' A nonzero pointer means a run is in progress, so a second click only beeps.
        If MousePointer <> 0 Then BeepZ() : Exit Function
        MousePointer = 11
        ' A record opened in the edit form, passed in through Tag, is always a single run; the
        ' list's multi-selection applies only otherwise.
        If xxStammNr > 0 Then
            IsMultiSelect = False
        Else
            IsMultiSelect = (els4F.lv1.SelectCount > 1)
        End If
        ' The overwrite choices from SaveRTF hold only for one run.
        DoAll = False : DoNone = False
        ' The info label shows progress during the run and is restored from Tag at
        ' exit_ConvertRTF.
        Me.lblInfo.Tag = lblInfo.Text
        Dim A_RTF As String
        ' For print-only mode, the template is loaded into the rich text box and its RTF text is
        ' written to a per-session file, which ConvertRTF then reads.
        If chkFileRTF.CheckState = CheckState.Unchecked Then
            On Error GoTo err_RTFnotLoaded
            A_RTF = AppDir & using1S("form01#.rtf", xLG_xx(xLG_PG))
            rtb.LoadFile(A_RTF)
            Dim rtbnr As Integer = FreeFile()
            A_RTF = AppDir & TS_SESSION_ID & using1S("form01#.$$$", xLG_xx(xLG_PG))
            FileOpen(rtbnr, A_RTF, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
            txt1 = rtb.Rtf
            Print(rtbnr, txt1)
            FileClose(rtbnr)
        End If

        On Error GoTo err_ConvertRTF
        Dim xx As String
        If xxStammNr > 0 Then
            xx = NameVorname(stammF._txtEdit_1.Text, stammF._txtEdit_2.Text)
            If chkFileRTF.CheckState = CheckState.Checked Then
                lblInfo.Text = xx & " .........."
            Else
                lblInfo.Text = using1S(LG(769), xx)
            End If : lblInfo.Refresh()
            Dim StammTypNr As Integer = valI(stamm.StammTyp.Value)
            Dim StammNr As Integer = xxStammNr
            If Not ConvertRTF(StammTypNr, StammNr) Then GoTo exit_ConvertRTF
            Dim save_ok As Boolean
            ' CheckState above 0 means Checked or Indeterminate, the modes that save a file.
            If chkFileRTF.CheckState > 0 Then
                save_ok = SaveRTF(StammNr)
            Else
                save_ok = True
            End If
            If save_ok Then
                ' A declined overwrite makes save_ok False and skips printing for that record, but
                ' the run goes on.
                If chkFileRTF.CheckState <> CheckState.Checked Then
                    If Not PrintRTF() Then GoTo exit_ConvertRTF
                End If
            End If
        Else
            With els4F.lv1
                Dim i As Integer
                For i = 0 To .SelectCount - 1
                    Dim lvitem As System.Windows.Forms.ListViewItem
                    lvitem = .SelectedItems(i)
                    If chkFileRTF.CheckState = CheckState.Checked Then
                        lblInfo.Text = lvitem.Text & " .........."
                    Else
                        lblInfo.Text = using1S(LG(769), lvitem.Text)
                    End If : lblInfo.Refresh()
                    ' The list item's Name holds the person type in part 1 and the master number
                    ' in part 2.
                    Dim StammTypNr As Integer = valI(tvlv_SplitX(lvitem.Name, 1))
                    Dim StammNr As Integer = valI(tvlv_SplitX(lvitem.Name, 2))
                    ' A failed conversion or print stops the remaining selected items too.
                    If Not ConvertRTF(StammTypNr, StammNr) Then GoTo exit_ConvertRTF
                    Dim save_ok As Boolean
                    If chkFileRTF.CheckState > 0 Then
                        save_ok = SaveRTF(StammNr)
                    Else
                        save_ok = True
                    End If
                    If save_ok Then
                        If chkFileRTF.CheckState <> CheckState.Checked Then
                            If Not PrintRTF() Then GoTo exit_ConvertRTF
                        End If
                    End If
                Next
            End With
        End If
        cmdOkX_Click = True
exit_ConvertRTF:
        lblInfo.Text = lblInfo.Tag
        MousePointer = 0
        Exit Function
err_RTFnotLoaded:
        Dim errnumber As Integer = Err.Number
        Dim errdescription As String = Err.Description
        MsgBoxDbg(A_RTF & vbCrLf & using1I(LG(772), errnumber) & vbCrLf & errdescription, MsgBoxStyle.Exclamation, "")
        Resume exit_ConvertRTF
err_ConvertRTF:
        errnumber = Err.Number
        errdescription = Err.Description
        MsgBoxDbg(using1I(LG(772), errnumber) & vbCrLf & errdescription, MsgBoxStyle.Exclamation, "")
        Resume exit_ConvertRTF
    End Function

    ''' <summary>
    ''' F1 without Shift, Ctrl or Alt opens help context 2700.
    ''' </summary>
    Private Sub printform01F_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Dim KeyCode As Integer = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1 : els4F.ShowHelpContextID(2700)
        End Select
    End Sub
    Private Sub printform01F_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    ''' <summary>
    ''' A master number above 0 comes from the form's Tag and selects the single-record path.
    ''' </summary>
    Private xxStammNr As Integer
    Private IsMultiSelect As Boolean
    Private DoAll, DoNone As Boolean
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Guarded by FormLoaded so the setup runs once per form instance.
    ''' </summary>
    Private Sub printform01F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        CenterToParent()
        xxStammNr = valI(CStr(Me.Tag))
        Me.Text = ELS4_INFO & LG(1152)
        ' Shares the rich text box's print document, so SetCbPrinter and PrintRTF configure what
        ' SelPrint uses.
        prnDoc = rtb.PrintDocument

        frmPaperBin.Text = LG(1153)
        Me.frmPaperBin.BackColor = System.Drawing.SystemColors.Control
        ' Tags hold the RawKind values matched against the printer's paper sources and sent with
        ' the print job.
        optPaperBin(0).Text = LG(1154) : optPaperBin(0).Tag = "15"
        optPaperBin(1).Text = LG(1155) : optPaperBin(1).Tag = "1"
        optPaperBin(2).Text = LG(1156) : optPaperBin(2).Tag = "3"
        optPaperBin(3).Text = LG(1157) : optPaperBin(3).Tag = "2"
        optPaperBin(4).Text = LG(1158) : optPaperBin(4).Tag = "4"
        Dim xx, zz As String
        ' Restores the saved printer name if it is still installed; otherwise the first printer is
        ' selected.
        xx = GetSetting(AppTitle, "Settings", "printform01F_PrnDeviceName", PRINT_LV.PrinterDeviceName)
        Dim lastDevice As Integer = -1
        Dim i As Integer
        For Each zz In PrinterSettings.InstalledPrinters
            i = cbPrinter.AddItem(zz, -1)
            If zz = xx Then lastDevice = i
        Next
        If cbPrinter.ListCount > 0 Then
            If lastDevice >= 0 Then
                cbPrinter.ListIndex = lastDevice
            Else
                cbPrinter.ListIndex = 0
            End If
        End If

        Me.frmPaperX.Text = LG(1159)
        Me.frmPaperX.BackColor = System.Drawing.SystemColors.Control
        chkOrientation.Text = LG(1160)
        chkSecondCopy.Text = LG(1161)
        ' The caption is kept in Tag so the check handler can restore it or append "[+]".
        chkFileRTF.Text = StammNrRTF()
        chkFileRTF.Tag = chkFileRTF.Text
        If xxStammNr > 0 Then
            Dim sName, sTypDesc As String
            sName = NameVorname(stammF._txtEdit_1.Text, stammF._txtEdit_2.Text)
            Dim StammTypNr As Integer = valI(stamm.StammTyp.Value)
            sTypDesc = UCase(xFeld(StammTypNr, 4))
            lblInfo.Text = Format2(sName, sTypDesc)
        Else
            lblInfo.Text = Format2(els4F.lblTitle.Text, els4F.sb2.Items(0).Text)
        End If
        cmdOk.Text = LG(20)
        cmdEsc.Text = LG(10)

        ' Index i here must match column i of the query in ConvertRTF.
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
        dbField(maxcol) = "date(now(*))"
        ' Placeholders 15 to 18 select access-list layouts 1 to 4 (col = index - 14).
        dbField(15) = "BERECHTIGUNGEN_LISTE_1"
        dbField(16) = "BERECHTIGUNGEN_LISTE_2"
        dbField(17) = "BERECHTIGUNGEN_LISTE_3"
        dbField(18) = "BERECHTIGUNGEN_LISTE_4"

        ' Labels are escaped once here; entries 2 and 7 to 9 depend on the person type and are set
        ' in ConvertRTF.
        txField(1) = StringToRTF(LG(522))
        txField(2) = ""
        txField(3) = StringToRTF(LG(523))
        txField(4) = StringToRTF(karte)
        txField(5) = StringToRTF(LG(3))
        txField(6) = StringToRTF(LG(509))
        txField(7) = ""
        txField(8) = ""
        txField(9) = ""
        txField(10) = StringToRTF(LG(525))
        txField(11) = StringToRTF(LG(526))
        txField(12) = StringToRTF(LG(527))
        txField(13) = StringToRTF(LG(208))
        txField(maxcol) = StringToRTF(LG(452))
        ' Reset before restoring the saved file mode, so the check handler applies the restored
        ' state through its normal branch.
        xFileValue = CheckState.Unchecked
        chkOrientation.CheckState = CCheckBoxState(valI(GetSetting(AppTitle, "Settings", "printform01F_Orientation", CStr(0))))
        chkSecondCopy.CheckState = CCheckBoxState(valI(GetSetting(AppTitle, "Settings", "printform01F_SecondCopy", CStr(0))))
        chkFileRTF.CheckState = CCheckBoxState(valI(GetSetting(AppTitle, "Settings", "printform01F_FileRTF", CStr(0))))
    End Sub
    ''' <summary>
    ''' Clearing the flag lets a new instance load and makes any later Unload call do nothing.
    ''' </summary>
    Private Sub printform01F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
