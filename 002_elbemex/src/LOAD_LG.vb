' Reads the numbered text lines of one section from a text file into lg, then checks that exactly
' the expected number were found. Option Compare Text makes the match on the section header
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Module LOAD_LG
	Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
		Dim i, Sections As Integer
		Dim Prefix As String
		Dim xx, rs As String
		Dim lfn As Integer
		Dim TextOk As Boolean
		Prefix = "[" & UCase(LgExt) & "]"
		lfn = FreeFile
		' Lines are skipped until one equals "[EXT]" exactly. Entries are then taken until the
		' next line that starts with "[".
		FileOpen(lfn, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
		Do While Not EOF(lfn)
			rs = LineInput(lfn)
			If Not TextOk Then
				TextOk = rs = Prefix
			Else
				If Left(LTrim(rs), 1) = "[" Then Exit Do
				' An entry has a four-digit number, then "=" in column 5, then the text. For
				' example, 0012="Cancel" stores Cancel in lg(12) with the quotes removed.
				If Mid(rs, 5, 1) = "=" Then
					i = Val(Mid(rs, 1, 4))
					If i > 0 And i <= anz Then
						' A slot that is already filled counts as a duplicate, so lg(1..anz) must
						' be empty before the call.
						If lg(i) = "" Then
							lg(i) = Replace(Mid(rs, 6), Chr(34), "") 'text of line
						Else
							FileClose(lfn)
							xx = USINGX.using1S("Fehler in Datei: #.", f) & vbCrLf
							xx = xx & USINGX.using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", ONLINE1.str0(i, 4), Prefix)
							ONLINE1.MsgBoxDbg(xx, MsgBoxStyle.Exclamation)
							LoadTextFile = False
							Exit Function
						End If
					End If
					' The highest number seen, even one outside 1..anz, must equal anz for the
					' load to pass.
					If i > Sections Then Sections = i
				End If
			End If
		Loop 
		FileClose(lfn)
		If Sections <> anz Then
			xx = f & vbCrLf
			xx = xx & USINGX.using2S("hat # Textzeilen in Sektion: #.", CStr(Sections), Prefix) & vbCrLf & vbCrLf
			xx = xx & USINGX.using1I("Erwartet wurden aber # Textzeilen !", anz)
			ONLINE1.MsgBoxDbg(xx, MsgBoxStyle.Exclamation)
			LoadTextFile = False
			Exit Function
		End If
		' Catches gaps below the highest number, and entries whose text was empty after the quotes
		' were removed.
		For i = 1 To anz
			If lg(i) = "" Then
				xx = USINGX.using1S("Fehler in Datei: #.", f) & vbCrLf
				xx = xx & USINGX.using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", ONLINE1.str0(i, 4), Prefix)
				ONLINE1.MsgBoxDbg(xx, MsgBoxStyle.Exclamation)
				LoadTextFile = False
				Exit Function
			End If
		Next 
		LoadTextFile = True
	End Function
End Module
