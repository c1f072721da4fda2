''' <summary>
''' Shows device groups in two list views: either the list of all groups or the devices of one
''' group, chosen from a tree node name. ShowInLv splits the name at "_": a name with no "_" gives
''' the group list, and one part after the root gives a group number. lv1.lKey records what lv1
''' holds: the same key skips reloading, "tvlv_refresh" reloads and carries the previous lv2
''' selection over, and "tvlv_slist" fills lv1 only. Class_Init adds the root node only when
''' XXX_GRUPPEN is set and the user is not DisplayUserOnly.
''' </summary>
Friend Class GruppeCls

    Private Sub Show_Gruppen_lv(ByVal lv1 As skctrl4.ctrl_lv _
                              , ByVal lv2 As skctrl4.ctrl_lv)
        'Gruppen Listview Liste anzeigen

        Dim ItemKey As String
        Dim ItemTxt As String
        Dim DoRefresh As Boolean
        Dim IsSlist As Boolean
        Dim iBNr As Integer

        ' -1 goes to Get_Gruppen_lv2 when nothing is to be reselected. After a refresh with a
        ' selected lv2 item, it holds that item's group number instead.
        iBNr = -1
        ItemTxt = ""
        DoRefresh = (lv1.lKey = "tvlv_refresh")

        If lv1.lKey = "tvlv-gruppe" Then Exit Sub       'bereits gezeigt

        'nun die Liste der Gruppe(n1) anzeigen 

        If Not DoRefresh _
        Or lv2.SelectedItem Is Nothing Then

            'normaler Inhalt
            iBNr = -1
        Else
            'nach refresh selektieren
            If lv2.SelectedItem.Selected Then

                ItemTxt = lv2.SelectedItem.Name
                ' The number is read from the item name starting at the third character. For
                ' example, "XY42" gives 42.
                iBNr = valI(Mid(ItemTxt, 3))
            Else
                'nichts selektiert
                iBNr = -1
            End If

        End If

        ' lv2 is cleared only when it will be refilled; a short list leaves it as it is.
        IsSlist = (lv1.lKey = "tvlv_slist")
        If Not IsSlist Then
            lv2.Clear(False)
            lv2.Refresh()
        End If

        If Not GRUPPE1.Get_GruppenShort_lv1(lv1) Then Exit Sub

        ' Unlike GeraetCls, lKey is set after a short list, so a later call for the group root
        ' returns at once even though lv2 was not filled.
        If IsSlist Then 'Liste abrufen
            lv1.lKey = "tvlv-gruppe"
            Exit Sub
        End If

        If Not GRUPPE1.Get_Gruppen_lv2(iBNr, lv2, DoRefresh) Then Exit Sub

        If DoRefresh Then
            If Not lv2.SelectedItem Is Nothing Then
                ' tvlvGruppeKey maps the lv2 item name to the matching lv1 key, so both views
                ' select the same group.
                ItemKey = tvlvGruppeKey(lv2.SelectedItem.Name)
                lv1.SelectKeyItem(ItemKey, False, False, True)
            End If
        End If

        lv1.lKey = "tvlv-gruppe"

    End Sub

    Private Sub Show_Gruppe_lv(ByVal GruppenNr As Integer _
                             , ByVal NodeKey As String _
                             , ByVal lv1 As skctrl4.ctrl_lv _
                             , ByRef lv2 As skctrl4.ctrl_lv)
        'Gruppenliste für eine gruppe anzeigen

        Dim ItemKey As String = ""
        Dim ItemKey2 As String
        Dim DoRefresh As Boolean

        DoRefresh = (lv1.lKey = "tvlv_refresh")

        If lv1.lKey = NodeKey Then Exit Sub 'bereits gezeigt

        ' The lv2 selection is saved before Get_Group_Devices_lv12 receives lv2, and is restored
        ' after loading.
        If DoRefresh Then
            If Not lv2.SelectedItem Is Nothing Then
                If lv2.SelectedItem.Selected Then
                    ItemKey = lv2.SelectedItem.Name
                End If
            End If
        End If

        If Not GRUPPE1.Get_Group_Devices_lv12(GruppenNr, NodeKey, lv1, lv2, DoRefresh) Then Exit Sub

        If DoRefresh Then
            If ItemKey <> "" Then
                lv2.SelectKeyItem(ItemKey, False, False, True)
                ' The lv1 key is built from the lv2 key: characters 3 and 4, then everything from
                ' character 6, are appended to NodeKey. For example, "D-04-12" under
                ' "tvlv-gruppe_3" gives "tvlv-gruppe_3_04_12".
                ItemKey2 = NodeKey & "_" & Mid(ItemKey, 3, 2) & "_" & Mid(ItemKey, 6)
                lv1.SelectKeyItem(ItemKey2, False, False, True)
            End If
        End If

        lv1.lKey = NodeKey

    End Sub

    Public Sub ShowInLv(ByVal xNode As TreeNode _
                      , ByVal lv1 As skctrl4.ctrl_lv _
                      , ByVal lv2 As skctrl4.ctrl_lv)
        'Gruppen Liste im in lv1 Listview anzeigen

        Dim dMsg As String
        Dim TsArr() As String
        Dim GruppenNr As Integer

        TsArr = Split(xNode.Name, "_")

        ' For example, "tvlv-gruppe" has upper bound 0, and "tvlv-gruppe_3" has 1 and gives group
        ' 3. Any deeper name raises error 10001.
        Select Case UBound(TsArr)

            Case 0
                Show_Gruppen_lv(lv1, lv2)

            Case 1
                GruppenNr = valI(TsArr(1))
                Show_Gruppe_lv(GruppenNr, xNode.Name, lv1, lv2)

            Case Else
                dMsg = using2S("Unknown Node.Key: ""#"" in ""#"".!" _
                             , xNode.Name _
                             , xNode.Text)
                Err.Raise(10001 _
                        , "GruppeCls.ShowInLv" _
                        , dMsg)
        End Select

    End Sub

    Public Sub Class_Init(ByVal RootNode As TreeNode, ByVal NodeDesc As String)
        'Class Init für TVLV_FCT Menu Einträge nach dem Start

        If USER1.DisplayUserOnly Then Exit Sub

        If Not XXX_GRUPPEN Then Exit Sub

        Dim tvNode As TreeNode
        tvNode = RootNode.Nodes.Add("tvlv-gruppe", NodeDesc, 18)
        tvNode.SelectedImageIndex = 18
        ' The "-" child gives the node a child entry, so the tree shows it as expandable.
        tvNode.Nodes.Add("tvlv-gruppe_x", "-")

    End Sub

End Class
