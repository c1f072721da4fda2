Imports System.Drawing
Imports System.IO
Imports System.Threading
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
        Const LineNr As Integer = 12
        ' MainInit with /AREACONFIG /LINE:12
        Dim dir As String = LineFolder(LineNr)
        ONLINE1.DoAreaConfig = True
        ONLINE1.DB_SERV = "els4db"
        ONLINE1.DB_START = "els4db:els4"
        Dim d As String = "", r As Integer
        Assert.True(ONLINE1.InitOemAndAnsi(d, r), "ONLINE1.InitOemAndAnsi")
        Assert.True(ONLINE1.Start_els4db(), "ONLINE1.Start_els4db")
        Dim frames As New List(Of Color)
        Dim ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    ' the login as the user answers it
                                    Dim f As New areaconfigF
                                    Dim tm As New System.Windows.Forms.Timer With {.Interval = 200}
                                    AddHandler tm.Tick, Sub()
                                                            ' Load ends with the first area selected
                                                            If f.Visible AndAlso f.cbArea.SelectedIndex = 0 AndAlso frames.Count = 0 Then
                                                                frames.AddRange({f.frmXX.BackColor, f.frmAlarm.BackColor, f.frmTime.BackColor, f.frmCount.BackColor, f.frmButtons.BackColor})
                                                                f.Close()
                                                            End If
                                                            For Each w As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                                If w.GetType().Name <> "loginF" Then Continue For
                                                                ' user, password, Anmelden
                                                                w.Controls.OfType(Of TextBox)()(0).Text = "DBA"
                                                                w.Controls.OfType(Of TextBox)()(1).Text = "SQL"
                                                                w.Controls.OfType(Of Button)()(0).PerformClick()
                                                            Next
                                                        End Sub
                                    tm.Start()
                                    ' the program's main form under /AREACONFIG
                                    Application.Run(f)
                                    tm.Stop()
                                Catch e As Exception
                                    ex = e
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        Try
            t.Start()
            Assert.True(t.Join(120000), "areaconfigF hangs")
        Finally
            ONLINE1.DoAreaConfig = False
            Try
                Directory.Delete(dir, True)
            Catch e As IOException
            End Try
        End Try
        If ex IsNot Nothing Then Throw New Exception("areaconfigF failed", ex)
        Assert.Equal({SystemColors.Control, SystemColors.Control, SystemColors.Control, SystemColors.Control, SystemColors.Control}, frames)
    End Sub

End Class
