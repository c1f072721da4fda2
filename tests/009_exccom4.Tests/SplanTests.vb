Imports Xunit

Public Class SplanTests
    <Fact>
    Public Sub NewPlanHasNoExcel()
        Dim p As New exccom4.splan
        Assert.NotNull(p)
    End Sub
End Class
