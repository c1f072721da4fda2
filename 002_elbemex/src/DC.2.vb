' The rest of DC: DoWait, the pause that the Windows build declared from kernel32 (Sleep), here
' on the framework's Thread.Sleep as in 007's dalbevio.
Partial Module DC

    Public Sub DoWait(ByVal dwMilliseconds As Integer)
        Threading.Thread.Sleep(dwMilliseconds)
    End Sub

End Module
