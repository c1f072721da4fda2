' Shared helpers: "#"-placeholder string formatting, hex and integer parsing that returns 0 and
' reports bad input instead of throwing, message and error boxes, a tick-based pause, and saving
' and restoring form geometry in the application's registry settings. MsgBox1 pumps messages
' before and after each box. Pause keeps the UI responsive by calling DoEvents while it waits on a
' single module-wide timer. Form geometry is saved only in normal window state and is clamped to
' the screen working area when loaded.
Option Strict Off
Option Explicit On

Imports dalvobex.dalbevio
Imports System.Windows.Forms
Imports System.Threading '28.01.2011
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module FUNCTIONS

    ''' <summary>
    ''' Replaces every straight apostrophe with an acute accent, so "it's" becomes "it´s" and no '
    ''' is left to end a single-quoted SQL literal. The text is trimmed first unless DoTrim is
    ''' False.
    ''' </summary>
    Public Function CheckSql(ByVal s1 As String, Optional ByVal DoTrim As Boolean = True) As String
        'encode unerlaubtes '-Zeichen
        Dim Ln As Integer, i As Integer, s2 As String
        If DoTrim Then s2 = Trim(s1) Else s2 = s1
        'alle ' ersetzen durch ´
        Ln = Len(s2)
        For i = 1 To Ln
            If Mid(s2, i, 1) = "'" Then Mid(s2, i, 1) = "´"
        Next

        CheckSql = s2
    End Function

    ''' <summary>
    ''' Can first make the control visible and enabled, then focuses it and selects all text in a
    ''' TextBox that has no selection. For a control that is not a TextBox, CType throws, and the
    ''' handler turns that into a normal exit that still pumps messages.
    ''' </summary>
    Public Sub xSetFocus(ByVal ctrl As Control, Optional ByVal SetToVisible As Boolean = False)
        On Error GoTo Err_Handler
        If SetToVisible Then
            If Not ctrl.Visible Then ctrl.Visible = True
            If Not ctrl.Enabled Then ctrl.Enabled = True
        End If
        ctrl.Focus()

        If ctrl.Equals(CType(ctrl, TextBox)) Then
            With CType(ctrl, System.Windows.Forms.TextBox)
                If .SelectionLength = 0 Then
                    .SelectionStart = 0
                    .SelectionLength = Len(.Text)
                End If
            End With
        End If

ExitPoint:
        DoEvents()
        Exit Sub

