''' <summary>
''' Modal folder picker: a tree view lists the fixed and network drives under one root node and
''' reads folders lazily, one level at a time, when a node is expanded. Each folder node carries its
''' full path in Tag and a key built as KeyRoot_&lt;drive letter&gt;_&lt;lowercased names&gt;, and a
''' lone "-" child is a placeholder marking a node whose subfolders have not been read yet. Load
''' builds the drive level, Shown expands the tree along the path held in the form's Tag, and
''' tv1_BeforeExpand replaces a placeholder with real children through Get_Files, which reads them
''' from the Dir1 directory list. The user can create a folder under the selected one, and OK or a
''' double-click stores the selected path in SelectResult, while the LoadingDrives flag holds off
''' expansion and double-clicks during a fill.
''' </summary>
Friend Class showdirF
	Inherits System.Windows.Forms.Form

	'====================================================
	'Name..........:  frmShowdir
	'Kurzbeschreibung...: Anzeigen der verfügbaren Laufwerke und Ordner.
	'                     Ordnername zurückgeben
	'Eingabe..: IniFile
	'Ausgabe..:
	'Aufgerufen von..: Directory0_0()   Directory4_0()
	'Und damit..:
	'====================================================

	Const DRIVE_UNKNOWN As Integer = 0 ' The drive type cannot be determined.
	Const DRIVE_NO_ROOT As Integer = 1 ' The root directory does not exist.
	Const DRIVE_REMOVABLE As Integer = 2 ' The disk can be removed from the drive.
	Const DRIVE_FIXED As Integer = 3 ' The disk cannot be removed from the drive.
	Const DRIVE_REMOTE As Integer = 4 ' The drive is a remote (network) drive.
	Const DRIVE_CDROM As Integer = 5 ' The drive is a CD-ROM drive.
	Const DRIVE_RAMDISK As Integer = 6 ' The drive is a RAM disk.
    ''' <summary>
    ''' Key of the single root node and prefix of every other node key; the root gets no Tag, so an
    ''' empty Tag is how the handlers recognise it and refuse it as a result.
    ''' </summary>
    Const key_root As String = "KeyRoot"

    ''' <summary>
    ''' Set through UsedLabelText and copied into lblInfo only during Load, so it must be set before
    ''' the form loads.
    ''' </summary>
    Private LabelInfoText As String
    ''' <summary>
    ''' Set to ulLoading in Load, to ulUser at the end of Shown, and to ulCancel or ulUnload by the
    ''' two closing paths.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' True while Load or tv1_BeforeExpand is adding nodes; meanwhile BeforeExpand loads nothing
    ''' and a double-click only beeps.
    ''' </summary>
    Private LoadingDrives As Boolean
    ''' <summary>
    ''' Value cmdOk is restored to after each folder load, computed once in Shown from the state of
    ''' lineF.
    ''' </summary>
    Private EnableCmd As Boolean

    'verhindern, dass zweimal Form_Load aufgerufen wird
    Private FormLoaded As Boolean

    '============================================
    '
    '============================================
    Public Sub Unload()
        ' UnloadMode is set before Close, so it already reads ulUnload while the form closes.
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    '============================================
    '
    '============================================
    Private Function CreateDir(ByVal d As String) As Boolean
        ' Returns True only if MkDir succeeds; any failure, such as an existing folder or an
        ' invalid name, shows the path with the error text and returns the default False.
        On Error GoTo L1
        MkDir(d)
        Return True
L0:
        Exit Function

