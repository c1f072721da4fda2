Option Strict Off
Option Explicit On

' AES128: the AES-128 block cipher of the device protocol (imported by 002 as
' DALVOBEX.FUNCTIONS.clsAESub), written from its callers in 001, 002, 005, 007, 008 and 010 on
' System.Security.Cryptography. A 16-byte block is en-/decrypted in place (ECB, no padding); keys
' are passed as 16 characters, one per byte, as dalbevio keeps them.
' The maker's fixed keys (ELS2Key, the NetManager default key AES(), ProKey, CmdKey) are not in
' the repository. Here each is made from its own name (MD5 of the name), so the parts of this
' build and the device stand-in agree with one another; they are not the maker's keys.

Imports System.Security.Cryptography

Namespace FUNCTIONS

    Public Module clsAESub

        Public Class AES128

            Private Shared Function NameKey(ByVal keyName As String) As String
                Dim b() As Byte = MD5.Create().ComputeHash(System.Text.Encoding.ASCII.GetBytes("AES128." & keyName))
                Return BytesToKey(b)
            End Function

            Private Shared Function BytesToKey(ByVal b() As Byte) As String
                Dim s As String = ""
                For i As Integer = 0 To 15
                    s = s & Chr(b(i))
                Next
                Return s
            End Function

            Private Shared Function KeyToBytes(ByVal key As String) As Byte()
                Dim b(15) As Byte
                For i As Integer = 1 To Math.Min(Len(key), 16)
                    b(i - 1) = CByte(Asc(Mid(key, i, 1)) And &HFF)
                Next
                Return b
            End Function

            Private Shared Function KeyAsHex(ByVal key As String, ByVal AsHex As Boolean) As String
                If Not AsHex Then Return key
                Dim s As String = ""
                For Each x As Byte In KeyToBytes(key)
                    s = s & Right("0" & Hex(x), 2)
                Next
                Return s
            End Function

            ''' <summary>
            ''' The system key that keeps stored device keys (TheklaPara, DX_C1/DX_C3) encrypted.
            ''' </summary>
            Public Shared ReadOnly Property ELS2Key() As String
                Get
                    Return NameKey("ELS2Key")
                End Get
            End Property

            ''' <summary>
            ''' The NetManager's default frame key: True gives 32 hex digits, False 16 characters.
            ''' </summary>
            Default Public ReadOnly Property AES(ByVal AsHex As Boolean) As String
                Get
                    Return KeyAsHex(NameKey("AES"), AsHex)
                End Get
            End Property

            Public Function ProKey(ByVal AsHex As Boolean) As String
                Return KeyAsHex(NameKey("ProKey"), AsHex)
            End Function

            Public Function CmdKey(ByVal AsHex As Boolean) As String
                Return KeyAsHex(NameKey("CmdKey"), AsHex)
            End Function

            ''' <summary>
            ''' A new NetManager key. With UsePara it is derived from Para (the ComServer passes the
            ''' manager's type and serial), otherwise it is random.
            ''' </summary>
            Public Function TheklaKey(ByVal AsHex As Boolean, ByVal UsePara As Boolean, ByVal Para As String) As String
                Dim b(15) As Byte
                If UsePara Then
                    Return KeyAsHex(NameKey("TheklaKey." & Para), AsHex)
                End If
                RandomNumberGenerator.Create().GetBytes(b)
                Return KeyAsHex(BytesToKey(b), AsHex)
            End Function

            Public Function get_TheklaKey(ByVal AsHex As Boolean, ByVal UsePara As Boolean, ByVal Para As String) As String
                Return TheklaKey(AsHex, UsePara, Para)
            End Function

            ''' <summary>
            ''' Encrypts the first 16 bytes of buf in place. Rounds is 10 for AES-128; the framework
            ''' cipher always runs those 10 rounds, also where a caller passes another count.
            ''' </summary>
            Public Sub Encrypt4(ByRef buf() As Byte, ByVal key As String, ByVal Rounds As Integer)
                Crypt(buf, key, True)
            End Sub

            Public Sub Decrypt4(ByRef buf() As Byte, ByVal key As String, ByVal Rounds As Integer)
                Crypt(buf, key, False)
            End Sub

            Private Shared Sub Crypt(ByRef buf() As Byte, ByVal key As String, ByVal DoEncrypt As Boolean)
                Dim blk(15) As Byte
                Dim n As Integer = Math.Min(buf.Length, 16)
                Array.Copy(buf, blk, n)
                Using a As SymmetricAlgorithm = System.Security.Cryptography.Aes.Create()
                    a.Mode = CipherMode.ECB
                    a.Padding = PaddingMode.None
                    a.Key = KeyToBytes(key)
                    Dim t As ICryptoTransform
                    If DoEncrypt Then t = a.CreateEncryptor() Else t = a.CreateDecryptor()
                    blk = t.TransformFinalBlock(blk, 0, 16)
                End Using
                Array.Copy(blk, buf, n)
            End Sub

            ''' <summary>
            ''' 32 hex digits in, 32 hex digits out.
            ''' </summary>
            Public Function Encrypt4_32(ByVal hex32 As String, ByVal key As String) As String
                Return Crypt32(hex32, key, True)
            End Function

            Public Function Decrypt4_32(ByVal hex32 As String, ByVal key As String) As String
                Return Crypt32(hex32, key, False)
            End Function

            Private Shared Function Crypt32(ByVal hex32 As String, ByVal key As String, ByVal DoEncrypt As Boolean) As String
                Dim b(15) As Byte
                For i As Integer = 0 To 15
                    Dim h As String = Mid(hex32, i * 2 + 1, 2)
                    If Len(h) = 2 AndAlso IsNumeric("&H" & h) Then b(i) = CByte(Val("&H" & h))
                Next
                Crypt(b, key, DoEncrypt)
                Return KeyAsHex(BytesToKey(b), True)
            End Function

        End Class

    End Module

End Namespace
