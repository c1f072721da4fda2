' Stand-in for M16C_crc16 of vbntsvc.dll, which 002, 005, 007 and 010 call: one byte into a CRC-16
' register as the CRC circuit of the Renesas M16C computes it, CRC-CCITT (x^16 + x^12 + x^5 + 1)
' with the bits taken LSB first (reflected polynomial &H8408). The callers start at 0 and send the
' result low byte first; a frame with its two CRC bytes run through again leaves 0.
' Also the Windows network browse of vbntsvc.dll (WNet_OpenEnum ...) that 001's enumnetF lists:
' there is no Windows network here, so opening answers ERROR_NO_NETWORK as Windows does without one.
Option Strict Off
Option Explicit On

Public Module VBNTSVC

    Public Function M16C_crc16(ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
        Dim crc As Integer = (iCrc_buff And &HFFFF) Xor bInput
        For i As Integer = 1 To 8
            If (crc And 1) <> 0 Then
                crc = (crc >> 1) Xor &H8408
            Else
                crc >>= 1
            End If
        Next
        If crc >= &H8000 Then crc -= &H10000
        Return CShort(crc)
    End Function

    Public Function WNet_OpenEnum(Of T)(ByVal dwScope As Integer, ByVal dwType As Integer, ByVal dwUsage As Integer, ByRef lpNetResource As T, ByRef lphEnum As Integer) As Integer
        lphEnum = 0
        Return 1222
    End Function

    Public Function WNet_EnumResource(Of T)(ByVal hEnum As Integer, ByRef lpcCount As Integer, ByRef lpBuffer As Byte, ByRef lpBufferSize As Integer, ByRef lpNetResource As T, ByVal szRemoteName As String, ByVal dwRemoteNameSize As Integer, ByVal szComment As String, ByVal dwCommentSize As Integer) As Integer
        lpcCount = 0
        Return 259
    End Function

    Public Function WNet_CloseEnum(ByVal hEnum As Integer) As Integer
        Return 0
    End Function

End Module
