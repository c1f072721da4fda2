Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The far end of a NetManager TCP link for the tests: listens on 127.0.0.1, takes each frame
''' (STX, blocks + 2, AES blocks with 15/16+n length bytes, CRC-16 low byte first, ETX) with the
''' key it holds, and answers with the frame that Answer builds from the plain command bytes.
''' </summary>
Public Class NetManagerPeer
    Implements IDisposable

    Public Key As String
    Public Answer As Func(Of Byte(), Byte())
    Public ReadOnly Received As New List(Of Byte())
    ''' <summary>Flip a bit of the CRC of the next reply.</summary>
    Public BadCrc As Boolean
    Public ReadOnly Port As Integer
    Private ReadOnly Listener As TcpListener

    Public Sub New(Optional ByVal Port As Integer = 0)
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Me.Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Dim t As New Thread(AddressOf AcceptLoop)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim c As TcpClient
            Try
                c = Listener.AcceptTcpClient()
            Catch ex As Exception
                Exit Do
            End Try
            Dim t As New Thread(Sub() Serve(c))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal c As TcpClient)
        Dim s As NetworkStream = c.GetStream()
        Try
            Do
                Dim head(1) As Byte
                If Not ReadAll(s, head, 0, 2) Then Exit Do
                Dim f(head(1) + 2) As Byte
                f(0) = head(0) : f(1) = head(1)
                If Not ReadAll(s, f, 2, head(1) + 1) Then Exit Do
                Dim plain() As Byte = Unframe(f, Key)
                SyncLock Received
                    Received.Add(plain)
                End SyncLock
                Dim reply() As Byte = Frame(Answer(plain), Key)
                If BadCrc Then reply(reply.Length - 2) = reply(reply.Length - 2) Xor CByte(1)
                s.Write(reply, 0, reply.Length)
            Loop
        Catch ex As Exception
        End Try
        c.Close()
    End Sub

    Private Shared Function ReadAll(ByVal s As NetworkStream, ByVal b() As Byte, ByVal ofs As Integer, ByVal n As Integer) As Boolean
        Do While n > 0
            Dim r As Integer = s.Read(b, ofs, n)
            If r <= 0 Then Return False
            ofs += r : n -= r
        Loop
        Return True
    End Function

    Public Shared Function Crc(ByVal b() As Byte, ByVal first As Integer, ByVal last As Integer) As Short
        Dim r As Short = 0
        For i As Integer = first To last
            r = M16C_crc16(b(i), r)
        Next
        Return r
    End Function

    Public Shared Function Frame(ByVal plain() As Byte, ByVal key As String) As Byte()
        Dim aes As New AES128
        Dim n As Integer = Math.Max(1, (plain.Length + 14) \ 15)
        Dim f(n * 16 + 4) As Byte
        f(0) = 2 : f(1) = CByte(n * 16 + 2)
        For i As Integer = 0 To n - 1
            Dim blk(15) As Byte
            Dim cnt As Integer = Math.Min(15, plain.Length - i * 15)
            blk(0) = CByte(If(i = n - 1, 16 + cnt, 15))
            Array.Copy(plain, i * 15, blk, 1, cnt)
            aes.Encrypt4(blk, key, 10)
            Array.Copy(blk, 0, f, 2 + i * 16, 16)
        Next
        Dim c As Integer = Crc(f, 2, n * 16 + 1) And &HFFFF
        f(n * 16 + 2) = CByte(c And &HFF)
        f(n * 16 + 3) = CByte(c >> 8)
        f(n * 16 + 4) = 3
        Return f
    End Function

    ''' <summary>The plain bytes of a frame, Nothing when a framing or CRC check fails.</summary>
    Public Shared Function Unframe(ByVal f() As Byte, ByVal key As String) As Byte()
        Dim aes As New AES128
        If f(0) <> 2 OrElse f(f.Length - 1) <> 3 OrElse f(1) <> f.Length - 3 OrElse (f.Length - 5) Mod 16 <> 0 Then Return Nothing
        If Crc(f, 2, f.Length - 2) <> 0 Then Return Nothing
        Dim plain As New List(Of Byte)
        For i As Integer = 2 To f.Length - 4 Step 16
            Dim blk(15) As Byte
            Array.Copy(f, i, blk, 0, 16)
            aes.Decrypt4(blk, key, 10)
            Dim cnt As Integer = If(blk(0) = 15, 15, blk(0) And 15)
            For j As Integer = 1 To cnt
                plain.Add(blk(j))
            Next
        Next
        Return plain.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Stop()
    End Sub

End Class
