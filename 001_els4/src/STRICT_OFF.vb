' Late-bound COM helpers are kept under Option Strict Off so that members called on Object values
' resolve at run time. Run_ELS_Client fills matching slots of clntApp and clntHWnd by client
' number. The Excel helpers read one property each from an Excel application object and return a
' fixed fallback if the call raises.
Option Strict Off
Option Explicit On

Imports els4.CONSTS


Module STRICT_OFF


    ''' <summary>
    ''' Eight slots, indexed 0 to 7, shared by index with clntHWnd.
    ''' </summary>
    Public clntApp(7)
    Public clntHWnd(7) As IntPtr

#Region "Client"

    Public Sub Run_ELS_Client(ByVal clntNr As Integer, ByVal clntPrjCls As String)
        On Error GoTo ErrorHandler
        clntApp(clntNr) = CreateObject(clntPrjCls)
        ' If SetELS4AppObject returns False, the slot is emptied and no handle is stored.
        If Not clntApp(clntNr).SetELS4AppObject(New ClientFunctions45) Then
            clntApp(clntNr) = Nothing
            Exit Sub
        End If
        clntHWnd(clntNr) = clntApp(clntNr).ClientHandle

ERREXIT:
        Exit Sub

ErrorHandler:
        ' Indices above 3 are reported as DLL clients counted from 1, so index 4 shows as 1 and
        ' index 2 shows as ELS client 3.
        If clntNr > 3 Then
            Call Display_ErrMsg(Err, "Run_DLL_Client", clntPrjCls, CStr(clntNr - 3), False)
        Else
            Call Display_ErrMsg(Err, "Run_ELS_Client", clntPrjCls, CStr(clntNr + 1), False)
        End If
        Resume ERREXIT

    End Sub

#End Region

#Region "Microsoft.Office.Interop.Excel"

    Public Function ExcelVersion(ByVal xlApp As Object) As String
        On Error GoTo ErrorHandler
        Dim Err_Description As String, Err_Nr As Integer

        ExcelVersion = xlApp.Version

ERREXIT:
        Exit Function

ErrorHandler:
        Err_Nr = Err.Number
        Err_Description = Err.Description
        If DO_DEBUGMODE Then
            ' Errors with hex code 5B or 80010001 show no message, even in debug mode.
            Select Case Hex(Err_Nr)
                Case "5B"
                Case "80010001"
                Case Else
                    MsgBox1("Error: 0x" & Hex(Err_Nr) & vbCrLf & Err_Description, MsgBoxStyle.Exclamation, Format2("DEBUG", "ExcelVersion"))
            End Select
        End If
        ' Callers get "0.0" rather than an error.
        ExcelVersion = "0.0"
        Resume ERREXIT

    End Function

    Public Function ExcelInternational1(ByVal xlApp As Object) As Integer
        On Error GoTo ErrorHandler
        Dim Err_Description As String, Err_Nr As Integer

        ExcelInternational1 = valI(xlApp.International(1))

ERREXIT:
        Exit Function

ErrorHandler:
        Err_Nr = Err.Number
        Err_Description = Err.Description
        If DO_DEBUGMODE Then MsgBox1(Err_Description, MsgBoxStyle.Exclamation, "DEBUG")
        ' Falls back to 49 whenever the International lookup or valI fails.
        ExcelInternational1 = 49
        Resume ERREXIT

    End Function

    Public Function ExcelWorkBooksCount(ByVal xlApp As Object) As Integer
        On Error GoTo ErrorHandler
        Dim Err_Description As String, Err_Nr As Integer

        ExcelWorkBooksCount = xlApp.Workbooks.Count

ERREXIT:
        Exit Function

ErrorHandler:
        Err_Nr = Err.Number
        Err_Description = Err.Description
        If DO_DEBUGMODE Then MsgBox1(Err_Description, MsgBoxStyle.Exclamation, "DEBUG")
        ExcelWorkBooksCount = 0
        Resume ERREXIT

    End Function

#End Region

    Public Sub FileGet_bArray(ByVal XF As Integer, ByRef bArray() As Byte)

        ' Reads from the file opened under number XF into the caller's array.
        FileGet(XF, bArray)

    End Sub

End Module
