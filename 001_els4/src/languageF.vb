' Lets the user pick, from six choices each, the language of the program's interface and the
' language of its database tables, and records in UnloadMode how the dialog was closed. Load fills
' captions from LG text entries, shows the flag for the current interface language, and checks the
' buttons matching xLG_PG and xLG_DB, which count from 1 while the button arrays count from 0. OK
' compares the checked buttons against those values, saves a changed interface language to the ini
' file or refreshes the language tables, and shows a notice if either changed. Picking an
' interface language also selects the same database language.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing
Imports System.Windows.Forms
Friend Class languageF
	Inherits System.Windows.Forms.Form
	
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	' determine if form is loaded
	Dim FormLoaded As Boolean
	
	Private Sub languageF_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	' UnloadMode propertys
	' sets the current unloadmode to - ulUnload
	Public Sub Unload() '...to the original ulUnload method
		
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Private Sub cmdEsc_Click(sender As System.Object, e As System.EventArgs) Handles cmdEsc.Click
		
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(sender As System.Object, e As System.EventArgs) Handles cmdOk.Click
		Dim sMsg As String
		Dim btWritePPT As Boolean
		Dim iLG As Short
		
		' The first checked button decides. If index 2 is checked, xLG_PG becomes 3 and the
		' Language key gets the upper-cased code xLG_xx(3). The setting is written only when the
		' value changed.
		For iLG = 0 To 6 - 1
			If optLgPG(iLG).Checked Then
				If Not xLG_PG = iLG + 1 Then
					xLG_PG = iLG + 1
					
					WriteIniString(ELS4_Inifile, "Settings", "Language", UCase(xLG_xx(xLG_PG)))
					btWritePPT = True
				End If
				Exit For
			End If
		Next 
		
		
		' Update_LGTables is called right after xLG_DB is set, so the tables are rebuilt for the
		' new language.
		For iLG = 0 To 6 - 1
			If optLgDB(iLG).Checked Then
				If Not xLG_DB = iLG + 1 Then
					xLG_DB = iLG + 1
					Update_LGTables()
					btWritePPT = True
				End If
				Exit For
			End If
		Next 
		
		If btWritePPT Then
			sMsg = LG(808) & vbCrLf & vbCrLf
			sMsg = sMsg & LG(809)
			ELS4_FCT.MsgBox1(sMsg, MsgBoxStyle.Information, "")
		End If
		
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		Me.DialogResult = DialogResult.OK
	End Sub
	
	Private Sub languageF_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		With e
			' Only a plain F1 opens help, and any modifier key skips it.
			If .Shift Or .Control Or .Alt Then Exit Sub
			Select Case .KeyCode
				' F1 - Help on...
				Case Keys.F1
					els4F.ShowHelpContextID(1260)
			End Select
		End With
	End Sub
	
	Private Sub languageF_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim sMsgText As String

        ' FormLoaded stops Load from running a second time until Disposed resets it.
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()

        Me.Text = ELS4_INFO & LG(797)

        Me.Icon = IconOfBitmap(CType(imgFlags.Images(xLG_PG), Bitmap))
        Me.picFlag.Image = Me.imgFlags.Images(xLG_PG)

        sMsgText = LG(798) & vbCrLf
        sMsgText = sMsgText & LG(799)
        Me.lblInfo.Text = sMsgText

        frmLgPG.Text = LG(800)
        optLgPG(0).Text = LG(802)
        optLgPG(1).Text = LG(803)
        optLgPG(2).Text = LG(804)
        optLgPG(3).Text = LG(805)
        optLgPG(4).Text = LG(806)
        optLgPG(5).Text = LG(807)
        optLgPG(xLG_PG - 1).Checked = True

        frmLgDB.Text = LG(801)
        optLgDB(0).Text = Me.optLgPG(0).Text
        optLgDB(1).Text = Me.optLgPG(1).Text
        optLgDB(2).Text = Me.optLgPG(2).Text
        optLgDB(3).Text = Me.optLgPG(3).Text
        optLgDB(4).Text = Me.optLgPG(4).Text
        optLgDB(5).Text = Me.optLgPG(5).Text
        optLgDB(xLG_DB - 1).Checked = True

        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

    End Sub
	
	Private Sub languageF_Disposed(sender As Object, e As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub
	
	Private Sub optLgPG_CheckedChanged(sender As Object, e As System.EventArgs) Handles optLgPG.CheckedChanged
		Dim Index As Short = optLgPG.GetIndex(CType(sender, RadioButton))
		If CType(sender, RadioButton).Checked Then
			' The image index is Index + 1, the same numbering from 1 that Load uses with xLG_PG.
			Me.picFlag.Image = Me.imgFlags.Images(Index + 1)
			optLgDB(Index).Checked = True
			
		End If
	End Sub
End Class
