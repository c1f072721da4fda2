' Event handlers and helpers for the form els4F that keep lv1, lv2 and tv1 in step and run the
' menu commands. A click in lv2 first rebuilds SelectedKey. It then branches on lv2.Tag to derive
' the matching key and set the edit mode, and may expand or select tv1 nodes. It finishes by
' selecting either the matching lv1 items (through BuildLv1Key and SelectInLv1) or a tv1 child.
' Most menu handlers share one guard: a nonzero MousePointer means work is already running, so the
' handler beeps and returns; otherwise it sets the pointer, does its work and puts it back to 0.
' Device lookups report failure through a DbError flag that every caller checks before going on.
#Region "Imports"

Imports skCtrl4.modErr
Imports skCtrl4.modTypes
Imports System.ComponentModel
Imports skCtrl4.ctrl_tv
Imports skCtrl4.ctrl_lv
Imports skCtrl4.modCtrl
Imports skWComm4.modWinsock
Imports sknetconf4.netConf
Imports skCtrl4.modMdiF
Imports skCtrl4.ctrl_smon
Imports skCtrl4.ctrl_sbar
#End Region

Partial Friend Class els4F
    Inherits System.Windows.Forms.Form

'°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°[13.01.10]°°°°

'°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
'°°°°°
'°°°°°
'°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
#Region "lv1"
'°°°°°
    Private Function BuildLv1Key(ByVal SplitKey() As String,
                                 ByVal xKey As String,
                                 ByVal DoEditMode As Boolean, ByRef DbError As Boolean) As String
        ' Maps an lv2 item key, already split on "-", to the matching lv1 key by passing the full
        ' key to the TVLV_FCT helper chosen by the first segment. An unrecognised segment beeps
        ' and returns the empty string. Helpers that take DbError can set it, and callers must
        ' test it before using the result.
        Dim xRet As String = ""               'return value
        Select Case SplitKey(0)
        Case "D"
            xRet = TVLV_FCT.tvlvDeviceKey(xKey, lv1.lKey, DbError)
        Case "G"
            xRet = TVLV_FCT.tvlvGruppeKey(xKey)
        Case "S"
            ' An "S" key alone does not say which helper applies, so lv2.Tag decides: the two
            ' stamm tags use tvlvStammKey, "Key_Sommerzeit" uses tvlvSzeitKey, and any other tag
            ' beeps and leaves the result empty.
            Select Case CStr(lv2.Tag)
            Case "Key_Stamms", _
                 "Key_SelStamms"
                xRet = TVLV_FCT.tvlvStammKey(xKey, DbError)

            Case "Key_Sommerzeit"
                xRet = TVLV_FCT.tvlvSzeitKey(xKey)

            Case Else
                BeepZ()
            End Select
        Case "FTKL"
            xRet = TVLV_FCT.tvlvFTagKlKey(xKey)

        Case "FTAG"
            xRet = TVLV_FCT.tvlvFtagKey(xKey, DbError)

        Case "U"
            xRet = TVLV_FCT.tvlvUserKey(xKey)

        Case "Z"
            xRet = TVLV_FCT.tvlvZzoneKey(xKey)

        Case "LINE"
            xRet = TVLV_FCT.tvlvLineKey(xKey)

        Case "STYP"
            xRet = TVLV_FCT.tvlvTransponderKey(xKey)

        Case Else
            BeepZ()
        End Select
        Return xRet
    End Function
'°°°°°
    Private Sub SelectInLv1()
        ' Mirrors the selection in lv2 onto lv1. With no selected lv2 item there is nothing to
        ' map, so it returns before the error handler is even armed.
        If lv2.SelectedItem Is Nothing Then Return

