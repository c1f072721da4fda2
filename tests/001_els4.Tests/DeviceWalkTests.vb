Imports System.Drawing
Imports System.Threading
Imports els4

' Device jobs of els4 walked as a user sees them, behind the demo licence: the direct connection
' dialog (directconnectF, Bearbeiten index 13 on a selected device once the licence's line
' option is on) opened for a device row of its own, as the menu's code opens it.
Public Class DeviceWalkTests
    Implements IClassFixture(Of StartFixture)

    Private Const DevNr As Integer = 10985
    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>
    ''' The dialog's frames take the control colour (ColorTranslator.FromOle(-2147483633) is the
    ''' control colour under Windows only; Mono made it near-black and its buttons unreadable), and
    ''' its third action, which reads the device's events (Read_Events), is captioned so.
    ''' </summary>
    <Fact>
    Public Sub DirectConnectionShowsItsActionsReadable()
        LoginForJobs(fx)
        Exec("delete from quadalin.Devices where DeviceNr=?", DevNr)
        Exec("insert into quadalin.Devices values(?,'32','0000A985',null,'127.0.0.1','1','Walk Direkt',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", DevNr)
        Dim frames As New List(Of Color)
        Dim caption As String = ""
        Try
            RunOnSta(Sub()
                         Dim f As directconnectF = Global.els4.My.MyProject.Forms.directconnectF
                         Dim done As Boolean
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     frames.AddRange({f.frmSettings.BackColor, f.frmXDev.BackColor, f.frmAction.BackColor})
                                                                     caption = f.cmdAction(3).Text
                                                                     f.Unload()
                                                                     done = True
                                                                 End Sub)
                         f.Tag = CStr(DevNr)
                         f.Show()
                         PumpUntil(Function() done, 60)
                     End Sub)
        Finally
            Exec("delete from quadalin.Devices where DeviceNr=?", DevNr)
        End Try
        Assert.Equal({SystemColors.Control, SystemColors.Control, SystemColors.Control}, frames)
        Assert.Equal(ELS_4.RemoveShortCut(ELS_4.LG(46)), caption)
    End Sub

End Class
