Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Public Class CompatibilityTests

    <Fact>
    Public Sub FixedLengthString_PadsCutsAndKeepsLengthUnderMid()
        Dim s As New VB6.FixedLengthString(5, "ab")
        Assert.Equal("ab   ", s.Value)
        s.Value = "abcdefg"
        Assert.Equal("abcde", s.Value)
        Mid(s.Value, 2, 2) = "XY"
        Assert.Equal("aXYde", s.Value)
        s.Value = " "
        Assert.Equal("     ", s.Value)
    End Sub

    <Fact>
    Public Sub Format_RightAlignsInAtPlacesAndReadsMAfterHourAsMinute()
        ' using1I of 001 relies on this: "[###]" with 7 gives "[  7]"
        Assert.Equal("  7", VB6.Format(7, "@@@"))
        Assert.Equal("12345", VB6.Format(12345, "@@@"))
        Dim t As New Date(2026, 3, 4, 15, 7, 9)
        Assert.Equal("15:07:09", VB6.Format(t, "hh:MM:ss"))
        Assert.Equal("04.03.2026", VB6.Format(t, "dd.MM.yyyy"))
    End Sub

    <Fact>
    Public Sub DesignerBuiltForm_OpensWithElementsIndexedAndRoutesEventsWithSender()
        Using f As New ArrayTestF()
            f.Show()
            Application.DoEvents()
            ' indexed as the designer set them, also for TextBox subclasses
            Assert.Same(f._txtEdit_1, f.txtEdit(1))
            Assert.Same(f._lblEdit_5, f.lblEdit.Item(5))
            Assert.Equal(CShort(1), f.txtEdit.GetIndex(f._txtEdit_1))
            Assert.Equal(CShort(0), f.cmdGrpZuo.GetIndex(f._cmdGrpZuo_0))
            ' texts set inside InitializeComponent reach no handler
            Assert.Empty(f.Seen.Where(Function(x) CStr(x(0)) = "TextChanged"))

            f._cmdGrpZuo_1.PerformClick()
            f.txtEdit(0).Text = "neu"
            Dim clicks = f.Seen.Where(Function(x) CStr(x(0)) = "Click").ToList()
            Assert.Single(clicks)
            Assert.Equal(CShort(1), clicks(0)(1))
            Assert.Same(f._cmdGrpZuo_1, clicks(0)(2))
            Dim texts = f.Seen.Where(Function(x) CStr(x(0)) = "TextChanged").ToList()
            Assert.Single(texts)
            Assert.Equal(0, texts(0)(1))
            Assert.Same(f._txtEdit_0, texts(0)(2))
        End Using
    End Sub

    <Fact>
    Public Sub Load_AddsHiddenCopyOnSameParentWhoseEventsReachTheArray_UnloadRemovesIt()
        Using f As New ArrayTestF()
            f.Show()
            f.cmdGrpZuo.Load(2)
            Dim b As Button = f.cmdGrpZuo(2)
            Assert.IsType(Of Button)(b)
            Assert.False(b.Visible)
            Assert.Same(f, b.Parent)
            Assert.Equal(f._cmdGrpZuo_0.Size, b.Size)
            Assert.Equal(CShort(2), f.cmdGrpZuo.GetIndex(b))
            b.Visible = True
            b.PerformClick()
            Assert.Equal(CShort(2), f.Seen.Last()(1))
            f.cmdGrpZuo.Unload(2)
            Assert.False(f.Controls.Contains(b))
            Assert.Equal(CShort(-1), f.cmdGrpZuo.GetIndex(b))
        End Using
    End Sub

End Class
