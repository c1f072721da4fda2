' Shared helpers for the Windows Forms front end. Form bounds and list-view column widths are
' saved and restored with SaveSetting/GetSetting under the application title. Conversions from
' string to number return 0 instead of failing and report only in debug mode. The "#" template
' routines (using1S, using2S, using1I, using2I) build most message texts, and the message-box
' wrappers can log to the debug file or answer by themselves. Module-level fields carry the state
' some routines share: cq for Stoppuhr, cr and cs for pause/PauseTimer, ScrMousePtr behind
' ScreenMousePointer, and MsgInfo for MsgBox4's dialog.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Threading
Imports SkApiDeclares4.Declares
Imports SkApiConst4.Consts

Module ELS4_FCT

    'relevant MsgBox constants
    Public Const vbNoAll As Microsoft.VisualBasic.MsgBoxResult = Microsoft.VisualBasic.MsgBoxResult.Cancel
    Public Const vbYesAll As Integer = 8
    ''' <summary>
    ''' MsgBox4 fills this before its dialog opens and reads mbRes from it once the dialog has
    ''' closed, so the question and the answer pass through this one shared structure.
    ''' </summary>
    Public MsgInfo As MsgInfoType
    ''' <summary>
    ''' Backing value of ScreenMousePointer. StartProgramm treats any non-zero value as "busy" and
    ''' refuses to start then.
    ''' </summary>
    Private ScrMousePtr As Integer
    ''' <summary>
    ''' cr and cs are the start tick and the duration used by PauseTimer and pause. All three fields
    ''' are module-wide, so only one stopwatch and one pause can run at a time.
    ''' </summary>
    Private cq, cr, cs As Integer 'for stoppuhr

    '----------------------------------------------------------------------------------------
    ' SaveFormSettings:
    '   save the form bounds of this form (left, top, width, height) to the registry
    ' called by:
    '   all forms
    '----------------------------------------------------------------------------------------
    Sub SaveFormSettings(ByVal f As System.Windows.Forms.Form)
        Dim FormPara As String
        ' Minimized or maximized bounds are not written, so the stored values always describe the
        ' last normal-state window.
        If f.WindowState <> System.Windows.Forms.FormWindowState.Normal Then Exit Sub

        'save left & top:
        FormPara = f.Name & "_LeftP"
        ' The four keys are the form's Name with _LeftP, _TopP, _WidthP and _HeightP appended.
        ' LoadFormSettings reads the same keys, and forms that share a Name share the values.
        SaveSetting(ELS_4.AppTitle, "Settings", FormPara, f.Left)
        FormPara = f.Name & "_TopP"
        SaveSetting(ELS_4.AppTitle, "Settings", FormPara, f.Top)

        'save width & height:
        FormPara = f.Name & "_WidthP"
        SaveSetting(ELS_4.AppTitle, "Settings", FormPara, f.Width)
        FormPara = f.Name & "_HeightP"
        SaveSetting(ELS_4.AppTitle, "Settings", FormPara, f.Height)
    End Sub

    '----------------------------------------------------------------------------------------
    ' LoadFormSettings:
    '   set the form bounds of  this form (left, top, width, height) taken from the registry
    '   settings (only if the values are not out of range, else the form will be centrated)
    ' called by:
    '   all forms
    '----------------------------------------------------------------------------------------
    Sub LoadFormSettings(ByVal f As System.Windows.Forms.Form)
        Dim FormPara As String                  'name of the registry die like (formname_left)
        Dim ns, npw, ph, pw, pt As Integer      'values for form-bounds
        Dim WR As Rectangle

        ' The bounds set below stay where they are on Show only with Manual; other start positions
        ' would move the form again.
        If (f.StartPosition <> System.Windows.Forms.FormStartPosition.Manual) Then f.StartPosition = System.Windows.Forms.FormStartPosition.Manual

        'read values from the registry:
        FormPara = f.Name & "_HeightP"
        ' A missing or non-numeric height makes valI return 0 and marks a form that was never
        ' saved. Centering it first makes the centered Left/Top the defaults for the reads below.
        ns = valI(GetSetting(ELS_4.AppTitle, "Settings", FormPara, "0"))
        If ns = 0 Then
            'values not found in registry - create new:
            CenterForm(f)
        End If

        ' Working area of the primary screen, without the taskbar. All clamps below measure
        ' against its width and height.
        WR = My.Computer.Screen.WorkingArea

        FormPara = f.Name & "_HeightP"
        ' Height is held between 50 and the working height minus 50. For example, a stored 2000 on
        ' a 1040-pixel working area becomes 990.
        ns = valI(GetSetting(ELS_4.AppTitle, "Settings", FormPara, f.Height))
        ns = MaxI(ns, 50)
        ns = MinI(ns, WR.Height - 50)

        FormPara = f.Name & "_WidthP"
        npw = valI(GetSetting(ELS_4.AppTitle, "Settings", FormPara, f.Width))
        npw = MaxI(npw, 50)
        ' Width uses the same limits as height: at least 50, at most the working width minus 50.
        npw = MinI(npw, WR.Width - 50)

        FormPara = f.Name & "_LeftP"
        pw = valI(GetSetting(ELS_4.AppTitle, "Settings", FormPara, f.Left))
        pw = MaxI(pw, 50)
        ' Left is at least 50 and small enough that the right edge stays 50 pixels inside. With a
        ' working width of 1920 and a width of 800 the limit is 1070, so a stored 1500 becomes
        ' 1070.
        pw = MinI(pw, WR.Width - npw - 50)

        FormPara = f.Name & "_TopP"
        pt = valI(GetSetting(ELS_4.AppTitle, "Settings", FormPara, f.Top))
        pt = MaxI(pt, 50)
        ' Top uses the clamped height in the same way, so the bottom edge stays 50 pixels above
        ' the working area's bottom.
        pt = MinI(pt, WR.Height - ns - 50)

        'load form-bounds (left, top, width, height) - if and only if f.formborderstyle = xSizable (0)
        If f.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable Then
            ' Only sizable forms get their saved width and height back.
            f.SetBounds(pw, pt, npw, ns)
        Else
            ' With BoundsSpecified.Location the zero width and height are ignored, so fixed-border
            ' forms keep their designed size and only move.
            f.SetBounds(pw, pt, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
        End If

    End Sub


    '----------------------------------------------------------------------------------------
    ' SaveListViewSettings:
    '   save the column width of this listview
    ' called by:
    '   btok_click-procedures of all forms that contain a special listview
    '----------------------------------------------------------------------------------------
    Sub SaveListViewSettings(ByVal f As System.Windows.Forms.Form, ByVal lv As System.Windows.Forms.ListView)
        Dim i As Integer
        Dim FormPara As String
        If lv Is Nothing Then Exit Sub
        ' As with the form bounds, the widths are saved only while the form is in its normal
        ' state.
        If f.WindowState <> System.Windows.Forms.FormWindowState.Normal Then Exit Sub

        ' Key example: a form named F1 with a list view LV gives "F1_LV_ColWidthP_03" for column
        ' 3. str0 pads the index to two digits, and from column 100 on the index simply grows
        ' longer.
        FormPara = f.Name & "_" & lv.Name & "_ColWidthP_"
        For i = 0 To lv.Columns.Count - 1
            Dim xPara As String = FormPara & str0(i, 2)
            SaveSetting(ELS_4.AppTitle, "Settings", xPara, lv.Columns(i).Width)
        Next
    End Sub

    '----------------------------------------------------------------------------------------
    ' LoadListViewSettings:
    '   load the column width of this listview
    ' called by:
    '   btok_click-procedures of all forms that contain a special listview
    '----------------------------------------------------------------------------------------
    Sub LoadListViewSettings(ByVal f As System.Windows.Forms.Form, ByVal lv As System.Windows.Forms.ListView)
        Dim i, w As Integer
        Dim FormPara As String

        If lv Is Nothing Then Exit Sub

        FormPara = f.Name & "_" & lv.Name & "_ColWidthP_"
        For i = 0 To lv.Columns.Count - 1
            Dim xPara As String = FormPara & str0(i, 2)
            ' The column's current width is the default, so a missing key leaves the width as
            ' designed, apart from the clamps below.
            w = valI(GetSetting(ELS_4.AppTitle, "Settings", xPara, lv.Columns(i).Width))
            If w < 20 Then w = 20
            ' A width under 20 becomes 20, and one wider than the list view becomes its width
            ' minus 20. With a 300-pixel list view, a stored 500 becomes 280.
            If w > lv.Width Then w = lv.Width - 20
            lv.Columns(i).Width = w
        Next
    End Sub

    ''' <summary>
    ''' Keeps only the low 30 bits of the tick count, so the result is always between 0 and
    ''' &amp;H3FFFFFFF and never negative. The count wraps every 2^30 ms (about 12.4 days), and
    ''' Stoppuhr adds that period back after a wrap.
    ''' </summary>
    Function Get_TickCount() As Integer
        Dim x As Integer
        x = My.Computer.Clock.TickCount
        x = x And &H3FFFFFFF
        Return x
    End Function

    ''' <summary>
    ''' Inside this module the name hides VB's own DoEvents. The optional 1 ms sleep gives up the
    ''' CPU in polling loops such as pause before the message queue is pumped.
    ''' </summary>
    Sub DoEvents(Optional ByVal DoSleep1 As Boolean = False)
        If (DoSleep1) Then System.Threading.Thread.Sleep(1)
        System.Windows.Forms.Application.DoEvents()
        My.Application.DoEvents()
    End Sub

    '----------------------------------------------------------------------------------------
    ' SortStringArray: sorts the column <xcol> of <xarray> and returns the sorted row order
    '   in <IndexArray>
    '----------------------------------------------------------------------------------------
    Sub SortStringArray(ByVal xcol As Integer, ByVal xrows As Integer, ByRef xarray(,) As String, ByRef IndexArray() As Integer, Optional ByVal IncludeIndex0 As Boolean = False)
        ' Copies column xcol of rows iStart..xrows into keys and sets IndexArray to 0,1,2,…, then
        ' sorts both in step. Afterwards IndexArray(k) holds the original row number of the k-th
        ' smallest key. For example, keys "c","a","b" in rows 1..3 give IndexArray(1..3) = 2,3,1.
        ' xarray needs at least xrows+1 rows and IndexArray at least xrows+1 elements.
        Dim i, iStart As Integer
        Dim keys(xrows) As String
        ' By default row 0 is left out of the sort (1-based data) and IndexArray(0) is not
        ' touched.
        If Not IncludeIndex0 Then iStart = 1
        For i = iStart To xrows
            keys(i) = xarray(i, xcol)
            IndexArray(i) = i
        Next
        ' Array.Sort rearranges the IndexArray elements together with their keys. It is not a
        ' stable sort, so rows with equal keys can end up in any order.
        Array.Sort(keys, IndexArray, iStart, xrows + 1 - iStart)
        keys = Nothing
    End Sub

    '----------------------------------------------------------------------------------------
    ' SortIntegerArray: sorts the column <xcol> of <xarray> and returns the sorted row order
    '   in <IndexArray>
    '----------------------------------------------------------------------------------------
    Sub SortIntegerArray(ByVal xcol As Integer, ByVal xrows As Integer, ByRef xarray(,) As Integer, ByRef IndexArray() As Integer, Optional ByVal IncludeIndex0 As Boolean = False)
        ' Same scheme as SortStringArray with integer keys. IndexArray(k) ends up as the original
        ' row of the k-th smallest value.
        Dim i, iStart As Integer
        Dim keys(xrows) As Integer
        If Not IncludeIndex0 Then iStart = 1
        For i = iStart To xrows
            keys(i) = xarray(i, xcol)
            IndexArray(i) = i
        Next
        Array.Sort(keys, IndexArray, iStart, xrows + 1 - iStart)
        keys = Nothing
    End Sub

    '----------------------------------------------------------------------------------------
    'ASCII_Str  :  returns a string with ascargrs < Chr(32) replaced by points
    '----------------------------------------------------------------------------------------
    Function AsciiStr(ByVal s1 As String) As String
        ' Gives a copy of s1 in which every character below code 32 becomes "."; the length stays
        ' the same. Example: "a" & vbTab & "b" gives "a.b", and an empty string gives "".
        Dim s2 As String, i, Res As Integer

        Res = Len(s1)
        If Res = 0 Then AsciiStr = "" : Exit Function

        s2 = s1
        For i = 1 To Res
            ' The Mid statement overwrites one character of s2 in place, so the positions in s1
            ' and s2 stay aligned.
            If Asc(Mid(s1, i, 1)) < 32 Then Mid(s2, i, 1) = "."
        Next
        AsciiStr = s2

    End Function

    ' pre-processes a ToolTipText
    Function TTText(ByVal ToolTipText As String) As String
        ' A blank or whitespace-only tooltip gives "". Otherwise the text goes through
        ' RemoveShortCut, is trimmed, and gets one space on each side.
        Dim s1 As String
        s1 = Trim(ToolTipText)
        If s1 = "" Then TTText = "" : Exit Function
        TTText = " " & Trim(RemoveShortCut(ToolTipText)) & " "
    End Function

    '----------------------------------------------------------------------------------------
    ' TextWidth:
    '   returns the width of the string <s> in Pixels (using the font of the control <ctrl>)
    ' calls:
    '   length
    '----------------------------------------------------------------------------------------
    Function TextWidth(ByVal ctrl As System.Windows.Forms.Control, ByVal s As String) As Integer
        On Error GoTo ErrorHandler
        Dim xGraphics As System.Drawing.Graphics, sName As String
        Dim xSF As New System.Drawing.SizeF
        Dim s1 As String

        xGraphics = ctrl.CreateGraphics
        ' Spaces are measured as dots, so trailing spaces, which MeasureString leaves out by
        ' default, still add width.
        s1 = Replace(s, " ", ".")

        xSF = xGraphics.MeasureString(s1, ctrl.Font)
        xGraphics.Dispose()
        xGraphics = Nothing

        ' The float width is scaled, rounded, divided back with integer division and then reduced
        ' by one. For example, 57.38 becomes 5738 \ 100 = 57, minus 1 = 56.
        TextWidth = CInt(xSF.Width * 100) \ 100 - 1
ExitHere:
        Exit Function

ErrorHandler:
        If DO_DEBUGMODE Then
            Dim errstr As String = Err.Description
            Dim s2 As String
            s2 = using1S("Error in function TextWidth(#)", s)
            s2 = s2 & vbCrLf & errstr
            MsgBox1(s2, MsgBoxStyle.Exclamation, "DEBUG")
        End If
        ' If anything fails, for example when ctrl is Nothing, the width is estimated at 7 pixels
        ' per character, so a 10-character string gives 70.
        TextWidth = Len(s) * 7
        Resume ExitHere
    End Function

    Property ScreenMousePointer() As Integer
        Get
            ' Negative stored values read as 0, so callers see only 0 or a positive cursor code.
            If (ScrMousePtr > 0) Then
                Return (ScrMousePtr)
            Else
                Return (0)
            End If
        End Get

        Set(ByVal Value As Integer)
            ' Only 0, 11 and 13 select a cursor. Any other value raises error 5 to the caller
            ' after it has been stored.
            ScrMousePtr = Value
            Select Case (ScrMousePtr)
                Case 0  ' default
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Case 11 ' hourglass
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Case 13 ' app starting
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select

        End Set
    End Property

    'System.Windows.Forms.Screen.Bounds is only the primary screen - but the property Screen.Width/Height
    'returns the width/height of _all_ monitors
    Function ScreenWidth() As Integer ' see Screen.Width.
        ' Both functions use the primary monitor's full bounds, taskbar included. CenterForm
        ' centers against these values.
        Return (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width)
    End Function
    Function ScreenHeight() As Integer
        Return (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height)
    End Function

    Function CBoolToAbsI(ByVal xbool As Boolean) As Integer
        ' CInt(True) is -1 in VB, so Abs gives 1 for True and 0 for False.
        Return (Math.Abs(CInt(xbool)))
    End Function
    Function CBoolToAbsS(ByVal xbool As Boolean) As String
        ' The numeric result is turned into "1" or "0" implicitly, which Option Strict Off allows.
        Return (Math.Abs(CInt(xbool)))
    End Function

    Function CTwipsX(ByVal PixelsX As Integer) As Integer
        ' These four conversions use the screen's DPI through the VB6 compatibility library and
        ' round with CInt. At 96 DPI, 10 pixels give 150 twips and 100 twips give 6.67, which
        ' becomes 7 pixels.
        Return (CInt(Compatibility.VB6.Support.PixelsToTwipsX(PixelsX)))
    End Function
    Function CTwipsY(ByVal PixelsY As Integer) As Integer
        Return (CInt(Compatibility.VB6.Support.PixelsToTwipsY(PixelsY)))
    End Function
    Function CPixelsX(ByVal TwipsX As Integer) As Integer
        Return (CInt(Compatibility.VB6.Support.TwipsToPixelsX(TwipsX)))
    End Function
    Function CPixelsY(ByVal TwipsY As Integer) As Integer
        Return (CInt(Compatibility.VB6.Support.TwipsToPixelsY(TwipsY)))
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        ' Returns c repeated count times; a count of 0 gives "".
        Dim s As String = New String(c, count)
        Return (s)
    End Function
    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        ' The String argument is converted to a Char, which is its first character, so
        ' StringS("0", 3) gives "000". hex0 and str0 build their padding this way.
        Dim s As String = New String(c, count)
        Return (s)
    End Function

    ' CType-Functions for the listview views

    Function CToVb8LvView(ByVal Vb6View As Integer) As View
        ' Integer codes 0..3 map to LargeIcon, SmallIcon, List and Details. Unknown codes fall
        ' back to LargeIcon.
        Select Case (Vb6View)
            Case (0) : Return (View.LargeIcon)
            Case (1) : Return (View.SmallIcon)
            Case (2) : Return (View.List)
            Case (3) : Return (View.Details)
            Case Else : Return (View.LargeIcon)
        End Select
    End Function

    ''' <summary>
    ''' Inverse of CToVb8LvView. Any other view, such as Tile, gives 0, so only the four listed
    ''' views survive a round trip.
    ''' </summary>
    Function CToVb6LvView(ByVal Vb8View As View) As Integer
        Select Case (Vb8View)
            Case (View.LargeIcon) : Return (0)
            Case (View.SmallIcon) : Return (1)
            Case (View.List) : Return (2)
            Case (View.Details) : Return (3)
            Case Else : Return (0)
        End Select
    End Function

    ' FormWindowState 
    Public Function CFormWindowState(ByVal fState As Integer) As System.Windows.Forms.FormWindowState
        ' 1 means minimized and 2 means maximized. Every other value, including 0, gives Normal.
        Select Case (fState)
            Case (1) : Return (System.Windows.Forms.FormWindowState.Minimized)
            Case (2) : Return (System.Windows.Forms.FormWindowState.Maximized)
            Case Else : Return (System.Windows.Forms.FormWindowState.Normal)
        End Select
    End Function

    ' CheckbBox / CheckState 
    Public Function CCheckBoxState(ByVal cState As Integer) As System.Windows.Forms.CheckState
        ' 1 means Checked and 2 means Indeterminate. Every other value gives Unchecked.
        Select Case (cState)
            Case (1) : Return (System.Windows.Forms.CheckState.Checked)
            Case (2) : Return (System.Windows.Forms.CheckState.Indeterminate)
            Case Else : Return (System.Windows.Forms.CheckState.Unchecked)
        End Select
    End Function

    ''' <summary>
    ''' The ByVal copy of s is rewritten by SQLWildCardInString before it is quoted. "Mei*" gives
    ''' "'Mei%'", "a?c" gives "'a_c'", and "abc" gets a trailing % and becomes "'abc%'".
    ''' </summary>
    Function SQLAppendWildCard(ByVal s As String) As String
        If SQLWildCardInString(s) Then
            'NewFind: already with wildcards
            SQLAppendWildCard = AddHk(s)
        Else
            'adjust wildcard: append a "%"
            SQLAppendWildCard = AddHk(s & "%")
        End If
    End Function

    ''' <summary>
    ''' s is ByRef, so the caller's string is changed: every "*" becomes "%" and every "?" becomes
    ''' "_". The Mid statement without a length overwrites exactly one character per match.
    ''' </summary>
    Function SQLWildCardInString(ByRef s As String) As Boolean
        Dim i As Integer
        Do
            i = InStr(1, s, "*", CompareMethod.Text)
            If i > 0 Then Mid(s, i) = "%" Else Exit Do
        Loop
        Do
            i = InStr(1, s, "?", CompareMethod.Text)
            If i > 0 Then Mid(s, i) = "_" Else Exit Do
        Loop
        ' After the rewrite, the result is True if any of %, _, [ or ] appears. An underscore
        ' already in the text, as in "a_b", therefore also stops SQLAppendWildCard from adding
        ' "%".
        i = InStr(1, s, "%", CompareMethod.Text)
        If (i <= 0) Then
            i = InStr(1, s, "_", CompareMethod.Text)
            If (i <= 0) Then
                i = InStr(1, s, "[", CompareMethod.Text)
                If (i <= 0) Then
                    i = InStr(1, s, "]", CompareMethod.Text)
                    If (i <= 0) Then Exit Function
                End If
            End If
        End If
        SQLWildCardInString = True
    End Function


    '----------------------------------------------------------------------------------------
    ' TaskbarExists:
    '   returns whether the Windows-Taskbar exists
    ' calls:
    '   function vbApp.SHAppBarMessage
    ' called by:
    '   LoadSystemInfo
    '   mainf_form_load
    '----------------------------------------------------------------------------------------
    Function TaskbarExists() As Boolean
        ' cbSize is set to the structure's own size before the call. The result is True only when
        ' SHAppBarMessage returns exactly 1.
        Dim appbar As APPBARDATA, Res As Integer
        appbar.cbSize = Len(appbar)
        Res = SHAppBarMessage(5, appbar)
        TaskbarExists = (Res = 1)
    End Function

    '----------------------------------------------------------------------------------------
    ' GetLeftNumeric: returns the numeric value in front of the first blank of <s>
    '   (or <DefaultValue> if there is none)
    '----------------------------------------------------------------------------------------
    Function GetLeftNumeric(ByVal s As String, Optional ByVal DefaultValue As Integer = 0) As Integer
        Dim i As Integer
        i = InStr(1, s, " ", CompareMethod.Text)
        ' i < 2 covers both "no blank at all" (0) and "blank in the first position" (1). So "12
        ' abc" gives 12, while "12" without a blank and " 12 x" both give DefaultValue.
        If i < 2 Then
            GetLeftNumeric = DefaultValue
        Else
            Dim sx As String = Mid(s, 1, i - 1)
            If IsNumeric(sx) Then
                GetLeftNumeric = valI(sx)
            Else
                GetLeftNumeric = DefaultValue
            End If
        End If
    End Function

    '----------------------------------------------------------------------------------------
    ' SetLabelCaption: sets the text of a label and repaints it at once
    '----------------------------------------------------------------------------------------
    Sub SetLabelCaption(ByVal lbl As System.Windows.Forms.Label, ByVal xText As String)
        lbl.Text = xText
        ' Refresh paints the label at once, so the new text shows even inside a long loop that
        ' doesn't pump messages.
        lbl.Refresh()
    End Sub

    '----------------------------------------------------------------------------------------
    ' xSetFocused: makes the listview item visible, (de)selects it and gives it the focus
    '----------------------------------------------------------------------------------------
    Sub xSetFocused(ByVal itmX As System.Windows.Forms.ListViewItem, Optional ByVal SetSelected As Boolean = True)
        If itmX Is Nothing Then Exit Sub
        ' Every step runs even when an earlier one fails. Selection is changed only when it
        ' differs from the request, which avoids extra selection events.
        On Error Resume Next
        itmX.EnsureVisible()
        If SetSelected Then
            If Not itmX.Selected Then itmX.Selected = True
        ElseIf itmX.Selected Then
            itmX.Selected = False
        End If
        itmX.Focused = True
        On Error GoTo 0
    End Sub

    '----------------------------------------------------------------------------------------
    ' xSetFocus: sets the focus on the control (a textbox gets its text selected)
    '----------------------------------------------------------------------------------------
    Sub xSetFocus(ByVal ctrl As System.Windows.Forms.Control, Optional ByVal SetToVisible As Boolean = False)
        On Error GoTo ErrorHandler
        ' With SetToVisible the control is made visible and enabled first, because a hidden or
        ' disabled control can't take the focus.
        If SetToVisible Then
            If Not ctrl.Visible Then ctrl.Visible = True
            If Not ctrl.Enabled Then ctrl.Enabled = True
        End If
        ctrl.Focus()
        ' For a control that is not a TextBox the cast raises an error, and the handler jumps to
        ' ExitHere, so the focus is still set. A TextBox gets all its text selected only if
        ' nothing is selected yet.
        If ctrl.Equals(CType(ctrl, System.Windows.Forms.TextBox)) Then
            Dim txt As System.Windows.Forms.TextBox = CType(ctrl, System.Windows.Forms.TextBox)
            If txt.SelectionLength = 0 Then
                txt.SelectionStart = 0
                txt.SelectionLength = Len(txt.Text)
            End If
        End If
ExitHere:
        ' DoEvents runs on every path, the error path included, so the focus change is processed
        ' before the caller goes on.
        DoEvents()
        Exit Sub

ErrorHandler:
        Resume ExitHere
    End Sub

    '----------------------------------------------------------------------------------------
    ' StopAtBounds: the date picker d stops at its MinDate and MaxDate while the user works in it.
    ' Mono's picker moves its Value past them with its own arrow keys and drop-down calendar and
    ' throws there, which ended the program (on Windows it stops at the bound): while d has the
    ' focus its bounds are kept here and its Value is held at them.
    '----------------------------------------------------------------------------------------
    Sub StopAtBounds(ByVal d As System.Windows.Forms.DateTimePicker)
        ' These locals are captured by the three handlers below and belong to this one call, so
        ' each picker gets its own saved bounds. Calling this twice for the same picker adds a
        ' second set of handlers.
        Dim lo, hi As Date, held As Boolean
        AddHandler d.Enter, Sub()
                                If held Then Exit Sub
                                lo = d.MinDate : hi = d.MaxDate : held = True
                                ' On Enter the real bounds are kept in lo and hi and the picker is
                                ' opened to the full DateTimePicker range. held blocks a second
                                ' Enter without a Leave from overwriting the saved bounds with the
                                ' widened ones.
                                d.MinDate = DateTimePicker.MinimumDateTime : d.MaxDate = DateTimePicker.MaximumDateTime
                            End Sub
        AddHandler d.ValueChanged, Sub()
                                       ' A value outside lo..hi is set back to the bound. That
                                       ' assignment raises ValueChanged once more, but the value
                                       ' is then inside the range, so it stops there.
                                       If held AndAlso d.Value < lo Then d.Value = lo
                                       If held AndAlso d.Value > hi Then d.Value = hi
                                   End Sub
        AddHandler d.Leave, Sub()
                                If Not held Then Exit Sub
                                ' Because every change while held was clamped, Value already lies
                                ' within lo..hi, so putting MinDate and MaxDate back does not move
                                ' it.
                                held = False : d.MinDate = lo : d.MaxDate = hi
                            End Sub
    End Sub

    '----------------------------------------------------------------------------------------
    ' SpecialKeyPressed: returns whether the key <vKey> is pressed at the moment
    '----------------------------------------------------------------------------------------
    Function SpecialKeyPressed(ByVal vKey As Integer) As Boolean
        GetAsyncKeyState(vKey)
        ' Only the second call's result is tested. The mask keeps the most significant bit of the
        ' 16-bit key state, which the API sets while the key is held down.
        SpecialKeyPressed = ((GetAsyncKeyState(vKey) And -32768) = -32768)
    End Function

    '----------------------------------------------------------------------------------------
    ' Format2: returns "s1 (s2)" - or only s1 if s2 is empty
    '----------------------------------------------------------------------------------------
    Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        ' Example: Format2("Error", "5") gives "Error (5)", and an empty s2 returns s1 unchanged.
        If s2 = "" Then
            Format2 = s1
        Else
            Format2 = using2S("# (#)", s1, s2)
        End If
    End Function

    '----------------------------------------------------------------------------------------
    ' Format2X: returns "[s1]-s2" - or only s1 if s2 is empty
    '----------------------------------------------------------------------------------------
    Function Format2X(ByVal s1 As String, ByVal s2 As String) As String
        ' Example: Format2X("A", "B") gives "[A]-B"; with "AB" the first placeholder widens and
        ' the result is "[AB]-B".
        If s2 = "" Then
            Format2X = s1
        Else
            Format2X = using2S("[#]-#", s1, s2)
        End If
    End Function

    '----------------------------------------------------------------------------------------
    ' Display_ErrMsg: shows the error of <ErrObj> (optional with the question to continue)
    '----------------------------------------------------------------------------------------
    Function Display_ErrMsg(ByVal ErrObj As ErrObject, ByVal xModule As String, ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "", Optional ByVal AskForContinue As Boolean = False) As Boolean
        ' Builds "module:function(info)", a blank line, the LG(772) text with the error number
        ' filled in, and the description, then shows it through MsgBoxDbg, which also writes it to
        ' the debug file. The result is True only when AskForContinue is set and the user answers
        ' Yes; otherwise it stays False.
        Dim ErrNr As Integer = ErrObj.Number
        Dim ErrDesc As String = ErrObj.Description
        Dim ErrSrc As String = ErrObj.Source
        Dim sNr As String = Hex(ErrNr)
        Dim msg As String

        ' Numbers with more than four hex digits are reduced to their low 16 bits. For the one
        ' listed value, a numeric Source is used as the number first. &H80040005 would be shown as
        ' 5.
        If Len(sNr) > 4 Then
            If sNr = "80131500" Then
                If IsNumeric(ErrSrc) Then ErrNr = valI(ErrSrc)
                ErrNr = ErrNr And &HFFFF
            ElseIf Left(sNr, 4) = "8004" Then
                ErrNr = ErrNr And &HFFFF
            End If
        End If
        ' The number is shown in hex and in decimal, for example "0x5 (5)".
        sNr = Format2("0x" & Hex(ErrNr), CStr(ErrNr))

        msg = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then
            msg = msg & "(" & AdditionalInfo & ")"
        Else
            msg = msg & "()"
        End If
        msg = msg & vbCrLf & vbCrLf
        msg = msg & using1S(LG(772), sNr) & vbCrLf
        msg = msg & ErrDesc

        If Not AskForContinue Then
            MsgBoxDbg(msg, MsgBoxStyle.Exclamation)
        Else
            msg = msg & vbCrLf & vbCrLf
            msg = msg & LG(1263)
            ' DefaultButton2 makes No the default answer, so pressing Enter does not continue.
            Display_ErrMsg = (MsgBoxDbg(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes)
        End If
    End Function

    '----------------------------------------------------------------------------------------
    ' Get_ApiErrMsg: returns the system message text of an API error code
    '----------------------------------------------------------------------------------------
    Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
        ' FormatMessage writes the text into the 512-space buffer and returns its length. Left
        ' keeps only that part, and a trailing CRLF is cut off.
        Dim sBuf As String = Space(512)
        Dim n As Integer = FormatMessage(&H1000, 0, ErrCode, 0, sBuf, Len(sBuf), 0) ' &H1000 = from system
        Dim s As String = Left(sBuf, n)
        If Right(s, 2) = vbCrLf Then
            sBuf = Left(s, n - 2)
        Else
            sBuf = s
        End If
        s = LG(1323) & ": " & CStr(ErrCode)
        ' An unknown code gives length 0 and an empty text, so Format2 returns only the label with
        ' the code, without the "(…)" part.
        Get_ApiErrMsg = Format2(s, sBuf)
    End Function

    '----------------------------------------------------------------------------------------
    ' RotateStringLeft: moves the first character to the end, <cnt> times
    '----------------------------------------------------------------------------------------
    Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
        ' Each pass moves the first character to the end, and cnt larger than the length wraps
        ' around. "abcd" with 1 gives "bcda", and "abc" with 4 gives "bca". cnt of 0 or below
        ' returns s unchanged.
        Dim i As Integer
        Dim c1, rest As String
        Dim sLen As Integer = Len(s)
        If sLen = 0 Then Return ""

        If cnt = 0 Or sLen = 1 Then
            RotateStringLeft = s
        Else
            Dim sx As String = s
            For i = 1 To cnt
                c1 = Mid(sx, 1, 1)
                rest = Mid(sx, 2)
                sx = rest & c1
            Next
            RotateStringLeft = sx
        End If
    End Function

    '----------------------------------------------------------------------------------------
    ' StringMaxChars: cuts <s> to <MaxChars> characters (ending with "..")
    '----------------------------------------------------------------------------------------
    Function StringMaxChars(ByVal s As String, ByVal MaxChars As Integer) As String
        ' A longer string is cut to MaxChars-2 characters plus "..", so ("abcdefgh", 5) gives
        ' "abc..". With MaxChars under 3 any non-empty s, however short, becomes "..".
        Dim sx As String
        Dim sLen As Integer = Len(s)
        If sLen = 0 Then Return ""

        If MaxChars < 3 Then
            StringMaxChars = ".."
        Else
            If sLen > MaxChars Then
                sx = Mid(s, 1, MaxChars - 2)
                sx = sx & ".."
            Else
                sx = s
            End If
            StringMaxChars = sx
        End If
    End Function


    '-----------------------------------------------------------------------
    ' Function: StartProgramm
    '-----------------------------------------------------------------------
    '
    ' Parameters:   Form f   - caller
    '              string xFile  - path & name of prg
    '              string xPara  - parameter
    '              boolean WithFocus  - true=Application has  the Focus after Shell
    '                                   false=keep the focus of e-l-s
    ' Returns:      <none>
    '
    ' Description: to start a programm via shell()
    '-----------------------------------------------------------------------

    Sub StartProgramm(ByVal f As System.Windows.Forms.Form, ByVal xFile As String, ByVal xPara As String, Optional ByVal WithFocus As Boolean = False)
        Dim h As String
        ' A non-zero ScreenMousePointer means another operation is in progress, so the call only
        ' beeps and starts nothing.
        If ScreenMousePointer <> 0 Then BeepZ() : Exit Sub
        ScreenMousePointer = 11 ' hourglass
        On Error GoTo ErrorHandler
        h = CurDir()
        ' The working directory is switched to AppDir0 (its drive too when it starts with a letter
        ' and ":"). Relative paths in xFile resolve from there, and the started program inherits
        ' it. h is used only for this comparison.
        If StrUnEqual(h, ELS_4.AppDir0) Then
            If Mid(ELS_4.AppDir0, 2, 1) = ":" Then ChDrive(ELS_4.AppDir0)
            ChDir(ELS_4.AppDir0)
        End If
        ' The started program takes its own folder from this path, which must therefore use the
        ' system's separator (Mono finds a file by a "\" path, but takes the folder from "/" only).
        xFile = Replace(xFile, "\", Path.DirectorySeparatorChar)
        If (WithFocus) Then
            ' xPara is appended directly to xFile, so it must bring its own leading space.
            Shell(xFile & xPara, vbNormalFocus)  ' set focus on the shelled prog
        Else
            Shell(xFile & xPara, vbNormalNoFocus) ' start prog, but keep focus
        End If
ExitHere:
        ScreenMousePointer = 0 ' default
        Exit Sub

ErrorHandler:
        Dim s As String
        Select Case Err.Number
            ' Error 53 gets its own LG(73) text naming the file. All other errors show their
            ' number and description through LG(74). Either way f is brought to the front so the
            ' message appears over it.
            Case 53
                s = using1S(LG(73), xFile)
                SetForegroundWindow(f.Handle.ToInt32)
                MsgBoxDbg(s, MsgBoxStyle.Information)
            Case Else
                s = Format2(Err.Number, Err.Description)
                SetForegroundWindow(f.Handle.ToInt32)
                MsgBoxDbg(using2S(LG(74), s, xFile), MsgBoxStyle.Exclamation)
        End Select
        ' Every path, including errors, ends at ExitHere, which puts the cursor back to default.
        Resume ExitHere
    End Sub


    '----------------------------------------------------------------------------------------
    ' bcdB: Converts a byte into the corresponding BCD value
    '----------------------------------------------------------------------------------------
    Function bcdB(ByVal b As Byte) As Byte
        ' The two hex digits of b are read as a decimal number. &H25 gives "25" and so 25, that is
        ' &H19. If either digit is A–F the byte is returned unchanged, so &H3A stays &H3A.
        Dim s As String, c1 As Integer, c2 As Integer, decX As Boolean, decY As Boolean

        s = hex0(b, 2) ' BCD value is always represented by 2 digits in BCD-format (eg: 0x62 => 0x15)

        c1 = Asc(Mid(s, 1, 1)) ' tens digit
        c2 = Asc(Mid(s, 2, 1)) ' single digit

        decX = Not (c1 < 48 Or c1 > 57) ' "0" .. "9"
        decY = Not (c2 < 48 Or c2 > 57)
        If Not (decX And decY) Then
            bcdB = b
            Exit Function
        End If

        bcdB = valB(s)
    End Function

    '----------------------------------------------------------------------------------------
    ' val encapsulation: returns 0 for invalid input values
    '----------------------------------------------------------------------------------------
    Function valB(ByVal v As String) As Byte
        ' CType accepts decimal text and "&H" hex, so "12" gives 12 and "&H1F" gives 31. Text that
        ' overflows or is not a number, such as "300" or "x", raises an error, and the function
        ' returns the unset 0.
        Dim a As Byte
        On Error GoTo ErrorHandler
        a = CType(v, Byte)
ExitHere:
        valB = a
        Exit Function

ErrorHandler:
        ' An empty string and a bare "&H" count as plain 0 without a message. Any other failure is
        ' reported only in debug mode and still returns 0.
        If v = "" Or v = "&H" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valB(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    Function valI16(ByVal v As String) As Short
        Dim a As Short
        On Error GoTo ErrorHandler
        ' Same rule as valB for Short: 40000 or non-numeric text gives 0. Only "" is passed
        ' without a debug message.
        a = CType(v, Short)
ExitHere:
        valI16 = a
        Exit Function

ErrorHandler:
        If v = "" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valI16(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    Function valI(ByVal v As String) As Integer
        Dim a As Integer
        On Error GoTo ErrorHandler
        ' Same rule for Integer. "" and "---" give 0 silently; all other failures give 0 and a
        ' message in debug mode.
        a = CType(v, Integer)
ExitHere:
        valI = a
        Exit Function

ErrorHandler:
        If v = "" Or v = "---" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    Function valL(ByVal v As String) As Long
        Dim a As Long
        On Error GoTo ErrorHandler
        ' Long variant; like valI, "" and "---" are silent zeros.
        a = CType(v, Long)
ExitHere:
        valL = a
        Exit Function

ErrorHandler:
        If v = "" Or v = "---" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valL(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    Function valD(ByVal v As String) As Double
        Dim a As Double
        On Error GoTo ErrorHandler
        ' Double variant; like valB, "" and "&H" are silent zeros.
        a = CType(v, Double)
ExitHere:
        valD = a
        Exit Function

ErrorHandler:
        If v = "" Or v = "&H" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valD(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        ' returns only <stellen> characters !
        hex0 = Right$(StringS("0", stellen) & Hex(x), stellen)
    End Function

    Function valHexStrB(ByVal v As String) As Byte
        Dim a As Byte
        On Error GoTo ErrorHandler
        ' v is read as hex without a prefix: "FF" gives 255, and "100" overflows and gives 0.
        a = CByte("&H" & v)
ExitHere:
        valHexStrB = a
        Exit Function

ErrorHandler:
        If v = "" Or v = "&H" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    Function valHexStrI16(ByVal v As String) As Short
        Dim a As Integer, xs As String
        On Error GoTo ErrorHandler
        xs = "&H" & v
        ' Hex up to "7FFF" is taken as is. Larger values are read again with Val, which treats up
        ' to four hex digits as a signed 16-bit value, so "FFFF" gives -1.
        a = CInt(xs)
        If (a > 32767) Then
            a = CInt(Val(xs))
        End If
ExitHere:
        ' If CShort still overflows, the error is ignored and the function keeps its default 0.
        On Error Resume Next
        valHexStrI16 = CShort(a)
        Exit Function

ErrorHandler:
        If v = "" Or v = "&H" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valHexStrI16(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    Function valHexStrI(ByVal v As String) As Integer
        Dim a As Long, xs As String
        On Error GoTo ErrorHandler
        xs = "&H" & v
        ' Same scheme with 32 bits: "7FFFFFFF" stays positive and "FFFFFFFF" is read again by Val
        ' as -1. An overflow in CInt leaves 0.
        a = CLng(xs)
        If (a > 2147483647) Then a = CLng(Val(xs))
ExitHere:
        On Error Resume Next
        valHexStrI = CInt(a)
        Exit Function

ErrorHandler:
        If v = "" Or v = "&H" Then
            ' no error handling
        ElseIf DO_DEBUGMODE Then
            MsgBox1(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume ExitHere
    End Function

    '----------------------------------------------------------------------------------------
    ' MsgBox4:
    '    own asking-box with x-checker button for multi-documents ("all")
    '----------------------------------------------------------------------------------------
    Function MsgBox4(ByVal frage As String) As MsgBoxResult
        ' fill MsgInfo
        MsgInfo.cpt = ELS_4.AppTitle
        ' The caption is always the application title.
        MsgInfo.txt = frage

        ' open myform modal
        Dim X As New msgbox4F
        ' ShowDialog blocks until the dialog closes. Since the question and the answer pass
        ' through the shared MsgInfo, only one such dialog can be in use at a time.
        X.ShowDialog()
        DoEvents()
        X.Unload()
        X = Nothing

        ' return result of asking-box
        MsgBox4 = MsgInfo.mbRes
    End Function

    '----------------------------------------------------------------------------------------
    ' StrEqual: returns whether <s1> = <s2> (without upper case sensitivity)
    '----------------------------------------------------------------------------------------
    Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        ' Leading and trailing blanks and letter case are ignored, so " Abc" equals "abc ".
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    '----------------------------------------------------------------------------------------
    ' StrUnEqual: returns whether <s1> <> <s2> (without upper case sensitivity)
    '----------------------------------------------------------------------------------------
    Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        ' Exact negation of StrEqual, with the same trimming and case folding.
        StrUnEqual = (LCase(Trim(s1)) <> LCase(Trim(s2)))
    End Function

    '----------------------------------------------------------------------------------------
    ' WriteDebugFile: writes informations into debug file els4.err
    '----------------------------------------------------------------------------------------
    Sub WriteDebugFile(ByVal XText As String)
        Dim xDate, xTime As String
        Dim xByte As Integer
        ' The path defaults once to els4.err under AppDir and is then kept in
        ' ELS_4.ELS4_DebugFile.
        If (ELS_4.ELS4_DebugFile = "") Then ELS_4.ELS4_DebugFile = AppDir & "els4.err"
        xDate = DateString
        ' DateString comes as month-day-year and is rearranged to day.month.year; the time keeps
        ' hours and minutes only.
        xDate = Mid(xDate, 4, 2) & "." & Mid(xDate, 1, 2) & "." & Mid(xDate, 7, 4)
        xTime = Mid(TimeString(), 1, 5)
        ' From here on all errors are ignored, so a file that can't be opened or written loses the
        ' entry without notice.
        On Error Resume Next
        xByte = FreeFile()
        FileOpen(xByte, ELS_4.ELS4_DebugFile, OpenMode.Append)
        ' Each entry is a dashed line with date and time, the text, and a closing line of 48
        ' dashes.
        PrintLine(xByte, StringS("-", 15) & " " & xDate & " " & xTime & " " & StringS("-", 15))
        PrintLine(xByte, XText)
        PrintLine(xByte, StringS("-", 48))
        FileClose(xByte)
    End Sub

    '----------------------------------------------------------------------------------------
    ' MsgBox1: own msgbox - uses MsgBox-procedures of VisualBasic - only works in group
    '----------------------------------------------------------------------------------------
    Function MsgBox1(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Dim ff As System.Windows.Forms.Form
        Dim fs As Boolean
        ' In AUTO_DB_BACKUP mode no box is shown: the text goes to the debug file and Ok is
        ' returned.
        If (AUTO_DB_BACKUP = True) Then
            WriteDebugFile(xText)
            Return (MsgBoxResult.Ok)
        End If
        If (IsRemoteApplication) Then
            If (DO_SILENTMODE) Then
                ' The tests run from the widest bit pattern down, because the button styles
                ' overlap: RetryCancel (5) gives Cancel, YesNo (4) gives Yes, YesNoCancel (3)
                ' gives Yes, AbortRetryIgnore (2) gives Abort, and OkCancel (1) and OkOnly (0)
                ' give Ok. Icon and default-button flags sit in higher bits and don't match these
                ' tests.
                If ((xType And MsgBoxStyle.RetryCancel) = MsgBoxStyle.RetryCancel) Then Return (MsgBoxResult.Cancel)
                If ((xType And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo) Then Return (MsgBoxResult.Yes)
                If ((xType And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel) Then Return (MsgBoxResult.Yes)
                If ((xType And MsgBoxStyle.AbortRetryIgnore) = MsgBoxStyle.AbortRetryIgnore) Then Return (MsgBoxResult.Abort)
                If ((xType And MsgBoxStyle.OkCancel) = MsgBoxStyle.OkCancel) Then Return (MsgBoxResult.Ok)
                Return (MsgBoxResult.Ok)
            Else
                ' When remote but not silent, the active form is brought to the front first, so
                ' the box appears above it.
                ff = System.Windows.Forms.Form.ActiveForm
                fs = True
                If (ff IsNot Nothing) Then SetForegroundWindow(ff.Handle.ToInt32())
            End If
        End If

        Application.DoEvents()
        ' An empty caption falls back to the application title.
        If xCaption = "" Then MsgBox1 = MsgBox(xText, xType, ELS_4.AppTitle) Else MsgBox1 = MsgBox(xText, xType, xCaption)
        Application.DoEvents()
        If (fs) Then ff = Nothing

    End Function

    '----------------------------------------------------------------------------------------
    ' MsgBoxDbg: own msgbox - the text is written into the debug file, too
    '----------------------------------------------------------------------------------------
    Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Call WriteDebugFile(xText)
        ' It returns here in AUTO_DB_BACKUP mode, because MsgBox1 would otherwise write the same
        ' text to the debug file a second time.
        If (AUTO_DB_BACKUP = True) Then Return (MsgBoxResult.Ok)
        If xCaption = "" Then MsgBoxDbg = MsgBox1(xText, xType) Else MsgBoxDbg = MsgBox1(xText, xType, xCaption)
    End Function

    '----------------------------------------------------------------------------------------
    ' UnloadNewFindTvF: unloads the form findtvF
    '----------------------------------------------------------------------------------------
    Sub UnloadNewFindTvF(ByRef f As findtvF)
        ' f is ByRef, so the caller's variable is cleared. A second call with the same variable
        ' then does nothing.
        If (f Is Nothing) Then Return
        f.Unload()
        f = Nothing
    End Sub

    '----------------------------------------------------------------------------------------
    ' UnloadNewFindLvF: unloads the form findlvF
    '----------------------------------------------------------------------------------------
    Sub UnloadNewFindLvF(ByRef f As findlvF)
        ' Same as UnloadNewFindTvF for the list-view find form.
        If (f Is Nothing) Then Return
        f.Unload()
        f = Nothing
    End Sub


    ''' <summary>
    ''' Reading does not reset cq, so every read gives the time since the last start. Example:
    ''' started at &amp;H3FFFFF00 and read at &amp;H100, the difference is negative, and adding
    ''' &amp;H40000000 gives 512 ms.
    ''' </summary>
    Function Stoppuhr(ByVal aktion As Integer) As Integer
        Dim actCounter, msec As Integer
        If aktion = 1 Then
            cq = Get_TickCount()
        Else
            actCounter = Get_TickCount()
            msec = actCounter - cq
            ' After a wrap the 2^30 ms period is added back, so a reading across one wrap stays
            ' correct. Aktion 1 restarts the watch and returns 0; any other value reads
            ' it.
            If msec < 0 Then msec = msec + &H40000000
            Stoppuhr = msec
            Exit Function
        End If
    End Function

    Sub pause(ByVal msec As Integer)
        ' Starts the shared timer, then pumps messages with a 1 ms sleep until it runs out, so the
        ' UI stays responsive. A pause started from an event handled in this loop restarts cr and
        ' cs and ends with cs = 0, so the outer pause then ends as well.
        PauseTimer(msec, 1)
        Do Until PauseTimer(0, 2)
            DoEvents(True)
        Loop
    End Sub

    Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim akt As Integer
        Select Case mode
            Case 1
                cr = Get_TickCount()
                cs = msec
            Case 2
                akt = Get_TickCount()
                ' The wait goes on only while the tick count has not fallen below cr and less than
                ' cs ms have passed. With cr = 1000 and cs = 500 the result is False at 1400 and
                ' True at 1500. A wrap below cr also ends the pause.
                If (cr <= akt) AndAlso (akt - cr) < cs Then Exit Function
                ' cs = 0 makes every later check return True until mode 1 starts a new pause.
                ' Other modes return False.
                cs = 0 ' = abort
                PauseTimer = True
        End Select
    End Function

    Function str0(ByVal v As Integer, ByVal anz As Integer) As String
        Dim s As String, sLen As Integer

        ' Zero-pads v to anz digits, with anz at least 1. str0(7, 2) gives "07". A longer number
        ' is returned whole, so str0(123, 2) gives "123", with a note in debug mode.
        If anz < 1 Then anz = 1
        s = CStr(v)
        sLen = Len(s)
        If (sLen >= anz) Then
            If (sLen > anz) Then
                DebugInfo(using2S("str0() - length(#) overflow in : #", CStr(anz), s))
            End If
            Return (s)
        End If
        Return (Right(StringS("0", anz) & s, anz))
    End Function
    '----------------------------------------------------------------------------------------
    ' math functions for int16
    '----------------------------------------------------------------------------------------
    Function MaxI16(ByVal a As Short, ByVal b As Short) As Short
        If a > b Then
            MaxI16 = a
        Else
            MaxI16 = b
        End If
    End Function
    Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        ' On a tie these helpers return b. The value is the same, so only the comparison order
        ' differs.
        If a > b Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function
    Function MaxS(ByVal a As Single, ByVal b As Single) As Single
        If a > b Then
            MaxS = a
        Else
            MaxS = b
        End If
    End Function

    Function MinI16(ByVal a As Short, ByVal b As Short) As Short
        If a < b Then
            MinI16 = a
        Else
            MinI16 = b
        End If
    End Function
    Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then
            MinI = a
        Else
            MinI = b
        End If
    End Function
    Function MinS(ByVal a As Single, ByVal b As Single) As Single
        If a < b Then
            MinS = a
        Else
            MinS = b
        End If
    End Function

    Sub CenterForm(ByVal fForm As System.Windows.Forms.Form, Optional ByVal mForm As System.Windows.Forms.Form = Nothing)
        Dim ml, mt, fl, ft As Integer
        If mForm Is Nothing Then
            ' Without an owner, or with a hidden one, the form is centered on the primary screen's
            ' full bounds. Only the location changes.
            fForm.SetBounds((ScreenWidth() - fForm.Width) \ 2, ((ScreenHeight() - fForm.Height) \ 2), 0, 0, System.Windows.Forms.BoundsSpecified.Location)
        Else
            If Not (mForm.Visible) Then
                fForm.SetBounds((ScreenWidth() - fForm.Width) \ 2, ((ScreenHeight() - fForm.Height) \ 2), 0, 0, System.Windows.Forms.BoundsSpecified.Location)
            Else
                ml = mForm.Left
                mt = mForm.Top
                ' Offsets that center fForm over mForm; integer division drops half pixels.
                fl = (mForm.Width - fForm.Width) \ 2
                ft = (mForm.Height - fForm.Height) \ 2

                'assign the x-y-coordinates (prevent the titlebar from falling out of the screen)
                fl = MaxI(ml + fl, 60)
                ' The position is held at least 60 from the left and 40 from the top, so the title
                ' bar stays reachable. Example: an owner at (0,0) of 400×300 and a form of 600×400
                ' give -100 and -50, which become 60 and 40.
                ft = MaxI(mt + ft, 40)
                fForm.SetBounds(fl, ft, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
            End If
        End If
    End Sub


    '----------------------------------------------------------------------------------------
    ' using1I16: (short) interfaceprocedure:
    '       replaces <u> (# - string) with the value of <p1> (justified)
    '----------------------------------------------------------------------------------------
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        ' Widens the Short and delegates to using1I.
        Dim xi As Integer = p1
        using1I16 = using1I(u, xi)
    End Function

    '----------------------------------------------------------------------------------------
    ' using1I: replaces <u> (# - string) with the value of <p1> (right justified)
    '----------------------------------------------------------------------------------------
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        ' Replaces the first run of "#" in u with p1 right-aligned, for example using1I("Nr. ###",
        ' 5) gives "Nr.   5". Without any "#", u is returned unchanged. Later "#" runs are left
        ' alone.
        Dim i, j, h, r1, hh As Integer
        Dim x As String

        x = u

        ' find position of 1. sign
        r1 = InStr(1, u, "#", CompareMethod.Text)
        h = 1

        If (r1 = 0) Then
            'sign is not found in u
            using1I = x
            Exit Function
        End If

        ' search sign-range
        For i = r1 + 1 To Len(u)
            ' The run length h counts consecutive "#" characters after r1, stopping at the first
            ' position that is not "#".
            j = InStr(i, u, "#", CompareMethod.Text)
            If (j <> i) Then Exit For
            h = h + 1
        Next

        ' Str$ puts a space in front of non-negative numbers, and LTrim removes it, so 42 counts
        ' as 2 digits and -42 as 3.
        i = Len(LTrim$(Str$(p1)))
        If i > h Then
            hh = i - h
            x = Mid$(x, 1, r1 - 1) & Space(hh) & Mid$(x, r1)
            h = i
        End If

        ' The VB6 "@" placeholders fill from the right, so a shorter number is padded with leading
        ' spaces. A longer one already has room from the spaces inserted above.
        Mid$(x, r1, h) = Compatibility.VB6.Support.Format(p1, StringS("@", h))
        using1I = x
    End Function

    '----------------------------------------------------------------------------------------
    ' using1S: replaces <u> (# - string) with the value of <p1>
    '----------------------------------------------------------------------------------------
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim i, j, h, r1, hh As Integer
        Dim x As String

        x = u

        ' find position of 1. sign
        r1 = InStr(1, u, "#", CompareMethod.Text)
        h = 1

        If (r1 = 0) Then
            'sign is not found in u
            using1S = x
            Exit Function
        End If

        ' search sign-range
        For i = r1 + 1 To Len(u)
            ' The search runs on the original u before any spaces are inserted; r1 and h still
            ' match x, because the insertion happens only in front of r1.
            j = InStr(i, u, "#", CompareMethod.Text)
            If (j <> i) Then Exit For
            h = h + 1
        Next

        i = Len(p1)
        If i > h Then
            hh = i - h
            x = Mid$(x, 1, r1 - 1) & Space(hh) & Mid$(x, r1)
            h = i
        End If

        ' When p1 is longer than the "#" run, spaces are inserted in front of the run first so
        ' that p1 fits in full: using1S("[#]", "abc") gives "[abc]". Shorter values are padded
        ' with spaces.
        Mid$(x, r1, h) = p1 & Space(h - i)
        using1S = x
    End Function

    '----------------------------------------------------------------------------------------
    ' using2I16: (short) interfaceprocedure.
    '----------------------------------------------------------------------------------------
    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        ' Widens both Shorts and delegates to using2I.
        Dim xi1 As Integer = p1
        Dim xi2 As Integer = p2
        using2I16 = using2I(u, xi1, xi2)
    End Function

    '----------------------------------------------------------------------------------------
    ' using2I: replaces <u> (# - string) with the value of <p1> and <p2> (right justified)
    '----------------------------------------------------------------------------------------
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        ' Fills the first "#" run with p1 and the next run with p2, both right-aligned. Example:
        ' using2I("# of #", 3, 10) gives "3 of 10", with the second run widened to fit the two
        ' digits.
        Dim i, j, h, r1, hh, k, r2, hhh As Integer, x As String

        x = u

        ' find position of 1. sign
        r1 = InStr(1, u, "#", CompareMethod.Text)
        h = 1

        If (r1 = 0) Then
            'sign is not found
            using2I = x
            Exit Function
        End If

        ' search sign-range
        For i = r1 + 1 To Len(u)
            j = InStr(i, u, "#", CompareMethod.Text)
            If (j <> i) Then Exit For
            h = h + 1
        Next

        i = Len(LTrim$(Str$(p1)))
        If i > h Then
            hh = i - h
            ' Besides ending the run, the loop leaves j at the position of the next "#". It is
            ' shifted by hh because hh spaces were inserted in front of it.
            j = j + hh
            x = Mid$(x, 1, r1 - 1) & Space(hh) & Mid$(x, r1)
            h = i
        End If

        Mid$(x, r1, h) = Compatibility.VB6.Support.Format(p1, StringS("@", h))

        '----------------------------------------------------------------------------------------

        ' find position of 2. sign
        k = j
        r2 = 1

        ' j = 0 means there was no further "#" after the first run, so only p1 is filled in.
        If (k < r1) Then
            ' sign is not found
            using2I = x
            Exit Function
        End If

        ' search sign-range
        For i = k + 1 To Len(x)
            j = InStr(i, x, "#", CompareMethod.Text)
            If (j <> i) Then Exit For
            r2 = r2 + 1
        Next

        i = Len(LTrim$(Str$(p2)))
        If i > r2 Then
            hhh = i - r2
            ' The second run grows the same way as the first, by inserting spaces in front of
            ' position k, so p2 is never cut off.
            x = Mid$(x, 1, k - 1) & Space(hhh) & Mid$(x, k)
            r2 = i
        End If

        Mid$(x, k, r2) = Compatibility.VB6.Support.Format(p2, StringS("@", r2))
        using2I = x
    End Function

    '----------------------------------------------------------------------------------------
    ' using2S: replaces <u> (# - string) with the value of <p1> and <p2>
    '----------------------------------------------------------------------------------------
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        ' Text version of using2I: p1 and p2 are left-aligned and padded with spaces. Format2 and
        ' Format2X use it with "# (#)" and "[#]-#".
        Dim i, j, h, r1, hh, k, r2, hhh As Integer, x As String

        x = u

        ' find position of 1. sign
        r1 = InStr(1, u, "#", CompareMethod.Text)
        h = 1

        If (r1 = 0) Then
            'sign is not found
            using2S = x
            Exit Function
        End If

        ' search sign-range
        For i = r1 + 1 To Len(u)
            j = InStr(i, u, "#", CompareMethod.Text)
            If (j <> i) Then Exit For
            h = h + 1
        Next

        i = Len(p1)
        If i > h Then
            hh = i - h
            ' As in using2I, j tracks the second "#" across the inserted spaces. With "# (#)" and
            ' "Error", j moves from 4 to 8, where the second "#" now sits.
            j = j + hh
            x = Mid$(x, 1, r1 - 1) & Space(hh) & Mid$(x, r1)
            h = i
        End If

        ' A shorter p1 is padded with spaces to the length of the "#" run: using2S("### (#)",
        ' "a", "b") gives "a   (b)".
        Mid$(x, r1, h) = p1 & Space(h - i)

        '----------------------------------------------------------------------------------------

        ' find position of 2. sign
        k = j
        r2 = 1

        ' Without a second placeholder, the result has only p1 filled in.
        If (k < r1) Then
            ' sign is not found
            using2S = x
            Exit Function
        End If

        ' search sign-range
        For i = k + 1 To Len(x)
            j = InStr(i, x, "#", CompareMethod.Text)
            If (j <> i) Then Exit For
            r2 = r2 + 1
        Next

        i = Len(p2)
        If i > r2 Then
            hhh = i - r2
            x = Mid$(x, 1, k - 1) & Space(hhh) & Mid$(x, k)
            r2 = i
        End If

        Mid$(x, k, r2) = p2 & Space(r2 - i)
        using2S = x
    End Function

    ' increment / decrement Byte - value
    Public Sub incrB(ByRef b As Byte, Optional ByVal xvalue As Byte = 1)
        ' Byte + Byte is checked for overflow, and on an error the assignment doesn't happen, so b
        ' keeps its old value: 250 plus 10 leaves 250.
        On Error GoTo ErrorHandler
        b = b + xvalue
ExitHere:
        Exit Sub

ErrorHandler:
        If DO_DEBUGMODE Then MsgBox1(using2I("Overflow in function incrB(#,#)", b, xvalue), MsgBoxStyle.Exclamation, "DEBUG")
        Resume ExitHere
    End Sub
    Public Sub decrB(ByRef b As Byte, Optional ByVal xvalue As Byte = 1)
        On Error GoTo ErrorHandler
        ' Going below 0 also fails and leaves b unchanged, so 3 minus 5 stays 3.
        b = b - xvalue
ExitHere:
        Exit Sub

ErrorHandler:
        If DO_DEBUGMODE Then MsgBox1(using2I("Overflow in function decrB(#,#)", b, xvalue), MsgBoxStyle.Exclamation, "DEBUG")
        Resume ExitHere
    End Sub

    ' increment / decrement Integer - value
    Public Sub incrI(ByRef i As Integer, Optional ByVal xvalue As Integer = 1)
        ' On Integer overflow i keeps its old value and the debug message shows both operands.
        On Error GoTo ErrorHandler
        i = i + xvalue
ExitHere:
        Exit Sub

ErrorHandler:
        If DO_DEBUGMODE Then MsgBox1(using2I("Overflow in function incrI(#,#)", i, xvalue), MsgBoxStyle.Exclamation, "DEBUG")
        Resume ExitHere
    End Sub
    Public Sub decrI(ByRef i As Integer, Optional ByVal xvalue As Integer = 1)
        On Error GoTo ErrorHandler
        ' Same rule as incrI for subtraction.
        i = i - xvalue
ExitHere:
        Exit Sub

ErrorHandler:
        If DO_DEBUGMODE Then MsgBox1(using2I("Overflow in function decrI(#,#)", i, xvalue), MsgBoxStyle.Exclamation, "DEBUG")
        Resume ExitHere
    End Sub

    '----------------------------------------------------------------------------------------
    ' InsertDots: inserts a point (.) between each character
    ' called by:
    '  selptr.send
    '----------------------------------------------------------------------------------------
    Function InsertDots(ByVal s As String) As String
        ' "abc" becomes "a.b.c". A single character comes back unchanged and an empty string gives
        ' "".
        Dim s2 As String, i, Res As Integer

        Res = Len(s)
        If Res = 0 Then InsertDots = "" : Exit Function

        s2 = ""
        For i = 1 To Res - 1
            s2 = s2 & Mid(s, i, 1) & "."
        Next
        s2 = s2 & Mid(s, Res, 1)
        InsertDots = s2
    End Function


    '----------------------------------------------------------------------------------------
    ' containsUnicodeChar
    '----------------------------------------------------------------------------------------
    Function ContainsUnicodeChar(ByVal s As String) As Boolean
        ' True as soon as one character code is above 255, so Latin-1 letters such as "é" (233)
        ' don't count, but any character beyond that range does.
        Dim c As Char
        Dim ci As Integer
        If (s = "") Then Return (False)

        For Each c In s.ToCharArray
            ci = AscW(c)
            If ci > 255 Then Return (True)
        Next

        Return (False)
    End Function

    '----------------------------------------------------------------------------------------
    ' AddHdLR: adds "<" left and ">" right of a string (if not already appended)
    '----------------------------------------------------------------------------------------
    Function AddHdLR(ByVal s As String) As String
        ' Adds "<" and ">" only where they are missing, so "abc" and "<abc" both give "<abc>". An
        ' empty string gives "<?>".
        Dim sx As String

        If (s = "") Then Return ("<?>")

        If (Left(s, 1) <> "<") Then sx = "<" & s Else sx = s
        If (Right(s, 1) <> ">") Then sx = sx & ">"
        AddHdLR = sx
    End Function

    '----------------------------------------------------------------------------------------
    ' AddHk: adds "'" left and "'" right of a string (if not already appended)
    '----------------------------------------------------------------------------------------
    Function AddHk(ByVal s As String) As String
        ' Adds single quotes only where they are missing. "" gives "''", and a lone "'" comes back
        ' unchanged because it both starts and ends with a quote.
        Dim sx As String

        If (s = "") Then Return ("''")

        If (Left(s, 1) <> "'") Then sx = "'" & s Else sx = s
        If (Right(s, 1) <> "'") Then sx = sx & "'"
        AddHk = sx
    End Function

    '----------------------------------------------------------------------------------------
    ' ucase1: uppercases the first letter of a string (everything else will be lowercased)
    '----------------------------------------------------------------------------------------
    Function ucase1(ByVal s As String) As String
        ' Lowercases everything, then puts the original first character back in upper case, so
        ' "hELLO" gives "Hello".
        Dim ss As String

        If s = "" Then Return ("")
        ss = LCase(s)
        Mid(ss, 1, 1) = UCase(Mid(s, 1, 1))
        ucase1 = ss
    End Function

    '----------------------------------------------------------------------------------------
    ' NodeExpand:
    '----------------------------------------------------------------------------------------
    Sub NodeExpand(ByVal xNode As System.Windows.Forms.TreeNode)
        If (xNode Is Nothing) Then Exit Sub
        ' Expands only nodes that have direct children.
        If (Not (xNode.IsExpanded)) Then
            If xNode.GetNodeCount(False) > 0 Then
                xNode.Expand()
            End If
        End If
        ' A node without direct children is collapsed, so a node whose children were removed is
        ' not left shown as expanded.
        If xNode.GetNodeCount(False) = 0 Then
            NodeUnExpand(xNode)
        End If
    End Sub
    '----------------------------------------------------------------------------------------
    ' NodeUnExpand:
    '----------------------------------------------------------------------------------------
    Sub NodeUnExpand(ByVal xNode As System.Windows.Forms.TreeNode)
        If (xNode Is Nothing) Then Exit Sub
        If (xNode.IsExpanded) Then
            xNode.Collapse()
            ' Messages are pumped between the two attempts, and the second Collapse runs only if
            ' the first had no effect.
            DoEvents()
            If (xNode.IsExpanded) Then
                'try a second time if the first time didn't work
                xNode.Collapse()
            End If
        End If
    End Sub

    '----------------------------------------------------------------------------------------
    ' Build_DOM_LfdNr:
    ' - gets a Pi-String and returns a DOM-Lfd-Nr. with the Package prefix
    '----------------------------------------------------------------------------------------
    Function Build_DOM_LfdNr(ByVal pageX As String) As String
        Dim LfdNr As String = ""
        ' Values beginning with "43" are returned as given, without any check.
        If (Mid(pageX, 1, 1) = "4" AndAlso Mid(pageX, 2, 1) = "3") Then Return (pageX)

        Dim Pacx As Byte = valHexStrB((Mid(pageX, 1, 1)))
        Dim xph As String = Mid(pageX, 2, 1)
        Dim xNr As Integer = valI(Mid(pageX, 3))
        Dim ph1, ph2, ph, xpp As String

        ' The first character must be a hex digit 1–F and the rest from the third character on
        ' must be a number from 1 to 999999; otherwise the result is "". A first character that
        ' isn't hex makes valHexStrB return 0, which also gives "".
        If Pacx < 1 Or Pacx > 15 Then Return ("")
        If xNr < 1 Or xNr > 999999 Then Return ("")

        ph = str0(xNr, 6)
        ph1 = Mid(ph, 1, 2)
        ph2 = Mid(ph, 3)

        Select Case (xph)
            Case ("A") : xpp = "AM"
            Case ("B") : xpp = "HR"
            Case ("C"), ("D"), ("E"), ("F") : xpp = xph & xph
            Case Else : Return ("")
        End Select

        ' Example: "5A123" gives ph "000123", split into "00" and "0123", plus the hex digit "5"
        ' and "AM", so the result is "005AM0123". With EXTERN_KOMGEH set the result is only
        ' "000123".
        If (ELS_4.EXTERN_KOMGEH) Then LfdNr = ph Else LfdNr = ph1 & hex0(Pacx, 1) & xpp & ph2
        Return (LfdNr)
    End Function


    '----------------------------------------------------------------------------------------
    ' debug functions
    '----------------------------------------------------------------------------------------
    Sub BeepZ() ' windows beep
        ' BeepZ makes only the standard system beep.
        Beep()
    End Sub
    Sub BeepX() ' allert beep
        ' This makes no sound; it passes a fixed text to DebugInfo, so nothing at all happens
        ' outside debug mode.
        DebugInfo("Fehler aufgetreten.!")
    End Sub
    Sub DebugInfo(ByVal msg As String)
        ' Calls MsgBox directly instead of MsgBox1, so these messages are neither logged nor
        ' answered by the silent and AUTO_DB_BACKUP modes.
        If (DO_DEBUGMODE) Then
            DoEvents()
            MsgBox(msg, MsgBoxStyle.Exclamation, "DEBUG")
        End If
    End Sub

End Module
