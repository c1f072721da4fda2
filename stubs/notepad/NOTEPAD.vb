' Stand-in for Notepad.exe, the Windows editor, which 001_els4 (the transponder programming check's
' report), 002_elbemex (its line log) and 010_ZalriTia (its log file) start with Shell("Notepad.exe
' <file>"). Mono's Shell takes the first word as the program and finds it in the current folder,
' so Notepad.exe is built beside the programs' exe. It shows the text file it is given (the rest of
' the command line, a quoted name or not; "\" taken as the folder separator) in a window titled
' "<file> - Editor", as the editor does; a missing file is opened empty under its name.
Imports System.IO

Module NOTEPAD

    Sub Main()
        Dim f As String = Trim(Command()).Trim(""""c)
        If Path.DirectorySeparatorChar = "/"c Then f = f.Replace("\"c, "/"c)
        Dim frm As New Form
        Dim txt As New TextBox
        txt.Multiline = True
        txt.ScrollBars = ScrollBars.Both
        txt.WordWrap = False
        txt.Dock = DockStyle.Fill
        txt.Font = New Font(FontFamily.GenericMonospace, 10)
        If f <> "" AndAlso File.Exists(f) Then txt.Text = File.ReadAllText(f, System.Text.Encoding.Default)
        txt.Select(0, 0)
        frm.Controls.Add(txt)
        frm.Text = IIf(f = "", "Unbenannt", Path.GetFileName(f)) & " - Editor"
        frm.Size = New Size(640, 480)
        Application.Run(frm)
    End Sub

End Module
