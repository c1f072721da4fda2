' Manages lock and validity state and the group assignment lists of a record edit form, plus its
' timed and direct unload. SetGueltigFields splits the stored valid-from and valid-to values in ar
' into date and time boxes and copies each shown text into the box's Tag. CheckGesperrtAndGueltig
' compares those texts with their Tags so cmdGUX is enabled only while nothing has been edited.
' ActualizeGueltig re-reads lock and validity from the Stamms table and, if anything differs,
' copies it into ar and reruns both routines. Get_Gruppen_Rechte_All fills one list with the
' record's assigned groups and another with the remaining groups.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices.Marshal

Imports skwcomm4
Imports skwsock4
Imports hlm
Imports gentrsdata

Partial Friend Class stammF
	Inherits System.Windows.Forms.Form

    Public WithEvents cmdGrpZuo As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lvGroup As Microsoft.VisualBasic.Compatibility.VB6.ListViewArray
    Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Public WithEvents picBlacklist0 As System.Windows.Forms.PictureBox
    Public WithEvents picBlacklist1 As System.Windows.Forms.PictureBox
    Public WithEvents lblBLDatum As System.Windows.Forms.Label
    Public WithEvents lblTrsProgGU As System.Windows.Forms.Label
    Public WithEvents cmdABZuo As System.Windows.Forms.Button
    Public WithEvents cmdBadge As System.Windows.Forms.Button
    Public WithEvents cmdForm01 As System.Windows.Forms.Button
    Public WithEvents Timer3 As System.Windows.Forms.Timer
    Public WithEvents cmdHTSPrgChk As System.Windows.Forms.Button

	''' <summary>
	''' Arms UnloadTimer with a 40 ms interval and sets UnloadMode to ulUnload.
	''' </summary>
	Private Sub StartUnloadTimer()
        With UnloadTimer
            .Interval = 40
            .Enabled = True
        End With
		UnloadMode = UnloadModeEnum.ulUnload
	End Sub

	Sub Unload()

        ' Outside debug mode a failing step is skipped, so the remaining cleanup and the final
        ' Close still run.
        If Not DO_DEBUGMODE Then
            On Error Resume Next
        End If
        Me.cbMandant.Items.Clear()
        Me.lvZzone.Clear(False)
        LastStammTyp = ""
        LastTabIndex = TabStamm.SelectedIndex
        Valid_Picture = False
        UnloadNewFindLvF(f1(0))
        UnloadNewFindLvF(f1(1))
        UnloadNewFindLvF(f2)
        UnloadNewFindLvF(f3)
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

	''' <summary>
	''' Maps the VB6 cursor codes 0, 11 and 13 to WinForms cursors. Any other code raises error 5,
	''' but FormMousePtr has already been set to that value by then.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 ' vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 ' vbHourGlass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 ' VbAppStarting
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
	End Property

    Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns early while Activating or Deactivating is set, or when cmdGUX.Tag is "0". Otherwise
    ''' each of the four date and time boxes and the lock checkbox is compared with its Tag, and
    ''' cmdGUX stays enabled only if all five match. For example, editing the valid-to time box
    ''' makes f(3) False and disables the button.
    ''' </summary>
    Private Sub CheckGesperrtAndGueltig()
        Dim f(4) As Boolean
        Dim i As Integer
        If (Activating Or Deactivating) = True Then Exit Sub
        If cmdGUX.Tag = "0" Then Exit Sub
        f(0) = (txtEdit(8).Tag = txtEdit(8).Text)
        f(1) = (txtEdit(9).Tag = txtEdit(9).Text)
        f(2) = (txtEdit(10).Tag = txtEdit(10).Text)
        f(3) = (txtEdit(11).Tag = txtEdit(11).Text)
        ' Compares the Tag with the numeric check state, which relies on the loose conversion
        ' allowed by Option Strict Off.
        f(4) = (chkGesperrt.Tag = chkGesperrt.CheckState)
        If f(0) And f(1) And f(2) And f(3) And f(4) Then
            cmdGUX.Enabled = True
        Else
            cmdGUX.Enabled = False
        End If
    End Sub

    Private Sub SetGueltigFields()
        Dim c_gbis As Double
        Dim c_gvon As Double
        Dim c_nu As Double
        Dim ggs As String
        ' Characters 1 to 10 of the converted value go to the date box and characters from 12
        ' onward go to the time box, so character 11 is skipped as a separator.
        ggs = DateTimeDbToGr(ar(22))
        c_gvon = Date16ToDouble(ggs)
        txtEdit(8).Text = Mid(ggs, 1, 10)
        txtEdit(8).Tag = txtEdit(8).Text
        txtEdit(9).Text = Mid(ggs, 12)
        txtEdit(9).Tag = txtEdit(9).Text

        ggs = DateTimeDbToGr(ar(23))
        c_gbis = Date16ToDouble(ggs)
        txtEdit(10).Text = Mid(ggs, 1, 10)
        txtEdit(10).Tag = txtEdit(10).Text
        txtEdit(11).Text = Mid(ggs, 12)
        txtEdit(11).Tag = txtEdit(11).Text

        ' Builds the current moment as a number by appending the time, padded to four digits, to
        ' the date value. For example, time 930 contributes "0930". Validity is inclusive at both
        ' bounds.
        c_nu = valD(DateToInteger & str0(TimeToInteger, 4))
        gueltig = (c_gvon <= c_nu And c_gbis >= c_nu)

        ' The marker is shown when not valid and hidden otherwise.
        If gueltig = False Then
            picNichtGueltig.Visible = True
        Else
            picNichtGueltig.Visible = False
        End If

        ' A checked lock always shows picGesperrt and sets SperrStatus0. Without it, SperrStatus0
        ' is True only when the record is not valid and ELSLINE_ONLINE2 is False.
        If chkGesperrt.CheckState = 1 Then
            picGesperrt.Visible = True
            SperrStatus0 = True
        Else
            SperrStatus0 = Not gueltig
            If SperrStatus0 Then
                SperrStatus0 = Not ELSLINE_ONLINE2
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any failed read leaves through fl without a message. The lock field must match exactly, and
    ''' the two dates only in their first 16 characters. If all three match, nothing is updated and
    ''' no message appears.
    ''' </summary>
    Private Sub ActualizeGueltig()
        Dim GU_vonDB As String
        Dim GU_bisDB As String
        Dim GU_gesperrt As String
        Dim fl As Boolean
        Dim ss As String
        Dim tbl As String
        Dim wh As String

        tbl = "quadalin.Stamms"
        wh = WhereStammNr(StammNr)
        GU_gesperrt = Get_Field(tbl, "gesperrt", wh, fl, False)
        If fl Then Exit Sub
        GU_vonDB = Get_Field(tbl, "Gueltig_von", wh, fl, False)
        If fl Then Exit Sub
        GU_bisDB = Get_Field(tbl, "Gueltig_bis", wh, fl, False)
        If fl Then Exit Sub

        fl = GU_gesperrt = ar(21)
        If fl Then fl = VB.Left(GU_vonDB, 16) = VB.Left(ar(22), 16)
        If fl Then fl = VB.Left(GU_bisDB, 16) = VB.Left(ar(23), 16)
        If fl Then Exit Sub

        ar(21) = GU_gesperrt
        ar(22) = GU_vonDB
        ar(23) = GU_bisDB

        ' Activating is raised around the checkbox change, so CheckGesperrtAndGueltig returns
        ' early if it is reached while the state is set.
        Activating = True
        If ar(21) = "1" Then
            chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkGesperrt.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        Activating = False
        SetGueltigFields()
        CheckGesperrtAndGueltig()

        ' After the update, refreshes this record's row in the main lists of els4F and shows
        ' message 1359 padded with ten spaces.
        Refresh_Stamm_lv12(els4F.lv1.SelectedItem, els4F.lv2.SelectedItem, StammNr, False)
        ss = LG(1359) & Space(10)
        MsgBox1(ss, MsgBoxStyle.Information, "")
    End Sub

    ''' <summary>
    ''' Returns True only if the count and both reads succeed. Both lists are cleared first, so a
    ''' failed read leaves them empty or partly filled. DA is sized from the row count of Gruppen
    ''' and filled from index 1. Column 2 becomes the item text, and columns 1 and 3 become
    ''' sub-items.
    ''' </summary>
    Private Function Get_Gruppen_Rechte_All(ByVal StammNr As Integer) As Boolean
        Dim fl, Nofl, Ok1 As Boolean
        Dim C, i1 As Integer
        Dim lv_MandantNr As Integer
        Dim nCount As Integer
        Dim anz As Integer
        Dim AkSel As String
        Dim FR As String
        Dim SelC As String
        Dim OrderBy As String
        Dim DA(,) As String
        Dim lAnz As Integer

        _lvGroup_0.Clear(False)
        _lvGroup_1.Clear(False)

        lv_MandantNr = Get_MandantNr_cb(cbMandant)

        nCount = Get_Count("quadalin.Gruppen", "", 1, Nofl)
        If Nofl Then Exit Function

        anz = 3
        ReDim DA(nCount, anz)

        FR = "quadalin.VGruppen_Zuordnung"
        AkSel = "GruppenNr,Gruppen_Beschreibung,GP_C4"
        SelC = "where StammNr=" & StammNr
        OrderBy = "order by Gruppen_Beschreibung,GruppenNr"
        CheckMandant = True
        If Not ReadXRowsXFields(FR, AkSel, SelC, OrderBy, anz, nCount, DA, 100, lAnz, fl, 0, 0) Then
            DA = Nothing
            Exit Function
        End If

        ' Assigned groups get icon 18 and Tag "1". Unassigned groups below get icon 19 and Tag
        ' "0".
        With _lvGroup_1
            For C = 1 To lAnz
                itmGr = .ListItems.Add(DA(C, 2), 18)
                itmGr.SubItems.Add(DA(C, 1))
                itmGr.SubItems.Add(DA(C, 3))
                itmGr.Tag = "1"
            Next C
        End With

        FR = "quadalin.Gruppen"
        AkSel = "GruppenNr,Beschreibung,GP_C4"
        ' With no assigned groups, every group with GruppenNr above 0 is offered. Otherwise
        ' using2S fills the two # placeholders, in order, with the view name and StammNr to
        ' exclude the assigned ones.
        If lAnz = 0 Then
            SelC = "where GruppenNr >0"
        Else
            SelC = using2S("where not GruppenNr in (select GruppenNr from # where StammNr=#)", "quadalin.VGruppen_Zuordnung", StammNr)
        End If
        OrderBy = "order by Beschreibung,GruppenNr"

        ' The mandant filter is appended only when ShowMandant is set and a mandant above 0 is
        ' selected. Otherwise CheckMandant is set, as it was before the first read.
        If ShowMandant Then
            If lv_MandantNr > 0 Then
                SelC = SelC & " and MandantNr=" & lv_MandantNr
            End If
        Else
            CheckMandant = True
        End If
        If Not ReadXRowsXFields(FR, AkSel, SelC, OrderBy, anz, nCount, DA, 100, lAnz, fl, 0, 0) Then
            DA = Nothing
            Exit Function
        End If

        With _lvGroup_0
            For C = 1 To lAnz
                itmGr = .ListItems.Add(DA(C, 2), 19)
                itmGr.SubItems.Add(DA(C, 1))
                itmGr.SubItems.Add(DA(C, 3))
                itmGr.Tag = "0"
            Next C
        End With

        ' Each move button needs SelectRightOk and a non-empty source list, so an empty list
        ' cannot be moved from.
        cmdGrpZuo(0).Enabled = SelectRightOk And (_lvGroup_0.Count > 0)
        cmdGrpZuo(1).Enabled = SelectRightOk And (_lvGroup_1.Count > 0)

        _lvGroup_0.SortKey = 0
        _lvGroup_1.SortKey = 0

        DA = Nothing
        Get_Gruppen_Rechte_All = True
    End Function

End Class
