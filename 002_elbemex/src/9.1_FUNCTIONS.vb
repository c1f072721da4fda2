' Small helpers used across the program: measuring text width on a control, setting the screen
' cursor from numeric codes, and shortening, padding, quoting and comparing strings. Others add
' trailing backslashes to paths, convert between pixels and twips, and map integer codes to
' Windows Forms window and check states. The functions do not depend on each other. The only
' module state is the cursor code behind ScreenMousePointer, and Format2 passes its work to
' USINGX.using2S.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module FUNCTIONS
	
	''' <summary>
	''' Last code given to ScreenMousePointer; the getter returns it as stored.
	''' </summary>
	Private ScrMousePtr As Integer
	
	''' <summary>
	''' Measures s in the control's own font on a temporary Graphics. On any error it shows a
	''' message when DebugOn is set and falls back to 7 pixels per character, so a 10-character
	''' string gives 70.
	''' </summary>
	Public Function TextWidth(ByVal ctrl As System.Windows.Forms.Control, ByVal s As String) As Integer
		'  Determine the width of the string in pixels
		On Error GoTo L1
		Dim gr As System.Drawing.Graphics
		gr = ctrl.CreateGraphics
		Dim siz As New System.Drawing.SizeF
		siz = gr.MeasureString(s, ctrl.Font)
		gr.Dispose()
		gr = Nothing
		' The Single width is converted to Integer by rounding, since Option Strict is off.
		TextWidth = siz.Width
L0: 
		Exit Function
		
		'Win XP Besonderheiten