On Error GoTo SelectInLv1_Error                              'SUB [SelectInLv1]

        Dim lv1SelectMode As Boolean                         'Boolean [lv1 SelectMode]
        Dim DbError As Boolean                               'Boolean [DbError]
        Dim xLvKey1 As String                                'String [xLvKey1]
        Dim SelectMode As Boolean                            'Boolean [SelectMode]
        Dim lv2MultiSelect As Boolean                        'Boolean [lv2MultiSelect]
        Dim lv2tf_changed As Boolean                         'Boolean [lv2tf changed]
        Dim xm As Boolean                                    'Boolean [xm]
        Dim iSelCnt As Integer                               'Integer [iSelCnt]
        Dim index As Integer                                 'Integer [index]
        Dim lv2litem As ListViewItem                         'ListViewItem [lv2litem]
        Dim tv2SplitKey() As String                          'String() [tv2SplitKey]
        Dim x As String                                      'String [x]
        Dim xKey As String                                   'String [xKey]
        Dim Key1 As String                                   'String [Key1]

        Key1 = lv2.SelectedItem.Name
        tv2SplitKey = Split(Key1, "-", -1, CompareMethod.Text)
        ' SelectMode is the inverse of the Selected flag of lv2.SelectedItem, and it is the state
        ' handed to SelectKeyItem for the primary key at the end.
        SelectMode = Not lv2.SelectedItem.Selected
        ' Nothing in this method assigns lv1SelectMode, so any True value it carries comes through
        ' this call.
        lv2MultiSelect = IsMultiSelect_lv12(lv2, lv1SelectMode)
        If Not lv1SelectMode Then
            ' ShiftSelected is read only when lv1 is not in select-all mode; when True, xm sends
            ' the code through the per-item loop below.
            xm = lv2.ShiftSelected
        End If
        xLvKey1 = BuildLv1Key(tv2SplitKey, Key1, True, DbError)
        ' A database error during the key lookup ends the method before lv1 is touched.
        If DbError Then Return
        xKey = xLvKey1
' Re-entry point for the retry at the bottom. On that pass xm is True, so the per-item branch runs
' and the final check cannot jump back a second time.
Select1:
        If lv1SelectMode Then
            lv1.SelectAll()
        ElseIf xm Then
            ' Each lv2 selected item whose lv1 key differs from the primary key counts up iSelCnt,
            ' and (iSelCnt > 1) becomes the third SelectKeyItem argument. For selected items A, B
            ' and C where A maps to xKey, B goes with False (count 1) and C goes with True (count
            ' 2).
            iSelCnt = 0
            For index = 0 To lv2.SelectCount - 1
                lv2litem = lv2.SelectedItems(index)
                Key1 = lv2litem.Name
                tv2SplitKey = Split(Key1, "-", -1, CompareMethod.Text)
                x = BuildLv1Key(tv2SplitKey, Key1, False, DbError)
                If DbError Then Return
                If x <> xKey Then
                    incrI(iSelCnt, 1)
                    lv2tf_changed = lv2litem.Selected
                    ' Each item is passed the inverse of its own Selected flag, the same rule
                    ' SelectMode applies to the primary item.
                    lv1.SelectKeyItem(x, Not lv2tf_changed, (iSelCnt > 1), False)
                End If
            Next
            lv2litem = Nothing
        End If
        ' The primary key is applied last, after any other keys from the branch above, with
        ' lv2MultiSelect and a final True.
        lv1.SelectKeyItem(xKey, SelectMode, lv2MultiSelect, True)

        ' In the plain single-item path, if lv1 ends up with a different number of selected items
        ' than lv2 and tv1 is not on "tvlv-root", the whole selection is redone once through the
        ' per-item branch.
        If Not (lv1SelectMode Or xm) Then
            If lv2.SelectCount <> lv1.SelectCount Then
                If tv1.SelectedNode.Name <> "tvlv-root" Then
                    xm = True
                    GoTo Select1
                End If
            End If
        End If
SelectInLv1_Exit:
        Return

'Error Handler for SUB [els4F SelectInLv1]
SelectInLv1_Error:
        ' Any runtime error in the body lands here, is shown through MsgBoxDbg with its
        ' description, and then resumes at the normal exit.
        MsgBoxDbg(
            "Error in function: SelectInLv1()" + vbCrLf + _
            Err().Description, _
             MsgBoxStyle.Exclamation, "")
        Resume SelectInLv1_Exit
    End Sub
'°°°°°
    Private Sub lv1_MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) _
    Handles lv1.MouseDownX
        ' Only records in lv1RightButton whether the button value was 2; nothing else happens on
        ' mouse down.
        lv1RightButton = (Button = 2)
    End Sub
