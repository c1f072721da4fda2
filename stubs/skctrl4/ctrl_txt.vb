' Stand-in for skctrl4.ctrl_txt, the TextBox of the maker's control library skctrl4 (not to be
' had): a WinForms TextBox whose KeyCheck refuses the keys that its kind of input can't hold
' (digits only, hex digits, time, date, upper case), that shows a number outside MinValue..MaxValue
' in ErrorForeColor, trims its text, swaps BackColor while focused, and raises the VB6-style
' KeyPressX(ByRef KeyAscii) before its own check.

Public Class ctrl_txt
    Inherits TextBox

    ''' <summary>Input check. The forms name each check by many names; the names of one group are
    ''' one value: 0 any key, 2 decimal digits, 3 hex digits, 4 upper-case text, 5 time, 6 date.</summary>
    Public Enum KeyCheckEnum
        KeyCheck_None = 0
        KC_NONE = 0
        NONE = 0
        NO_CHECK = 0
        NoCheck = 0
        CheckNone = 0
        Check_None = 0
        [False] = 0
        [Default] = 0
        All = 0
        Allchar = 0
        kcAll = 0
        kcAlways = 0
        Everything = 0
        KEY_IALL = 0
        INPUT_PRINTABLE = 0
        kcAscii = 0
        kc255 = 0
        invisible = 0
        Invalid = 0

        Dez = 2
        KeyCheckDec = 2
        Check_Dec = 2
        kcInteger = 2
        UInteger_ = 2
        KC_Digit = 2
        KeyDigit = 2
        KEY_IZ = 2
        orgKomGeh = 2

        HEX = 3
        KeyCheckHex = 3
        Check_Hex = 3
        KEY_IX = 3
        onlyHex_ignoreZero = 3

        UpperText = 4

        Time = 5
        TimeHHMM = 5
        KeyCheck_Time = 5
        KeyHourMinute = 5
        KC_TIME_60_SLASH = 5
        KeyCheck_Total = 5

        Date10 = 6
        DateCheck = 6
        DateFull = 6
        Datum = 6
        KeyCheck_Date = 6
        ' stammF's validity dates carry it, and DateCheck reads them with their dots
        KeyCheck_Integer = 6
    End Enum

    Public Event KeyPressX(ByRef KeyAscii As Integer)

    Private mKeyCheck As KeyCheckEnum = KeyCheckEnum.KeyCheck_None
    Private mHexLength As Integer
    Private mMinValue As Long
    Private mMaxValue As Long
    Private mTrimText As Boolean
    Private mDefaultForeColor As Color = SystemColors.WindowText
    Private mErrorForeColor As Color = Color.Red
    Private mToolTipText As String = ""
    Private mToolTip As ToolTip
    Private mShowsError As Boolean

    Public Property KeyCheck() As KeyCheckEnum
        Get
            Return mKeyCheck
        End Get
        Set(ByVal value As KeyCheckEnum)
            mKeyCheck = value
            CheckValue()
        End Set
    End Property

    ''' <summary>Number of hex digits the box takes (0 = as MaxLength says).</summary>
    Public Property HexLength() As Integer
        Get
            Return mHexLength
        End Get
        Set(ByVal value As Integer)
            mHexLength = value
        End Set
    End Property

    Public Property MinValue() As Long
        Get
            Return mMinValue
        End Get
        Set(ByVal value As Long)
            mMinValue = value
            CheckValue()
        End Set
    End Property

    ''' <summary>Upper bound of a decimal input; 0 = none.</summary>
    Public Property MaxValue() As Long
        Get
            Return mMaxValue
        End Get
        Set(ByVal value As Long)
            mMaxValue = value
            CheckValue()
        End Set
    End Property

    Public Property TrimText() As Boolean
        Get
            Return mTrimText
        End Get
        Set(ByVal value As Boolean)
            mTrimText = value
        End Set
    End Property

    ''' <summary>Select the whole text when the box is entered.</summary>
    Public Property AutoFocus As Boolean

    Public Property BackColorDefault As Color

    Public Property EditBackColor As Color

    ''' <summary>Fore colour of valid content (Control.DefaultForeColor is shared and read-only).</summary>
    Public Shadows Property DefaultForeColor() As Color
        Get
            Return mDefaultForeColor
        End Get
        Set(ByVal value As Color)
            mDefaultForeColor = value
            ForeColor = value
            CheckValue()
        End Set
    End Property

    Public Property ErrorForeColor() As Color
        Get
            Return mErrorForeColor
        End Get
        Set(ByVal value As Color)
            mErrorForeColor = value
            CheckValue()
        End Set
    End Property

    Public Property ToolTipText() As String
        Get
            Return mToolTipText
        End Get
        Set(ByVal value As String)
            mToolTipText = value
            ShowToolTip(Me, mToolTip, value)
        End Set
    End Property

    Public Property SelStart() As Integer
        Get
            Return SelectionStart
        End Get
        Set(ByVal value As Integer)
            SelectionStart = value
        End Set
    End Property

    Public Property SelLength() As Integer
        Get
            Return SelectionLength
        End Get
        Set(ByVal value As Integer)
            SelectionLength = value
        End Set
    End Property

    ''' <summary>The key as KeyCheck lets it through: 0 = refused; hex digits and UpperText letters
    ''' come back in upper case. Control keys (backspace ...) always pass.</summary>
    Private Function CheckKey(ByVal KeyAscii As Integer) As Integer
        If KeyAscii < 32 Then Return KeyAscii
        Dim c As Char = ChrW(KeyAscii)
        Select Case mKeyCheck
            Case KeyCheckEnum.Dez
                If Not Char.IsDigit(c) Then Return 0
            Case KeyCheckEnum.HEX
                If Not Uri.IsHexDigit(c) Then Return 0
                If mHexLength > 0 AndAlso TextLength - SelectionLength >= mHexLength Then Return 0
                Return AscW(Char.ToUpperInvariant(c))
            Case KeyCheckEnum.UpperText
                Return AscW(Char.ToUpper(c))
            Case KeyCheckEnum.Time
                If Not (Char.IsDigit(c) OrElse c = ":"c) Then Return 0
            Case KeyCheckEnum.Datum
                If Not (Char.IsDigit(c) OrElse c = "."c OrElse c = "/"c OrElse c = "-"c) Then Return 0
        End Select
        Return KeyAscii
    End Function

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        RaiseEvent KeyPressX(KeyAscii)
        If KeyAscii <> 0 AndAlso Not [ReadOnly] Then KeyAscii = CheckKey(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.KeyChar = ChrW(KeyAscii)
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        CheckValue()
        MyBase.OnTextChanged(e)
    End Sub

    ''' <summary>A decimal input outside MinValue..MaxValue (when MaxValue is set) shows in ErrorForeColor.</summary>
    Private Sub CheckValue()
        Dim bad As Boolean = False
        If mKeyCheck = KeyCheckEnum.Dez AndAlso mMaxValue <> 0 AndAlso Text <> "" Then
            Dim v As Long
            bad = Not Long.TryParse(Text, v) OrElse v < mMinValue OrElse v > mMaxValue
        End If
        If bad Then
            ForeColor = mErrorForeColor
        ElseIf mShowsError Then
            ForeColor = mDefaultForeColor
        End If
        mShowsError = bad
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        If Not [ReadOnly] Then UseBackColor(Me, EditBackColor)
        If AutoFocus Then SelectAll()
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        If mTrimText AndAlso Text <> Trim(Text) Then Text = Trim(Text)
        MyBase.OnLeave(e)
        If Not [ReadOnly] Then UseBackColor(Me, BackColorDefault)
    End Sub
End Class
