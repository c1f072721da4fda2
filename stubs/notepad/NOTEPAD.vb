' Stand-in for Notepad.exe, the Windows editor (not to be had here), which the programs start with
' Shell("Notepad.exe <file>"): 001_els4 for the transponder programming check's report, 010_ZalriTia
' ("notepad.exe") for its log file, 002_elbemex for its line log. Mono's Shell takes the first word
' as the program and finds it, when it may be executed, in the current folder or on the PATH; the
' build puts it beside els4.exe as Notepad.exe and beside ZalriTia.exe as notepad.exe. It shows the
' text file it is given (the rest of the command line, quoted or not, "\" taken as the folder
' separator) in a window titled "<file> - Editor"; a file that isn't there opens empty.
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
