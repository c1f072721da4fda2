' Stand-in for skctrl4.ctrl_rtb, the RichTextBox of the maker's control library skctrl4 (not to
' be had): a WinForms RichTextBox that prints its selected text (all of it when nothing is
' selected) through its PrintDocument (VB6 SelPrint), which it holds from the start, so that a form
' can set the printer, page and copies on it before printing or hand it another one.

Public Class ctrl_rtb
    Inherits RichTextBox

    Private mPrintDocument As New Printing.PrintDocument
    Private mPrintText As String
    Private mPrintPos As Integer

    Public Property PrintDocument() As Printing.PrintDocument
        Get
            Return mPrintDocument
        End Get
        Set(ByVal value As Printing.PrintDocument)
            mPrintDocument = value
        End Set
    End Property

    Public Property BackColorDefault As Color

    Public Property EditBackColor As Color

    ''' <summary>Prints the selection, or the whole text, page by page in the box's font.</summary>
    Public Sub SelPrint()
        If mPrintDocument Is Nothing Then mPrintDocument = New Printing.PrintDocument
        If SelectionLength > 0 Then mPrintText = SelectedText Else mPrintText = Text
        mPrintPos = 0
        AddHandler mPrintDocument.PrintPage, AddressOf PrintPage
        Try
            mPrintDocument.Print()
        Finally
            RemoveHandler mPrintDocument.PrintPage, AddressOf PrintPage
        End Try
    End Sub

    Private Sub PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
        Dim chars, lines As Integer
        Dim rest As String = mPrintText.Substring(mPrintPos)
        Dim fmt As New StringFormat(StringFormat.GenericTypographic)
        ' Mono draws text in points, where the page's bounds count in hundredths of an inch (set anew: every page has the same Graphics)
        If Type.GetType("Mono.Runtime") IsNot Nothing Then e.Graphics.ResetTransform() : e.Graphics.ScaleTransform(0.72, 0.72)
        e.Graphics.MeasureString(rest, Font, e.MarginBounds.Size, fmt, chars, lines)
        If chars = 0 AndAlso rest.Length > 0 Then chars = rest.Length
        e.Graphics.DrawString(rest.Substring(0, chars), Font, Brushes.Black, e.MarginBounds, fmt)
        mPrintPos += chars
        e.HasMorePages = mPrintPos < mPrintText.Length
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        UseBackColor(Me, EditBackColor)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        MyBase.OnLeave(e)
        UseBackColor(Me, BackColorDefault)
    End Sub
End Class
