' Shows a modal language picker. Clicking a flag picture or its caption label saves a two-letter
' language code with SaveSetting under the "SolnoRio-IPConfig" key, in the "Settings" section as
' "Language", and closes the dialog with OK. Pressing Escape closes it with Cancel and saves
' nothing. On load the form takes its title from LOAD_LG.LG(36) and gives each control a hand
' cursor.
Option Strict Off
Option Explicit On
Friend Class languageF
	Inherits System.Windows.Forms.Form
	Private FormLoaded As Boolean
	
	''' <summary>
	''' Each label handler calls its flag's handler directly, so the label and the flag share one
	''' save path; a new language needs both handlers.
	''' </summary>
	Private Sub lblGerman_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblGerman.Click
		
		picLangGerman_Click(picLangGerman, New EventArgs())
		
	End Sub
	
	Private Sub lblEnglish_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblEnglish.Click
		
		picLangEnglish_Click(picLangEnglish, New EventArgs())
		
	End Sub
	
	Private Sub lblFrancais_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblFrancais.Click
		
		picLangFrancais_Click(picLangFrancais, New EventArgs())
		
	End Sub
	
    Private Sub lblNederlands_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblNederlands.Click
		
		picLangNederlands_Click(picLangNederlands, New EventArgs())
		
	End Sub
	
	Private Sub lblEspanol_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblEspanol.Click
		
		picLangEspanol_Click(picLangEspanol, New EventArgs())
		
	End Sub
	
    Private Sub lblItaliano_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblItaliano.Click
		
		picLangItaliano_Click(picLangItaliano, New EventArgs())
		
	End Sub
	
	Private Sub picLangGerman_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangGerman.Click
		
		' Each handler writes its own code (GR, UK, FR, NL, SP, IT); changing a code changes the
		' value saved in the settings store.
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "GR")
		
		' Setting DialogResult on a form shown modally closes it and returns OK to the caller.
		Me.DialogResult = Windows.Forms.DialogResult.OK
		
	End Sub
	
	Private Sub picLangEnglish_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangEnglish.Click
		
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "UK")
		
		Me.DialogResult = Windows.Forms.DialogResult.OK
		
	End Sub
	
	Private Sub picLangFrancais_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangFrancais.Click
		
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "FR")
		
		Me.DialogResult = Windows.Forms.DialogResult.OK
		
	End Sub
	
    Private Sub picLangNederlands_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangNederlands.Click
		
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "NL")
		
		Me.DialogResult = Windows.Forms.DialogResult.OK
		
	End Sub
	
	Private Sub picLangEspanol_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangEspanol.Click
		
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "SP")
		
		Me.DialogResult = Windows.Forms.DialogResult.OK
		
	End Sub
	
    Private Sub picLangItaliano_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangItaliano.Click
		
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "IT")
		
		Me.DialogResult = Windows.Forms.DialogResult.OK
		
	End Sub
	
	Sub LoadForm()
		
		Dim idx As System.Windows.Forms.Control
		
		' The FormLoaded flag makes repeated calls do nothing, so the setup runs once per
		' instance.
		If FormLoaded Then Exit Sub
		
		FormLoaded = True
		
		Me.Text = LOAD_LG.LG(36)
		
		' Me.Controls holds only top-level controls, so controls nested inside containers keep
		' their own cursor.
		For	Each idx In Me.Controls
			
			idx.Cursor = Cursors.Hand
			
		Next idx
		
	End Sub
	
	Private Sub startupF_Load(ByVal Sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		
		Call LoadForm()
		
	End Sub
	
	Private Sub languageF_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
		
		' Clears the guard when the form is disposed.
		FormLoaded = False
		
	End Sub
	
	Private Sub languageF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
		
		' Cancel closes a modal dialog without writing any setting.
		If e.KeyCode = Keys.Escape Then
			Me.DialogResult = Windows.Forms.DialogResult.Cancel
		End If
		
	End Sub
End Class
