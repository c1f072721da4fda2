Imports System.Drawing
Imports elbemex

' The line server's area configuration (elbemex.exe /AREACONFIG) as a user opens it: the login
' answered with the seeded operator, areaconfigF loaded on the database of scripts/els-db.sh.
Public Class LineWalkTests

    ''' <summary>
    ''' The dialog's frames take the control colour. ColorTranslator.FromOle(&amp;H8000000F) gave
    ''' it under Windows only; Mono turns the system colour into near-black, so the frames
    ''' showed black with their texts unreadable.
    ''' </summary>
    <Fact>
    Public Sub AreaConfigurationFramesShowTheControlColour()
        Dim frames As New List(Of Color)
        ' elbemex.exe /AREACONFIG /LINE:12; the frames once Load has selected the first area
        RunAreaConfig(12, "", Nothing, Function(f)
                                           frames.AddRange({f.frmXX.BackColor, f.frmAlarm.BackColor, f.frmTime.BackColor, f.frmCount.BackColor, f.frmButtons.BackColor})
                                           Return True
                                       End Function)
        Assert.Equal({SystemColors.Control, SystemColors.Control, SystemColors.Control, SystemColors.Control, SystemColors.Control}, frames)
    End Sub

End Class
