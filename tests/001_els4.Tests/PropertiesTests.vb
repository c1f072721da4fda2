Imports els4

' Datei > Eigenschaften > Mehr ... (properties1F) as the menu opens it: the texts of its boxes
' over the settings they switch, on the database of scripts/els-db.sh.
Public Class PropertiesTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ' The master-card boxes (bits 1, 2, 4 of VarConfig S3: a right the master card added, deleted
    ' or all deleted at a device is added or deleted in the database, HISTORY1 events 180/179/178)
    ' read as writing the master card into new devices, new persons and data; the box of the
    ' handheld family (types 08/09, S5 bits 1024/2048) read "Alle Geräte". Both dialogs' titles
    ' (LG 84 with " (1)" and " (2)") read "Ausgänge" (outputs) for the settings they hold.
    <Fact>
    Public Sub MoreDialogNamesWhatItsBoxesSwitch()
        LoginForJobs(fx)
        Dim texts As String() = Nothing
        RunOnSta(Sub()
                     Dim m As els4F = MainWindow()
                     Dim p As propertiesF = Global.els4.My.MyProject.Forms.propertiesF
                     AddHandler p.Shown, Sub() p.BeginInvoke(Sub()
                                                                 Dim q As properties1F = Global.els4.My.MyProject.Forms.properties1F
                                                                 AddHandler q.Shown, Sub() q.BeginInvoke(Sub()
                                                                                                             texts = {q.chkAutoData(0).Text, q.chkAutoData(1).Text, q.chkAutoData(2).Text, q.chkDevices(1).Text, p.Text, q.Text}
                                                                                                             q.cmdEsc.PerformClick()
                                                                                                         End Sub)
                                                                 p.cmdMore.PerformClick()
                                                                 p.cmdEsc.PerformClick()
                                                             End Sub)
                     m.mFile_Properties.PerformClick()
                 End Sub)
        Assert.True(texts IsNot Nothing, "Mehr ... not shown" & vbLf & LastMessage())
        Dim mc As String = ELS_4.MASTER_CARD
        Assert.Equal("Mit " & mc & " am Gerät ein Recht eingetragen: auch in der Datenbank eintragen", texts(0))
        Assert.Equal("Mit " & mc & " am Gerät ein Recht gelöscht: auch in der Datenbank löschen", texts(1))
        Assert.Equal("Mit " & mc & " am Gerät alle Rechte gelöscht: auch in der Datenbank löschen", texts(2))
        Assert.Equal("Handheld (PDA)", texts(3))
        Assert.Equal(ELS_4.ELS4_INFO & "Einstellungen (1)", texts(4))
        Assert.Equal(ELS_4.ELS4_INFO & "Einstellungen (2)", texts(5))
    End Sub

    ' With clients (MANDANTEN_VERSION, as Get_ELS_Config sets it for a licence of more than one
    ' client) the dialog warns as it shows that its settings, which no client owns, apply to all
    ' clients; the warning spoke of the persons of one type.
    <Fact>
    Public Sub ClientVersionWarnsThatTheSettingsApplyToAllClients()
        LoginForJobs(fx)
        Dim before As Integer = Len(LastMessage())
        Try
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         ELS_4.MANDANTEN_VERSION = True      ' after the licence row its Shown reads
                         Dim p As propertiesF = Global.els4.My.MyProject.Forms.propertiesF
                         AddHandler p.Shown, Sub() p.BeginInvoke(Sub() p.cmdEsc.PerformClick())
                         m.mFile_Properties.PerformClick()
                     End Sub)
        Finally
            ELS_4.MANDANTEN_VERSION = False
        End Try
        Assert.Contains("Die Änderungen gelten für alle Mandanten.", Mid(LastMessage(), before + 1))
    End Sub
End Class
