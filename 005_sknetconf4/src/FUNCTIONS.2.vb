Option Strict Off
Option Explicit On

' The rest of module FUNCTIONS for 005: the string/number helpers come from 010's FUNCTIONS.vb,
' linked into this project; these are the members 005 calls that no linkable file holds.
Partial Module FUNCTIONS

    ''' <summary>
    ''' The texts of 010's language file, which its Display_ErrMsg shows. 005 has no language file
    ''' and does not call Display_ErrMsg.
    ''' </summary>
    Public LG(48) As String

    ''' <summary>
    ''' Error log file; set by NETCONF (AppDir\sknetconf4.err).
    ''' </summary>
    Public ErrFile As String = ""

    Public Function Add_BS(ByVal f As String) As String
        If f = "" Then
            Add_BS = ""
            Exit Function
        End If
        If Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f & "\"
        End If
    End Function

    Public Function AddByVbCrLf(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByVbCrLf = s2
        Else
            AddByVbCrLf = s1 & vbNewLine & s2
        End If
    End Function

    ''' <summary>
    ''' Two hex digits per character; for example, "AB" gives "4142". False is the only form 005
    ''' passes.
    ''' </summary>
    Public Function StringToHex2x(ByVal s As String, Optional ByVal x As Boolean = False) As String
        Dim i As Integer
        Dim sx As String = ""
        For i = 1 To Len(s)
            sx = sx & hex0(Asc(Mid(s, i, 1)), 2)
        Next
        StringToHex2x = sx
    End Function

    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim ret0 As Integer
        Dim retbuf0 As String = New String(vbNullChar, 256)
        ret0 = GetPrivateProfileString(section & vbNullChar, SearchString & vbNullChar, DefaultString & vbNullChar, retbuf0, 256, Inifile & vbNullChar)
        SearchIniString = Mid(retbuf0, 1, ret0)
    End Function

    Public Function Get_ComputerName() As String
        Dim tstring As String = New String(Chr(0), 256)
        Dim dlen As Integer = 256
        Dim i As Integer
        GetComputerName(tstring, dlen)
        i = InStr(tstring, Chr(0))
        If i > 0 Then tstring = Left(tstring, i - 1)
        Get_ComputerName = LCase(tstring)
    End Function

    ''' <summary>
    ''' Appends one line to the file; a failed write is ignored.
    ''' </summary>
    Public Sub WriteLogFile(ByVal LogFile As String, ByVal s As String)
        If LogFile = "" Then Exit Sub
        Try
            IO.File.AppendAllText(LogFile, s & vbCrLf)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Logs a trapped error to ErrFile: where it happened, its number and its text.
    ''' </summary>
    Public Sub ErrWrite_ErrMsg(ByVal ErrObj As ErrObject, ByVal xModule As String, ByVal xFctName As String, ByVal AdditionalInfo As String)
        WriteLogFile(ErrFile, xModule & ":" & xFctName & "(" & AdditionalInfo & ")")
        WriteLogFile(ErrFile, using1S("Fehler: #", Format2("0x" & Hex(ErrObj.Number), CStr(ErrObj.Number))))
        WriteLogFile(ErrFile, ErrObj.Description)
        WriteLogFile(ErrFile, StringS("-", 90))
    End Sub

End Module
