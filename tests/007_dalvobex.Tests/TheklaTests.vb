Imports skwsock4

''' <summary>
''' dalbevio's NetManager (Thekla) path as 001, 002 and 005 drive it: the key loaded from the
''' stored TheklaPara/DX_C3 form (encrypted with ELS2Key), a command sent over TCP with
''' Send_Command, the reply checked and handed back in retinfo.
''' </summary>
Public Class TheklaTests

    Private Const Typ As Byte = &HC0
    Private Const SNr As Integer = &H12AB34CD

    Private Shared Function Key16(ByVal seed As Integer) As String
        Dim s As String = ""
        For i As Integer = 0 To 15
            s = s & Chr((seed + i * 37) And &HFF)
        Next
        Return s
    End Function

    ''' <summary>A dalbevio on a socket to the peer, keyed as 001's THK_SetAES128Key does it.</summary>
    Private Shared Function Connect(ByVal peer As NetManagerPeer) As dalbevio
        Dim aes As New AES128
        Dim plainHex As String = ""
        For Each c As Char In peer.Key
            plainHex = plainHex & Right("0" & Hex(Asc(c)), 2)
        Next
        Dim sock As New xsock
        sock.Settings = "127.0.0.1"
        sock.CommPort = peer.Port
        Dim d As New dalbevio
        d.SockObject = sock
        d.THK_AESCount = 1
        d.THK_AESIndex = 1
        d.THK_SetAESKeyBuf32(aes.Encrypt4_32(plainHex, AES128.ELS2Key), True)
        Return d
    End Function

    Private Shared Function Send(ByVal d As dalbevio, ByVal cmd As String, ByRef retinfo As String) As Integer
        retinfo = ""
        Return d.Send_Command(Typ, SNr, cmd, -1, 0, 1000, 0, False, False, False, True, False, retinfo)
    End Function

    Private Shared Function Echo(ByVal plain() As Byte) As Byte()
        Dim r() As Byte = CType(plain.Clone(), Byte())
        r(0) = CByte(r(0) + 32)
        Return r
    End Function

    <Fact>
    Public Sub WriteIPData_FrameCarriesCommandDeviceAndData_ReplyComesBackAsHex()
        Using peer As New NetManagerPeer
            peer.Key = Key16(7)
            peer.Answer = AddressOf Echo
            Dim d As dalbevio = Connect(peer)
            Dim ipData As String = "7F000001FFFFFF007F0000FE"
            d.Set_EpromAddr(12, -1)
            d.Set_EpromHexBuf(ipData)
            Dim retinfo As String = ""

            Assert.Equal(0, Send(d, "T", retinfo))

            Assert.Equal(1, peer.Received.Count)
            Assert.Equal(New Byte() {Asc("T"), Typ, &H12, &HAB, &H34, &HCD, &H7F, 0, 0, 1, &HFF, &HFF, &HFF, 0, &H7F, 0, 0, &HFE}, peer.Received(0))
            Assert.Equal("C012AB34CD" & ipData, retinfo)
        End Using
    End Sub

    <Fact>
    Public Sub ReplyWithWrongCrc_IsRefused()
        Using peer As New NetManagerPeer
            peer.Key = Key16(99)
            peer.Answer = AddressOf Echo
            peer.BadCrc = True
            Dim retinfo As String = ""
            Assert.Equal(-8, Send(Connect(peer), "I", retinfo))
        End Using
    End Sub

    <Fact>
    Public Sub ErrorReply_GivesTheErrorTextTheCallersRetryOn()
        Using peer As New NetManagerPeer
            peer.Key = Key16(3)
            peer.Answer = Function(p) New Byte() {Asc("e"), Typ, &H12, &HAB, &H34, &HCD, Asc("B"), Asc("S"), Asc("Y")}
            Dim retinfo As String = ""
            Assert.Equal(-4, Send(Connect(peer), "I", retinfo))
            Assert.Equal("Error message: <BSY> received.!", retinfo)
        End Using
    End Sub

    <Fact>
    Public Sub ReplyUnderAnotherKey_IsNotTakenAsData()
        Using peer As New NetManagerPeer
            peer.Key = Key16(11)
            peer.Answer = AddressOf Echo
            Dim d As dalbevio = Connect(peer)
            peer.Key = Key16(12)
            Dim retinfo As String = ""
            Assert.NotEqual(0, Send(d, "I", retinfo))
        End Using
    End Sub

End Class
