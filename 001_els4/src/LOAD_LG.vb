' Fills entries 1..anz of LG from the section of file f whose header line equals the upper-cased
' LgExt in brackets, reading until the next line that begins with "[". Returns True only if no
' number appears twice, the highest number seen equals anz, and every entry from 1 to anz ends up
' non-empty; otherwise it shows a message and returns False. Option Compare Text makes the header
' and "[" comparisons ignore case.
Option Compare Text

Imports skctrl4.msg_ctrl_class

Module LOAD_LG
    Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        Dim c1, c2 As Integer
        Dim tag As String
        Dim txt As String
        Dim start, match As Boolean
        Dim ff As Integer
        Dim z, line As String

        tag = "[" & UCase(LgExt) & "]"

        c2 = 0

        start = False
        ff = FreeFile()
        FileOpen(ff, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Do Until EOF(ff)
            line = LineInput(ff)
            If start = False Then
                match = (line = tag)
                If match Then
                    start = True
                End If
            Else
                z = Left(LTrim(line), 1)
                match = (z = "[")
                If match Then
                    Exit Do
                Else
                    ' Only lines with "=" in column 5 count; "0012=Text" sets LG(12) to Text with
                    ' any double quotes removed.
                    If Mid(line, 5, 1) = "=" Then
                        c1 = valI(Mid(line, 1, 4))
                        If c1 > 0 And c1 <= anz Then
                            ' An entry that is already non-empty counts as a duplicate, so LG must
                            ' be empty before loading; the file is closed before the message.
                            If LG(c1) = "" Then
                                LG(c1) = Replace(Mid(line, 6), Chr(34), "")
                            Else
                                FileClose(ff)
                                txt = using1S("Fehler in Datei: #.", f) & vbCrLf
                                txt = txt & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(c1, 4), tag)
                                MsgBoxDbg(txt, MsgBoxStyle.Exclamation, AppTitle)
                                Exit Function
                            End If
                        End If
                        ' Numbers above anz still raise c2, so with anz 3 an entry 0004 makes c2 4
                        ' and fails the count check below.
                        If c1 > c2 Then
                            c2 = c1
                        End If
                    End If
                End If
            End If
        Loop
        FileClose(ff)

        If c2 <> anz Then
            txt = f & vbCrLf
            txt = txt & using2S("hat # Textzeilen in Sektion: #.", CStr(c2), tag) & vbCrLf & vbCrLf
            txt = txt & using1I("Erwartet wurden aber # Textzeilen !", anz)
            MsgBoxDbg(txt, MsgBoxStyle.Exclamation, AppTitle)
            Exit Function
        End If

        'Testen ob jeder Meldungstext vorhanden ist
        For c1 = 1 To anz
            ' An entry whose text was empty or held only quotes is reported here as missing.
            If LG(c1) = "" Then
                txt = using1S("Fehler in Datei: #.", f) & vbCrLf
                txt = txt & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", _
                                    str0(c1, 4), tag)
                MsgBoxDbg(txt, MsgBoxStyle.Exclamation, AppTitle)
                Exit Function
            End If
        Next

        LoadTextFile = True
    End Function

End Module
