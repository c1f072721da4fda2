' Modal dialog that shows the network in tv1 and returns the Tag of the chosen node in
' SelectResult. When the dialog is shown, ENUMNET1.Get_Domains fills the tree. Expanding a node
' whose only child is a "-" placeholder loads its servers through ENUMNET1.Get_Server. While
' either load runs, LoadingNet is set and both buttons are disabled. In that state, closing is
' cancelled and clicks only beep. UnloadMode records whether the form is loading, in user hands,
' or closed by OK, Cancel or Unload.
Imports System.Windows.Forms
Imports vb = Microsoft.VisualBasic

Partial Friend Class enumnetF

    ''' <summary>
    ''' Last clicked or expanded node; the double-click handler works on it.
    ''' </summary>
    Dim xNode As TreeNode

    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser


    Dim LoadingNet As Boolean 'NETZ WIRD GELADEN
    ''' <summary>
    ''' Copy of lineF.cmdOk.Enabled taken on Shown, and restored to cmdOk after every load.
    ''' </summary>
    Dim EnableCmd As Boolean 'CmdOk ENABLED
    Private FormLoaded As Boolean 'form is loaded


    Public Sub Unload()
        '-----------------------------
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        ' Close still passes through FormClosing, so it is refused while a load runs.
        Close()
    End Sub


    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click

        '-----------------------------
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' On the modal dialog, setting DialogResult closes it unless FormClosing cancels.
        Me.DialogResult = DialogResult.Cancel

    End Sub
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        '-----------------------------
        xNode = tv1.SelectedNode
        ' OK needs a selected node with a non-empty Tag; otherwise it beeps, returns focus to the
        ' tree and the dialog stays open.
        If xNode Is Nothing Then
            BeepZ()
            tv1.Focus()

        ElseIf CStr(xNode.Tag) = "" Then
            BeepZ()
            tv1.Focus()

        Else

            SelectResult = CStr(xNode.Tag)
            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            Me.DialogResult = DialogResult.OK

        End If

    End Sub

    Private Sub enumnetF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        '---------------------------------
        'TASTE GEDRÜCKT
        '---------------------------------

        '---------------------------------
        'NUR OHNE STEUER- UND UMSCHALTTASTEN
        '---------------------------------
        If e.Shift = True Or _
           e.Control = True Or _
           e.Alt = True Then Return

        Select Case e.KeyCode

            Case Keys.F1
                '---------------------------------
                els4F.ShowHelpContextID(0)

            Case Else

        End Select


    End Sub

    Private Sub enumnetF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        'NETZSTRUKTUR ERMITTELN

        '-------------------------------------
        EnableCmd = lineF.cmdOk.Enabled
        ' Buttons are disabled and the form repainted before the blocking enumeration, so the
        ' disabled state is visible.
        cmdEsc.Enabled = False
        cmdOk.Enabled = False
        Me.Refresh()

        '-------------------------------------
        'NICHT UNTERBRECHEN
        LoadingNet = True


        ScreenMousePointer = 11

        ENUMNET1.Get_Domains(tv1)
        ScreenMousePointer = 0

        '-------------------------------------
        'FREIGEBEN
        LoadingNet = False

        ' OK becomes usable only if lineF's OK was enabled when the dialog was shown.
        cmdOk.Enabled = EnableCmd 'bei lineF NICHT ENABLED , sonst Übernahme 
        cmdEsc.Enabled = True 'Unload möglich
        UnloadMode = CONSTS.UnloadModeEnum.ulUser 'USER

    End Sub

    Private Sub enumnetF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '---------------------------------
        'LADESTART

        '---------------------------------


        'verhindern , dass form aups Disposed neu geladen wird
        If FormLoaded Then Exit Sub
        ' Load runs its body once per instance; Disposed clears the flag.
        FormLoaded = True

        '-----------------Netz-Tabelle--------------
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading


        Me.CenterToParent()

        Me.Text = LG(1131)

        tv1.SmallIcons = imgNet
        tv1.ShowRootLines = False

        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

    End Sub

    Private Sub enumnetF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        '
        'KANN FORM SCHLIESSEN
        '
        '------------------------------------
        If LoadingNet Then
            BeepZ()
            e.Cancel = True
            Return
        End If

    End Sub

    Private Sub enumnetF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        '------------------------------------
        'mit Rücksicht auf Style aufzurufen
        FormLoaded = False 'damit neu geladen werden kann
    End Sub

    Private Sub tv1_ClickX() Handles tv1.ClickX

        '-------------------------------
        'AKTIVIERT?
        '-------------------------------
        'STARTNODE ERMITTELN

        If LoadingNet Then
            ' A click during a load leaves xNode unchanged.
            BeepZ()
        Else
            xNode = tv1.SelectedNode
        End If

    End Sub

    Private Sub tv1_DblClick() Handles tv1.DblClick

        '------------------------------
        'AKTIVIERT DOUBLE-CLICK
        '------------------------------
        'NICHT UNTERBRECHEN
        If LoadingNet Then
            BeepZ()
            Exit Sub
        End If

        If xNode Is Nothing Then Exit Sub

        ' Double-click acts on xNode, the node from the last click or expand, and takes the same
        ' path as the OK button.
        If CStr(xNode.Tag) = "" Then Exit Sub
        cmdOk_Click(cmdOk, New System.EventArgs)

    End Sub

    Private Sub tv1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv1.BeforeExpand

        '------------------------------
        'NODE WILL EXPANDIEREN: zugehörige RDs laden
        '------------------------------
        If LoadingNet Then Exit Sub

        xNode = e.Node
        ' Servers are loaded once per node: after the placeholder is removed, a later expand finds
        ' zero or several children and stops here.
        If Not e.Node.GetNodeCount(False) = 1 Then Exit Sub
        If Not e.Node.FirstNode.Text = "-" Then Exit Sub

        ' The placeholder goes before Get_Server adds the real children.
        xNode.Nodes.RemoveAt(0)

        '-------------------------------------
        cmdEsc.Enabled = False
        cmdOk.Enabled = False

        '-------------------------------------
        'NICHT UNTERBRECHEN
        LoadingNet = True

        ScreenMousePointer = 11
        ENUMNET1.Get_Server(tv1, xNode, xNode.Text, Me.Tag)

        ScreenMousePointer = 0

        '-------------------------------------
        'FREIGEBEN
        LoadingNet = False

        ' Unlike Shown, this does not reset UnloadMode.
        cmdOk.Enabled = EnableCmd 'bei lineF NICHT ENABLED , sonst Übernahme 
        cmdEsc.Enabled = True 'Unload möglich


    End Sub


End Class
