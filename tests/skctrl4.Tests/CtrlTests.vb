Imports skctrl4

''' <summary>
''' The rules the forms rest on: the key check of ctrl_txt per KeyCheckEnum value group (the
''' designers set the groups by name and by number), sub-item texts, lookup by key and tag,
''' click-to-sort, tree node lookup and the VB6 ItemData of the combo box (the same the
''' compatibility library's VB6.GetItemData reads).
''' </summary>
Public Class CtrlTests

    ''' <summary>A ctrl_txt whose key handling the test drives as a typed key.</summary>
    Private Class TypedTxt
        Inherits ctrl_txt
        Public Function Typed(ByVal c As Char) As String
            Dim e As New KeyPressEventArgs(c)
            OnKeyPress(e)
            If e.Handled Then Return ""
            Return e.KeyChar
        End Function
    End Class

    Private Class KeyTv
        Inherits ctrl_tv
        Public Sub Key(ByVal k As Keys)
            OnKeyDown(New KeyEventArgs(k))
        End Sub
    End Class

    Private Class ClickLv
        Inherits ctrl_lv
        Public Sub HeaderClick(ByVal Column As Integer)
            OnColumnClick(New ColumnClickEventArgs(Column))
        End Sub
    End Class

    ' Group numbers as the designers write them: CType(0/2/5/6, KeyCheckEnum) and named groups.
    <Theory>
    <InlineData(0, "a", "a")>
    <InlineData(0, "#", "#")>
    <InlineData(2, "7", "7")>
    <InlineData(2, "a", "")>
    <InlineData(2, "-", "")>
    <InlineData(3, "b", "B")>
    <InlineData(3, "9", "9")>
    <InlineData(3, "g", "")>
    <InlineData(4, "x", "X")>
    <InlineData(5, ":", ":")>
    <InlineData(5, "a", "")>
    <InlineData(6, ".", ".")>
    <InlineData(6, "a", "")>
    Public Sub KeyCheckGroupRefusesForeignKeys(ByVal Group As Integer, ByVal Key As String, ByVal Expected As String)
        Using t As New TypedTxt
            t.KeyCheck = CType(Group, ctrl_txt.KeyCheckEnum)
            Assert.Equal(Expected, t.Typed(Key(0)))
            Assert.Equal(ChrW(8).ToString, t.Typed(ChrW(8)))
        End Using
    End Sub

    <Fact>
    Public Sub KeyCheckNamesBelongToTheirGroups()
        Using t As New TypedTxt
            For Each kc As ctrl_txt.KeyCheckEnum In {ctrl_txt.KeyCheckEnum.KC_Digit, ctrl_txt.KeyCheckEnum.UInteger_, ctrl_txt.KeyCheckEnum.orgKomGeh, ctrl_txt.KeyCheckEnum.Dez}
                t.KeyCheck = kc
                Assert.Equal("", t.Typed("a"c))
            Next
            t.KeyCheck = ctrl_txt.KeyCheckEnum.onlyHex_ignoreZero
            Assert.Equal("F", t.Typed("f"c))
            t.KeyCheck = ctrl_txt.KeyCheckEnum.Invalid
            Assert.Equal("a", t.Typed("a"c))
        End Using
    End Sub

    <Fact>
    Public Sub HexLengthLimitsDigitsAndKeyPressXCanSwallow()
        Using t As New TypedTxt
            t.KeyCheck = ctrl_txt.KeyCheckEnum.HEX
            t.HexLength = 2
            t.Text = "AB"
            Assert.Equal("", t.Typed("1"c))
            t.KeyCheck = ctrl_txt.KeyCheckEnum.NONE
            AddHandler t.KeyPressX, Sub(ByRef KeyAscii As Integer) If KeyAscii = AscW("x"c) Then KeyAscii = 0
            Assert.Equal("", t.Typed("x"c))
            Assert.Equal("y", t.Typed("y"c))
        End Using
    End Sub

    <Fact>
    Public Sub NumberOutsideMinMaxShowsErrorColour()
        Using t As New ctrl_txt
            t.DefaultForeColor = Color.Blue
            t.ErrorForeColor = Color.Red
            t.KeyCheck = ctrl_txt.KeyCheckEnum.UInteger_
            t.MaxValue = 255
            t.Text = "300"
            Assert.Equal(Color.Red, t.ForeColor)
            t.Text = "25"
            Assert.Equal(Color.Blue, t.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub SubItemsAreWrittenAndRead()
        Using lv As New ctrl_lv
            lv.ColumnHeaders.Add("a", 50)
            Dim itm As ListViewItem = lv.ListItems.Add("k1", "first", 0)
            lv.xSubItems(itm.Index, 3) = "three"
            Assert.Equal(4, itm.SubItems.Count)
            Assert.Equal("three", lv.xSubItems(itm.Index, 3))
            Assert.Equal("", lv.xSubItems(itm.Index, 2))
            lv.set_xSubItems(itm.Index, 1, "one")
            Assert.Equal("one", itm.SubItems(1).Text)
            Assert.Equal("first", lv.xSubItems(itm.Index, 0))
            Assert.Equal("", lv.xSubItems(itm.Index, 7))
        End Using
    End Sub

    <Fact>
    Public Sub ItemsAndColumnsAreFoundByKeyAndTag()
        Using lv As New ctrl_lv
            lv.CreateControl() : Assert.NotEqual(IntPtr.Zero, lv.Handle)
            lv.MultiSelect = True
            lv.ColumnHeaders.Add("Name", 80) : lv.SetColumnTag("desc")
            lv.ColumnHeaders.Add("Nr", 40) : lv.SetColumnTag("s_id")
            For i As Integer = 1 To 4
                lv.ListItems.Add("tvlv-x-" & i, "item " & i, 0).Tag = "t" & i
            Next
            Dim ix As Integer = -1
            Assert.True(lv.GetColumnTagIndex("s_id", ix))
            Assert.Equal(1, ix)
            Assert.False(lv.GetColumnTagIndex("none", ix))
            Assert.True(lv.ItemExists("tvlv-x-3"))
            Assert.False(lv.ItemExists("tvlv-x-9"))
            Assert.Equal("item 2", lv.FindItemTag("t2").Text)
            Assert.Null(lv.FindItemTag("t9"))

            lv.SelectKeyItem("tvlv-x-2", False, False, False)
            lv.SelectKeyItem("tvlv-x-4", False, True, False)
            Assert.Equal(2, lv.SelectCount)
            Dim n As Integer = 0
            Assert.Equal("item 2", lv.Get_NextSelected(n).Text)
            Assert.Equal("item 4", lv.Get_NextSelected(n).Text)
            Assert.Null(lv.Get_NextSelected(n))
            lv.SelectKeyItem("tvlv-x-2", True, True, False)
            Assert.Equal("item 4", lv.SelectedItem.Text)
            lv.SelectKeyItem("tvlv-x-1", False, False, False)
            Assert.Equal("item 1", lv.SelectedItem.Text)
            Assert.Equal(1, lv.SelectCount)
        End Using
    End Sub

    <Fact>
    Public Sub ColumnClickSortsUnlessTheFormRefuses()
        Using lv As New ClickLv
            Assert.NotEqual(IntPtr.Zero, lv.Handle)
            lv.ColumnHeaders.Add("Name", 80)
            lv.ColumnHeaders.Add("Nr", 40)
            For Each s As String In {"b", "c", "a"}
                lv.ListItems.Add(s).SubItems.Add("n" & s)
            Next
            Dim refuse As Boolean = True
            AddHandler lv.ColumnClickX, Sub(ByRef SortOk As Boolean) If refuse Then SortOk = False
            lv.HeaderClick(1)
            Assert.Equal("b", lv.ListItems(0).Text)
            Assert.Equal(-1, lv.SortKey)
            refuse = False
            lv.HeaderClick(1)
            Assert.Equal(1, lv.SortKey)
            Assert.Equal({"a", "b", "c"}, lv.ListItems.Cast(Of ListViewItem).Select(Function(x) x.Text).ToArray())
            lv.HeaderClick(1)
            Assert.Equal("c", lv.ListItems(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub TreeNodesAreFoundByKeyAndOnlyTheUsersSelectionClicks()
        Using tv As New KeyTv
            Assert.NotEqual(IntPtr.Zero, tv.Handle)
            tv.DisableNextSelectClick()
            Dim root As TreeNode = tv.Nodes.Add("tvlv-root", "root")
            Dim area As TreeNode = root.Nodes.Add("tvlv-area", "Areas")
            area.Nodes.Add("tvlv-area_7", "Area 7")
            root.ExpandAll()
            Assert.Same(area.Nodes(0), tv.FindNode("tvlv-area_7"))
            Assert.True(tv.NodeExists("tvlv-area"))
            Assert.False(tv.NodeExists("tvlv-line"))
            Assert.Null(tv.FindNode("tvlv-line"))

            Dim clicks As New List(Of String)
            AddHandler tv.ClickX, Sub() clicks.Add(tv.SelectedNode.Name)
            tv.NodeSelect(area)
            tv.SelectedNode = root
            Assert.Same(root, tv.SelectedNode)
            Assert.Empty(clicks)
            tv.Key(Keys.Down)
            Assert.Equal({"tvlv-area"}, clicks.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ComboKeepsItemDataPerEntryAndClicksOnChoice()
        Using cb As New ctrl_cb
            cb.AddItem("COM1", 1)
            cb.Items.Add("plain")
            Assert.Equal(2, cb.AddItem("COM3", 3))
            Assert.Equal(3, cb.ItemData(2))
            Assert.Equal(3, Microsoft.VisualBasic.Compatibility.VB6.GetItemData(cb, 2))
            Assert.Equal(0, cb.ItemData(1))
            cb.ItemData(1) = 7
            Assert.Equal(7, cb.ItemData(1))
            Assert.Equal("plain", cb.List(1))
            Dim clicks As Integer = 0
            AddHandler cb.ClickX, Sub() clicks += 1
            cb.ListIndex = 2
            Assert.Equal("COM3", cb.Text)
            Assert.Equal(1, clicks)
            Assert.Equal(3, cb.ListCount)
        End Using
    End Sub
End Class
