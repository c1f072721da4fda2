Imports System.IO
Imports elbemex

' The line server's folder for the tests, as a line's start finds it.
Friend Module LineTest

    ''' <summary>
    ''' A folder of its own with the line server's files (elbemex.ini with the lines of ini after
    ''' it) and an els4.ini that reaches the database through ODBC as a client (nothing to start);
    ''' MainInit's names for line LineNr there, and the texts loaded (once a process: a second load
    ''' reports each one as doubled). Returns the folder.
    ''' </summary>
    Function LineFolder(ByVal LineNr As Integer, Optional ByVal ini As String = "") As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "elbemex-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each n As String In New String() {"elbemex.ini", "elbemex.lg", "OEMANSI.DAT"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, n), Path.Combine(dir, n))
        Next
        If ini <> "" Then File.AppendAllText(Path.Combine(dir, "elbemex.ini"), vbCrLf & ini)
        File.WriteAllText(Path.Combine(dir, "els4.ini"), "[Settings]" & vbCrLf & "SQLservername=els4db" & vbCrLf & "[els4db]" & vbCrLf & "SQLstart=$(ODBC) $(CLIENT)" & vbCrLf)
        ONLINE1.AppDir = dir & "\"
        ONLINE1.ELS4_Inifile = ONLINE1.AppDir & "els4.ini"
        ONLINE1.LINE_Inifile = ONLINE1.AppDir & "elbemex.ini"
        ONLINE1.xLineNr = LineNr
        ONLINE1.AppTitle = "ELS4 LINE" & LineNr
        If ONLINE1.lg(1) = "" Then Assert.True(LoadTextFile(ONLINE1.AppDir & "elbemex.lg", "GR", ONLINE1.MAX_SZ), "LoadTextFile")
        Return dir
    End Function
End Module