'°°°°°
    Private Sub lv1_xStartDrag(ByRef DragIsOk As Boolean) Handles lv1.xStartDrag
        ' Decides whether dragging the selected lv1 item may start. DragIsOk is only ever set to
        ' True here, so key types that match no case leave the caller's value as it was.
        Dim SplitKey As String                               'String [SplitKey]
        Dim xType As String                                  'String [xType]
        Dim lv1litem As ListViewItem                         'ListViewItem [lv1litem]

        lv1litem = lv1.SelectedItem
        If lv1litem Is Nothing Then Return
        If DO_DEBUGMODE Then
            sb2.Items(5).Text = " " + lv1litem.Name + " "
        End If

        ' Segment 0 of the item name picks the item kind, and for each kind a different segment
        ' must be non-empty before dragging is allowed.
        SplitKey = TVLV_FCT.tvlv_SplitX(lv1litem.Name, 0)

        Select Case SplitKey
        '°°°°°°°°
        Case "tvlv-geraet"
            xType = TVLV_FCT.tvlv_SplitX(lv1litem.Name, 1)
            Select Case xType
            ' Devices of kind "HX" or "MX" need segment 5, while "X0" and "X1" need segment 3. Any
            ' other device type never enables dragging.
            Case "HX", "MX"
                If TVLV_FCT.tvlv_SplitX(lv1litem.Name, 5) <> "" Then
                    DragIsOk = True
                End If
            Case "X0", "X1"
                If TVLV_FCT.tvlv_SplitX(lv1litem.Name, 3) <> "" Then
                    DragIsOk = True
                End If
            End Select
        '°°°°°°°°
        Case "tvlv-area"
            If TVLV_FCT.tvlv_SplitX(lv1litem.Name, 4) <> "" Then
                DragIsOk = True
            End If
        '°°°°°°°°
        Case "tvlv-trspndr"
            If TVLV_FCT.tvlv_SplitX(lv1litem.Name, 2) <> "" Then
                DragIsOk = True
            End If
        '°°°°°°°°
        End Select
    End Sub
'°°°°°
    Private Sub lv1_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv1.xStartFind
        ' A new search (not FindNext) clears the selection in both lv1 and lv2 first, so only the
        ' hit found by Find_lv stays selected. findlvF_loaded is reported back as True in both
        ' cases.
        If Not FindNext Then
            lv1.UnSelectAll()
            lv2.UnSelectAll()
        End If
        TVLV_FCT.Find_lv(Me, f1, lv1, FindNext)
        findlvF_loaded = True
    End Sub
#End Region