L1: 
		If DebugOn Then MsgBox("Error in function TextWidth(" & s & ")" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
		TextWidth = Len(s) * 7
		Resume L0
	End Function
	
	
	''' <summary>
	''' Only codes 0 (default), 11 (wait) and 13 (app starting) change the cursor, and any other
	''' code raises error 5. The value is stored before the check, so the getter also returns a
	''' rejected code.
	''' </summary>
	Public Property ScreenMousePointer() As Integer
		Get
			ScreenMousePointer = ScrMousePtr
		End Get
		Set(ByVal Value As Integer)
			ScrMousePtr = Value
			Select Case ScrMousePtr
				Case 0
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case 11
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	
	''' <summary>
	''' Cuts s to MaxChars characters, with the last two replaced by "..": "abcdefgh" with 5 gives
	''' "abc..". Any MaxChars below 3 gives ".." even for short text, while empty input stays empty.
	''' </summary>
	Public Function StringMaxChars(ByVal s As String, ByVal MaxChars As Integer) As String
		Dim slen As Integer
		Dim retval As String
		slen = Len(s)
		If slen = 0 Then
			StringMaxChars = ""
			Exit Function
		End If
		If MaxChars < 3 Then
			StringMaxChars = ".."
			Exit Function
		End If
		If slen > MaxChars Then
			retval = Mid(s, 1, MaxChars - 2)
			retval = retval & ".."
		Else
			retval = s
		End If
		StringMaxChars = retval
	End Function
	
	' VB-Isms fuer Strings
	'
	Public Function AddChr34(ByVal s As String) As String
		' Each end is checked on its own, so only the missing double quote is added. Empty input
		' gives a pair of double quotes.
		If s = "" Then
			AddChr34 = "" & Chr(34) & Chr(34) ' ""
			Exit Function
		End If
		Dim w As String
		If Left(s, 1) <> Chr(34) Then
			w = Chr(34) & s
		Else
			w = s
		End If
		If Right(s, 1) <> Chr(34) Then
			w = w & Chr(34)
		End If
		AddChr34 = w
	End Function
	
	''' <summary>
	''' Works like AddChr34 but with angle brackets. Empty input becomes "&lt;?&gt;".
	''' </summary>
	Public Function AddHdLR(ByVal s As String) As String
		If s = "" Then
			AddHdLR = "<?>"
			Exit Function
		End If
		Dim w As String
		If Left(s, 1) <> "<" Then
			w = "<" & s
		Else
			w = s
		End If
		If Right(s, 1) <> ">" Then
			w = w & ">"
		End If
		AddHdLR = w
	End Function
	
	''' <summary>
	''' Works like AddChr34 but with single quotes.
	''' </summary>
	Public Function AddHk(ByVal s As String) As String
		If s = "" Then
			AddHk = "''"
			Exit Function
		End If
		Dim w As String
		If Left(s, 1) <> "'" Then
			w = "'" & s
		Else
			w = s
		End If
		If Right(s, 1) <> "'" Then
			w = w & "'"
		End If
		AddHk = w
	End Function
	
	''' <summary>
	''' Changes the caller's variable in place. An empty path is left empty rather than becoming a
	''' root backslash.
	''' </summary>
	Public Sub AddBS(ByRef f As String)
		If f = "" Then Exit Sub
		If Right(f, 1) <> "\" Then
			f = f & "\"
		End If
	End Sub
	
	''' <summary>
	''' Returns the result instead of changing its argument; empty input again stays empty.
	''' </summary>
	Public Function Add_BS(ByVal f As String) As String
		If f = "" Then
			Add_BS = ""
			Exit Function
		End If
		If Right(f, 1) = "\" Then
			Add_BS = f
		Else
			Add_BS = f & "\"
		End If
	End Function
	
	''' <summary>
	''' Always returns exactly w characters. Longer text is cut and ends in dots (w=6, "abcdefgh"
	''' gives "abc..."), and shorter text is padded on the right ("ab" with 4 gives "ab  ").
	''' </summary>
	Public Function fmStrL(ByVal s As String, ByVal w As Integer) As String
		Dim slen As Integer
		slen = Len(s)
		If slen = w Then
			fmStrL = s
		ElseIf slen > w Then
			Select Case w
				Case 0
					fmStrL = ""
				Case 1
					fmStrL = Mid(s, 1, 1)
				Case 2
					fmStrL = Mid(s, 1, 1) & "."
				Case 3
					fmStrL = Mid(s, 1, 2) & "."
				Case 4
					fmStrL = Mid(s, 1, 2) & ".."
				Case Else
					fmStrL = Mid(s, 1, w - 3) & "..."
			End Select
		Else
			fmStrL = Left(s & Space(w), w)
		End If
	End Function
	
	''' <summary>
	''' With an empty s2 the result is s1 alone. Otherwise using2S fills the two fields, so "abc"
	''' and "x" give "abc (x)".
	''' </summary>
	Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
		If s2 = "" Then
			Format2 = s1
		Else
			Format2 = USINGX.using2S("# (#)", s1, s2)
		End If
	End Function
	
	''' <summary>
	''' Copies characters up to the first digit "0" and drops it and everything after: "12304" gives
	''' "123".
	''' </summary>
	Public Function RemoveEndingNull(ByVal sxx As String) As String
		Dim x As String
		Dim i As Integer
		RemoveEndingNull = ""
		For i = 1 To Len(sxx)
			x = Mid(sxx, i, 1)
			If x = "0" Then Exit For
			RemoveEndingNull = RemoveEndingNull & x
		Next 
	End Function
	
	''' <summary>
	''' Because of On Error Resume Next, an overflowing sum leaves i unchanged instead of raising an
	''' error.
	''' </summary>
	Public Sub incrI(ByRef i As Integer, Optional ByVal xvalue As Integer = 1)
		On Error Resume Next
		i = i + xvalue
		On Error GoTo 0
	End Sub
	
	Public Function ScreenWidth() As Integer
		Return System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
	End Function
	
	Public Function ScreenHeight() As Integer
		Return System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
	End Function
	
	''' <summary>
	''' The four converters use the VB6 compatibility helpers for the pixel and twip conversion.
	''' </summary>
	Public Function CTwipsX(ByVal PixelsX As Integer) As Integer
		CTwipsX = Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsX(PixelsX)
	End Function
	
	Public Function CTwipsY(ByVal PixelsY As Integer) As Integer
		CTwipsY = Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsY(PixelsY)
	End Function
	
	Public Function CPixelsX(ByVal TwipsX As Integer) As Integer
		CPixelsX = Microsoft.VisualBasic.Compatibility.VB6.TwipsToPixelsX(TwipsX)
	End Function
	
	Public Function CPixelsY(ByVal TwipsY As Integer) As Integer
		CPixelsY = Microsoft.VisualBasic.Compatibility.VB6.TwipsToPixelsY(TwipsY)
	End Function
	
	''' <summary>
	''' Leading and trailing spaces and letter case are ignored, so "  Abc " equals "abc".
	''' </summary>
	Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
		StrEqual = LCase(Trim(s1)) = LCase(Trim(s2))
	End Function
	
	Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
		StrUnEqual = LCase(Trim(s1)) <> LCase(Trim(s2))
	End Function
	
	
	'new String-Functions:
	
	
	Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
		StringC = New String(c, count)
	End Function
	Public Function StringS(ByVal c As String, ByVal count As Integer) As String
		' Only the first character of c is repeated.
		StringS = New String(CChar(c), count)
	End Function
	
	
	'Remove Shortcoard
	Public Function RemoveShortCut(ByVal s As String) As String
		Dim shp As Integer
		' Only the first "&" is removed, so "&&Save" becomes "&Save".
		shp = InStr(1, s, "&", CompareMethod.Text)
		If shp = 0 Then
			RemoveShortCut = s
		Else
			RemoveShortCut = Replace(s, "&", "", 1, 1, CompareMethod.Text)
		End If
	End Function
	
	
	''' <summary>
	''' Code 1 gives Minimized and 2 gives Maximized; every other value gives Normal.
	''' </summary>
	Public Function CFormWindowState(ByVal fState As Integer) As System.Windows.Forms.FormWindowState
		Select Case fState
			Case 1
				CFormWindowState = System.Windows.Forms.FormWindowState.Minimized
			Case 2
				CFormWindowState = System.Windows.Forms.FormWindowState.Maximized
			Case Else
				CFormWindowState = System.Windows.Forms.FormWindowState.Normal
		End Select
	End Function
	
	''' <summary>
	''' Code 1 gives Checked and 2 gives Indeterminate; every other value gives Unchecked.
	''' </summary>
	Public Function CCheckBoxState(ByVal cState As Integer) As System.Windows.Forms.CheckState
		Select Case cState
			Case 1
				CCheckBoxState = System.Windows.Forms.CheckState.Checked
			Case 2
				CCheckBoxState = System.Windows.Forms.CheckState.Indeterminate
			Case Else
				CCheckBoxState = System.Windows.Forms.CheckState.Unchecked
		End Select
	End Function
End Module
