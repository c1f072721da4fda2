' Implements a find dialog that searches the rows of an attached list view for the text typed in a
' combo box and selects each matching row in turn. The caller attaches the list with Set_ListView
' and places the form with Set_ParentData before searching. Each Search click runs cmdSearchX,
' which keeps its position in static locals, so repeated clicks step through successive matches
' and wrap around the list. The search text is split on "*" into pieces that must appear in order
' in a row's column text. While a search runs, the form cannot be closed.
Imports System.Windows
Imports CONSTS

Friend Class findlvF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The list being searched; cmdSearchX needs it set through Set_ListView first.
    ''' </summary>
    Dim lvX As skctrl4.ctrl_lv
    ''' <summary>
    ''' Title used for the "not found" message box.
    ''' </summary>
    Dim lvCaption As String

    ''' <summary>
    ''' Records how the form is being closed: Unload, Esc, Load and Shown each set it.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Set only while cmdSearch_Click runs, so that FormClosing refuses to close mid-search.
    ''' </summary>
    Dim CancelClosing As Boolean
    ''' <summary>
    ''' Stops the Load handler from re-running its setup until the form is disposed.
    ''' </summary>
    Dim FormLoaded As Boolean

    Public Sub Unload()
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Public Sub Set_ListView(ByVal lv1 As skctrl4.ctrl_lv)
        lvX = lv1
    End Sub

    Public Sub Set_ParentData(ByVal xLeft As Integer, ByVal xTop As Integer, ByVal xxCaption As String)
        lvCaption = xxCaption
        With Me
            ' The left edge is shifted by the combo box's offset, so the combo box itself lines up
            ' with xLeft; only the location changes, not the size.
            .SetBounds(xLeft - cbFind.Left, xTop, 0, 0, BoundsSpecified.Location)
            TVLV_FCT.ValidateVisible(Me)
        End With
    End Sub

    '********************************************************************************
    '   Subs that perform the `cmdSearch` functions
    '********************************************************************************
    Public Sub cmdSearchX()

        ' These statics keep the search state between calls: the pattern pieces (slots 1 to 8),
        ' the last search text, the piece count, and the row numbers of the first hit, the latest
        ' hit and the row where the search started.
        Static ValuesFound(8) As String
        Static sFind As String
        Static NumFinds As Integer
        Static FirstFind, LastFind, LastInsert As Integer
        Dim xS As String
        Dim InsertNo As Integer
        Dim Item, Posic, strLenght As Integer
        Dim sPattern As String
        Dim FindNo As Integer
        Dim Increment, CumulatedIncrement As Integer
        Dim YsUserDefined As Boolean

        xS = Me.cbFind.Text
        If xS = "" Then
            If Me.Visible Then
                ELS4_FCT.BeepZ()
                Me.cbFind.Focus()
            End If
            Exit Sub
        End If


        With lvX
            ' New text, or a start row past the end of a shrunken list, forces a fresh parse and
            ' reset.
            If Not (xS = sFind) Or LastInsert > .ListItems.Count Then Me.Tag = "insert"

            sFind = xS

            ' Item is a 1-based row number: the selected row, or the last row when nothing is
            ' selected, so the first step below wraps to row 1.
            If Not (.SelectedItem Is Nothing) Then
                Item = .SelectedItem.Index + 1
            Else
                Item = .Count
            End If


            If Item = 0 Then
                Exit Sub
            End If

            If CStr(Me.Tag) = "insert" Then
                ' The trailing "*" makes the loop pick up the final piece. For example, "ab*cd"
                ' becomes "ab*cd*", giving the pieces "ab" and "cd", so NumFinds is 2; empty
                ' pieces from doubled stars are skipped.
                sPattern = sFind & "*"
                NumFinds = 0
                Posic = 1

                Do Until False
                    strLenght = InStr(Posic, sPattern, "*", CompareMethod.Text)
                    If strLenght = 0 Then
                        Exit Do
                    End If
                    If strLenght - Posic > 0 Then
                        xS = Mid(sPattern, Posic, strLenght - Posic)
                        NumFinds = NumFinds + 1
                        ValuesFound(NumFinds) = xS
                        If NumFinds = 8 Then
                            Exit Do
                        End If
                    End If
                    Posic = strLenght + 1 'Next search start at *
                Loop

                ' A pattern of only stars yields a single empty piece.
                If NumFinds = 0 Then NumFinds = 1 : ValuesFound(1) = ""

                'Find position in String Buffer
                With cbFind
                    ' Adds the search text to the top of the combo box history unless it is
                    ' already listed.
                    For InsertNo = 0 To .ListCount - 1
                        If .List(InsertNo) = sFind Then Exit For
                    Next

                    If .ListCount = 0 Or InsertNo = .ListCount Then
                        .AddItem(sFind, 0)
                    End If
                End With

                .UnSelectAll()
                FirstFind = -1
                LastFind = -1
                LastInsert = Item
                Me.Tag = "Key_nothing"
            Else

                ' If the user moved the selection since the last hit, the wrap-around markers
                ' restart from the new row.
                If CStr(Me.Tag) = "update" Then
                    If Item <> LastFind Then
                        .UnSelectAll()
                        FirstFind = -1
                        LastFind = -1
                        LastInsert = Item
                    End If
                End If
            End If

            Do Until False

                'Search from next entry in list
                Item = Item + 1
                ' Wraps past the last row to row 1. For example, with 5 rows and Item 5, the next
                ' row checked is 1.
                If Item > .Items.Count Then Item = 1

                ' Joins the row text and its sub-item texts with spaces into one lowercased string
                ' per row.
                For Increment = 1 To .ColumnHeaders.Count
                    If Increment = 1 Then
                        xS = LCase(.ListItems.Item(Item - 1).Text)
                    Else
                        xS = xS & " " & LCase(.ListItems.Item(Item - 1).SubItems.Item(Increment - 1).Text)
                    End If
                Next

                CumulatedIncrement = 1
                FindNo = 1

                ' Each later piece is searched from one past the start of the previous match, so
                ' the pieces must occur in order; strLenght stays positive only if every piece is
                ' found.
                Do
                    strLenght = InStr(CumulatedIncrement, xS, ValuesFound(FindNo), CompareMethod.Text)
                    If (strLenght <= 0) OrElse (NumFinds <= 1) OrElse (FindNo >= NumFinds) Then
                        Exit Do
                    End If
                    FindNo = FindNo + 1
                    CumulatedIncrement = strLenght + 1
                Loop

                If strLenght > 0 Then
                    ' A match on FirstFind means the search has wrapped back to its first hit, so
                    ' it ends with the message instead.
                    If Item <> FirstFind Then
                        'highlight the selected item
                        .ListItems.Item(Item - 1).EnsureVisible()
                        .ListItems.Item(Item - 1).Selected = True
                        .ListItems.Item(Item - 1).Focused = True
                        .DoClick(True)
                        If FirstFind = -1 Then FirstFind = Item
                        LastFind = Item
                        Exit Sub
                    End If
                Else
                    ' A failed row that is not the start row continues the loop through the jump
                    ' to ContinueSearch; reaching the start row means the whole list was scanned.
                    If Item <> LastInsert Then
                        GoTo ContinueSearch
                    End If
                End If

                Exit Do