#Region "lv2"
'°°°°°
    Private Sub lv2X_Click()
        ' Main click logic for lv2. It derives lvKey from the clicked item according to lv2.Tag,
        ' sets the edit mode, and may expand or select tv1 nodes. It then either selects the
        ' matching tv1 child or mirrors the selection into lv1, and finally calls
        ' EnableEditDalbevio.
        Dim xNode As System.Windows.Forms.TreeNode
        Dim xStatus As Integer                               'Integer [xStatus]
        Dim xDeviceNr As Integer                             'Integer [geraetenummer]
        Dim Split_KEY() As String                            'String() [Split_KEY]
        Dim lvSelecAll As Boolean                            'Boolean [lvSelecAll]
        Dim lvKey As String                                  'String [lvKey]
        Dim NodeKey As String                                'String [NodeKey]
        Dim DbError As Boolean                               'Boolean [DbError]
        Dim DeviceZuordnung As CONSTS.ZuoDeviceType          'CONSTS->Zuo-Geraet

        ' DeviceZuordnung must be initialised before Get_Device_Zuordnung fills it in the device
        ' branch further down.
        DeviceZuordnung.Initialize()

        '.....[10.09.09]<<<<<<<<<<<<<<<<<<<<<<<<<
        BuildSelectedKey_lv2()
        ' When BuildSelectedKey_lv2 leaves SelectedKey empty, only the lv1 selection is synced.
        ' The Tag dispatch, the tree updates and EnableEditDalbevio are all skipped.
        If SelectedKey = "" Then
            SelectInLv1()
            Return
        End If
        '.....[10.09.09]>>>>>>>>>>>>>>>>>>>>>>>>>

        If lv2.SelectedItem Is Nothing Then Return
        NodeKey = lv2.SelectedItem.Name
        Split_KEY = Split(NodeKey, "-", -1, CompareMethod.Text)
        ' lvSelecAll stays True unless the device branch finds a parent node with children. It
        ' chooses between SelectInLv1 and the child search after the Select.
        lvSelecAll = True                       'multiselect in lv1

        Select Case CStr(lv2.Tag)
        '°°
        Case "Key_Zeitzonen"
            lvKey = TVLV_FCT.tvlvZzoneKey(NodeKey)
            DoEditModeAll()
        '°°
        Case "Key_Lines"
            lvKey = TVLV_FCT.tvlvLineKey(NodeKey)
            DoEditModeAll()
        '°°
        Case "Key_Handhelds"
            lvKey = TVLV_FCT.tvlvHheldKey(NodeKey)
            DoEditModeAll()
        '°°
        Case "Key_Areas"
            lvKey = TVLV_FCT.tvlvAreaKey(NodeKey)
            DoEditModeAll()
            ' If the area parent is expanded but has no child named lvKey, it is collapsed and
            ' expanded again. A collapsed parent is left alone.
            xNode = tv1.FindNode("tvlv-area")
            If xNode IsNot Nothing Then
                If xNode.IsExpanded Then
                    If Not tv1.NodeExists(lvKey) Then
                        NodeUnExpand(xNode)
                        NodeExpand(xNode)
                    End If
                End If
            End If
        '°°
        Case "Key_Area_Devices"
            ' The key is the selected tv1 node name joined with segments 1 and 2 by "_". For
            ' example, item "D-0A-12" under node "tvlv-area" gives "tvlv-area_0A_12".
            lvKey = tv1.SelectedNode.Name + "_" + Split_KEY(1) + "_" + Split_KEY(2)
            DoEditModeAll()
        '°°
        Case "Key_Devices"              'Geraete lvitemkey: <Kls>-<Typ>-<Nr>
            ' A lookup error ends the click here, before the edit mode is changed.
            lvKey = TVLV_FCT.tvlvDeviceKey(NodeKey, lv1.lKey, DbError)
            If DbError Then Return
            DoEditModeAll()
            xNode = tv1.FindNode("tvlv-geraet")
            If xNode IsNot Nothing Then
                NodeExpand(xNode)
                Select Case Split_KEY(1)
                ' Several raw type codes are folded into "HX" or "MX" so that the next Select
                ' treats them like those two kinds. Codes not listed keep their value and go to
                ' the Case Else path.
                Case "04", "05", "06", "07", "08", "09"          'Stationen
                    Split_KEY(1) = "HX"
                Case "0A", "0B"
                    Split_KEY(1) = "MX"
                Case "0E", "31", "33", "35", "3D"        'mit Parameter 5 = HX
                    Split_KEY(1) = "HX"
                End Select
                '°°>>
                Select Case Split_KEY(1)
                '°°°°°°°°
                Case "HX", "MX"         'Baum "tvlv-geraet_HX" oder "tvlv-geraet_MX"
                    lv1.UnSelectAll()
                    NodeKey = "tvlv-geraet_" + Split_KEY(1)
                    xNode = tv1.FindNode(NodeKey)
                    If xNode IsNot Nothing Then
                        NodeExpand(xNode)
                        tv1.NodeSelect(xNode)
                        '°°°°°°°°°°°°[19.09.06]
                        If xNode.GetNodeCount(False) > 0 Then       'keine Netzwerkkarte oder kein Modem
                            ' When the parent has child nodes, the child is picked by the search
                            ' loop after the Select. Clearing lvSelecAll routes there, and xNode
                            ' is left on this parent for that loop.
                            lvSelecAll = False
                        Else                                        'Modem oder Netzwerk
                            tv1X_Click(False, True)
                        End If
                    End If
                '°°°°°°°°
                Case Else
                    ' Segment 2 is the device number. Its assignment record decides which tv1
                    ' parent node holds the device.
                    xDeviceNr = valI(Split_KEY(2))
                    HANDHELD1.Get_Device_Zuordnung(xDeviceNr, DeviceZuordnung, DbError)
                    If DbError Then Return
                    ' A positive DeviceNr means an assignment record was found. The parent is then
                    ' "tvlv-geraet_MX" for a modem, "tvlv-area" for an area, and "tvlv-geraet_HX"
                    ' otherwise.
                    If DeviceZuordnung.DeviceNr > 0 Then
                        'Station
                        If DeviceZuordnung.IsModem Then
                            NodeKey = "tvlv-geraet_MX"
                        ElseIf DeviceZuordnung.IsArea Then
                            NodeKey = "tvlv-area"
                        Else
                            NodeKey = "tvlv-geraet_HX"
                        End If
                        xNode = tv1.FindNode(NodeKey)
                        If xNode IsNot Nothing Then
                            NodeExpand(xNode)
                            tv1.NodeSelect(xNode)
                            ' The child key appends the type value and number, so type value T
                            ' with DeviceNr 7 under the HX parent becomes "tvlv-geraet_HX_T_7".
                            NodeKey = NodeKey + "_" + DeviceZuordnung.DeviceTyp.Value + "_" + CStr(DeviceZuordnung.DeviceNr)
                            xNode = tv1.FindNode(NodeKey)
                            If xNode IsNot Nothing Then
                                tv1.NodeSelect(xNode)
                                tv1X_Click(False, True)
                            End If
                        End If

                    Else
                        'Leser
                        xStatus = DEVICE1.Get_Device_Status(xDeviceNr, DbError)
                        If DbError Then Return
                        ' Without an assignment record, only the device status matters: status 0
                        ' selects "tvlv-geraet_X0" and any other value selects "tvlv-geraet_X1".
                        If xStatus = 0 Then
                            NodeKey = "tvlv-geraet_X0"
                        Else
                            NodeKey = "tvlv-geraet_X1"
                        End If
                        xNode = tv1.FindNode(NodeKey)
                        If xNode IsNot Nothing Then
                            tv1.NodeSelect(xNode)
                            tv1X_Click(False, True)
                        End If
                    End If
                End Select
                '°°>
            End If
        '°°
        Case "Key_Gruppen"
            lvKey = TVLV_FCT.tvlvGruppeKey(NodeKey)
            DoEditModeAll()
        '°°
        Case "Key_Group_Devices"
            ' Built the same way as area devices: the selected tv1 node name joined with segments
            ' 1 and 2 by "_".
            lvKey = tv1.SelectedNode.Name + "_" + Split_KEY(1) + "_" + Split_KEY(2)
            DoEditModeAll()
        '°°
        Case "Key_Users"
            lvKey = TVLV_FCT.tvlvUserKey(NodeKey)
            DoEditModeAll()
        '°°
        Case "Key_FTagKalender"
            lvKey = TVLV_FCT.tvlvFTagKlKey(NodeKey)
            DoEditModeAll()
        '°°
        Case "Key_Feiertage"
            lvKey = TVLV_FCT.tvlvFtagKey(NodeKey, DbError)
            If DbError Then Return
            DoEditModeAll()
        '°°
        Case "Key_Sommerzeit"
            lvKey = TVLV_FCT.tvlvSzeitKey(NodeKey)
            DoEditModeAll()

        '°°
        Case "Key_Stamms",
             "Key_SelStamms"
            Dim lv2_is_focused As Boolean
            Dim lv2_enable_changed As Boolean
            ' Stamm entries also adjust menu visibility and move tv1 to the transponder type of
            ' the clicked entry.
            lvKey = TVLV_FCT.tvlvStammKey(NodeKey, DbError)
            If DbError Then Return
            DoEditModeAll()
            If mEdit_PrintForm.Enabled Then
                mEditXx_Visible(mEdit_x2) = True
                mEditX_Visible(mEdit_PrintForm) = True
            End If
            If mEdit_PrintCSV.Enabled Then
                ' The CSV entries are shown only when lv1 or lv2 has more than one selected item.
                ' With lv1 at 1 and lv2 at 3, the If yields 1, so the entries become visible; with
                ' both at 1 or less it yields 0 and hides them.
                lv2_enable_changed = CBool(If(lv1.SelectCount <= 1 AndAlso
                                              lv2.SelectCount <= 1, 0, 1))
                mEditXx_Visible(mEdit_x7) = lv2_enable_changed
                mEditX_Visible(mEdit_PrintCSV) = lv2_enable_changed
            End If

            '....[02.07.09]<<<<<<<<<<<<<<<<<<<<<<<<
            xNode = tv1.FindNode("tvlv-trspndr")
            ' lv2's focus is captured before any tv1 selection, because selecting nodes can move
            ' focus to tv1.
            If xNode IsNot Nothing Then
                '.....[18.09.20]»»»»»»»»»»»»»»»»»»»»»»»»
                lv2_is_focused = lv2.Focused
                '.....[18.09.20]<<<<<<<<<<<<<<<<<<<<<<<<
                If CStr(lv2.Tag) = "Key_SelStamms" And xUsedStammTypNr = -1 Then
                    ' For "Key_SelStamms" with xUsedStammTypNr at -1, the transponder root is only
                    ' collapsed and selected, and no type child is looked up.
                    NodeUnExpand(xNode)
                    tv1.NodeSelect(xNode)
                Else
                    NodeExpand(xNode)
                    tv1.NodeSelect(xNode)
                    ' The child key uses segment 1 of lvKey. For example, an lvKey whose segment 1
                    ' is "3" selects "tvlv-trspndr_3".
                    NodeKey = "tvlv-trspndr_" & TVLV_FCT.tvlv_SplitX(lvKey, 1)
                    xNode = tv1.FindNode(NodeKey)
                    If xNode IsNot Nothing Then
                        '.....[10.09.09]:Select StammTyp of selected lvKey/Transponder
                        tv1.NodeSelect(xNode)
                        tv1X_Click(False, True)
                    End If
                End If
                '.....[18.09.20]»»»»»»»»»»»»»»»»»»»»»»»»
                If tv1.Focused Then
                    If lv2_is_focused Then
                        xSetFocus(lv2, False)
                    End If
                End If
                '.....[18.09.20]<<<<<<<<<<<<<<<<<<<<<<<<
            End If
            '....[02.07.09]>>>>>>>>>>>>>>>>>>>>>>>>

        '°°
        Case "Key_StammTypen"
            lvKey = TVLV_FCT.tvlvTransponderKey(NodeKey)
            ' Unlike the other tags, transponder types switch edit mode off. The parent is
            ' re-expanded only when it is expanded and lacks lvKey.
            DoEditModeNone()
            xNode = tv1.FindNode("tvlv-trspndr")
            If xNode IsNot Nothing Then
                If xNode.IsExpanded Then
                    If Not tv1.NodeExists(lvKey) Then
                        NodeUnExpand(xNode)
                        NodeExpand(xNode)
                    End If
                End If
            End If
        '°°
        Case Else
            ' An unknown tag turns edit mode off and returns before EnableEditDalbevio is reached.
            DoEditModeNone()
            MsgBoxDbg(
                using1S("Unknown lv2.Tag: ""#"" in els4F.lv2_Click.!", CStr(lv2.Tag)),
                MsgBoxStyle.Exclamation, ""
                )
            Return
        '°°
        End Select
        '°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
        If Not lvSelecAll Then              'SelectAll in lv1 nur falls ..
            ' Reached only from the device branch with a parent that has children, so xNode is not
            ' Nothing here. The children are walked until one's name equals lvKey; that child is
            ' selected, scrolled into view and clicked. If none matches, nothing is selected.
            xNode = xNode.FirstNode
            Do Until xNode Is Nothing
                If xNode.Name = lvKey Then
                    tv1.NodeSelect(xNode)
                    xNode.EnsureVisible()
                    tv1X_Click(False, True)
                    Exit Do
                End If
                xNode = xNode.NextNode
            Loop
        Else
            ' In every other case the lv2 selection is mirrored into lv1.
            SelectInLv1()
        End If
        '°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
        EnableEditDalbevio()
    End Sub

    Private Sub lv2_ClickX() Handles lv2.ClickX
        ' The pointer is set for the whole click and reset afterwards. This handler does not check
        ' whether MousePointer is already busy.
        MousePointer = 11
        If DO_DEBUGMODE Then
            ' In debug mode the status text reads lv2.SelectedItem.Name. Errors are suppressed
            ' around it, for example when no item is selected, and switched back on right after.
            On Error Resume Next
            sb2.Items(6).Text = " " + lv2.SelectedItem.Name + " "
            On Error GoTo 0
        End If
        lv2X_Click()
        MousePointer = 0
    End Sub

    Private Sub lv2_DblClick() Handles lv2.DblClick
        ' SelectedKey is set by the preceding click. An empty key ignores the double click,
        ' "multiselect" only beeps, and any other key opens edit mode through the menu handler.
        Select Case SelectedKey
        Case ""
        Case "multiselect"
            BeepZ()
        Case Else
            MousePointer = 0
            mEdit_EditMode_Edit_Click(mEdit_EditMode_Edit, New System.EventArgs)
        End Select
    End Sub

    Private Sub lv2_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lv2.KeyDownX
        ' Only specific Shift and key pairs refresh the title: F3 with Shift 0, and F or A with
        ' Shift 2. A refreshes only while lv2 allows multiple selection.
        Select Case Shift
        Case 0
            Select Case KeyCode
            Case Keys.F3
                lv2_RefreshTitle()
            End Select
            '°°>>
        Case 2
            Select Case KeyCode
            Case Keys.A
                If lv2.MultiSelect Then
                    lv2_RefreshTitle()
                End If
            Case Keys.F
                lv2_RefreshTitle()
            End Select
        End Select
    End Sub

    Private Sub lv2_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv2.xStartFind
        ' Same as the lv1 search: a new search clears both selections, then Find_lv runs on lv2
        ' with f2.
        If Not FindNext Then
            lv1.UnSelectAll()
            lv2.UnSelectAll()
        End If
        TVLV_FCT.Find_lv(Me, f2, lv2, FindNext)
        findlvF_loaded = True
    End Sub
