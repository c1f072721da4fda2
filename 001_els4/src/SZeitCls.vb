''' <summary>
''' Shows the special times list for the single "tvlv-szeit" tree node, loading a short list into
''' lv1 and the full list into lv2 through FEIERTAG1. lv1.lKey skips a repeated load, and
''' "tvlv_slist" stops after lv1. Class_Init adds the node only when XXX_ELS_DEVICES or
''' XXX_PTG_DEVICES is set.
''' </summary>
Friend Class SZeitCls

    Private Sub Show_SZeit_lv(ByVal lv1 As skctrl4.ctrl_lv _
                            , ByVal lv2 As skctrl4.ctrl_lv)
        'Feiertag Liste in lv1 und lv2 anzeigen

        Dim IsSlist As Boolean

        If lv1.lKey = "tvlv-szeit" Then Exit Sub

        IsSlist = (lv1.lKey = "tvlv_slist")
        ' lv2 is emptied before lv1 loads, and it stays empty if Get_SZeitShort_lv1 fails.
        If Not IsSlist Then
            lv2.Clear(False)
            lv2.Refresh()
        End If

        If Not FEIERTAG1.Get_SZeitShort_lv1(lv1) Then Exit Sub

        ' Setting lKey here makes a later call return at once, without filling lv2.
        If IsSlist Then 'Liste abrufen
            lv1.lKey = "tvlv-szeit"
            Exit Sub
        End If

        ' lv2 is always loaded without refresh handling, and lKey is set only when this succeeds.
        If Not FEIERTAG1.Get_SZeit_lv2(lv2, False) Then Exit Sub

        lv1.lKey = "tvlv-szeit"
    End Sub

    Public Sub ShowInLv(ByVal xNode As TreeNode _
                      , ByVal lv1 As skctrl4.ctrl_lv _
                      , ByVal lv2 As skctrl4.ctrl_lv)
        'Sonderzeiten Liste im lv1 Listview anzeigen


        Dim TsArr() As String
        Dim iUBnd As Integer
        Dim dMsg As String

        TsArr = Split(xNode.Name, "_")
        iUBnd = UBound(TsArr)

        Select Case iUBnd
            Case 0
                Show_SZeit_lv(lv1, lv2)
            Case Else
                dMsg = using2S("Unknown Node.Key: ""#"" in ""#"".!" _
                             , xNode.Name _
                             , xNode.Text)
                Err.Raise(10001 _
                        , "SZeitCls.ShowInLv" _
                        , dMsg)
        End Select

    End Sub

    Public Sub Class_Init(ByVal RootNode As TreeNode, ByVal NodeDesc As String)
        'Class Init für TVLV_FCT Menu Einträge nach dem Start

        If USER1.DisplayUserOnly Then Exit Sub

        If Not (XXX_ELS_DEVICES Or XXX_PTG_DEVICES) Then Exit Sub

        Dim tvNode As TreeNode
        tvNode = RootNode.Nodes.Add("tvlv-szeit", NodeDesc, 13)
        tvNode.SelectedImageIndex = 13
    End Sub

End Class
