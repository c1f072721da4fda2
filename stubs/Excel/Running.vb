' Stand-in, part of stubs/Excel: what Windows answers about a running Excel, as 009_exccom4 and
' 001_els4 ask it. Excel's main window has the class XLMAIN, and GetObject(, "Excel.Application")
' attaches to the instance that the running object table holds. Here the stand-in's shown
' instances (Excel.Application with Visible True) are the running Excels of this process.
' Mono's GetObject raises error 429 whenever PathName is Nothing, so the unqualified names below,
' in the global namespace, take the calls before Microsoft.VisualBasic.Interaction does.

Public Module ExcelRunning

    ''' <summary>
    ''' user32 FindWindow for Excel's main window class: the handle of the first shown stand-in
    ''' instance, 0 when none is shown. No other window class is known here.
    ''' </summary>
    Public Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As Integer) As Integer
        If UCase(lpClassName) <> "XLMAIN" Then Return 0
        Dim xl As Excel.Application = Excel.Application.Running()
        If xl Is Nothing Then Return 0
        Return xl.Hwnd
    End Function

    ''' <summary>
    ''' GetObject(, "Excel.Application") gives the first shown stand-in instance (error 429 when
    ''' none is shown); every other form goes to Microsoft.VisualBasic's GetObject.
    ''' </summary>
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName Is Nothing AndAlso UCase([Class]) = "EXCEL.APPLICATION" Then
            Dim xl As Excel.Application = Excel.Application.Running()
            If xl Is Nothing Then Err.Raise(429)
            Return xl
        End If
        Return Interaction.GetObject(PathName, [Class])
    End Function

End Module