'°°
#End Region

#Region "mConfig"
'°°°°°
    Private Sub mConfig_Area_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Area.Click
        ' Busy guard shared by the menu handlers: if MousePointer is not 0, another action is
        ' running, so this one beeps and does nothing.
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11
        ' Selects the tv1 root given by this key. The other configuration handlers below differ
        ' only in the key they pass.
        Select_RootItem("tvlv-area")
        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Device_AS_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Device_AS.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11
        Select_RootItem("tvlv-geraet_MX")
        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Device_X0_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Device_X0.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11
        Select_RootItem("tvlv-geraet_X0")
        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Device_X1_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Device_X1.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11
        Select_RootItem("tvlv-geraet_X1")
        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Group_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Group.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11
        Select_RootItem("tvlv-gruppe")
        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Hheld_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Hheld.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        Select_RootItem("tvlv-hheld")

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Holiday_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Holiday.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        Select_RootItem("tvlv-ftagkl")

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Line_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Line.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        Select_RootItem("tvlv-line")

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Summertime_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Summertime.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        Select_RootItem("tvlv-szeit")

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mConfig_Upgrade_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_Upgrade.Click
        ' Runs the upgrade: an optional licence check, a choice between downloading or not, the
        ' upgrade dialog, and a new login after success.
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        Show_Els4Logo()

        '°°»»»»»»»»»»»»»»[01.04.21]
        If DEMO_VERSION Then
            ' In demo builds the upgrade goes on only if licenseF closes with OK. Otherwise it
            ' stops after unloading the dialog and resetting the pointer.
            Dim lic_is_ok As Boolean
            MousePointer = 11
            If licenseF.ShowDialog() = DialogResult.OK Then
                lic_is_ok = True
            End If
            DoEvents(False)
            licenseF.Unload()
            MousePointer = 0
            If lic_is_ok = False Then
                Exit Sub
            End If
        End If
        '°°««««««««««««««««

        Dim DlgRet As MsgBoxResult

        Dim DownloadPermit As Boolean

        ' A Yes answer permits a download, No continues without one, and any other result leaves
        ' before the pointer is changed.
        DlgRet = MsgBox1(LG(58) + Space(10),
                         MsgBoxStyle.AbortRetryIgnore Or
                         MsgBoxStyle.OkCancel Or
                         MsgBoxStyle.Question Or
                         MsgBoxStyle.DefaultButton2, ""
                                                               )
        Select Case DlgRet
        Case MsgBoxResult.Yes
            DownloadPermit = True

        Case MsgBoxResult.No
            DownloadPermit = False

        Case Else
            Exit Sub

        End Select

        MousePointer = 11

        '°°»»»»»»»»»»»»»»[12.02.18]
        If DownloadPermit Then
            ' When a download is permitted and Handle_UpgradeFile reports failure, upgradeF is
            ' unloaded and the upgrade stops before its dialog is shown.
            If Not upgradeF.Handle_UpgradeFile Then
                upgradeF.Unload()
                MousePointer = 0
                Exit Sub
            End If
        End If


        ' Both outcomes unload upgradeF and reset the pointer. Only OK adds a short pause first
        ' and then forces a new login.
        Dim xDlgRet As DialogResult = upgradeF.ShowDialog()
        DoEvents(False)
        '°°««««««««««««««»

        If xDlgRet = DialogResult.OK Then
            pause(100)
            upgradeF.Unload()
            MousePointer = 0

            ' Reset before the login handler runs, so its own busy check, if any, does not reject
            ' the call.
            mFile_Login_Click(mFile_Login, New System.EventArgs)
        Else
            upgradeF.Unload()
            MousePointer = 0
        End If

    End Sub