L1:
        ELS4_FCT.MsgBox1(d & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume L0

    End Function

    '============================================
    'this sub makes the messages better to read
    '============================================
    Private Function s160(ByVal s1 As String) As String
        Dim Pos As Integer
        Dim p1 As Integer
        Dim s2 As String

        ' Each space is replaced in place by Chr(160), searching from just past the previous hit,
        ' so the length is unchanged and the loop ends when InStr finds no more spaces.
        s2 = s1
        Pos = 1
        Do
            p1 = InStr(Pos, s2, " ", CompareMethod.Text)
            If p1 <= 0 Then Exit Do
            Mid(s2, p1, 1) = Chr(160) 'unvisible, with space
            Pos = p1 + 1
        Loop

        ' A 100-character path on C: becomes "C:\...\..." followed by the part of its last 69
        ' characters from their first backslash on, at most 79 characters; a tail without a
        ' backslash is kept whole.
        If Len(s2) > 70 Then
            Dim w As String
            w = Microsoft.VisualBasic.Right(s2, 69)
            For Pos = 1 To Len(w)
                If Mid(w, Pos, 1) = "\" Then
                    w = Mid(w, Pos)
                    Exit For
                End If
            Next Pos
            s160 = Mid(s2, 1, 3) & "..." & "\..." & w
        Else
            s160 = s2
        End If

    End Function

    '============================================
    '
    '============================================
    Private Sub Get_Files(ByVal xDir As String, ByVal ParentNode As System.Windows.Forms.TreeNode, ByVal ScanSubDir As Boolean)
        Dim name As String
        Dim i As Integer
        Dim cnt As Integer
        Dim DirList() As String
        Dim ParentKey As String
        Dim key As String
        Dim NewNode As System.Windows.Forms.TreeNode = Nothing

        key = ""
        ' The parent's key prefixes each new key, so parent KeyRoot_d with folder Temp gives
        ' KeyRoot_d_temp.
        ParentKey = ParentNode.Name

        ' When Dir1 already shows xDir it is first moved to the parent folder, with any error
        ' ignored, so that the assignment below is a real change of path.
        If Dir1.Path = xDir Then
            'fehler ignorieren
            On Error Resume Next
            Dir1.Path = ".."
        End If

        On Error GoTo L1
        Dir1.Path = xDir
        cnt = Dir1.DirListCount
        ' No subfolders: nothing is added, so a probed node gets no expand placeholder and an
        ' expanded node ends with no children.
        If cnt = 0 Then Exit Sub

        ' In probe mode only one "-" placeholder keyed ParentKey_x is added, giving the node an
        ' expand button without reading the next level.
        If ScanSubDir Then
            'Key_Path_$
            key = ParentKey & "_x"
            NewNode = ParentNode.Nodes.Add(key, "-")
            Exit Sub
        End If

        ' The names are copied into a 1-based array (index 0 unused) before the loop because each
        ' recursive probe below reassigns Dir1.Path and so replaces Dir1's list.
        ReDim DirList(cnt)
        For i = 0 To cnt - 1
            'first item is label
            DirList(i + 1) = Dir1.DirList(i)
        Next i

        For i = 1 To cnt
            name = Extract_FileName(DirList(i))

            'Key_Path_xxx
            key = ParentKey & "_" & LCase(name)

            NewNode = ParentNode.Nodes.Add(key, name, 3)
            NewNode.SelectedImageIndex = 3
            NewNode.Tag = DirList(i)

            ' Each new folder is probed with ScanSubDir True, so it gets a placeholder only if it
            ' has subfolders itself.
            Get_Files(DirList(i), NewNode, True)
        Next i

        ' The last added node is scrolled into view; when its index reaches the last visible row,
        ' the parent is scrolled into view as well.
        If key <> "" Then
            If NewNode IsNot Nothing Then
                NewNode.EnsureVisible()

                If (NewNode.Index >= tv1.PageCount - 1) Then
                    ParentNode.EnsureVisible()
                End If
            End If
        End If

L0:
        Exit Sub

L1:
        ' An error, such as an unreadable folder, shows a debug message and ends the fill with the
        ' nodes already added.
        ELS4_FCT.MsgBoxDbg("showdirF.Get_Files()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume L0

    End Sub

    '============================================
    '
    '============================================
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    '============================================
    '
    '============================================
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim name As String
        Dim DirName As String
        Dim node As System.Windows.Forms.TreeNode = Nothing
        Dim path As String
        Dim FirstDirAdd As Boolean
        Dim child As System.Windows.Forms.TreeNode = Nothing

        ' 11 is the wait cursor that Shown and tv1_BeforeExpand set while loading; no folder is
        ' created meanwhile.
        If ELS4_FCT.ScreenMousePointer = 11 Then
            ELS4_FCT.BeepZ()
            Exit Sub
        End If

        node = tv1.SelectedNode
        ' The root node has no Tag and so cannot get a subfolder.
        If node Is Nothing OrElse CStr(node.Tag) = "" Then
            ELS4_FCT.BeepZ()
            Exit Sub
        End If

        On Error GoTo L1
        ' The tooltip is refreshed first because its text, naming the selected folder, is the
        ' InputBox prompt.
        SetFolderToolTip()
        name = InputBox(ToolTip1.GetToolTip(cmdNew), , , , )
        If name = "" Then Exit Sub
        'InputBox erzeugt ev. Eintrag in WindowsMessage Queue

        If Microsoft.VisualBasic.Right(CStr(node.Tag), 1) = "\" Then
            ' A Tag already ending in a backslash, as a drive root "C:\" does, gets the name
            ' appended directly; otherwise a separator is added, so "C:\Temp" and "New" give
            ' "C:\Temp\New".
            path = CStr(node.Tag) & name
        Else
            path = CStr(node.Tag) & "\" & name
        End If
        If CreateDir(path) = False Then Exit Sub

        ' FirstDirAdd stays True when the children are already loaded and the new node must be
        ' added by hand; it turns False when expanding will read the folder list from disk, which
        ' then already holds the new folder.
        FirstDirAdd = True
        If Not node.IsExpanded Then
            ' A collapsed node without children gets a placeholder so that Expand below runs
            ' tv1_BeforeExpand and loads all subfolders.
            If node.GetNodeCount(False) = 0 Then
                'Key_Path_$
                DirName = node.Name & "_x"
                child = node.Nodes.Add(DirName, "-")
                FirstDirAdd = False

            ElseIf node.GetNodeCount(False) = 1 Then
                child = node.Nodes.Item(0)
                If child.Text = "-" Then
                    FirstDirAdd = False
                End If
            End If
            ' Expanding raises BeforeExpand, which replaces a lone "-" child with the folders read
            ' from disk.
            node.Expand()
        End If

        'Key_Path_nn
        DirName = node.Name & "_" & LCase(name)
        If FirstDirAdd Then
            child = node.Nodes.Add(DirName, name, 3)
            child.SelectedImageIndex = 3
            child.Tag = path
        Else
            child = tv1.FindNode(DirName)
        End If
        If child IsNot Nothing Then
            tv1.SelectedNode = child
            child.EnsureVisible()
            tv1.DoClick()
        End If
L0:
        Exit Sub


L1:
        ELS4_FCT.MsgBoxDbg("showdirF.cmdNew_Click()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume L0

    End Sub

    Private Sub SetFolderToolTip()
        ' The static copy keeps the last hint between calls, so SetToolTip runs only when the hint
        ' changes or the tooltip has been cleared.
        Static bu As String
        Dim labelhint As String
        Dim node As System.Windows.Forms.TreeNode

        node = tv1.SelectedNode
        If node Is Nothing Then Exit Sub

        ' The hint combines text LG(1129) with the selected node's path through using1S, padded
        ' with one space on each side.
        labelhint = " " & ELS4_FCT.using1S(LG(1129), CStr(node.Tag)) & " "

        'sonst geht nach Wegklicken des Tooltips Tooltip nicht mehr
        If bu <> labelhint Or ToolTip1.GetToolTip(cmdNew) = "" Then
            bu = labelhint
            ToolTip1.SetToolTip(cmdNew, bu)
        End If

    End Sub

    Private Sub cmdNew_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdNew.MouseMove
        SetFolderToolTip()
    End Sub

    '============================================
    '
    '============================================
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim node As System.Windows.Forms.TreeNode

        node = tv1.SelectedNode
        If node Is Nothing Then
            ELS4_FCT.BeepZ()
            tv1.Focus()
            Exit Sub
        End If

        'key_root?
        If CStr(node.Tag) = "" Then
            ELS4_FCT.BeepZ()
            tv1.Focus()
            Exit Sub
        End If

        SelectResult = CStr(node.Tag)
        Me.Close()

    End Sub

    '============================================
    '
    '============================================
    Public WriteOnly Property UsedLabelText() As String
        Set(ByVal Value As String)
            LabelInfoText = Value
        End Set
    End Property

    '============================================
    '
    '============================================
    Private Sub showdirF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only plain F1, without Shift, Ctrl or Alt, opens help context 0.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(0)
        End Select

    End Sub

    '============================================
    '
    '============================================
    Private Sub showdirF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Dim i As Integer
        Dim DirNames() As String
        Dim Key As String
        Dim node As System.Windows.Forms.TreeNode

        'Refresh
        Me.Refresh()

        'wait-cursor
        ELS4_FCT.ScreenMousePointer = 11

        ' lineF is disabled while this dialog is modal, and then its buttons report disabled too.
        EnableCmd = lineF.cmdOk.Enabled OrElse Not lineF.Enabled

        ' The form's Tag holds the start path; for "D:\Temp\Sub" the keys tried are KeyRoot_d
        ' (expanded), KeyRoot_d_Temp (expanded) and KeyRoot_d_Temp_Sub (selected and scrolled into
        ' view).
        DirNames = Split(CStr(Me.Tag), "\", -1, CompareMethod.Text)
        If UBound(DirNames) <> -1 Then
            'Key_Root_D
            '....
            'Key_Root_D_TEMP
            'Key_Root_D_TEMP_x
            Key = CStr(key_root & "_" & LCase(Microsoft.VisualBasic.Left(DirNames(0), 1)))
            If tv1.NodeExists(Key) Then
                'zum angegebnen Pfad scrollen
                'and expand
                node = tv1.FindNode(Key)
                node.Expand()

                ' Expanding each node lets tv1_BeforeExpand load the next level before its key is
                ' looked up; the walk stops at the first segment without a node.
                For i = 1 To UBound(DirNames)
                    Key = Key & "_" & DirNames(i)
                    If Not tv1.NodeExists(Key) Then Exit For
                    node = tv1.FindNode(Key)
                    If i < UBound(DirNames) Then
                        node.Expand()
                    Else
                        'highlight item
                        tv1.SelectedNode = node

                        'Treview an diese Stelle scrollen
                        node.EnsureVisible()
                        tv1.DoClick()
                    End If
                Next i
            End If
        End If

        'end wait-cursor
        ELS4_FCT.ScreenMousePointer = 0

        ' The tree is shown only after it has been filled and positioned.
        tv1.Visible = True 'war false
        ELS4_FCT.xSetFocus(tv1, False)
        UnloadMode = UnloadModeEnum.ulUser

    End Sub

    '============================================
    'init form
    '============================================
    Private Sub showdirF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim drvtype As Integer
        Dim path As String
        Dim name As String
        Dim Key As String
        Dim DirKey As String
        Dim node As System.Windows.Forms.TreeNode = Nothing
        Dim RootNode As System.Windows.Forms.TreeNode = Nothing

        ' A second Load on the same instance returns at once; Disposed clears the flag.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading

        Me.CenterToParent()

        Me.Text = LG(1128) 'Verzeichnis wählen
        lblInfo.Text = LabelInfoText
        lblFile.Text = ""

        'cmdOk
        cmdOk.Text = LG(9)

        'cmdEsc
        cmdEsc.Text = LG(10)

        'tv1
        tv1.Visible = False 'wird nach Treeview fertigladen True gesetzt

        tv1.SmallIcons = imgDrive
        tv1.HideSelection = False
        tv1.ShowRootLines = False

        Key = ""
        ' LoadingDrives stays True until the drive level is built, so a BeforeExpand raised
        ' meanwhile, for instance by EnsureVisible below, loads nothing.
        LoadingDrives = True
        tv1.Nodes.Add(key_root, LG(1130), 1) '1=grau16.ico
        tv1.Nodes.Item(0).SelectedImageIndex = 1

        'alle laufwerke
        For i = 0 To Drive1.Items.Count - 1
            path = Drive1.Items(i)
            ' The first letter is upper-cased and the first two characters taken as the drive
            ' root, so an entry starting with "c:" gives Tag "C:\".
            Mid(path, 1, 1) = UCase(Mid(path, 1, 1))
            DirKey = Microsoft.VisualBasic.Left(path, 2) & "\"
            drvtype = GetDriveType(DirKey)

            ' Only fixed and network drives are listed; removable, CD-ROM, RAM-disk and
            ' undeterminable drives are skipped.
            If drvtype = DRIVE_FIXED Or drvtype = DRIVE_REMOTE Then
                ' Root-Node = LW_d'
                Key = CStr(key_root & "_" & LCase(Microsoft.VisualBasic.Left(path, 1)))
                RootNode = tv1.FindNode(key_root)
                node = RootNode.Nodes.Add(Key, path, 2)
                node.SelectedImageIndex = 2
                node.Tag = DirKey

                ' Every drive gets a "-" placeholder keyed <drive key>_x without checking for
                ' folders, so its first expansion reads the root.
                name = CStr(Key & "_x")
                node.Nodes.Add(name, "-")
            End If
        Next i

        ' Key is non-empty only if a drive was added, which guarantees node is set; the last drive
        ' is scrolled into view.
        If Key <> "" Then
            node.EnsureVisible()
        End If
        LoadingDrives = False

    End Sub

    '============================================
    'Form.Load ist nur einnmal und die erste Form 
    'die geladen wird. Diese Form wird nicht in 
    'Memory gelassen (UnloadMode=1), sie kann also 
    'nach Unload wieder geaden werden.
    'VB ruft zuerst den Form.Load auf und 
    'anschliessen Form.Unload
    'ein Form_Load kann also nicht nach einem 
    'Form_Unload aufgerufen werden
    '============================================
    Private Sub showdirF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed

        ' Clearing the flag lets Load run again on this instance.
        FormLoaded = False

    End Sub

    '============================================
    '
    '============================================
    Private Sub tv1_ClickX() Handles tv1.ClickX
        Dim node As System.Windows.Forms.TreeNode

        node = tv1.SelectedNode
        If node Is Nothing Then Exit Sub
        ' The label shows the selected path shortened by s160; the root node gives an empty label.
        lblFile.Text = s160(CStr(node.Tag)) 'key_root?
    End Sub

    '============================================
    '
    '============================================
    Private Sub tv1_DblClick() Handles tv1.DblClick
        Dim node As System.Windows.Forms.TreeNode

        ' During a fill a double-click only beeps.
        If LoadingDrives Then
            ELS4_FCT.BeepZ()
            Exit Sub
        End If

        node = tv1.SelectedNode
        ' The root node is ignored; any folder node is accepted exactly as the OK button would
        ' accept it.
        If node Is Nothing Then Exit Sub
        'nur wenn dir (löscht child nodes)
        If CStr(node.Tag) = "" Then Exit Sub 'key_root?

        'wenn DBL auf node, wird VB-selbst expanded oder collabsed
        cmdOk_Click(cmdOk, New System.EventArgs())

    End Sub

    '============================================
    '
    '============================================
    Private Sub tv1_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv1.BeforeExpand
        Dim node As System.Windows.Forms.TreeNode

        ' Nothing is loaded during Load or while another fill runs.
        If LoadingDrives Then Exit Sub

        On Error GoTo L1
        node = e.Node
        'dummy subdir muss nur ein Kind haben,
        'wenn schon expanded, dann nur 1 oder mehrere
        If node.GetNodeCount(False) <> 1 Then Exit Sub
        ' Only a node whose sole child is the "-" placeholder is loaded; a loaded node, even with
        ' a single real subfolder, keeps its children.
        If node.FirstNode.Text <> "-" Then Exit Sub

        ' The placeholder is removed first, so only real folders remain and an empty folder ends
        ' with no children.
        node.Nodes.RemoveAt(0)

        ' Both buttons are disabled during the fill; OK is later restored to EnableCmd, not simply
        ' enabled.
        cmdEsc.Enabled = False
        cmdOk.Enabled = False
        LoadingDrives = True


        'wait-cursor
        ELS4_FCT.ScreenMousePointer = 11

        'bildet neue eintraeg z. B LW_D_TEMP_xxx
        'path aus node.fullpath
        Get_Files(CStr(node.Tag), node, False) 'key_root?

        'end wait-cursor
        ELS4_FCT.ScreenMousePointer = 0

        ' Get_Files handles its own errors, so control returns here and the flag and buttons are
        ' restored even when a folder cannot be read.
        LoadingDrives = False
        cmdOk.Enabled = EnableCmd
        cmdEsc.Enabled = True

L0:
        Exit Sub


L1:
        ELS4_FCT.MsgBoxDbg("showdirF.tv1.Expand()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume L0

    End Sub

End Class
