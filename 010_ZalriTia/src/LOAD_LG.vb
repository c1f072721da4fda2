' Loads the interface texts for one language into the shared LG array from a file next to the
' executable. LoadLanguage picks the language code, checks that the file exists, clears LG and
' hands over to LoadTextFile. LoadTextFile reads only that language's section and requires every
' entry from 1 to 48 exactly once. Each failure shows a message box and returns False. Option
' Compare Text makes the string comparisons case-insensitive, including the section header match.
Option Compare Text
Module LOAD_LG
    Private Const MAX_SZ As Integer = 48

    ''' <summary>
    ''' Indices run from 0 to 48, but only 1 to MAX_SZ are ever filled.
    ''' </summary>
    Public LG(MAX_SZ) As String
    '
    Public Function LoadLanguage(ByVal LgExt As String) As Boolean
        ' ###############################################################################
        ' loads the language file
        ' ###############################################################################
        Dim myPath As String
        Dim myFile As IO.FileInfo
        Dim LgFile As String
        Dim de As Boolean
        Dim msg As String
        Dim i As Integer
        '
        Select Case UCase(LgExt)
            Case "UK", "NL", "FR", "SP", "IT"
            ' Any code not in the list, including an empty one, falls back to "GR": "us" becomes
            ' "GR", while "fr" is kept.
            Case Else
                LgExt = "GR"
        End Select

        myPath = My.Application.Info.DirectoryPath
        If Right(myPath, 1) <> "\" Then myPath = myPath & "\"
        LgFile = myPath & AppTitle & ".lg"

        myFile = New IO.FileInfo(LgFile)
        If Not myFile.Exists Then
            ' LCID 1031 is German (Germany); it picks the German message, and every other culture
            ' gets English.
            de = My.Application.Culture.LCID = 1031
            If de Then
                msg = using1S("Sprachdatei: # wurde nicht gefunden !", AddChr34(LgFile))
            Else
                msg = using1S("Language file: # not found !", AddChr34(LgFile))
            End If

            MsgBox(msg, mbs_48, AppTitle)
            LoadLanguage = False
            Exit Function
        End If

        ' This must run before parsing, because LoadTextFile treats a non-empty slot as a
        ' duplicate; a second load would otherwise fail on its first entry.
        For i = 0 To UBound(LG)
            LG(i) = ""
        Next
        '
        If Not LoadTextFile(LgFile, LgExt) Then
            LoadLanguage = False
            Exit Function
        End If
        LoadLanguage = True

    End Function

    ''' <summary>
    ''' The line must exactly match "[CODE]" to start the section, and the next line starting with
    ''' "[" (after leading spaces) ends it. An entry has its number in characters 1 to 4 and "=" in
    ''' character 5, so "0021=""OK""" sets LG(21) to OK with the quotes removed. A number outside 1
    ''' to 48 is not stored but still raises HighLine.
    ''' </summary>
    Private Function LoadTextFile(ByVal f As String, ByVal LgExt As String) As Boolean
        '
        Dim ZeileNr As Integer
        Dim HighLine As Integer
        Dim TxSect As String
        Dim msg As String
        Dim feng As Boolean
        Dim fFile As Integer

        fFile = FreeFile()
        TxSect = "[" & UCase(LgExt) & "]"
        FileOpen(fFile, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Do While Not EOF(fFile)
            Dim textline As String = LineInput(fFile)
            If Not feng Then
                feng = (textline = TxSect)
            Else
                If Left(LTrim(textline), 1) = "[" Then
                    Exit Do
                ElseIf Mid(textline, 5, 1) = "=" Then
                    ZeileNr = valI(Mid(textline, 1, 4))
                    If ZeileNr > 0 And ZeileNr <= MAX_SZ Then
                        ' An empty slot means the entry has not been seen yet. Text that is empty
                        ' after removing quotes also leaves the slot empty, so a later repeat is
                        ' accepted.
                        If LG(ZeileNr) = "" Then
                            LG(ZeileNr) = Replace(Mid(textline, 6), """", "")
                        Else
                            ' The handle from FreeFile is closed before this early return.
                            FileClose(fFile)

                            msg = using1S("Fehler in Datei: #.", f) & vbCrLf
                            msg = msg & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(ZeileNr, 4), TxSect)

                            MsgBox(msg, mbs_48, AppTitle)
                            LoadTextFile = False
                            Exit Function
                        End If
                    End If
                    If ZeileNr > HighLine Then HighLine = ZeileNr
                End If
            End If
        Loop
        FileClose(fFile)

        ' The highest number must be exactly 48: ending at 0047 gives 47 and fails, and a stray
        ' 0060 also fails here.
        If HighLine <> MAX_SZ Then

            msg = f & vbCrLf
            msg = msg & using2S("hat # Textzeilen in Sektion: #.", CStr(HighLine), TxSect) & vbCrLf & vbCrLf
            msg = msg & using1I("Erwartet wurden aber # Textzeilen !", MAX_SZ)

            MsgBox(msg, mbs_48, AppTitle)
            LoadTextFile = False
            Exit Function
        End If

        ' This catches gaps below the highest entry, such as 0001 to 0048 with 0030 absent.
        For ZeileNr = 1 To MAX_SZ
            If LG(ZeileNr) = "" Then
                msg = using1S("Fehler in Datei: #.", f) & vbCrLf
                msg = msg & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(ZeileNr, 4), TxSect)

                MsgBox(msg, mbs_48, AppTitle)
                LoadTextFile = False
                Exit Function
            End If
        Next

        LoadTextFile = True

    End Function

End Module