Err_Handler:
        Resume ExitPoint

    End Sub

    ''' <summary>
    ''' This replaces the VB DoEvents inside the program. It can sleep 1 ms to yield the CPU, then
    ''' processes pending window messages.
    ''' </summary>
    Public Sub DoEvents(Optional ByVal DoSleep1 As Boolean = False)
        'es muss auch in anderen Threads funktionieren
        'sonst passiert nix korrektes: ie Timer mit dalbevio
        'in Verbindung mit sock.
        If DoSleep1 Then Thread.Sleep(1)
        Application.DoEvents()
    End Sub

    Public Sub BeepZ()
        Beep()
    End Sub

    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        StringS = New String(CChar(c), count)
    End Function

    ''' <summary>
    ''' Removes any double quotes already inside s and then wraps it in quotes, so a"b becomes "ab".
    ''' An empty s gives just the two quote characters.
    ''' </summary>
    Public Function AddChr34(ByVal s As String) As String
        '30.05.2011

        Const Chr34 As String = """"
        Dim s1 As String

        If s = "" Then
            AddChr34 = Chr34 & Chr34
        Else
            s1 = Replace(s, Chr(34), "")
            AddChr34 = Chr34 & s1 & Chr34

        End If

    End Function

    ''' <summary>
    ''' Left-pads with zeros to at least stellen digits and never cuts: str0(7,3) gives "007" and
    ''' str0(1234,2) gives "1234". A stellen below 1 counts as 1.
    ''' </summary>
    Public Function str0(ByVal v As Integer, ByVal stellen As Integer) As String
        '    12.01.2011
        Dim ln As Integer

        If stellen < 1 Then stellen = 1
        Dim s As String = CStr(v)
        ln = Len(s)
        If ln >= stellen Then
            str0 = s
        Else
            str0 = Right$(StringS("0", stellen) & s, stellen)
        End If
    End Function

    ''' <summary>
    ''' Unlike str0, this always cuts to stellen characters and keeps the low digits: hex0(10,4)
    ''' gives "000A" and hex0(255,1) gives "F".
    ''' </summary>
    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        '19.01.2011/22.01.2011
        hex0 = Right$(StringS("0", stellen) & Hex(x), stellen)
    End Function

    ''' <summary>
    ''' CInt rounds text such as "2.5" to the nearest even number. A failing conversion returns 0;
    ''' non-empty input also shows a DEBUG box.
    ''' </summary>
    Public Function valI(ByVal v As String) As Integer
        '11.02.2011
        On Error GoTo Err_Handler

        Dim l As Long

        l = CInt(v)

        valI = l

ExitPoint:
        Exit Function

Err_Handler:
        If v = "" Then
            Resume ExitPoint
        Else
            MsgBox1(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")

        End If
        Resume ExitPoint

    End Function

    ''' <summary>
    ''' Reads v as hex through an "&amp;H" prefix, so "1F" gives 31. A value above the Integer range
    ''' is read again with Val, which reads eight hex digits as a signed 32-bit number, so
    ''' "FFFFFFFF" gives -1.
    ''' </summary>
    Public Function valHexStrI(ByVal v As String) As Integer
        '	30.12.2010

        On Error GoTo Err_Handler

        Dim s As String
        Dim l As Long

        s = "&H" & v
        l = CLng(s)
        If l > 2147483647 Then
            l = Val(s) 'else Overflow-Error
        End If

ExitPoint:
        ' If l still does not fit in an Integer, Resume Next skips the assignment and 0 is
        ' returned.
        On Error Resume Next
        valHexStrI = l
        Exit Function

Err_Handler:
        If v = "" Or v = "&H" Then
            Resume ExitPoint
        Else

            MsgBox1(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
            Resume ExitPoint
        End If

    End Function

    ''' <summary>
    ''' Two hex digits become one byte, so "41" gives 65. A value above FF, bad digits or empty
    ''' input gives 0; non-empty failures also show a DEBUG box.
    ''' </summary>
    Public Function valHexStrB(ByVal v As String) As Byte
        '	08.09.2010
        'um HExstr in Asc-Byte umzuwwandeln.

        On Error GoTo Err_Handler

        valHexStrB = CByte("&H" & v)

ExitPoint:
        Exit Function

Err_Handler:
        If v = "" Or v = "&H" Then
            Resume ExitPoint
        Else

            MsgBox1(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
            Resume ExitPoint
        End If

    End Function

    ''' <summary>
    ''' An empty caption falls back to the program's fixed title. The message pumping around the box
    ''' lets pending UI work run before and after it.
    ''' </summary>
    Public Function MsgBox1(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        DoEvents()
        If xCaption = "" Then
            MsgBox1 = MsgBox(xText, xType, "SolnoRio-IPConfig")
        Else
            MsgBox1 = MsgBox(xText, xType, xCaption)
        End If
        DoEvents()
    End Function

    ''' <summary>
    ''' Fills the first run of adjacent "#" with p1, right-aligned by the "@" format: "Nr ###" with
    ''' 7 gives "Nr   7". If p1 has more digits than the run, spaces are inserted at the run start
    ''' so the field grows and nothing is cut. Without any "#", u comes back unchanged.
    ''' </summary>
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        'Update: 13.03.2011
        'using: #.#.#
        'wenn erstes # vorhanden.

        Dim i, i1, fst, lst As Integer, d As Boolean, s, s1 As String

        s = u

        fst = InStr(1, u, "#", CompareMethod.Text) : lst = 1
        If fst = 0 Then using1I = s : Exit Function

        For i1 = fst + 1 To Len(u)
            If InStr(i1, u, "#", CompareMethod.Text) <> i1 Then Exit For
            lst = lst + 1
        Next
        i1 = Len(LTrim$(Str(p1)))
        If i1 > lst Then
            'mehr als vorhanden
            i = i1 - lst

            s1 = s
            s = Mid$(s1, 1, fst - 1) & Space(i) & Mid$(s1, fst)
            lst = i1
        End If

        Mid$(s, fst, lst) = VB6.Format(p1, StringS("@", lst))

        using1I = s
    End Function

    ''' <summary>
    ''' Same placement as using1I, but text is left-aligned and padded with spaces: "Id: ####" with
    ''' "ab" gives "Id: ab  ". A longer p1 widens the field and shifts the rest of the text right.
    ''' </summary>
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        'Update: 13.03.2011
        'using: #.#.#
        'wenn erstes # vorhanden.

        Dim i, i1, fst, lst As Integer, d As Boolean, s, s1 As String

        s = u

        fst = InStr(1, u, "#", CompareMethod.Text) : lst = 1
        If fst = 0 Then using1S = s : Exit Function

        For i1 = fst + 1 To Len(u)
            If InStr(i1, u, "#", CompareMethod.Text) <> i1 Then Exit For
            lst = lst + 1
        Next
        i1 = Len(p1)
        If i1 > lst Then
            'mehr als vorhanden
            i = i1 - lst

            s1 = s
            s = Mid$(s1, 1, fst - 1) & Space(i) & Mid$(s1, fst)
            lst = i1
        End If

        Mid$(s, fst, lst) = p1 & Space(lst - i1)

        using1S = s
    End Function

    ''' <summary>
    ''' Fills the first run of "#" with p1 and the next run with p2, both left-aligned: "#.#" with
    ''' "A1" and "23" gives "A1.23". During the first scan, pstart ends at the position of the next
    ''' "#" after the run, or stays 0 when none follows.
    ''' </summary>
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        ' complement to using1

        Dim i, i1, fst, lst As Integer, pstart As Integer, d As Boolean, s, s1 As String

        s = u

        fst = InStr(1, u, "#", CompareMethod.Text) : lst = 1
        If fst = 0 Then using2S = s : Exit Function

        For i1 = fst + 1 To Len(u)
            pstart = InStr(i1, u, "#", CompareMethod.Text)
            If pstart <> i1 Then Exit For
            lst = lst + 1
        Next
        i1 = Len(p1)
        If i1 > lst Then
            'mehr als vorhanden
            i = i1 - lst
            ' Widening the first field by i characters moves the start of the second run right by
            ' the same amount.
            pstart = pstart + i

            s1 = s
            s = Mid$(s1, 1, fst - 1) & Space(i) & Mid$(s1, fst)
            lst = i1
        End If

        Mid$(s, fst, lst) = p1 & Space(lst - i1)

        'second #
        Dim newstart As Integer, ln2 As Integer
        newstart = pstart
        ln2 = 1
        ' A pstart of 0 means there is no second placeholder, so only p1 is filled.
        If newstart < fst Then using2S = s : Exit Function
        For i1 = newstart + 1 To Len(s)
            pstart = InStr(i1, s, "#", CompareMethod.Text)
            If pstart <> i1 Then Exit For
            ln2 = ln2 + 1
        Next
        i1 = Len(p2)
        If i1 > ln2 Then
            'mehr als vorhanden
            i = i1 - ln2

            s1 = s
            s = Mid$(s1, 1, newstart - 1) & Space(i) & Mid$(s1, newstart)
            ln2 = i1
        End If

        Mid$(s, newstart, ln2) = p2 & Space(ln2 - i1)

        using2S = s


    End Function

    ''' <summary>
    ''' Returns s1 alone when s2 is empty, otherwise "s1 (s2)": "0x1F" and "31" give "0x1F (31)".
    ''' </summary>
    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        'example "Ein Text 123 (345)"
        ' mit using2S("# (#)", s1, s2)


        If s2 = "" Then
            Format2 = s1
        Else
            Format2 = using2S("# (#)", s1, s2)
        End If


    End Function


    ''' <summary>
    ''' Decodes each pair of hex digits into one character, so "4142" gives "AB". Input of odd
    ''' length is returned unchanged. An invalid pair becomes Chr(0) after valHexStrB shows its
    ''' DEBUG box.
    ''' </summary>
    Public Function Hex2StringToString(ByVal h2 As String) As String
        'hex-string to string
        Dim b As Byte, i As Integer, ln As Integer, s As String, s2 As String

        s = ""

        ln = Len(h2)
        If ln = 0 Then Return ""

        If ln Mod 2 = 1 Then
            'ungerade
            Hex2StringToString = h2
        Else
            For i = 1 To ln Step 2
                s2 = Mid$(h2, i, 2)
                b = valHexStrB(s2)
                s = s & Chr(b)
            Next
            Hex2StringToString = s
        End If

    End Function

    ''' <summary>
    ''' Shows module and function with optional extra info, then the error number in hex and
    ''' decimal, then the error text. With AskForContinue the box offers Yes/No with No as default,
    ''' and the function returns True only for Yes; otherwise it returns False.
    ''' </summary>
    Public Function Display_ErrMsg(ByVal ErrObj As ErrObject _
                                 , ByVal xModule As String _
                                 , ByVal xFctName As String _
                                 , Optional ByVal AdditionalInfo As String = "" _
                                 , Optional ByVal AskForContinue As Boolean = False) As Boolean
        'XIP Update.02.07.2013

        Dim ErrNr As Integer = ErrObj.Number
        Dim ErrTxt As String = ErrObj.Description
        Dim ErrInfo As String = ErrObj.Source
        Dim HexNr As String = Hex(ErrNr)

        ' Eight-digit numbers are reduced to their low 16 bits. For 80131500 a numeric Source
        ' replaces the number first, and any 8004xxxx keeps its low word, so &H80040005 becomes 5
        ' and is shown as "0x5 (5)".
        If Len(HexNr) > 4 Then
            If HexNr = "80131500" Then
                If (IsNumeric(ErrInfo)) Then ErrNr = valI(ErrInfo)
                ErrNr = ErrNr And 65535
            ElseIf Left(HexNr, 4) = "8004" Then
                ErrNr = ErrNr And 65535
            End If
        End If
        HexNr = Format2("0x" & Hex(ErrNr), ErrNr)


        Dim RetInfo As String
        RetInfo = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then
            RetInfo = RetInfo & "(" & AdditionalInfo & ")"
        Else
            RetInfo = RetInfo & "()"
        End If

        RetInfo = RetInfo & vbNewLine & vbNewLine
        RetInfo = RetInfo & using1S(LG(35), HexNr) & vbNewLine
        RetInfo = RetInfo & ErrTxt

        If AskForContinue = False Then
            MsgBox1(RetInfo, MsgBoxStyle.Exclamation)
        Else
            RetInfo = RetInfo & vbNewLine & vbNewLine
            RetInfo = RetInfo & LG(47)
            If MsgBox1(RetInfo, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                Display_ErrMsg = True
            End If
        End If

    End Function

    'another approach
    '   die uhr wird oft benötigt
    Public Sub Pause(ByVal msec As Integer)
        ' Sleeps 1 ms and pumps messages on each pass until msec have passed. t1 and t2 are
        ' module-wide, so a Pause started during this DoEvents restarts the same timer.
        PauseTimer(msec, 1) 'nur 1 Timer im System !
        Do While Not PauseTimer(0, 2)
            DoEvents(True)
        Loop
    End Sub

    Private t1 As Integer, t2 As Integer

    ''' <summary>
    ''' Mode 1 stores the start tick and the duration. Mode 2 returns True once the elapsed ticks
    ''' reach the duration, or when the current tick is below the start because the masked counter
    ''' wrapped. Any other mode returns False.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        'mode=1 init Timer
        'mode=2 checkcurr. time
        Select Case mode
            Case 1
                t1 = Get_TickCount() : t2 = msec
            Case 2
                Dim t3 As Integer = Get_TickCount()
                If t1 > t3 OrElse t3 - t1 >= t2 Then
                    t2 = 0 : PauseTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Masking to 30 bits keeps the value between 0 and 1073741823. The counter wraps about every
    ''' 12.4 days, and PauseTimer treats a wrap as time elapsed.
    ''' </summary>
    Public Function Get_TickCount() As Integer
        Dim l As Integer
        l = My.Computer.Clock.TickCount
        l = l And 1073741823
        Get_TickCount = l
    End Function

    'formsettings
    Public Sub SaveFormSettings(ByVal f As System.Windows.Forms.Form)
        'normal : ok
        'minimized = nok,
        'maximized = nok
        'ie: minimized.

        Dim RegKey1 As String

        ' Skipping other states keeps minimized or maximized bounds from overwriting the last
        ' normal position and size.
        If f.WindowState <> FormWindowState.Normal Then Exit Sub


        ' Four values are stored per form, under keys built from the form name plus LeftP, TopP,
        ' WidthP and HeightP.
        RegKey1 = f.Name & "_" & "LeftP"
        SaveSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Left))
        RegKey1 = f.Name & "_" & "TopP"
        SaveSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Top))
        RegKey1 = f.Name & "_" & "WidthP"
        SaveSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Width))
        RegKey1 = f.Name & "_" & "HeightP"
        SaveSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Height))

    End Sub

    ''' <summary>
    ''' Reads each value with the current one as default, then clamps: size to between 50 and the
    ''' working area minus 50, position to at least 50 and so that the form ends 50 before the edge.
    ''' The upper limit is applied last and wins: on a 1920-wide area a saved width of 2000 gives
    ''' 1870, and the left edge then becomes MinI(50, 0) = 0.
    ''' </summary>
    Public Sub LoadFormSettings(ByVal f As Form)
        Dim i As Integer, w As Integer
        Dim RegKey1 As String, l, t As Integer, scrWorkingArea As System.Drawing.Rectangle

        If f.StartPosition <> FormStartPosition.Manual Then f.StartPosition = FormStartPosition.Manual

        RegKey1 = f.Name & "_" & "HeightP"
        i = valI(GetSetting("SolnoRio-IPConfig", "Settings", RegKey1, "0"))

        ' A stored height of 0, which is also the default when nothing was saved, centers the
        ' form, and the reads below then default to the centered position.
        If i = 0 Then CenterForm(f)

        scrWorkingArea = My.Computer.Screen.WorkingArea

        RegKey1 = f.Name & "_" & "HeightP"
        i = valI(GetSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Height)))
        i = MaxI(i, 50)
        i = MinI(i, (scrWorkingArea.Height - 50))

        RegKey1 = f.Name & "_" & "WidthP"
        w = valI(GetSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Width)))
        w = MaxI(w, 50)
        w = MinI(w, (scrWorkingArea.Width - 50))

        RegKey1 = f.Name & "_" & "LeftP"
        l = valI(GetSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Left)))
        l = MaxI(l, 50)
        l = MinI(l, (scrWorkingArea.Width - w - 50))

        RegKey1 = f.Name & "_" & "TopP"
        t = valI(GetSetting("SolnoRio-IPConfig", "Settings", RegKey1, CStr(f.Top)))
        t = MaxI(t, 50)
        t = MinI(t, (scrWorkingArea.Height - i - 50))


        ' Forms with a fixed border keep their designed size; only the clamped location is
        ' applied.
        If f.FormBorderStyle = FormBorderStyle.Sizable Then
            f.SetBounds(l, t, w, i)

        Else
            f.SetBounds(l, t, 0, 0, BoundsSpecified.Location)

        End If

    End Sub

    Public Sub CenterForm(ByVal f As Form)
        ' Centers on the primary screen's full bounds using integer division, not on the working
        ' area.
        f.SetBounds((ScreenWidth() - f.Width) \ 2, (ScreenHeight() - f.Height) \ 2, 0, 0, BoundsSpecified.Location)
    End Sub

    Public Function ScreenWidth() As Integer
        ScreenWidth = Screen.PrimaryScreen.Bounds.Width
    End Function

    Public Function ScreenHeight() As Integer
        ScreenHeight = Screen.PrimaryScreen.Bounds.Height
    End Function

    Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then MaxI = a Else MaxI = b
    End Function

    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then MinI = a Else MinI = b
    End Function

End Module
