' Stand-in for the Support module, ListBoxItem and the VB6 constants of
' Microsoft.VisualBasic.Compatibility.VB6: list entry data, VB6 Format, twips, ShowForm.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    ' A list or combo entry that carries a VB6 ItemData number; it shows its text.
    Public Class ListBoxItem
        Public ItemString As String
        Public ItemData As Integer

        Public Sub New(ByVal ItemString As String, ByVal ItemData As Integer)
            Me.ItemString = ItemString
            Me.ItemData = ItemData
        End Sub

        Public Overrides Function ToString() As String
            Return ItemString
        End Function
    End Class

    Public Enum MousePointerConstants
        vbDefault = 0
        vbHourglass = 11
    End Enum

    Public Module Support

        ' the item list of a ListBox (also CheckedListBox) or ComboBox
        Private Function ItemsOf(ByVal List As Control) As IList
            If TypeOf List Is ComboBox Then Return DirectCast(List, ComboBox).Items
            Return DirectCast(List, ListBox).Items
        End Function

        Public Function GetItemData(ByVal List As Control, ByVal Index As Integer) As Integer
            Dim o As Object = ItemsOf(List)(Index)
            If TypeOf o Is ListBoxItem Then Return DirectCast(o, ListBoxItem).ItemData
            Return 0
        End Function

        Public Sub SetItemData(ByVal List As Control, ByVal Index As Integer, ByVal ItemData As Integer)
            Dim Items As IList = ItemsOf(List)
            Dim o As Object = Items(Index)
            If TypeOf o Is ListBoxItem Then
                DirectCast(o, ListBoxItem).ItemData = ItemData
            Else
                ' a CheckedListBox of Mono clears the check mark of a replaced entry; it is kept
                Dim chk As CheckedListBox = TryCast(List, CheckedListBox)
                Dim st As CheckState = If(chk Is Nothing, CheckState.Unchecked, chk.GetItemCheckState(Index))
                Items(Index) = New ListBoxItem(o.ToString(), ItemData)
                If chk IsNot Nothing Then chk.SetItemCheckState(Index, st)
            End If
        End Sub

        Public Function GetItemString(ByVal List As Control, ByVal Index As Integer) As String
            Return ItemsOf(List)(Index).ToString()
        End Function

        Public Sub SetItemString(ByVal List As Control, ByVal Index As Integer, ByVal ItemString As String)
            Dim Items As IList = ItemsOf(List)
            Dim o As Object = Items(Index)
            If TypeOf o Is ListBoxItem Then
                Items(Index) = New ListBoxItem(ItemString, DirectCast(o, ListBoxItem).ItemData)
            Else
                Items(Index) = ItemString
            End If
        End Sub

        Public Function StrDup(ByVal Number As Integer, ByVal Character As String) As String
            Return Strings.StrDup(Number, Character)
        End Function

        ' VB6 Format: "@" places right-align the value in their width; in date styles h is the
        ' 24-hour clock, m after h is the minute (also n), otherwise the month; the named date
        ' styles ("Long Date", "Short Time" ...) go to Strings.Format as they are.
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Style <> "" AndAlso Style.Trim("@"c) = "" Then
                Dim s As String = CStr(Expression)
                If s.Length < Style.Length Then s = Space(Style.Length - s.Length) & s
                Return s
            End If
            If TypeOf Expression Is Date Then Return Strings.Format(Expression, DateStyle(Style))
            Return Strings.Format(Expression, Style)
        End Function

        Private Function DateStyle(ByVal Style As String) As String
            If Style Like "* Date" OrElse Style Like "* Time" Then Return Style
            Dim NetStyle As New System.Text.StringBuilder
            Dim AfterHour As Boolean
            Dim i As Integer = 0
            Do While i < Style.Length
                Dim c As Char = Char.ToLower(Style(i))
                Dim n As Integer = 1
                Do While i + n < Style.Length AndAlso Char.ToLower(Style(i + n)) = c
                    n += 1
                Loop
                Select Case c
                    Case "h"c
                        NetStyle.Append("H"c, n) : AfterHour = True
                    Case "m"c
                        NetStyle.Append(If(AfterHour, "m"c, "M"c), n) : AfterHour = False
                    Case "n"c
                        NetStyle.Append("m"c, n) : AfterHour = False
                    Case "d"c, "y"c, "s"c
                        NetStyle.Append(c, n) : AfterHour = False
                    Case Else
                        NetStyle.Append(Style, i, n)
                End Select
                i += n
            Loop
            Return NetStyle.ToString()
        End Function

        Private Function Dpi() As SizeF
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return New SizeF(g.DpiX, g.DpiY)
            End Using
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * 1440 / Dpi().Width
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * 1440 / Dpi().Height
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X * Dpi().Width / 1440
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y * Dpi().Height / 1440
        End Function

        ' Modal = 1 (vbModal) shows the form as a dialog of OwnerForm.
        Public Sub ShowForm(ByVal Form As Form, Optional ByVal Modal As Integer = 0, Optional ByVal OwnerForm As Form = Nothing)
            If Modal = 1 Then
                Form.ShowDialog(OwnerForm)
            Else
                Form.Show(OwnerForm)
            End If
        End Sub

    End Module

End Namespace
