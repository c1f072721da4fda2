Option Strict Off
Option Explicit On

' ELS4_FCT members the files call and no file held (the line server and ZalriTia hold the same
' helpers in their FUNCTIONS and ONLINE1 modules).
Partial Module ELS4_FCT

    ''' <summary>
    ''' s in double quotes (quotes inside are dropped), e.g. for paths in messages and ini values.
    ''' </summary>
    Public Function AddChr34(ByVal s As String) As String
        Const Chr34 As String = """"
        AddChr34 = Chr34 & Replace(s, Chr34, "") & Chr34
    End Function

    ''' <summary>
    ''' Each character as two hex digits, e.g. "AB" -> "4142"; with Spaced "41 42" (for display).
    ''' Hex2StringToString reads the plain form back.
    ''' </summary>
    Public Function StringToHex2x(ByVal s As String, ByVal Spaced As Boolean) As String
        Dim i As Integer
        Dim sx As New System.Text.StringBuilder
        For i = 1 To Len(s)
            If Spaced AndAlso i > 1 Then sx.Append(" ")
            sx.Append(hex0(Asc(Mid(s, i, 1)), 2))
        Next
        StringToHex2x = sx.ToString()
    End Function

    ''' <summary>
    ''' Each character as two decimal digits, e.g. Chr(31) &amp; Chr(12) -> "3112" (dates sent as
    ''' ddMMyyHHmm bytes).
    ''' </summary>
    Public Function StringToDez2x(ByVal s As String) As String
        Dim i As Integer
        Dim sx As String = ""
        For i = 1 To Len(s)
            sx = sx & str0(Asc(Mid(s, i, 1)), 2)
        Next
        StringToDez2x = sx
    End Function

    Public Sub DoWait(ByVal msec As Integer)
        System.Threading.Thread.Sleep(msec)
    End Sub

End Module
