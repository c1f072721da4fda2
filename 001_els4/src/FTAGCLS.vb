' Adds the holiday-calendar node to a tree and fills two list views when one of its nodes is
' shown, loading the data through FEIERTAG1. The root node "tvlv-ftagkl" lists calendars, and a
' child node named "tvlv-ftagkl_N" lists the entries of calendar N. lv1.lKey records what lv1
' currently shows, so showing the same node again does nothing. "tvlv_refresh" forces a reload
' that keeps lv2's current selection, and "tvlv_slist" fills only lv1.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic

Friend Class FTagCls

    ''' <summary>
    ''' Fills lv1 with the short calendar list and lv2 with the calendars. FTagKalenderNr is -1
    ''' unless a refresh finds a selected item in lv2, in which case that calendar's number is
    ''' passed on so it can be reselected.
    ''' </summary>
    Private Sub Show_FTagKalender_lv(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
        Dim Key2 As String
        Dim FTagKalenderNr As Integer

        Dim refresh As Boolean
        Dim selKlItem As Boolean
        Dim selKalender As String

        selKalender = ""

        ' Read before the early exit, because lKey is set to "tvlv-ftagkl" at the end and would
        ' otherwise hide the refresh request.
        refresh = (lv1.lKey = "tvlv_refresh")
        If lv1.lKey = "tvlv-ftagkl" Then Exit Sub

        selKlItem = (lv1.lKey = "tvlv_slist")

        If Not refresh Or (lv2.SelectedItem Is Nothing) Then
            FTagKalenderNr = -1
        ElseIf lv2.SelectedItem.Selected Then
            selKalender = lv2.SelectedItem.Name
            ' The calendar number follows the "FTKL-" prefix of the item name.
            FTagKalenderNr = ELS4_FCT.valI(Mid(selKalender, 6))
        Else
            FTagKalenderNr = -1
        End If

        ' In short-list mode lv2 keeps its content; otherwise it is emptied before reloading.
        If Not selKlItem Then
            lv2.Clear(False)
            lv2.Refresh()
        End If

        If Not FEIERTAG1.Get_FTagKalenderShort_lv1(lv1) Then Exit Sub

        If selKlItem Then
            'list --> lv1 (selection during shortListCreate)
            lv1.lKey = "tvlv-ftagkl"
            Exit Sub
        End If

        If Not FEIERTAG1.Get_FTagKalender_lv2(FTagKalenderNr, lv2, refresh) Then Exit Sub
        ' After a refresh the previously selected calendar is also selected in lv1, found by the
        ' key built from its item name.
        If refresh Then
            If Not lv2.SelectedItem Is Nothing Then
                If selKalender <> "" Then
                    Key2 = TVLV_FCT.tvlvFTagKlKey(selKalender)
                    lv1.SelectKeyItem(Key2, False, False, True)
                End If
            End If
        End If

        lv1.lKey = "tvlv-ftagkl"
    End Sub

    Private Sub Show_Ftage_lv(ByVal FTagKalenderNr As Integer, ByVal NodeKey As String, _
     ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)

        Dim refresh As Boolean
        Dim FTageNr As Integer

        refresh = (lv1.lKey = "tvlv_refresh")
        ' lv1 already shows this node, so nothing is reloaded.
        If lv1.lKey = NodeKey Then Exit Sub

        If Not FEIERTAG1.Get_FtageShort_lv1(lv1, NodeKey) Then Exit Sub

        If Not refresh Or (lv2.SelectedItem Is Nothing) Then
            FTageNr = -1
        ElseIf CStr(lv2.Tag) = "Key_Feiertage" Then
            If lv2.SelectedItem.Selected Then
                Dim selFTage As String
                selFTage = lv2.SelectedItem.Name
                ' Skips the first five characters of the item name, like the calendar prefix
                ' above.
                FTageNr = ELS4_FCT.valI(Mid(selFTage, 6))
            Else
                FTageNr = -1
            End If
        Else
            FTageNr = -1
        End If
        If Not FEIERTAG1.Get_Ftage_lv2(FTagKalenderNr, lv2, FTageNr, refresh) Then Exit Sub
        lv1.lKey = NodeKey
    End Sub

    'funktion wird auch von TVLV_CLS.vb aufgerufen, wenn User "FEIERTAGE" einen user anhängt
    Public Sub ShowInLv(ByVal xNode As TreeNode, ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
        Dim ErrMsg As String
        Dim Karray() As String, FTagKalenderNr As Integer

        ' For example, "tvlv-ftagkl" gives UBound 0 (calendar list), and "tvlv-ftagkl_3" gives
        ' UBound 1 with calendar number 3.
        Karray = Split(xNode.Name, "_", -1, CompareMethod.Text)
        Select Case UBound(Karray)
            Case 0 'feiertage
                Call Show_FTagKalender_lv(lv1, lv2)
            Case 1 'feiertagkalender
                FTagKalenderNr = ELS4_FCT.valI(Karray(1))
                Call Show_Ftage_lv(FTagKalenderNr, xNode.Name, lv1, lv2)
            Case Else
                ErrMsg = ELS4_FCT.using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "FTagCls.ShowInLv", ErrMsg)
        End Select
    End Sub

    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        Dim Knode As TreeNode

        If USER1.DisplayUserOnly Then Exit Sub
        If Not ELS_4.XXX_FEIERTAGE Then Exit Sub

        ' The "-" child node gives the new node a child, which makes the tree view show it as
        ' expandable.
        Knode = RootNode.Nodes.Add("tvlv-ftagkl", NodeDesc, 42)
        Knode.SelectedImageIndex = 42
        Knode.Nodes.Add("tvlv-ftagkl_x", "-")
    End Sub
End Class
