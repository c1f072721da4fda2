' Fills "#" placeholder runs in a message template with one or two integers or strings. Each run
' of consecutive "#" marks one field whose width is the run length. A value longer than its field
' widens the field by inserting spaces in front of it. Integers are right-aligned through a VB6
' "@" format, and strings are left-aligned and padded with spaces. The two-value forms find the
' second field after the first one has been filled, shifting its position by any widening.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module USINGX
	'---------------------------------------------------------------------------
	' USING#Integer
	'   U = Text incl. Placeholders
	'
	Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
		' Widens the Short to Integer and passes it to using1I.
		Dim i As Integer
		i = p1
		using1I16 = using1I(u, i)
	End Function
	
	''' <summary>
	''' Example: "## items" with 5 gives " 5 items", and with 123 the field grows by one space to
	''' give "123 items".
	''' </summary>
	Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
		
		Dim f, s, x, l, Sublen As Integer
		Dim t, t1 As String
		
		t = u
		s = InStr(u, "#")
		x = 1
		If s = 0 Then
			using1I = t
		Else
			For f = s + 1 To Len(u)
				l = InStr(f, u, "#")
				If l <> f Then
					Exit For
				End If
				x = x + 1
			Next f
			' Str puts a leading space before non-negative numbers, which LTrim removes. A minus
			' sign counts toward the length.
			f = Len(LTrim(Str(p1)))
			If f > x Then
				Sublen = f - x
				t1 = t
				' Spaces are inserted before the run so that the field has room for the whole
				' number.
				t = Mid(t1, 1, s - 1) & Space(Sublen) & Mid(t1, s)
				x = f
			End If
			' One "@" per field position makes the number right-aligned within the field.
			Mid(t, s, x) = VB6.Format(p1, StringS("@", x))
			using1I = t
		End If
	End Function
	
	'---------------------------------------------------------------------------
	' USING#String
	'   U = Text incl. Placeholders
	Public Function using1S(ByVal u As String, ByVal p1 As String) As String
		Dim f, s, x, l, Sublen As Integer
		Dim t, t1 As String
		
		t = u
		s = InStr(u, "#")
		x = 1
		If s = 0 Then
			using1S = t
		Else
			For f = s + 1 To Len(u)
				l = InStr(f, u, "#")
				If l <> f Then
					Exit For
				End If
				x = x + 1
			Next f
			' Example: "[###]" with "ab" gives "[ab ]". A value longer than the run widens the
			' field in the same way.
			f = Len(p1)
			If f > x Then
				Sublen = f - x
				t1 = t
				t = Mid(t1, 1, s - 1) & Space(Sublen) & Mid(t1, s)
				x = f
			End If
			Mid(t, s, x) = p1 & Space(x - f)
			using1S = t
		End If
	End Function
	
	'---------------------------------------------------------------------------
	' USING2#Integer#Integer
	'   U = Text incl. Placeholders
	Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
		Dim i1 As Integer
		Dim i2 As Integer
		i1 = p1
		i2 = p2
		using2I16 = using2I(u, i1, i2)
	End Function
	
	Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
		Dim f, s, s2, x, l, Sublen, e1 As Integer
		Dim t, t1 As String
		
		t = u
		s = InStr(u, "#")
		x = 1
		If s = 0 Then
			using2I = t
		Else
			For f = s + 1 To Len(u)
				l = InStr(f, u, "#")
				If l <> f Then
					Exit For
				End If
				x = x + 1
			Next f
			f = Len(LTrim(Str(p1)))
			If f > x Then
				Sublen = f - x
				' l holds where the second "#" run starts in u. It is moved by the inserted width
				' so that it still points to that run in t.
				l = l + Sublen
				t1 = t
				t = Mid(t1, 1, s - 1) & Space(Sublen) & Mid(t1, s)
				x = f
			End If
			Mid(t, s, x) = VB6.Format(p1, StringS("@", x))
			
			e1 = l
			s2 = 1
			' If no second "#" follows the first run, l is 0 and the text is returned with only
			' the first field filled.
			If e1 < s Then
				using2I = t
			Else
				For f = e1 + 1 To Len(t)
					l = InStr(f, t, "#")
					If l <> f Then
						Exit For
					End If
					s2 = s2 + 1
				Next f
				f = Len(LTrim(Str(p2)))
				If f > s2 Then
					Sublen = f - s2
					t1 = t
					t = Mid(t1, 1, e1 - 1) & Space(Sublen) & Mid(t1, e1)
					s2 = f
				End If
				Mid(t, e1, s2) = VB6.Format(p2, StringS("@", s2))
				using2I = t
			End If
		End If
	End Function
	
	'---------------------------------------------------------------------------
	' USING2#String#String
	'   U = Text incl. Placeholders
	Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
		' Trace from Format2: "# (#)" with "abc" and "x". The first field is widened by two
		' spaces, and l moves from 4 to 6. Mid then writes "abc" to give "abc (#)", and the
		' one-character field at 6 becomes "abc (x)".
		Dim f, s, s2, x, l, Sublen, e1 As Integer
		Dim t, t1 As String
		
		t = u
		s = InStr(u, "#")
		x = 1
		If s = 0 Then
			using2S = t
		Else
			For f = s + 1 To Len(u)
				l = InStr(f, u, "#")
				If l <> f Then
					Exit For
				End If
				x = x + 1
			Next f
			f = Len(p1)
			If f > x Then
				Sublen = f - x
				l = l + Sublen
				t1 = t
				t = Mid(t1, 1, s - 1) & Space(Sublen) & Mid(t1, s)
				x = f
			End If
			Mid(t, s, x) = p1 & Space(x - f)
			
			e1 = l
			s2 = 1
			If e1 < s Then
				using2S = t
			Else
				For f = e1 + 1 To Len(t)
					l = InStr(f, t, "#")
					If l <> f Then
						Exit For
					End If
					s2 = s2 + 1
				Next f
				f = Len(p2)
				If f > s2 Then
					Sublen = f - s2
					t1 = t
					t = Mid(t1, 1, e1 - 1) & Space(Sublen) & Mid(t1, e1)
					s2 = f
				End If
				' The second value is padded with spaces to the length of its run, so the text
				' after it stays in place.
				Mid(t, e1, s2) = p2 & Space(s2 - f)
				using2S = t
			End If
		End If
	End Function
End Module
