Imports System.IO
Imports System.Threading
Imports elbemex

' The line server starts its port server (THEKLA1.Start_RALVAVEL) from its own folder, where the
' build puts ralvavel.exe beside elbemex.exe; under Mono the path has "/" between its folders.
Public Class MonoPathTests

    <Fact>
    Public Sub PortServerIsStartedBesideTheLineServer()
        Dim hwnd As Integer
        ' one port server a line and display: a window of another run would stop this one
        Assert.False(FindWindowByEnum("ELS4 PSRV1", hwnd))
        Dim started As Date = Now
        ' MainInit: the program folder with "\" (Add_BS), line 1 of elbemex.ini; a UDP2 device is
        ' on the line
        ONLINE1.AppDir = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "\"
        ONLINE1.xLineNr = 1
        Udp2DeviceCnt = 1
        Dim t As New Thread(Sub() THEKLA1.Start_RALVAVEL())
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Assert.True(t.Join(60000), "Start_RALVAVEL hangs")
        Try
            ' the window Start_RALVAVEL looks for to see the port server running
            Dim found As Boolean
            For i As Integer = 1 To 60
                Thread.Sleep(500)
                found = FindWindowByEnum("ELS4 PSRV1", hwnd)
                If found Then Exit For
            Next
            Assert.True(found, "no window of ralvavel" & vbLf & elbemex.My.MyProject.Forms.onlineF.txt1.Text)
        Finally
            ' the port server started here is ended here: ralvavel.exe of this folder
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
            For Each p As Process In Process.GetProcesses()
                Try
                    If p.StartTime >= started.AddSeconds(-1) AndAlso File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(dir & "/ralvavel.exe") Then p.Kill()
                Catch
                End Try
            Next
            Udp2DeviceCnt = 0
        End Try
    End Sub
End Class
