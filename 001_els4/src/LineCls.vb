''' <summary>
''' Shows the line list for the single "tvlv-line" tree node in two list views. ShowInLv accepts
''' only a node name without "_". Show_Lines_lv skips the load when lv1.lKey already equals
''' "tvlv-line", fills only lv1 for "tvlv_slist", and otherwise loads both views. Class_Init adds
''' the node only with ELSLINE_ONLINE2 and LINE1.MultiLine, and under MANDANTEN_VERSION it also
''' requires ShowMandant.
''' </summary>
Friend Class LineCls

    '*** Methods ****************************************************************

    Private Sub Show_Lines_lv(ByVal lv1 As skctrl4.ctrl_lv _
                            , ByVal lv2 As skctrl4.ctrl_lv)
        'Lines Liste in lv1 und lv2 anzeigen

        If lv1.lKey = "tvlv-line" Then Exit Sub

        ' Both loaders lead to lKey being set only on success, so a failed load is tried again on
        ' the next call.
        If lv1.lKey = "tvlv_slist" Then
            If Not LINE1.Get_LinesShort_lvX(lv1) Then Exit Sub
        Else
            ' A "tvlv_refresh" key also takes this branch, with -1 and False passed as on a normal
            ' load.
            If Not LINE1.Get_Lines_lv12(lv1, lv2, -1, False) Then Exit Sub
        End If

        lv1.lKey = "tvlv-line"

    End Sub

    Public Sub ShowInLv(ByVal xNode As TreeNode _
                      , ByVal lv1 As skctrl4.ctrl_lv _
                      , ByVal lv2 As skctrl4.ctrl_lv)
        'Line Liste im in lv1 Listview anzeigen

        Dim TsArr() As String
        Dim iUBnd As Integer
        Dim dMsg As String

        TsArr = Split(xNode.Name, "_")

        iUBnd = UBound(TsArr)

        Select Case iUBnd
            Case 0
                Show_Lines_lv(lv1, lv2)
            Case Else
                dMsg = using2S("Unknown Node.Key: ""#"" in ""#"".!" _
                             , xNode.Name _
                             , xNode.Text)
                Err.Raise(10001 _
                        , "LineCls.ShowInLv" _
                        , dMsg)
        End Select

    End Sub
    '*** Members ****************************************************************

    Public Sub Class_Init(ByVal RootNode As TreeNode _
                        , ByVal NodeDesc As String)
        'Class Variablen initialisieren

        If USER1.DisplayUserOnly Then Exit Sub

        ' Both ELSLINE_ONLINE2 and LINE1.MultiLine must be True for the node to appear.
        If Not (ELSLINE_ONLINE2 And LINE1.MultiLine) Then Exit Sub

        If MANDANTEN_VERSION Then 'V4
            If Not ShowMandant Then Exit Sub
        End If

        Dim tvNode As TreeNode
        tvNode = RootNode.Nodes.Add("tvlv-line", NodeDesc, 33)
        tvNode.SelectedImageIndex = 33
        '---------------------------------------------------------------------------

    End Sub

End Class
