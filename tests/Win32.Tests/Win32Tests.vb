Imports System.IO

' Run as a second process by AtomsAreSharedAcrossProcesses: "add NAME" or "find NAME" prints the atom.
Public Module AtomChild
    Public Function Main(ByVal args() As String) As Integer
        If args(0) = "add" Then Console.WriteLine(GlobalAddAtom(args(1))) Else Console.WriteLine(GlobalFindAtom(args(1)))
        Return 0
    End Function
End Module

Public Class Win32Tests

    Private Shared Function RunChild(ByVal verb As String, ByVal name As String) As Short
        Dim psi As New ProcessStartInfo("mono", """" & New Uri(GetType(AtomChild).Assembly.CodeBase).LocalPath & """ " & verb & " " & name)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            Dim s As String = p.StandardOutput.ReadToEnd()
            Dim e As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            Assert.True(s.Trim() <> "", e)
            Return CShort(s.Trim())
        End Using
    End Function

    ' 008 sets LINE_<n>_UMMELD / CHECK_TCP_EVENT_<n>, 002 looks for them and deletes them (and back).
    <Fact>
    Public Sub AtomsAreSharedAcrossProcesses()
        Dim name As String = "W32TEST_" & Process.GetCurrentProcess().Id
        Dim atom As Short = RunChild("add", name)
        Assert.NotEqual(0S, atom)
        Assert.Equal(atom, GlobalFindAtom(name & vbNullChar))
        Assert.Equal(atom, GlobalFindAtom(name.ToLower()))
        Assert.Equal(0S, GlobalDeleteAtom(atom))
        Assert.Equal(0S, RunChild("find", name))
        Assert.Equal(atom, GlobalDeleteAtom(atom))
    End Sub

    <Fact>
    Public Sub AtomIsCountedAndGoneAfterLastDelete()
        Dim name As String = "W32COUNT_" & Process.GetCurrentProcess().Id
        Dim a As Short = GlobalAddAtom(name)
        Assert.Equal(a, GlobalAddAtom(name))
        GlobalDeleteAtom(a)
        Assert.Equal(a, GlobalFindAtom(name))
        GlobalDeleteAtom(a)
        Assert.Equal(0S, GlobalFindAtom(name))
    End Sub

    ' SearchIniString / WriteIniString of 001, 002 and 008 in the form they call the API.
    Private Shared Function SearchIniString(ByVal file As String, ByVal section As String, ByVal key As String, ByVal def As String) As String
        Dim buf As String = New String(vbNullChar, 256)
        Dim n As Integer = GetPrivateProfileString(section & vbNullChar, key & vbNullChar, def & vbNullChar, buf, 256, file & vbNullChar)
        Return Mid(buf, 1, n)
    End Function

    <Fact>
    Public Sub IniWriteThenReadAndKeepTheRest()
        Dim f As String = Path.Combine(Path.GetTempPath(), "w32test_" & Process.GetCurrentProcess().Id & ".ini")
        File.WriteAllText(f, "; els4" & vbCrLf & "[Settings]" & vbCrLf & "Language = 1" & vbCrLf & "ServiceName=""ASANYs_els4dbsvc""" & vbCrLf & vbCrLf & "[Other]" & vbCrLf & "A=1" & vbCrLf)
        Try
            Assert.Equal("1", SearchIniString(f, "settings", "LANGUAGE", "0"))
            Assert.Equal("ASANYs_els4dbsvc", SearchIniString(f, "Settings", "ServiceName", ""))
            Assert.Equal("@", SearchIniString(f, "Settings", "DeviceXX_ComPort", "@"))
            WritePrivateProfileString("Settings" & vbNullChar, "DeviceXX_ComPort" & vbNullChar, "3" & vbNullChar, f & vbNullChar)
            WritePrivateProfileString("Settings", "Language", "2", f)
            WritePrivateProfileString("New", "Key", "ä b", f)
            Assert.Equal("3", SearchIniString(f, "Settings", "DeviceXX_ComPort", "@"))
            Assert.Equal("2", SearchIniString(f, "Settings", "Language", "0"))
            Assert.Equal("ä b", SearchIniString(f, "New", "Key", ""))
            Assert.Equal("1", SearchIniString(f, "Other", "A", ""))
            Dim lines() As String = File.ReadAllLines(f)
            Assert.Equal("; els4", lines(0))
            Assert.Equal(1, Array.FindAll(lines, Function(l) l = "[Settings]").Length)
        Finally
            File.Delete(f)
        End Try
    End Sub

    ' The value is cut to the buffer, and the count tells the callers' Mid how much to take.
    <Fact>
    Public Sub IniValueIsCutToTheBuffer()
        Dim f As String = Path.Combine(Path.GetTempPath(), "w32cut_" & Process.GetCurrentProcess().Id & ".ini")
        File.WriteAllText(f, "[S]" & vbCrLf & "K=abcdefgh" & vbCrLf)
        Try
            Dim buf As String = New String(vbNullChar, 5)
            Assert.Equal(4, GetPrivateProfileString("S", "K", "", buf, 5, f))
            Assert.Equal("abcd", Left(buf, 4))
        Finally
            File.Delete(f)
        End Try
    End Sub

    ' CRC-16 of the M16C (CCITT, LSB first, from 0): the check value of "123456789" is &H2189, and the
    ' receive side of 002, 007 and 010 runs a frame with its CRC (low byte first) through it to 0.
    <Fact>
    Public Sub CrcOfCheckStringAndFrameResidue()
        Dim crc As Short = 0
        For Each c As Char In "123456789"
            crc = M16C_crc16(CByte(Asc(c)), crc)
        Next
        Assert.Equal(&H2189S, crc)
        crc = M16C_crc16(&H89, crc)
        crc = M16C_crc16(&H21, crc)
        Assert.Equal(0S, crc)
        ' the register runs through negative Short values without overflow
        Assert.Equal(&HF87S, M16C_crc16(0, -1))
    End Sub

    ' A service that does not exist answers "not installed" (1060), the code the callers' messages name.
    <Fact>
    Public Sub MissingServiceIsNotInstalled()
        Dim err As Integer
        Assert.Equal(0, SP_FindInstalledService("SQLANYs_els4dbsvc", err))
        Assert.Equal(1060, err)
        Dim buf As String = Space(512)
        Dim n As Integer = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, err, 0, buf, Len(buf), 0)
        Assert.True(n > 2)
        Assert.Equal(vbCrLf, Mid(buf, n - 1, 2))
    End Sub

    ' 001, 002 and 008 find a running program by its window title (ELS4 LINE<n>, ELS4 PSRV<n>).
    <Fact>
    Public Sub WindowIsFoundByTitle()
        If Environment.GetEnvironmentVariable("DISPLAY") = "" Then Return
        Dim title As String = "ELS4 LINE" & Process.GetCurrentProcess().Id
        Using f As New Form
            f.Text = title
            f.Show()
            Application.DoEvents()
            Dim h As Integer
            Assert.True(FindWindowByEnum(title, h, True))
            Assert.Equal(1, IsWindow(h))
            Dim s As String = New String(vbNullChar, GetWindowTextLength(h) + 1)
            Assert.Equal(title.Length, GetWindowText(h, s, Len(s)))
            Assert.Equal(0, IsIconic(h))
            Assert.False(FindWindowByEnum(title & "X", h, True))
        End Using
    End Sub

End Class
