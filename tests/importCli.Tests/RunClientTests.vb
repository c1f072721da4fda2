Imports System.Reflection

''' <summary>
''' els4 starts an import plug-in as its menu File > Import does: STRICT_OFF.Run_ELS_Client with
''' the slot and "importCli45N.ELS_Client" (els4F.7.vb), the DLLs lying beside the program.
''' </summary>
Public Class RunClientTests

    Private Shared ReadOnly StrictOff As Type = GetType(els4.ClientFunctions45).Assembly.GetType("els4.STRICT_OFF")

    Private Shared Sub Run_ELS_Client(ByVal clntNr As Integer, ByVal clntPrjCls As String)
        StrictOff.GetMethod("Run_ELS_Client").Invoke(Nothing, New Object() {clntNr, clntPrjCls})
    End Sub

    Private Shared Function Field(ByVal Name As String) As Array
        Return CType(StrictOff.GetField(Name).GetValue(Nothing), Array)
    End Function

    <Fact>
    Public Sub ImportClientsOpenTheirWindowsInTheirSlots()
        For n As Integer = 1 To 3
            Run_ELS_Client(3 + n, "importCli45" & n & ".ELS_Client")
            Dim h As IntPtr = CType(Field("clntHWnd").GetValue(3 + n), IntPtr)
            Assert.NotNull(Field("clntApp").GetValue(3 + n))
            Dim w As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Handle = h)
            Assert.NotNull(w)
            Assert.Equal("importCli45" & n, w.Text)
            w.Close()
        Next
    End Sub

    <Fact>
    Public Sub SecondStartWhileTheWindowIsOpenLeavesTheSlotFree()
        Run_ELS_Client(5, "importCli452.ELS_Client")
        Dim first As Object = Field("clntApp").GetValue(5)
        Field("clntApp").SetValue(Nothing, 5)
        Run_ELS_Client(5, "importCli452.ELS_Client")
        Assert.Null(Field("clntApp").GetValue(5))
        Application.OpenForms.Cast(Of Form)().First(Function(f) f.Handle = CType(first.ClientHandle, IntPtr)).Close()
    End Sub

    <Fact>
    Public Sub MissingDllIsReportedAndLeavesTheSlotFree()
        ' els4 reports the failed start in a message box; the test answers it.
        Dim shown As Boolean
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.Modal Then shown = True : f.Close()
                               Next
                           End Sub
        t.Start()
        Run_ELS_Client(7, "importCli454.ELS_Client")
        t.Stop()
        Assert.True(shown)
        Assert.Null(Field("clntApp").GetValue(7))
    End Sub

End Class
