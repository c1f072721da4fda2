Friend Class AreaCls
    '****************************************************************************************
    '****************************************************************************************
    Private Sub Show_Areas_lv(ByVal NodeKey As String, ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
        ''****************************************************************************************
        'Dieses Unterprogramm zeigt das Handheld mit den Areas z.B. "Areas" mit den Areas in der LV an.
        ''****************************************************************************************
        Dim areaWasSelected As Boolean
        Dim slistRequested As Boolean
        Dim areaSelected As String

        ' The marker "tvlv_refresh" in lv1.lKey means a refresh is running, so lv2 keeps its
        ' content and the earlier selection is restored below.
        areaWasSelected = (lv1.lKey = "tvlv_refresh")

        ' lKey "tvlv-area" means lv1 already shows the areas, so a repeated call does nothing.
        If lv1.lKey = "tvlv-area" Then
            Exit Sub
        End If
        ' "tvlv_slist" refills only lv1 and leaves lv2 untouched.
        slistRequested = (lv1.lKey = "tvlv_slist")
        If Not slistRequested AndAlso Not areaWasSelected Then
            lv2.Clear(False)
            lv2.Refresh()
        End If
        'Die LV1 aktualisieren
        If Not Get_HandheldsShort_lv1("'FF'", NodeKey, lv1) Then Exit Sub
        If slistRequested Then
            lv1.lKey = "tvlv-area"
            Exit Sub
        End If
        'die LV2 neu Füllen
        If Not Get_HandheldsOrAreas_lv2(-1, lv2, areaWasSelected) Then Exit Sub
        'die oben getroffene Selektion beibehalten
        If (areaWasSelected = True) Then
            If Not (lv2.SelectedItem Is Nothing) Then
                ' The item name from lv2 is turned into the matching lv1 key, so the same area is
                ' selected again in lv1.
                areaSelected = tvlvAreaKey(lv2.SelectedItem.Name)
                lv1.SelectKeyItem(areaSelected, False, False, True)
            End If
        End If
        ' lKey records what lv1 now shows; the early exit at the top relies on it.
        lv1.lKey = "tvlv-area"
    End Sub

    '####################################################################################################
    Private Sub Show_Area_lv(ByVal DeviceNr As Integer, ByVal NodeKey As String, ByVal lv1 As skctrl4.ctrl_lv, ByRef lv2 As skctrl4.ctrl_lv)
        '****************************************************************************************
        'Dieses Unterprogramm zeigt das Handheld mit dem Handheld.Area z.B. "FF" mit dem Handhelds in der LV an.
        '****************************************************************************************
        Dim areaKEY_remove As Boolean
        Dim handheldWasSelected As Boolean                     'wurde bereits etwas selektiert nach einem Refresh?
        Dim handheldSelected As String

        handheldWasSelected = (lv1.lKey = "tvlv_refresh")
        ' lv1 already shows this node, so nothing is redrawn.
        If lv1.lKey = NodeKey Then Exit Sub
        If Not handheldWasSelected Then
            lv2.Clear(False)
            lv2.Refresh()
        End If

        'die LV1 aktualisieren
        If Not Get_Handheld_DevicesShort_lv1(DeviceNr, NodeKey, lv1) Then Exit Sub

        'die LV2 neu Füllen
        If Not Get_Devices_lv2(DeviceNr, lv2, handheldWasSelected) Then Exit Sub

        'die oben getroffene Selektion beibehalten
        If (handheldWasSelected = True) Then
            If Not (lv2.SelectedItem Is Nothing) Then
                handheldSelected = tvlvDeviceKey(lv2.SelectedItem.Name, NodeKey, areaKEY_remove)
                lv1.SelectKeyItem(handheldSelected, False, False, True)
            End If
        End If
        ' Storing the node key makes a second call for the same node exit early.
        lv1.lKey = NodeKey
    End Sub

    Public Sub ShowInLv(ByVal xNode As System.Windows.Forms.TreeNode, ByVal lv1 As skctrl4.ctrl_lv, ByRef lv2 As skctrl4.ctrl_lv)
        'ruft die entsprechende Dienst Routine auf um den Inhalt in die LV zu zeichen.
        Dim xArr() As String
        Dim nDim As Integer
        Dim xText As String
        Dim Handheld As Integer

        ' Name parts decide the view: one part means the area list, exactly three parts mean one
        ' area, and the third part is read as the handheld number. Any other count raises error
        ' 10001 with the node name and text.
        xArr = Split(xNode.Name, "_", , CompareMethod.Text)
        nDim = UBound(xArr)
        Select Case nDim
            Case 0 ' tvlv-area
                'als Area ohne Handheld.Area
                Show_Areas_lv(xNode.Name, lv1, lv2)
            Case 2 'tvlv-area_FF
                'als Area mit Handheld.Area
                Handheld = valI(xArr(2))
                Show_Area_lv(Handheld, xNode.Name, lv1, lv2)
            Case Else
                xText = ELS4_FCT.using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "AreaCls.ShowInLv", xText)
        End Select
    End Sub

    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        Dim mNode As System.Windows.Forms.TreeNode

        If DisplayUserOnly Then Exit Sub
        If USE_AREA_ZUO = False Then Exit Sub
        ' Image 27 is used both unselected and selected.
        mNode = RootNode.Nodes.Add("tvlv-area", NodeDesc, 27)
        mNode.SelectedImageIndex = 27
        ' A placeholder child makes the node show an expand sign before real children exist.
        mNode.Nodes.Add("tvlv-area_x", "-")
    End Sub

End Class
