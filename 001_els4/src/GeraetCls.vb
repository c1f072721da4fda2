''' <summary>
''' Fills a tree and two list views with device groups and device lists, and sends a selected tree
''' node to the matching view. Language_Init stores the display texts that Class_Init and the Show_
''' methods put on nodes and items, so it has to run first. ShowInLv splits the node name at "_" and
''' uses the number of parts to choose the group overview, one group, or one device. The Show_
''' methods share state through lv1.lKey: the key already shown skips the reload, "tvlv_refresh"
''' forces a reload and restores the selection, and "tvlv_slist" fills lv1 only. lv2 gets the full
''' device list unless its Tag already reads "Key_Devices" and neither USE_AREA_ZUO nor a refresh
''' forces a reload.
''' </summary>
Friend Class GeraetCls

    '*** Members ****************************************************************

    Private GeraeteDesc As String

    ''' <summary>
    ''' These captions, together with GeraeteDesc, are set only by Language_Init and stay Nothing
    ''' until it runs. Class_Init and Show_GeraeteGruppen_lv use them as node and item texts.
    ''' </summary>
    Private ProgrammierGeraeteDesc As String 'v5
    Private AussenstellenDesc As String
    Private OnlineGeraeteDesc As String
    Private OfflineGeraeteDesc As String
    Private AktiveGeraeteDesc As String
    Private InaktiveGeraeteDesc As String
    ''' <summary>
    ''' Format2 receives this as its second argument together with the offline or inactive caption.
    ''' It applies to the X0 list item and to one of the X0/X1 tree nodes.
    ''' </summary>
    Private OhneZuoDesc As String

    '*** Methods ****************************************************************

    Public Sub Language_Init(ByVal GD As String _
                           , ByVal pgGD As String _
                           , ByVal asD As String _
                           , ByVal onlGD As String _
                           , ByVal offGD As String _
                           , ByVal akGD As String _
                           , ByVal inGD As String _
                           , ByVal oZuoD As String)
        'Language Desc Members initialisieren

        GeraeteDesc = GD
        ProgrammierGeraeteDesc = pgGD
        AussenstellenDesc = asD
        OnlineGeraeteDesc = onlGD
        OfflineGeraeteDesc = offGD
        AktiveGeraeteDesc = akGD
        InaktiveGeraeteDesc = inGD
        OhneZuoDesc = oZuoD

    End Sub

    '--------------------------------------------------------------------------------

    Private Function DeviceTyp_Count(ByVal dTyp As String _
                                   , ByRef DbError As Boolean) As Integer
        'Return: Anzahl devices vom Typ DeviceTyp

        Dim TableName As String
        Dim WhereBedingung As String

        TableName = "quadalin.Devices"
        ' dTyp goes into the IN list as it is, so callers pass it already quoted. For example,
        ' "'0A'" gives "where DeviceTyp in ('0A')".
        WhereBedingung = using1S("where DeviceTyp in (#)", dTyp)

        ' DbError is passed through ByRef, so the caller sees a failed count query.
        DeviceTyp_Count = Get_Count(TableName, WhereBedingung, 0, DbError)

    End Function

    ''' <summary>
    ''' Traced outcomes: when AUSSENSTELLEN is off, both flags are False. When an '0A' device
    ''' exists, only ModemOk is True. When only '0B' exists, only ISDN_Ok is True. When neither
    ''' exists, both are True. A database error stops the check with the flags as they stand at that
    ''' point.
    ''' </summary>
    Private Sub CheckModemAndISDN(ByRef ModemOk As Boolean _
                                , ByRef ISDN_Ok As Boolean _
                                , ByRef DbError As Boolean)
        ' prüft ob mindestens ein Modem destations und ISDN-Devs eingetragen sind

        ModemOk = False
        ISDN_Ok = False

        ' Without AUSSENSTELLEN, no query is made.
        If Not AUSSENSTELLEN Then Exit Sub

        ModemOk = (DeviceTyp_Count("'0A'", DbError) > 0)
        ' A found '0A' device or a database error ends the check here, and ISDN_Ok stays False.
        If ModemOk Or DbError Then Exit Sub

        ISDN_Ok = (DeviceTyp_Count("'0B'", DbError) > 0)
        If ISDN_Ok Or DbError Then Exit Sub

        ' This line is reached only when both counts are zero and no error occurred. The caller
        ' then sees ModemOk Or ISDN_Ok as True.
        ModemOk = True
        ISDN_Ok = True

    End Sub

    ''' <summary>
    ''' Builds the group overview in lv1. Each item key has the form "tvlv-geraet_&lt;code&gt;", the
    ''' same form as the tree node names that ShowInLv routes to Show_GeraeteGruppe_lv. After that,
    ''' lv2 gets the list of all devices.
    ''' </summary>
    Private Sub Show_GeraeteGruppen_lv(ByVal lv1 As skctrl4.ctrl_lv _
                                     , ByVal lv2 As skctrl4.ctrl_lv)
        'Gruppen Liste in lv1 und lv2 anzeigen

        Dim ImgIndex As Integer
        Dim DbOk As Boolean
        Dim ModemOk As Boolean
        Dim ISDN_Ok As Boolean
        Dim ItemKey As String
        Dim itm As ListViewItem

        With lv1

            ' DbOk receives the DbError flag of the check. True here therefore means a failed
            ' query, and lv1 is left untouched.
            CheckModemAndISDN(ModemOk, ISDN_Ok, DbOk)
            If DbOk Then Exit Sub

            ' The overview is already shown, so nothing is reloaded.
            If .lKey = "tvlv-geraet" Then Exit Sub

            .Clear(True)
            ' The single column gets the list width as converted by CTwipsX, minus 360, but at
            ' least 1000, converted back with CPixelsX. For example, 4000 gives 3640 and 1200
            ' gives 1000.
            .ColumnHeaders.Add(GeraeteDesc, CPixelsX(MaxI(1000, CTwipsX(.Width) - 20 * 18)))

            ' The programming device group is listed only without USE_AREA_ZUO. With USE_AREA_ZUO,
            ' Class_Init adds no HX node either.
            If Not USE_AREA_ZUO Then

                If OEM_VERSION _
                Or BUT_VERSION _
                Or ACM_VERSION _
                Or PRO_VERSION Then ImgIndex = 40 _
                Else ImgIndex = 4

                ItemKey = "tvlv-geraet_HX"
                itm = .ListItems.Add(ItemKey _
                                   , ProgrammierGeraeteDesc _
                                   , ImgIndex)
                itm.Selected = False

            End If

            ' The outstation group (key suffix MX) is shown when CheckModemAndISDN has set either
            ' flag.
            If ModemOk Or ISDN_Ok Then
                ItemKey = "tvlv-geraet_MX"
                itm = .ListItems.Add(ItemKey _
                                   , AussenstellenDesc _
                                   , 17)
            End If

            ' The X1 item requires ELSDB_ONLINE1. ELSLINE_ONLINE2 only chooses its caption, online
            ' or active.
            If ELSDB_ONLINE1 Then
                ItemKey = "tvlv-geraet_X1"
                If ELSLINE_ONLINE2 Then
                    itm = .ListItems.Add(ItemKey _
                                       , OnlineGeraeteDesc _
                                       , 29)
                Else
                    itm = .ListItems.Add(ItemKey _
                                       , AktiveGeraeteDesc _
                                       , 29)
                End If
            End If
            ' The X0 item is always added. Its caption is offline or inactive, each combined with
            ' OhneZuoDesc through Format2.
            ItemKey = "tvlv-geraet_X0"
            If ELSLINE_ONLINE2 Then
                itm = .ListItems.Add(ItemKey _
                                   , Format2(OfflineGeraeteDesc, OhneZuoDesc) _
                                   , 30)
            Else
                itm = .ListItems.Add(ItemKey _
                                   , Format2(InaktiveGeraeteDesc, OhneZuoDesc) _
                                   , 30)
            End If

        End With
        itm = Nothing

        ' For a short list only lv1 is filled. lKey keeps "tvlv_slist", so the next call builds
        ' the overview again.
        If lv1.lKey = "tvlv_slist" Then Exit Sub

        ' lv2 is reloaded with all devices (-1) unless its Tag "Key_Devices" shows it already
        ' holds them. USE_AREA_ZUO or a refresh forces the reload anyway. On this path the refresh
        ' argument is always False.
        If USE_AREA_ZUO _
        Or lv1.lKey = "tvlv_refresh" _
        Or CType(lv2.Tag, String) <> "Key_Devices" Then

            If Not DEVICE1.Get_Devices_lv2(-1, lv2, False) Then Exit Sub
        End If

        ' Recording the key makes the next call for the same node return at once.
        lv1.lKey = "tvlv-geraet"
    End Sub

    ''' <summary>
    ''' Lists the devices of one group in lv1: HX programming devices, MX outstations, or X1/X0
    ''' online and offline devices. Unless only a short list is wanted, lv2 also gets the full
    ''' device list.
    ''' </summary>
    Private Sub Show_GeraeteGruppe_lv(ByVal DeviceTyp As String _
                                    , ByVal NodeKey As String _
                                    , ByVal lv1 As skctrl4.ctrl_lv _
                                    , ByVal lv2 As skctrl4.ctrl_lv)
        'Geraete Liste in lv1 und lv2 anzeigen

        Dim DbOk As Boolean
        Dim DoRefresh As Boolean
        Dim IsSlist As Boolean
        Dim ItemKey As String

        ' This is read before lKey is overwritten. Because "tvlv_refresh" never equals a node key,
        ' a refresh always passes the next check.
        DoRefresh = (lv1.lKey = "tvlv_refresh")

        If lv1.lKey = NodeKey Then Exit Sub

        IsSlist = (lv1.lKey = "tvlv_slist")
        ' lv2 is emptied first only under the same condition that reloads it further down.
        If Not IsSlist Then
            If USE_AREA_ZUO _
            Or DoRefresh _
            Or CType(lv2.Tag, String) <> "Key_Devices" Then

                lv2.Clear(False)
                lv2.Refresh()
            End If
        End If

        Select Case DeviceTyp
            Case "HX", "MX"

                ' The HX code list starts with six quoted codes and gets five more appended
                ' through AddHk and AddByComma. MX uses '0A' and '0B', the same codes that
                ' CheckModemAndISDN counts.
                If DeviceTyp = "HX" Then
                    DeviceTyp = AddByComma("'04','05','06','07','08','09'", AddHk("0E"))  'PENTAGON handheld,xTag,üTag,TmeV
                    DeviceTyp = AddByComma(DeviceTyp, AddHk("31")) 'PENTAGONHH(1-24), 10-BGrenzHH
                    DeviceTyp = AddByComma(DeviceTyp, AddHk("33")) 'PENTAGON BKT
                    DeviceTyp = AddByComma(DeviceTyp, AddHk("35")) 'PENTAGON PtgOff
                    DeviceTyp = AddByComma(DeviceTyp, AddHk("3D"))
                Else
                    DeviceTyp = "'0A','0B'"
                End If

                ' A False result from the loader ends the method, so lKey keeps its old value and
                ' the next call tries again.
                If Not HANDHELD1.Get_HandheldsShort_lv1(DeviceTyp _
                                                      , NodeKey _
                                                      , lv1) Then Exit Sub

            Case "X1", "X0"

                ' (DeviceTyp = "X0") passes True for the offline or inactive group and False for
                ' X1.
                If Not ONLINE.Get_OnOrOfflineDevicesShort_lv1(NodeKey _
                                                            , (DeviceTyp = "X0") _
                                                            , lv1) Then Exit Sub
        End Select

        ' A short list needs lv1 only, so lKey is not updated.
        If IsSlist Then Exit Sub

        If USE_AREA_ZUO _
        Or DoRefresh _
        Or CType(lv2.Tag, String) <> "Key_Devices" Then

            If Not DEVICE1.Get_Devices_lv2(-1, lv2, DoRefresh) Then Exit Sub
        End If

        ' After a refresh, the device still selected in lv2 is looked up in lv1 through
        ' tvlvDeviceKey under this node key, so both views stay on the same device.
        If DoRefresh Then
            If Not lv2.SelectedItem Is Nothing Then
                ItemKey = tvlvDeviceKey(lv2.SelectedItem.Name, NodeKey, DbOk)
                lv1.SelectKeyItem(ItemKey, False, False, True)
            End If
        End If

        lv1.lKey = NodeKey
    End Sub

    ''' <summary>
    ''' Shows one device's entries in lv1. NodeKey has three or four "_"-separated parts. When
    ''' SearchInLv2 is True, the third and fourth parts build the lv2 key
    ''' "D-&lt;part3&gt;-&lt;part4&gt;", and that item is selected in lv2.
    ''' </summary>
    Private Sub Show_Geraete_lv(ByVal DeviceNr As Integer _
                              , ByVal NodeKey As String _
                              , ByVal SearchInLv2 As Boolean _
                              , ByVal lv1 As skctrl4.ctrl_lv _
                              , ByRef lv2 As skctrl4.ctrl_lv)
        'Geraete Liste in lv1 und lv2 anzeigen

        Dim DbOk As Boolean
        Dim DoRefresh As Boolean
        Dim tsArr() As String
        Dim ItemKey As String

        DoRefresh = (lv1.lKey = "tvlv_refresh")

        ' When the node is already shown, loading is skipped, but the selection step below still
        ' runs.
        If lv1.lKey = NodeKey Then GoTo SearchDevice 'bereits gezeigt

        If Not HANDHELD1.Get_Handheld_DevicesShort_lv1(DeviceNr, NodeKey, lv1) Then
            Exit Sub
        End If

        ' lv2 follows the same reload rule as in Show_GeraeteGruppe_lv and is not touched for a
        ' short list.
        If lv1.lKey <> "tvlv_slist" Then

            If USE_AREA_ZUO _
                     Or DoRefresh _
                     Or CType(lv2.Tag, String) <> "Key_Devices" Then

                If Not DEVICE1.Get_Devices_lv2(-1, lv2, DoRefresh) Then Exit Sub
            End If
        End If

SearchDevice:
        If SearchInLv2 Then
            ' For example, NodeKey "a_b_12_7" gives tsArr(2)="12", tsArr(3)="7" and the key
            ' "D-12-7". Only the four-part call from ShowInLv can pass SearchInLv2 True, so
            ' tsArr(3) exists here.
            tsArr = Split(NodeKey, "_")
            ItemKey = using2S("D-#-#", tsArr(2), tsArr(3))
            lv2.SelectKeyItem(ItemKey, False, False, True)
        Else
            If DoRefresh Then
                If Not lv2.SelectedItem Is Nothing Then
                    ItemKey = tvlvDeviceKey(lv2.SelectedItem.Name, NodeKey, DbOk)
                    lv1.SelectKeyItem(ItemKey, False, False, True)
                End If
            End If
        End If

        ' lKey is also set after the shortcut jump, so it always ends as this node key.
        lv1.lKey = NodeKey

    End Sub

    ''' <summary>
    ''' Routes a tree node by the number of "_" in its name. No "_" shows the group overview and one
    ''' shows a group. Two or three show a single device whose number is the last part; for example,
    ''' "tvlv-geraet_HX_12" gives DeviceNr 12. Deeper names raise error 10001 with the node name and
    ''' text.
    ''' </summary>
    Public Sub ShowInLv(ByVal xNode As TreeNode _
                      , ByVal SearchInLv2 As Boolean _
                      , ByVal lv1 As skctrl4.ctrl_lv _
                      , ByRef lv2 As skctrl4.ctrl_lv)
        'Geraet-/Handheld-Device Liste im in lv1 Listview anzeigen

        Dim DeviceNr As Integer
        Dim TsArr() As String
        Dim iUBnd As Integer
        Dim dMsg As String

        TsArr = Split(xNode.Name, "_")
        iUBnd = UBound(TsArr)

        Select Case iUBnd
            Case 0
                Show_GeraeteGruppen_lv(lv1, lv2)
            Case 1
                Show_GeraeteGruppe_lv(TsArr(1), xNode.Name, lv1, lv2)
            Case 2
                DeviceNr = valI(TsArr(2))
                Show_Geraete_lv(DeviceNr, xNode.Name, False, lv1, lv2)
            Case 3 '.../Handheld/m_um/TreeviewDeviceNr
                DeviceNr = valI(TsArr(3))
                Show_Geraete_lv(DeviceNr, xNode.Name, SearchInLv2, lv1, lv2)
            Case Else
                dMsg = using2S("Unknown Node.Key: ""#"" in ""#"".!" _
                             , xNode.Name _
                             , xNode.Text)
                Err.Raise(10001 _
                        , "GeraetCls.ShowInLv" _
                        , dMsg)
        End Select

    End Sub

    '*** Members ****************************************************************

    Public Sub Class_Init(ByVal RootNode As TreeNode)
        'Class Init für TVLV_FCT Menu Einträge nach dem Start


        If USER1.DisplayUserOnly Then Exit Sub


        ' These declarations come after the DisplayUserOnly check, which leaves RootNode without
        ' device nodes for such users.
        Dim ImgIndex As Integer
        Dim tvNode As TreeNode
        Dim key As String

        ' With USE_AREA_ZUO, the groups become top-level nodes of RootNode: MX only with
        ' AUSSENSTELLEN, then X1 and X0. Otherwise a single "tvlv-geraet" node is added, and its
        ' groups appear in the list view through Show_GeraeteGruppen_lv.
        If USE_AREA_ZUO Then

            If AUSSENSTELLEN Then
                key = "tvlv-geraet_MX"
                tvNode = RootNode.Nodes.Add(key, AussenstellenDesc, 17)
                tvNode.SelectedImageIndex = 17
                ' The "-" child gives the node a child entry, so the tree shows it as expandable.
                tvNode.Nodes.Add(key & "_x", "-")
            End If

            If V10_VERSION _
            Or OEM_VERSION _
            Or BUT_VERSION _
            Or ACM_VERSION _
            Or PRO_VERSION Then ImgIndex = 37 _
            Else ImgIndex = 30

            ' ELSLINE_ONLINE2 chooses the captions. When it is on, X1 is online with OhneZuoDesc
            ' and X0 is offline; when it is off, X1 is active and X0 is inactive with OhneZuoDesc.
            If ELSLINE_ONLINE2 Then

                key = "tvlv-geraet_X1"
                tvNode = RootNode.Nodes.Add(key, _
                                            Format2(OnlineGeraeteDesc, OhneZuoDesc), _
                                            29)
                tvNode.SelectedImageIndex = 29

                key = "tvlv-geraet_X0"
                tvNode = RootNode.Nodes.Add(key, _
                                            OfflineGeraeteDesc, _
                                            ImgIndex)
                tvNode.SelectedImageIndex = ImgIndex
            Else

                key = "tvlv-geraet_X1"
                tvNode = RootNode.Nodes.Add(key, _
                                            AktiveGeraeteDesc, _
                                            29)
                tvNode.SelectedImageIndex = 29

                key = "tvlv-geraet_X0"
                tvNode = RootNode.Nodes.Add(key, _
                                            Format2(InaktiveGeraeteDesc, OhneZuoDesc), _
                                            ImgIndex)
                tvNode.SelectedImageIndex = ImgIndex
            End If

        Else
            tvNode = RootNode.Nodes.Add("tvlv-geraet", GeraeteDesc, 31)
            tvNode.SelectedImageIndex = 31
            tvNode.Nodes.Add("tvlv-geraet_x", "-")
        End If

    End Sub
End Class
