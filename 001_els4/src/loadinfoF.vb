' Startup information form: centred, titled with the application title, showing the text from
' LG(957) and a release label built from a "V#.#" pattern, plus an optional background picture.
' The busy-pointer cursor is shown while the form is up and reset when it closes.
Imports System.Drawing
Imports System.Windows.Forms

Friend Class loadinfoF

    Private Sub loadinfoF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Cursor = Cursors.AppStarting
    End Sub

    Private Sub loadinfoF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Release As String
        Dim BetaVersion As Boolean

        BetaVersion = False

        CenterForm(Me)

        Me.Text = AppTitle

        Release = using2S("V#.#", 4, 5)
        ' Appends " - R2" to the version text.
        Release = Release & " - " & UCase("r") & 2

        If BetaVersion Then 'both v4.22 and 5.0 must use it!
            Me.BackColor = ColorTranslator.FromOle(14745599)
            lblLoadInfo.Text = Release & " - BETA-VERSION"
            Exit Sub
        End If

        lblLoadInfo.Text = LG(957) & vbNewLine & Release

        Dim LoadInfoPicFile As String
        LoadInfoPicFile = AppDir & "loadinfo.pic"
        If FileExists(LoadInfoPicFile) Then
            ' Errors while loading loadinfo.pic are ignored, leaving the form without a background
            ' image.
            On Error Resume Next 'invalid filename (migh use trusted location if it runs from within Visual Studio...)
            Me.BackgroundImageLayout = ImageLayout.None
            Me.BackgroundImage = Global.System.Drawing.Bitmap.FromFile(LoadInfoPicFile)
            On Error GoTo 0
        End If

        Me.BackColor = ColorTranslator.FromOle(-4149)
    End Sub

    Private Sub loadinfoF_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Cursor = Cursors.Default
    End Sub

End Class
