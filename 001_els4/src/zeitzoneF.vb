' Edits one time zone: a description plus a grid of 42 four-digit time fields in 7 rows of 6
' columns (a min pair, a plus pair and an impulse pair per row). Load creates the grid controls
' once per form lifetime, guarded by zeitzoneF_loaded, which Disposed clears again. On OK,
' CheckIntervals validates every field and packs it into ZeitenString and ZeitenString2.
' cmdOkX_Click then updates or inserts the zone depending on Me.Tag, compares against ar(1) to
' ar(3) in update mode, and refreshes the lists on els4F. Closing clears the inputs; a user close
' can start a 40 ms timer whose Unload removes the created controls.
Imports System.Drawing
Partial Friend Class zeitzoneF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Value of a blank time field, used both in the packed string and as text written back into a
    ''' lower field left empty.
    ''' </summary>
    Private Const N4 As String = "0000"
    Private Const MAX_TABLE_FIELDS As Integer = 7
    ''' <summary>
    ''' Highest txtEdit index; the OK loops start at 1, so only txtEdit(1) is trimmed and required,
    ''' while Load and FormClosing clear 0 to MAX_EDIT.
    ''' </summary>
    Private Const MAX_EDIT As Short = 1
    Private WithEvents UnloadTimer As New Timer

    Private ar() As String
    ''' <summary>
    ''' Indexes 1 to 42 match the created intv fields, and element 0 stays unused; each entry holds
    ''' the four-character form CheckIntervals builds.
    ''' </summary>
    Private xIntv(42) As String
    Private xtable As String
    ''' <summary>
    ''' 42 fields × 4 characters = 168; field k sits at positions k*4-3 to k*4, for example field 7
    ''' at 25 to 28.
    ''' </summary>
    Private ZeitenString As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(168)
    ''' <summary>
    ''' Four slots of 24 characters, each filled with the last grid row by CheckIntervals.
    ''' </summary>
    Private ZeitenString2 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(96)
    ''' <summary>
    ''' FormClosing starts the unload timer only while this is still ulUser; Load, OK, Esc and
    ''' Unload each set another value.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private ZeitzonenNr As Integer
    ''' <summary>
    ''' Stores the clicked field's index plus one, so 0 means no pending click.
    ''' </summary>
    Private txtIntvMouseDown As Integer ' CtlIndex+1
    Private FormMousePtr As Integer

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Shown, AddressOf zeitzoneF_Shown
    End Sub

    ''' <summary>
    ''' Switching to ulUnload here means the Close that Unload later issues does not start the timer
    ''' again.
    ''' </summary>
    Private Sub StartUnloadTimer()

        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload

    End Sub

    ''' <summary>
    ''' Removes the created labels 2 to 7 and fields 1 to 42 in reverse order, only if Load has run;
    ''' UnloadMode is set before Close so FormClosing does not schedule another unload.
    ''' </summary>
    Public Sub Unload()

        Dim i As Short
        If zeitzoneF_loaded Then
            For i = 7 To 2 Step -1
                lblTag.Unload(i)
            Next
            For i = 42 To 1 Step -1
                intv.Unload(i)
            Next
        End If
        Me.Tag = ""
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps the codes 0, 11 and 13 to cursors (13 gives AppStarting); any other code raises error
    ''' 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
            Select Case FormMousePtr
                Case 0 ' 0 - Standardzeiger
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 ' 11 - Sanduhr
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 ' 13 - Hand
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Public Property ZZoneNr() As Integer
        Get
            ZZoneNr = ZeitzonenNr
        End Get
        Set(ByVal value As Integer)
            ZeitzonenNr = value
        End Set
    End Property
    ''' <summary>
    ''' Returns 0 on success, otherwise the intv index to focus, with the message text left in info.
    ''' Fields are walked from 1 to 42 and packed into ZeitenString one by one, so an early exit
    ''' leaves the string only partly updated. The pair rules run once a row is complete, at each
    ''' multiple of 6.
    ''' </summary>
    Private Function CheckIntervals(ByRef info As String) As Short

        Dim errCode As Short
        Dim ctlIndex As Short
        Dim c1, c2, c3, c4, c5, c6 As Integer
        Dim zz1, zz2, zz3 As Boolean
        Dim Stunde1, Minute1 As Double


        For ctlIndex = 1 To 6 * 7
            ' A trimmed length of 0 counts as blank and 1 to 3 is rejected; 4 or more is handed to
            ' Str0S for the four-character form.
            Select Case Len(Trim(intv(ctlIndex).Text))
                Case 0
                    xIntv(ctlIndex) = N4
                Case 1, 2, 3
                    info = LG(104) '"max 4 Stellen (Zahl)"
                    CheckIntervals = ctlIndex
                    Exit Function
                Case Else
                    xIntv(ctlIndex) = Str0S(intv(ctlIndex).Text, 4)
            End Select

            ' For the upper field of a pair that has a value while the lower one is blank, only
            ' the text box is filled; xIntv of the lower field is already N4, so the packed value
            ' stays the same.
            If ctlIndex Mod 2 = 0 Then
                If xIntv(ctlIndex) <> N4 And xIntv(ctlIndex - 1) = N4 Then
                    intv(ctlIndex - 1).Text = N4 ' 0000 eintragen, weil nicht eingetragen,
                End If
            End If

            '.... 1. Zifferngruppe
            Stunde1 = Val(Microsoft.VisualBasic.Left(xIntv(ctlIndex), 2))
            ' The first two and last two characters give hour and minute, for example "0830" gives
            ' 8 and 30, while "2460" fails the hour test.
            Minute1 = Val(Microsoft.VisualBasic.Right(xIntv(ctlIndex), 2))

            If Stunde1 >= 0 And Stunde1 <= 23 Then
            Else
                info = LG(105) '"Stunde ist ungültig"
                CheckIntervals = ctlIndex
                Exit Function
            End If

            If Minute1 >= 0 And Minute1 <= 59 Then
            Else
                info = LG(106) '"Minute ist ungültig"
                CheckIntervals = ctlIndex
                Exit Function
            End If


            '... Minuten und Stunden prüfen

            If ctlIndex Mod 6 = 0 Then

                errCode = 0
                ' The row's six fields as numbers; at ctlIndex 12 these are fields 7 to 12.
                c1 = valI(xIntv(ctlIndex - 5))  ' Interval minMin
                c2 = valI(xIntv(ctlIndex - 4))  ' Interval minMax
                c3 = valI(xIntv(ctlIndex - 3))  ' Interval plusMin
                c4 = valI(xIntv(ctlIndex - 2))  ' Interval plusMax
                c5 = valI(xIntv(ctlIndex - 1))  ' Impulse  Min
                c6 = valI(xIntv(ctlIndex))      ' Impulse  Max

                ' A pair counts as empty only when both of its values are 0.
                zz1 = (c1 = 0 And c2 = 0)        ' minIntervall leer ?
                zz2 = (c3 = 0 And c4 = 0)        ' plusIntervall leer ?
                zz3 = (c5 = 0 And c6 = 0)        ' Impuls leer ?

                ' With the min pair empty, any nonzero plus or impulse value is an error, and the
                ' first offending column is kept.
                If zz1 Then      ' minIntervall leer ?
                    If c3 <> 0 Then
                        errCode = 3
                    End If

                    If errCode = 0 Then
                        If c4 <> 0 Then
                            errCode = 4
                        End If
                    End If

                    If errCode = 0 Then
                        If c5 <> 0 Then
                            errCode = 5
                        End If
                    End If

                    If errCode = 0 Then
                        If c6 <> 0 Then
                            errCode = 6
                        End If
                    End If


                    ' info is set whenever this block runs; a later block that runs replaces it,
                    ' so the user only sees a message when errCode ends nonzero.
                    info = LG(107)
                    'Interval MIN ist leer, aber MAX nicht ist nicht erlaubt.

                End If

                ' With the plus pair empty, the impulse pair must be empty as well.
                If errCode = 0 Then
                    If zz2 Then
                        If c5 <> 0 Then
                            errCode = 5
                        End If

                        If errCode = 0 Then
                            If c6 <> 0 Then
                                errCode = 6
                            End If
                        End If

                        info = LG(108)
                        'Interval PLUS ist leer, aber MIN oder MAX nicht ist nicht erlaubt.
                    End If

                End If


                If errCode = 0 Then
                    ' Every non-empty pair needs max greater than min; if several fail, the later
                    ' assignment wins, for example c1=800 with c2=700 gives errCode 2.
                    If (Not zz1) And (c2 <= c1) Then errCode = 2
                    If (Not zz2) And (c4 <= c3) Then errCode = 4
                    '// Impulsintervall muss oben liegen
                    If (Not zz3) And (c6 <= c5) Then errCode = 6
                    info = LG(109)
                    'Intervall MAX muss größer als MIN sein.

                End If

                If errCode = 0 Then
                    ' Pairs must also ascend along the row: plus min after min max, and impulse
                    ' min after plus max.
                    If (c3 <= c2) And (Not zz2) Then errCode = 3
                    If (c5 <= c4) And (Not zz3) Then errCode = 5
                    info = LG(110)
                    'Intervall PLUS-MIN muss größer als MAX sein.
                End If

                If errCode <> 0 Then
                    ' errCode is the column 1 to 6 inside the row, so row end 18 with errCode 4
                    ' points to field 16.
                    CheckIntervals = errCode + ctlIndex - 6
                    Exit Function
                End If

            End If
            Mid(ZeitenString.Value, ctlIndex * 4 - 3, 4) = xIntv(ctlIndex)
        Next ctlIndex

        ' Position 145 is where field 37 starts (37*4-3), so these 24 characters are the last row,
        ' fields 37 to 42, copied into all four slots.
        Mid(ZeitenString2.Value, 1 * 24 - 23, 24) = Mid(ZeitenString.Value, 145, 24)
        Mid(ZeitenString2.Value, 2 * 24 - 23, 24) = Mid(ZeitenString.Value, 145, 24)
        Mid(ZeitenString2.Value, 3 * 24 - 23, 24) = Mid(ZeitenString.Value, 145, 24)
        Mid(ZeitenString2.Value, 4 * 24 - 23, 24) = Mid(ZeitenString.Value, 145, 24)


    End Function

    ''' <summary>
    ''' Clears every field by row and column, idx = y*6 + x, then puts the focus on the first field.
    ''' </summary>
    Private Sub cmdDelIntv_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelIntv.Click
        Dim y As Integer, x As Integer, idx As Short
        For y = 0 To 6
            For x = 1 To 6
                idx = y * 6 + x
                intv(idx).Text = ""
            Next
        Next
        xSetFocus(intv(1), False)
    End Sub

    Private Sub cmdEsc_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' ulCancel is not ulUser, so the following FormClosing does not start the unload timer.
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
    End Sub
    Private Sub cmdIOZuo_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdIOZuo.Click
    End Sub
    Private Sub cmdOk_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' The static flag blocks a second click while cmdOkX_Click runs, for example while a
        ' message box is open.
        Static cmdOkLock As Boolean
        If cmdOkLock Then Exit Sub
        cmdOkLock = True
        cmdOkX_Click()
        cmdOkLock = False
    End Sub

    ''' <summary>
    ''' Validates the inputs and writes the zone, then closes with OK; any failure returns early
    ''' with the dialog still open.
    ''' </summary>
    Private Sub cmdOkX_Click()

        Dim doSetElsIO As Boolean
        Dim i As Short
        Dim s As String = ""
        i = 1
        ' Only txtEdit(1) to MAX_EDIT are trimmed and checked; txtEdit(0), the zone number used in
        ' the WHERE clause, is left as it is.
        Do
            s = Trim$(txtEdit(i).Text)
            txtEdit(i).Text = s
            i = i + 1
        Loop While i <= MAX_EDIT

        '.. eingaben vorhanden ?
        i = 1
        Do
            s = txtEdit(i).Text

            If s = "" Then
                BeepZ()
                txtEdit(i).Focus()
                Exit Sub
            End If
            i = i + 1
        Loop While i <= MAX_EDIT
        '.. Intervalle testen/codieren
        i = CheckIntervals(s)
        If i <> 0 Then
            MsgBox1(s, MsgBoxStyle.Information, "")
            ' Cleared so the refocused field's deferred Enter is not taken for a click.
            txtIntvMouseDown = 0
            xSetFocus(intv(i), False)
            Exit Sub
        End If

        '.. update der Zeitzone
        Dim errCode As Integer
        Dim SQLcmd As String
        Dim condition As String, info As String
        Dim changed1, changed2 As Boolean ' changed(schaltuhr, zeitenstring, zeitenstring2)
        Dim xlv As ListViewItem
        Dim tvName As String

        errCode = 0
        Me.MousePointer = 11
        'Zeit + Zeitzone
        SQLcmd = ""
        info = ""

        ' The exact Tag "update" edits an existing zone; any other value inserts a new one.
        Select Case CStr(Me.Tag)
            Case "update"
                ' The description is compared with ar(2) and the packed times with ar(3); if
                ' neither changed, the dialog cancels without touching the database.
                changed1 = txtEdit(1).Text <> ar(2)
                changed2 = ZeitenString.Value <> ar(3)
                If Not (changed1 Or changed2) Then
                    MousePointer = 0
                    Me.Tag = "cancel"
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Exit Sub
                End If
                SQLcmd = using1S("update # ", xtable)
                condition = ""
                'Jetzt wurden Abweichungen bei Text/Zeiten festgestellt
                info = ar(1) & " : "
                If changed1 Then
                    ' Each assignment ends in ", " and the last one, letzteaenderung_von, has
                    ' none, so the SET list is well formed for any mix of changed1 and changed2.
                    condition = condition & "Beschreibung='" & CheckSql(txtEdit(1).Text, True) & "', "
                    info = AddByComma(info, using2S("# -> #", ar(2), txtEdit(1).Text))
                End If
                If changed2 Then
                    condition = condition & "ZeitenString='" & ZeitenString.Value & "', "
                    condition = condition & "ZeitenString2='" & ZeitenString2.Value & "', "
                    info = AddByComma(info, LG(111)) ' "Zeitenstring geändert"
                End If
                condition = condition & "letzteaenderung_am=now(*), "
                condition = condition & using1S("letzteaenderung_von='#'", CheckSql(bediener, True))
                ' The row is matched on the text of txtEdit(0), not on ZeitzonenNr.
                condition = using2S("set # where ZeitzonenNr=#", condition, txtEdit(0).Text)
                SQLcmd = SQLcmd & condition

                ' On failure the pointer is reset and the dialog stays open.
                If Not SQL_ExecUpdateStatement(TBL_ZEITZONE, "", info, SQLcmd, 0, doSetElsIO, bediener, errCode, True) Then
                    MousePointer = 0
                    Exit Sub
                End If

                If changed1 Then
                    tvName = "tvlv-zzone_" & CStr(ZeitzonenNr)
                    ' The zone's item by its key: unselected in the upper list (Ctrl+click) while it is chosen in
                    ' the lower one, SelectedItem is Nothing and the renamed zone ended the program.
                    xlv = els4F.lv1.ListItems.Item(tvName)
                    If xlv IsNot Nothing Then
                        xlv.Text = txtEdit(1).Text
                    End If
                    xlv = Nothing
                End If
                ' Both lists on els4F are refreshed for this zone after a successful update.
                Get_Zeitzonen_lv12(els4F.lv1, els4F.lv2, ZeitzonenNr, True)

            Case Else
                ' An insert always counts as a time change, so the online command is sent
                ' afterwards.
                changed2 = True ' insert
                ' The value list order is zone number, description, ZeitenString, ZeitenString2,
                ' now(*), operator and errCode, which is still 0 at this point.
                SQLcmd = CStr(ZeitzonenNr) & ","
                SQLcmd = SQLcmd & AddHk(CheckSql(txtEdit(1).Text, True)) & ","
                SQLcmd = SQLcmd & AddHk(ZeitenString.Value) & ","
                SQLcmd = SQLcmd & AddHk(ZeitenString2.Value) & ","
                SQLcmd = SQLcmd & "now(*),"
                SQLcmd = SQLcmd & AddHk(CheckSql(bediener, True)) & ","
                SQLcmd = SQLcmd & errCode
                info = using2S("insert into # values(#)", xtable, SQLcmd)

                condition = Format2(txtEdit(0).Text, txtEdit(1).Text)

                ' Unlike the update call, the third argument here is the Format2 text and the
                ' fourth is the full insert statement.
                If SQL_ExecInsertStatement(TBL_ZEITZONE, "", condition, info, 0, doSetElsIO, bediener, errCode, True) = False Then
                    MousePointer = 0
                    Exit Sub
                End If
                Get_Zeitzonen_lv12(els4F.lv1, els4F.lv2, ZeitzonenNr, True)
        End Select

        ' The "ZE" command with the zone number goes out only when times changed or a zone was
        ' inserted.
        If changed2 Then
            Send_OnlineCmd("ZE", 0, 0, CStr(ZeitzonenNr), True, 0, False)
        End If

        MousePointer = 0
        ' ulOk keeps FormClosing from starting the unload timer, and setting DialogResult closes
        ' the modal dialog.
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
    ''' <summary>
    ''' Enter (13) is turned into a Tab keystroke, so it moves to the next control instead of
    ''' reaching it.
    ''' </summary>
    Private Sub zeitzoneF_KeyPress(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        If KeyAscii <> 13 Then Exit Sub
        SendKeys.SendWait("{Tab}")
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Draws a short green dash right after columns 1, 3 and 5 of each row, using the same 40/56
    ''' spacing as Load, at nine pixels below the row top.
    ''' </summary>
    Private Sub DrawLines()
        Dim l As Integer, c As Integer
        Dim gfx As System.Drawing.Graphics
        Dim x As Integer, vline As Integer
        For c = 0 To 6
            ' Caption1
            vline = intv(0).Top + 20 * c
            x = intv(0).Left
            For l = 1 To 6
                Select Case l
                    Case 1, 3, 5
                        x = x + 40 '  39 + 1
                        gfx = Me.CreateGraphics
                        gfx.DrawLine(System.Drawing.Pens.DarkGreen, x - 6, vline + 9, x - 2, vline + 9)
                        gfx.Dispose()
                    Case Else
                        x = x + 56
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' F1 without Shift, Ctrl or Alt opens help context 4110.
    ''' </summary>
    Private Sub zeitzoneF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case Keys.F1
                els4F.ShowHelpContextID(4110) '  HLP_ZEITZONEN

        End Select
    End Sub
    ''' <summary>
    ''' Runs only once until Disposed clears the flag. Labels 2 to 7 are stacked 20 pixels apart,
    ''' the last one twice as tall, and the 42 fields are copied from template intv(0) in rows 20
    ''' pixels apart.
    ''' </summary>
    Private Sub zeitzoneF_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If zeitzoneF_loaded Then Exit Sub
        zeitzoneF_loaded = True
        Dim i As Short
        Dim vstart As Integer ' Top (y-Achse)
        Dim vline As Integer ' y-coord
        Dim hline As Integer ' x-coord
        Dim c As Short ' counter
        Dim l As Short ' counter
        Dim ctlIndex As Short
        Dim helpS As String
        UnloadMode = UnloadModeEnum.ulLoading
        CenterToParent()
        Me.Text = ELS4_INFO & LG(116)
        ' Frames
        Frame1.Text = ""
        Frame2.Text = ""
        ' Action
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
        lblLastChanged.Text = ""
        lblEdit(0).Text = LG(119) & " :"
        lblEdit(1).Text = LG(120) & " :"
        lblInterval.Text = LG(121) '  "Zeitintervalle (Stunde-Minute)"
        helpS = LG(122) & vbCrLf
        helpS = helpS & LG(123) & vbCrLf
        helpS = helpS & LG(124)
        lblInfo.Text = helpS

        For i = 0 To MAX_EDIT
            txtEdit(i).Text = ""
        Next i
        For i = 2 To 7
            lblTag.Load((i))
            vstart = lblTag(i - 1).Top + 20
            lblTag(i).Top = vstart
            If i = 7 Then lblTag(i).Height = lblTag(i - 1).Height * 2
            lblTag(i).Visible = True
        Next
        lblTag(0).Text = LG(125)
        lblTag(1).Text = LG(126)
        lblTag(2).Text = LG(127)
        lblTag(3).Text = LG(128)
        lblTag(4).Text = LG(129)
        lblTag(5).Text = LG(130)
        lblTag(6).Text = LG(131)
        helpS = LG(132) & ", " & LG(133)  '  "Dimmer Absenkung, Dimmer Anhebung"
        ' The third caption part is added only when PentagonOnly is false.
        If Not PentagonOnly Then
            helpS = helpS & ", " & LG(1224) & Space(3) '  "Tabellen-/Notschaltung"
        End If
        lblTag(7).Text = helpS

        '.. zeilen generieren 7 x 6 = 42
        ' 42 = (6*6)+6
        '.. zugang zu ctlIndex = 0
        For c = 0 To 6
            vline = intv(0).Top + 20 * c
            hline = intv(0).Left
            For l = 1 To 6
                ctlIndex = c * 6 + l
                intv.Load((ctlIndex))
                intv(ctlIndex).Top = vline
                intv(ctlIndex).Left = hline
                intv(ctlIndex).Visible = True
                ' A step of 40 after odd columns and 56 after even ones keeps each pair close; row
                ' lefts are L, L+40, L+96, L+136, L+192, L+232 with L = intv(0).Left.
                Select Case l
                    Case 1, 3, 5
                        hline = hline + 40 '  39 + 1
                    Case Else
                        hline = hline + 56
                End Select
            Next
        Next

        ' Tab order runs down the columns pair by pair: fields 1, 2, 7, 8 … 37, 38 first, then the
        ' plus pairs, then the impulse pairs, numbered on from intv(0).TabIndex.
        c = intv(0).TabIndex + 1
        For vstart = 0 To 6 '  nun TabStopp vergeben
            For l = 1 To 2
                ctlIndex = vstart * 6 + l
                intv(ctlIndex).TabIndex = c
                c = c + 1
            Next
        Next
        For vstart = 0 To 6 '  nun TabStopp vergeben
            For l = 3 To 4
                ctlIndex = vstart * 6 + l
                intv(ctlIndex).TabIndex = c
                c = c + 1
            Next
        Next
        For vstart = 0 To 6 '  nun TabStopp vergeben
            For l = 5 To 6
                ctlIndex = vstart * 6 + l
                intv(ctlIndex).TabIndex = c
                c = c + 1
            Next
        Next
        ' Table name used in both the update and the insert statements.
        xtable = "quadalin.Zeitzonen"
        '.. buttons generieren.......................
        cmdDelIntv.Text = LG(341) '  "INTV löschen"

        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
        cmdIOZuo.Visible = False
        cmdOk.Tag = "ok"
    End Sub

    ''' <summary>
    ''' Resets the form for reuse. If the description has OLE colour 12648447, the description, all
    ''' 42 fields, the delete button and OK are enabled again and given colour 15794175. ar is
    ''' dropped, and the unload timer starts only when UnloadMode is still ulUser.
    ''' </summary>
    Private Sub zeitzoneF_FormClosing(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim i As Short
        lblAction.Text = ""
        lblLastChanged.Text = ""
        If ColorTranslator.ToOle(txtEdit(1).BackColor) = 12648447 Then
            Me.txtEdit(1).Enabled = True
            Me.txtEdit(1).BackColor = ColorTranslator.FromOle(15794175)
            For i = 1 To 42
                intv(i).Enabled = True
                intv(i).BackColor = ColorTranslator.FromOle(15794175)
            Next
            Me.cmdDelIntv.Enabled = True
            cmdOk.Enabled = True
            cmdOk.Tag = "ok"
        End If
        For i = 0 To MAX_EDIT
            txtEdit(i).Text = ""
        Next i
        For i = 1 To 42
            intv(i).Text = ""
        Next
        txtIntvMouseDown = 0
        ar = Nothing
        If UnloadMode = UnloadModeEnum.ulUser Then StartUnloadTimer()
    End Sub

    Private Sub zeitzoneF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets the Load of the next instance build the controls again.
        zeitzoneF_loaded = False
    End Sub
    ' Index + 1
    Private Sub intv_Enter(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles intv.Enter
        ' Index is captured now, because the deferred call runs after this handler returns.
        Dim Index As Short = intv.GetIndex(Sender)
        ' A click raises Enter before MouseDown, so the check waits until MouseDown has run.
        BeginInvoke(Sub() intv_EnterX(Index))
    End Sub
    ''' <summary>
    ''' After a click, the pending flag is consumed and nothing happens; after keyboard entry, an
    ''' empty field below the first row copies the field above it (Index - 6), for example field 9
    ''' takes field 3.
    ''' </summary>
    Private Sub intv_EnterX(ByVal Index As Short)
        If txtIntvMouseDown Then
            txtIntvMouseDown = 0
            Exit Sub
        End If
        If intv(Index).Text = "" Then
            If Index > 6 Then
                intv(Index).Text = intv(Index - 6).Text
            End If
        End If
    End Sub
    Private Sub intv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles intv.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' Only backspace and the digits 0 to 9 get through; other keys are swallowed with a beep.
        Select Case KeyAscii
            Case 8   '  falls 'zurücksetzen' gedrückt wird.
                'immer weiter
            Case Is < 48, Is > 57 : e.Handled = True : BeepZ() '     0...9
        End Select
    End Sub

    Private Sub intv_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles intv.KeyUp

        Dim Index As Short = intv.GetIndex(sender)
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case Keys.D0 To Keys.D9
                ' Once four digits are in, values above 2359 are reset to 2359 and selected; a
                ' value like 1275 passes here, and CheckIntervals catches its minutes.
                If Len(intv(Index).Text) = 4 Then
                    If Val(intv(Index).Text) > 2359 Then
                        MsgBox1(LG(134), MsgBoxStyle.Information, "") '  "Stunden zu groß"
                        intv(Index).Text = "2359"
                        SetSelTxt(intv(Index))
                    End If
                End If
        End Select

    End Sub

    Private Sub intv_Leave(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles intv.Leave
        Dim Index As Short = intv.GetIndex(Sender)
        ' The flag is cleared only when the click landed on this same field; otherwise it stays
        ' for the clicked field's deferred Enter.
        If txtIntvMouseDown Then
            If txtIntvMouseDown = Index + 1 Then
                '// Set Focus eigenes Feld due to Klick
                txtIntvMouseDown = 0
                Exit Sub
            End If
        End If
    End Sub

    Private Sub intv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles intv.MouseDown
        Dim Index As Short = intv.GetIndex(sender)
        ' Plus one keeps a recorded click distinguishable from 0, which means none.
        txtIntvMouseDown = Index + 1
    End Sub
    Private Sub txtEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.Enter
        Dim Index As Short = txtEdit.GetIndex(sender)
        ' Entering txtEdit(0) sends the focus on to the description, or to Esc when the
        ' description is disabled, so the zone number cannot be typed into.
        If Index <> 0 Then Exit Sub
        If _txtEdit_1.Enabled Then xSetFocus(_txtEdit_1, False) Else xSetFocus(cmdEsc, False)
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles UnloadTimer.Tick
        ' The timer is stopped first so Unload runs once per start.
        UnloadTimer.Enabled = False
        Unload()
    End Sub

End Class