ContinueSearch:
            Loop

            ' Back-colour auto-setting is switched off around the message box and restored
            ' afterwards only if this code changed it.
            If .DisableBackColorAutoSet = False Then
                .DisableBackColorAutoSet = True
                YsUserDefined = True
            End If
            ELS4_FCT.MsgBox1(ELS_4.LG(936) & "...", MsgBoxStyle.Information, lvCaption)
            If YsUserDefined Then
                .DisableBackColorAutoSet = False
            End If
        End With

        ' Clearing the remembered text makes the next call start a fresh search.
        sFind = ""

    End Sub
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim Cursor_Renamed As Integer

        ' Blocks closing and disables both buttons so that the search cannot be re-entered;
        ' DoEvents repaints with the changed pointer before the search starts.
        CancelClosing = True
        Me.cmdSearch.Enabled = False
        Me.cmdEsc.Enabled = False

        Cursor_Renamed = ELS4_FCT.ScreenMousePointer
        ELS4_FCT.ScreenMousePointer = 13
        System.Windows.Forms.Application.DoEvents()

        cmdSearchX()

        ' Selects the whole search text so the next typing replaces it.
        Me.cbFind.SelectionStart = 0
        Me.cbFind.SelectionLength = Len(Me.cbFind.Text)

        ELS4_FCT.ScreenMousePointer = Cursor_Renamed
        Me.cmdEsc.Enabled = True
        Me.cmdSearch.Enabled = True
        CancelClosing = False

    End Sub

    Private Sub findlvF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 opens help only when no modifier key is held.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case eventArgs.KeyCode

            Case System.Windows.Forms.Keys.F1
                My.Forms.els4F.ShowHelpContextID(0)

        End Select
    End Sub
    Private Sub findlvF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        Call ELS4_FCT.xSetFocus(cbFind, False)
        UnloadMode = UnloadModeEnum.ulUser
    End Sub
    Private Sub findlvF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The guard makes captions load once per form instance; Disposed resets it.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        Me.Text = ELS_4.LG(583)
        lblFind.Text = ELS_4.LG(937)
        cmdSearch.Text = ELS_4.LG(934)
        cmdEsc.Text = ELS_4.LG(10)
    End Sub
    Private Sub findlvF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cancels any close request while a search is running.
        If CancelClosing Then eventArgs.Cancel = True : Exit Sub
    End Sub
    Private Sub findlvF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
End Class
