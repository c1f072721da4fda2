' Adds x to a counter split into low and high bytes, one step at a time, wrapping to zero after
' 65535.
Partial Public Class dalbevio


    Public Sub IncrLoHi(ByRef lo As Byte, ByRef hi As Byte, ByVal x As Integer)

        Dim l As Integer = lo
        Dim h As Integer = hi

        For i As Integer = 1 To x
            l = l + 1
            ' The low byte carries into the high byte, so lo=255, hi=1, x=1 gives lo=0, hi=2; x of
            ' zero or less changes nothing.
            If l = 256 Then
                l = 0
                h = h + 1
                If h = 256 Then h = 0
            End If
        Next
        lo = l
        hi = h
    End Sub

End Class
