' A modal dialog for choosing program options through the chkSelect checkbox array. The caller
' captions boxes 0 to 2 with SelectProgOptions, and Load captions boxes 3 to 6 and the buttons.
' When the form is shown it saves the state and enabled flag of boxes 0 to 4. Boxes 5 and 6 then
' act as master switches over boxes 3–4 and 0–2. The result comes back in Tag as "ok" or "cancel",
' with UnloadMode recording how the form closed.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class progselF
    Inherits System.Windows.Forms.Form

    'Setting for checkbox handling
    Private chkValue(4) As System.Windows.Forms.CheckState
    Private chkEnabled(4) As Boolean
    'Keeps track of how user unloaded form
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Public Sub Unload()
        ' Does nothing before Load or after Disposed, because Disposed resets FormLoaded.
        If Me.FormLoaded = False Then Exit Sub
        Array.Clear(Me.chkValue, 0, Me.chkValue.Length)
        Array.Clear(Me.chkEnabled, 0, Me.chkEnabled.Length)
        Me.HelpContextID = 0
        ' Marking ulUnload before Close keeps FormClosing from overwriting the Tag already set.
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Dim FormHelpContextID As Integer
    Public Property HelpContextID() As Integer
        Get
            HelpContextID = Me.FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            If Me.FormHelpContextID <> Value Then
                Me.FormHelpContextID = Value
            End If
        End Set
    End Property

    Public Sub SelectProgOptions(ByVal OtherDeviceCnt As Integer, ByVal STG_MFS_Cnt As Integer, ByVal STG_OEM_Cnt As Integer, ByVal STG_BUT_Cnt As Integer, ByVal ZYL_PRO_Cnt As Integer, ByVal DisplayFerien As Boolean)
        Dim sLabel As String

        ' Example: with OtherDeviceCnt=0, STG_MFS_Cnt=0 and STG_OEM_Cnt=2 the label is LG(212). If
        ' every count is zero, the dotted placeholder is used.
        If OtherDeviceCnt > 0 Then
            sLabel = LG(84)
            If STG_MFS_Cnt > 0 Then
                sLabel = ELS4_FCT.Format2(sLabel, LG(212))
            End If
        ElseIf STG_MFS_Cnt + STG_OEM_Cnt > 0 Then
            sLabel = LG(212)
        Else
            If STG_BUT_Cnt > 0 Then
                sLabel = LG(84)
            Else
                sLabel = ".........."
            End If
        End If

        ' Example: if DisplayFerien is passed as False but ZYL_PRO_Cnt=1, it is forced to True and
        ' box 2 gets the extra "/"LG(1224) caption.
        If DisplayFerien = False Then
            If STG_OEM_Cnt + STG_BUT_Cnt + ZYL_PRO_Cnt > 0 Then
                DisplayFerien = True
            End If
        End If

        If DisplayFerien Then
            Me.chkSelect(2).Text = LG(335) & "/" & LG(1224)
        Else
            Me.chkSelect(2).Text = LG(335)
        End If
        Me.chkSelect(0).Text = LG(381)
        Me.chkSelect(1).Text = LG(334) & "/" & sLabel
    End Sub

    Private Sub chkSelect_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelect.CheckStateChanged
        Dim Index As Short = Me.chkSelect.GetIndex(CType(sender, System.Windows.Forms.CheckBox))

        Dim i As Short
        Dim CheckState As System.Windows.Forms.CheckState

        With Me.chkSelect(Index)
            CheckState = .CheckState
            Select Case Index
                ' Unchecking box 5 clears and disables boxes 3 and 4. Checking it restores the
                ' snapshot taken in Shown, so later user edits to boxes 3–4 are lost. Changing
                ' boxes 0 to 4 here raises this handler again, but those indexes match no Case, so
                ' nothing recurses.
                Case 5
                    If CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        For i = 3 To 4
                            Me.chkSelect(i).CheckState = System.Windows.Forms.CheckState.Unchecked
                            Me.chkSelect(i).Enabled = False
                        Next i
                    Else
                        For i = 3 To 4
                            Me.chkSelect(i).CheckState = Me.chkValue(i)
                            Me.chkSelect(i).Enabled = Me.chkEnabled(i)
                        Next i
                    End If
                Case 6
                    If CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        For i = 0 To 2
                            Me.chkSelect(i).CheckState = System.Windows.Forms.CheckState.Unchecked
                            Me.chkSelect(i).Enabled = False
                        Next i
                    Else
                        For i = 0 To 2
                            Me.chkSelect(i).CheckState = Me.chkValue(i)
                            Me.chkSelect(i).Enabled = Me.chkEnabled(i)
                        Next i
                    End If
            End Select
        End With
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' Setting DialogResult closes a modal dialog. FormClosing then sees ulCancel and leaves
        ' Tag alone.
        Me.Tag = "cancel"
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.Tag = "ok"
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub progselF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim i As Short

        'Scan current state and enabled of checkbox
        For i = 0 To 4
            ' The snapshot is taken after the caller has set up the boxes, so a restore brings
            ' back the caller's values.
            Me.chkValue(i) = Me.chkSelect(i).CheckState
            Me.chkEnabled(i) = Me.chkSelect(i).Enabled
        Next i
        ' Any close from here on without OK or Esc, such as the title-bar close, counts as cancel.
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

    Private FormLoaded As Boolean
    Private Sub progselF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs its setup only once until Disposed resets the flag.
        If FormLoaded = True Then Exit Sub
        Me.FormLoaded = True

        ' ulLoading is replaced by ulUser in Shown.
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        Me.pic1.Image = els4F.imgLargeIcons.Images(29)
        Me.chkSelect(6).Text = ELS_4.RemoveShortCut(LG(34))
        Me.chkSelect(5).Text = ELS4_FCT.Format2(LG(1008), LG(380))
        Me.chkSelect(3).Text = LG(336)
        Me.chkSelect(4).Text = LG(337)
        Me.cmdOk.Text = LG(9)
        Me.cmdEsc.Text = LG(10)

        Me.HelpContextID = 0
    End Sub
   
    Private Sub progselF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only closes that OK, Esc or Unload did not mark are turned into a cancel.
        If Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
        End If
    End Sub

    Private Sub progselF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Me.FormLoaded = False
    End Sub

End Class