'°°°°°
    Private Sub mConfig_User_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mConfig_User.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        Select_RootItem("tvlv-user")

        MousePointer = 0
    End Sub
#End Region

#Region "mDalbeVio"
'°°°°°
    Private Sub mDalbeVio_Handheld_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_Handheld.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        ' Modal dialog. DoEvents lets pending messages run before the pointer is reset.
        handheldF.ShowDialog()
        DoEvents(False)

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mDalbeVio_history_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_History.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        ' Only one history window lives in slot 0. A loaded one is unloaded and dropped before a
        ' new one is created.
        If historyFX_loaded(0) Then
            historyFX(0).Unload()
            historyFX(0) = Nothing
            pause(100)
        End If

        ' xLfdNr is reset to -1 before the new history form is constructed, so it does not start
        ' with a value left over from an earlier window.
        xLfdNr = -1
        historyFX(0) = New historyF()

        ' Tag "0" is the same index as the window's slot in historyFX.
        historyFX(0).Tag = "0"
        historyFX(0).Show()

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mDalbeVio_KdsZuo_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_KdsZuo.Click
        ' The handler returns at once, so this menu entry has no effect.
        Return          'keine copies [09.09.09]

    End Sub
'°°°°°
    Private Sub mDalbeVio_ReadCards_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_ReadCards.Click

        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        Show_Els4Logo()
        ' An open card reader window is unloaded first, so each run starts a fresh one.
        If cardreadF_loaded Then
            cardreadF.Unload()
            pause(100)
        End If


        DEVICE1.Execute_Carddev()
        pause(100)

        ' After Execute_Carddev, cardreadF is shown only if its Tag reads "ok"; any other value
        ' leaves it hidden.
        Dim xTag As String = CStr(cardreadF.Tag)
        If xTag = "ok" Then
            cardreadF.Show()
        End If

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mDalbeVio_ReadEvents_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_ReadEvents.Click

        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        ' Reads events with an empty argument; the pointer shows busy for the duration.
        DEVICE1.Read_Events("")

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mDalbeVio_Search_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_Search.Click

        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If

        ' Display-only users get no device search. This check comes before the pointer is set, so
        ' nothing needs to be reset.
        If USER1.DisplayUserOnly Then Return

        MousePointer = 11

        Dim xDlgRet As DialogResult = searchdeviceF.ShowDialog()
        DoEvents(False)
        If xDlgRet = DialogResult.OK Then

            '°°Error handler on since there is a form showing modally
            On Error GoTo mDalbeVio_Search_Click_Error

            ' After a successful search, focus goes to lv1 or lv2, whichever is visible and has
            ' exactly one selected item.
            If tv1.SelectedNode IsNot Nothing Then
                If lv1.Visible Then
                    If lv1.SelectCount = 1 Then
                        xSetFocus(lv1, False)
                    End If
                ElseIf lv2.Visible Then
                    If lv2.SelectCount = 1 Then
                        xSetFocus(lv2, False)
                    End If
                End If
                ' Timer1 is started with a 10 ms interval, so its follow-up for mEditIndex 1 runs
                ' after this handler returns and the dialog has closed.
                mEditIndex = 1
                Timer1.Interval = 10
                Timer1.Enabled = True
            End If

        End If

