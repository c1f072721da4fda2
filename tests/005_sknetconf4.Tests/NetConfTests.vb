Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' NETCONF's configuration run against a NetManager played on this machine: the broadcast search
''' and address assignment over UDP (port 19001) and the keyed TCP session (port 19000) at the
''' address the caller sets, 127.0.0.1.
''' </summary>
Public Class NetConfTests

    Private Const Typ As Byte = &HC0
    Private Shared ReadOnly SNr() As Byte = {&H12, &HAB, &H34, &HCD}

    ''' <summary>
    ''' A manager at the TCP end: echoes each command (command + 32, type, serial, data) and reports
    ''' status 0 to Alive; the key written with K takes over after the saving logout.
    ''' </summary>
    Private Shared Function Manager(ByVal peer As NetManagerPeer, ByVal keys As List(Of String)) As Func(Of Byte(), Byte())
        Dim pending As String = Nothing
        Return Function(p)
                   Dim r As New List(Of Byte)(p)
                   r(0) = CByte(p(0) + 32)
                   Select Case Chr(p(0))
                       Case "A" : r.Add(0)
                       Case "K"
                           pending = ""
                           For i As Integer = 6 To 21
                               pending = pending & Chr(p(i))
                           Next
                           keys.Add(pending)
                       Case "O" : If p(6) = 1 AndAlso pending IsNot Nothing Then peer.NextKey = pending
                   End Select
                   Return r.ToArray()
               End Function
    End Function

    <Fact>
    Public Sub NetManagerConfig_FindsTheManager_AssignsItsAddress_AndSetsANewKey()
        Dim aes As New AES128
        Dim keys As New List(Of String)
        Dim udpSeen As New List(Of String)
        Using peer As New NetManagerPeer(19000)
            peer.Key = aes(False)
            peer.Answer = Manager(peer, keys)
            Using udp As New UdpClient(New IPEndPoint(IPAddress.Any, 19001))
                Dim t As New Thread(Sub()
                                        Try
                                            Do
                                                Dim from As New IPEndPoint(IPAddress.Any, 0)
                                                Dim p() As Byte = NetManagerPeer.Unframe(udp.Receive(from), aes(False))
                                                udpSeen.Add(Chr(p(0)))
                                                Dim r As New List(Of Byte)
                                                r.Add(CByte(p(0) Xor &H20)) : r.Add(Typ) : r.AddRange(SNr)
                                                If Chr(p(0)) = "D" Then
                                                    r.AddRange(New Byte() {1, 6})
                                                    r.AddRange(System.Text.Encoding.ASCII.GetBytes("12??0143981"))
                                                Else
                                                    r.AddRange(p.Skip(6).Take(12))
                                                End If
                                                Dim f() As Byte = NetManagerPeer.Frame(r.ToArray(), aes(False))
                                                udp.Send(f, f.Length, from)
                                            Loop
                                        Catch ex As Exception
                                        End Try
                                    End Sub)
                t.IsBackground = True
                t.Start()

                Dim nc As New NETCONF
                Dim err As Integer
                Assert.True(nc.Set_DeviceData("12", "0000ABCD", "127.0.0.1", "255.255.255.0", "127.0.0.254", "", "", 2, 0, 0, err))
                Assert.True(nc.NetManagerConfig(err))
                Assert.Equal(0, err)

                Assert.Equal(New String() {"D", "P"}, udpSeen.ToArray())
                Dim ip, mask, gw, para, pro, label As String
                ip = "" : mask = "" : gw = "" : para = "" : pro = "" : label = ""
                Dim labelI, alive As Integer
                Assert.True(nc.Get_DeviceData("12", "0000ABCD", ip, mask, gw, para, pro, label, labelI, alive, err))
                ' type, serial and version of the manager, then the new key as stored (ELS2Key)
                Assert.Equal("C012AB34CD0106", Left(para, 14))
                Assert.Equal(1, keys.Count)
                Dim keyHex As String = ""
                For Each c As Char In keys(0)
                    keyHex = keyHex & Right("0" & Hex(Asc(c)), 2)
                Next
                Assert.Equal(keyHex, aes.Decrypt4_32(Mid(para, 15), AES128.ELS2Key))
                Assert.Equal(keys(0), peer.Key)
                Assert.Equal(0, alive)
            End Using
        End Using
    End Sub

End Class
