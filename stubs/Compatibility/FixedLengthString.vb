' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString: a VB6 "String * n".
' Every value set is padded with blanks or cut to the fixed length.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class FixedLengthString

        Private m_MaxChars As Integer
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_MaxChars = MaxChars
            ' like VB6, an unset fixed-length string holds Chr(0)s
            m_Value = New String(ChrW(0), MaxChars)
        End Sub

        Public Sub New(ByVal MaxChars As Integer, ByVal InitialValue As String)
            m_MaxChars = MaxChars
            Value = InitialValue
        End Sub

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                If value.Length >= m_MaxChars Then
                    m_Value = value.Substring(0, m_MaxChars)
                Else
                    m_Value = value.PadRight(m_MaxChars)
                End If
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_Value
        End Function

    End Class

End Namespace