mDalbeVio_Search_Click_Exit:
        MousePointer = 0
        Exit Sub
' Errors after the dialog closes jump here and resume at the exit, which still resets the pointer.
mDalbeVio_Search_Click_Error:
        Resume mDalbeVio_Search_Click_Exit
    End Sub
'°°°°°
    Public Sub mDalbeVio_SetNetCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_SetNetCard.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        ' Public, unlike the other handlers, so it can also be called from outside this form.
        LINE1.SelectNetworkCardDialog()

        MousePointer = 0
    End Sub

    Private Sub mDalbeVio_SetPort_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_SetPort.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        comportF.ShowDialog()
        DoEvents(False)
        ' The port dialog is unloaded after it closes, so the next use builds it again.
        comportF.Unload()

        MousePointer = 0
    End Sub
'°°°°°
    Private Sub mDalbeVio_ShowCards_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_ShowCards.Click

        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11
        ' A loaded card display window is unloaded first, then the cards are shown for the current
        ' mandant number.
        If cardshowF_loaded Then
            cardshowF.Unload()
            pause(100)
        End If
        DEVICE1.Execute_ShowCards(False, False, mandant.MandantNr)

        MousePointer = 0
    End Sub

    Private Sub mDalbeVio_WriteData_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_WriteData.Click
        If MousePointer <> 0 Then
            BeepZ()
            Return
        End If
        MousePointer = 11

        ' Called with three empty strings; the pointer stays busy until the call returns.
        DEVICE1.Execute_Progdev("", "", "")

        MousePointer = 0
    End Sub
'°°°
    Private Sub mDalbeVio_PDAGate_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles mDalbeVio_PDAGate_Start.Click
        ' Starts the external program named here without the MousePointer busy guard used by the
        ' other menu handlers.
        StartProgramm(Me, "els4-pdaGate.exe", "", False)
    End Sub
#End Region

End Class
'°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
