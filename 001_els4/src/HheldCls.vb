''' <summary>
''' Shows the handheld list in two list views for the single "tvlv-hheld" tree node. ShowInLv
''' accepts only a node name without "_". Show_Handhelds_lv fills lv1 with a short list for a fixed
''' set of device type codes and lv2 through Get_HandheldsOrAreas_lv2. It uses lv1.lKey to skip
''' repeat loads, to reselect after "tvlv_refresh", and to stop after lv1 on "tvlv_slist".
''' Class_Init adds the node only with USE_AREA_ZUO, and under PentagonOnly it also requires
''' XXX_ACM_LESER.
''' </summary>
Friend Class HheldCls

    '*** Methods ****************************************************************

    Private Sub Show_Handhelds_lv(ByVal NodeKey As String _
                                , ByVal lv1 As skctrl4.ctrl_lv _
                                , ByVal lv2 As skctrl4.ctrl_lv)
        'Handelds/Sammelstellen Liste in lv1 und lv2 anzeigen

        Dim DbOk As Boolean
        Dim DeviceTyp As String
        Dim dkey As String
        Dim DoRefresh As Boolean

        DoRefresh = (lv1.lKey = "tvlv_refresh")

        If lv1.lKey = "tvlv-hheld" Then Exit Sub 'bereits gezeigt

        ' This is the same code list as the HX group in GeraetCls, but without the "3D" code.
        DeviceTyp = AddByComma("'04','05','06','07','08','09'", AddHk("0E"))  'PENTAGON handheld,xTag,üTag,TmeV
        DeviceTyp = AddByComma(DeviceTyp, AddHk("31")) 'PENTAGONHH(1-24), 10-BGrenzHH
        DeviceTyp = AddByComma(DeviceTyp, AddHk("33")) 'PENTAGON BKT
        DeviceTyp = AddByComma(DeviceTyp, AddHk("35")) 'PENTAGON PtgOff

        If Not HANDHELD1.Get_HandheldsShort_lv1(DeviceTyp, NodeKey, lv1) Then Exit Sub

        ' A short list needs lv1 only. Setting lKey here makes the next call return at once
        ' without filling lv2.
        If lv1.lKey = "tvlv_slist" Then
            lv1.lKey = "tvlv-hheld"
            Exit Sub
        End If

        If Not HANDHELD1.Get_HandheldsOrAreas_lv2(-1, lv2, DoRefresh) Then Exit Sub

        If DoRefresh Then
            If Not lv2.SelectedItem Is Nothing Then
                ' After a refresh, the selected lv2 item is mapped through tvlvDeviceKey under the
                ' fixed key "tvlv-hheld" and selected in lv1.
                dkey = tvlvDeviceKey(lv2.SelectedItem.Name, "tvlv-hheld", DbOk)
                lv1.SelectKeyItem(dkey, False, False, True)
            End If
        End If

        lv1.lKey = "tvlv-hheld"

    End Sub

    Public Sub ShowInLv(ByVal xNode As TreeNode _
                      , ByVal lv1 As skctrl4.ctrl_lv _
                      , ByRef lv2 As skctrl4.ctrl_lv)
        'Handheld Liste oder Sammelstelle im lv1 Listview anzeigen


        Dim TsArr() As String
        Dim iUBnd As Integer
        Dim dMsg As String

        TsArr = Split(xNode.Name, "_")

        iUBnd = UBound(TsArr)

        Select Case iUBnd
            Case 0
                Show_Handhelds_lv(xNode.Name, lv1, lv2)
            Case Else
                dMsg = using2S("Unknown Node.Key: ""#"" in ""#"".!" _
                             , xNode.Name _
                             , xNode.Text)
                Err.Raise(10001 _
                        , "HheldCls.ShowInLv" _
                        , dMsg)
        End Select

    End Sub

    '*** Members ****************************************************************

    Public Sub Class_Init(ByVal RootNode As TreeNode _
                        , ByVal NodeDesc As String)
        'Class Variablen initialisieren

        If USER1.DisplayUserOnly Then Exit Sub

        If Not USE_AREA_ZUO Then Exit Sub

        If PentagonOnly Then
            If Not XXX_ACM_LESER Then Exit Sub
        End If


        Dim ImgIndex As Integer

        ' The image index is chosen by the same product flags as the HX item in GeraetCls.
        If OEM_VERSION _
        Or BUT_VERSION _
        Or ACM_VERSION _
        Or PRO_VERSION Then ImgIndex = 40 _
        Else ImgIndex = 4

        Dim tvNode As TreeNode
        tvNode = RootNode.Nodes.Add("tvlv-hheld", NodeDesc, ImgIndex)
        tvNode.SelectedImageIndex = ImgIndex

    End Sub


End Class
