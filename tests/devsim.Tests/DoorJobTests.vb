Imports System.Net
Imports System.Net.Sockets
Imports skwsock4

''' <summary>
''' What 001's device jobs send to an ACM door device (type 32 hex) and a programming reader (type
''' 33 hex), through dalbevio as 001's DC.Send_DalbeVioX calls it, against the device stand-in
''' (stubs/devsim) on a free TCP port; and a Butler (type 16 hex), to which dalbevio sends BI frames
''' of six bytes and no short request.
''' </summary>
Public Class DoorJobTests
    Implements IDisposable

    Private Const Typ As Byte = &H32
    Private Const SNr As Integer = &H12AB
    Private ReadOnly Sim As Process
    Private ReadOnly Port As Integer

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(DoorJobTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ /dev=32000012AB /dev=33000012AC /dev=16000012AD /tcp=" & Port & " /thk=0 /udp=0")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Sim = Process.Start(psi)
        Assert.Equal("ready", Sim.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sim.StandardInput.WriteLine("quit")
        If Not Sim.WaitForExit(5000) Then Sim.Kill()
    End Sub

    Private Function Connect() As dalvobex.dalbevio
        Dim sock As New xsock
        sock.Settings = "127.0.0.1"
        sock.CommPort = Port
        Dim d As New dalvobex.dalbevio
        d.SockObject = sock
        Return d
    End Function

    Private Shared Function Send(ByVal d As dalvobex.dalbevio, ByVal cmd As String, ByVal block As Integer, ByRef retinfo As String) As Integer
        retinfo = ""
        Return d.Send_Command(Typ, SNr, cmd, block, 500, 2000, 0, True, True, False, True, False, retinfo)
    End Function

    <Fact>
    Public Sub ButlerReadsClockAndVersion()
        Dim d As dalvobex.dalbevio = Connect()
        Dim retinfo As String = ""
        Dim t As DateTime = Now
        Assert.Equal(0, d.Send_Command(&H16, &H12AD, "E", -1, 500, 2000, 0, True, True, False, True, False, retinfo))
        Assert.StartsWith(CStr((t.DayOfWeek + 6) Mod 7) & " " & Right(" " & t.Day, 2) & "." & t.ToString("MM.yyyy") & " ", retinfo)
        Assert.Equal(0, d.Send_Command(&H16, &H12AD, "Q", -1, 500, 2000, 0, True, True, False, True, False, retinfo))
        Assert.StartsWith("V1.6 - ", retinfo)
    End Sub

    <Fact>
    Public Sub CardsWritten_AreReadBackBlockByBlock()
        Dim d As dalvobex.dalbevio = Connect()
        Dim retinfo As String = ""
        ' seven cards: two "F" blocks of five and two
        d.DeviceCount = 1
        d.KeyCount = 7
        d.KeyDevice = 1
        d.Set_DevKeyCntBuf(1, 7)
        For k As Integer = 1 To 7
            d.Set_KeyBuf(1, k, &HA, &H1000 + k, 1)
            d.Set_KeyBuf_OEM(1, k, 0, Today.ToOADate(), Today.AddYears(1).ToOADate(), 0, 0)
        Next
        Assert.Equal(-4, Send(d, "F", 1, retinfo))
        Assert.Equal(-4, Send(d, "F", 2, retinfo))

        ' "T" as carddevF reads: blocks from 0 of five 21-byte records, until one is empty
        Assert.Equal(0, Send(d, "T", 0, retinfo))
        Assert.Equal(5 * 21, Len(retinfo))
        Assert.Equal(Chr(&HA) & Chr(0) & Chr(0) & Chr(&H10) & Chr(1), Left(retinfo, 5))
        Assert.Equal(0, Send(d, "T", 1, retinfo))
        Assert.Equal(2 * 21, Len(retinfo))
        Assert.Equal(Chr(&HA) & Chr(0) & Chr(0) & Chr(&H10) & Chr(7), Mid(retinfo, 22, 5))
        Assert.Equal(-4, Send(d, "T", 2, retinfo))
        Assert.Equal("", retinfo)
    End Sub

    ''' <summary>
    ''' A card written again (as the line server sends a changed person's card) is held once, with
    ''' what was written last: 001's card read takes a card listed twice for an error.
    ''' </summary>
    <Fact>
    Public Sub CardWrittenAgain_IsReadBackOnce()
        Dim d As dalvobex.dalbevio = Connect()
        Dim retinfo As String = ""
        d.DeviceCount = 1
        d.KeyCount = 2
        d.KeyDevice = 1
        d.Set_DevKeyCntBuf(1, 2)
        For k As Integer = 1 To 2
            d.Set_KeyBuf(1, k, &HA, &H1000 + k, 1)
            d.Set_KeyBuf_OEM(1, k, 0, Today.ToOADate(), Today.AddYears(1).ToOADate(), 0, 0)
        Next
        Assert.Equal(-4, Send(d, "F", 1, retinfo))
        ' the first card again, valid a year longer
        d.Set_DevKeyCntBuf(1, 1)
        d.Set_KeyBuf_OEM(1, 1, 0, Today.ToOADate(), Today.AddYears(2).ToOADate(), 0, 0)
        Assert.Equal(-4, Send(d, "F", 1, retinfo))

        Assert.Equal(0, Send(d, "T", 0, retinfo))
        Assert.Equal(2 * 21, Len(retinfo))
        Assert.Equal(Chr(&HA) & Chr(0) & Chr(0) & Chr(&H10) & Chr(1), Left(retinfo, 5))
        Assert.Equal(Chr(&HA) & Chr(0) & Chr(0) & Chr(&H10) & Chr(2), Mid(retinfo, 22, 5))
        ' the first card's end as written the second time, the second card's as written before
        Assert.NotEqual(Mid(retinfo, 12, 5), Mid(retinfo, 33, 5))
    End Sub

    <Fact>
    Public Sub Version_IsShownAsVersionAndDate()
        Dim retinfo As String = ""
        Assert.Equal(0, Send(Connect(), "Q", -1, retinfo))
        Assert.Matches("^V1\.6 - [ \d]\d\.\d\d\.\d\d$", retinfo)
    End Sub

    ''' <summary>The reader's commands in the order of 001's HitagSTrsProg (single blocks).</summary>
    <Fact>
    Public Sub HitagS_TagIsReadProgrammedAndReadAgain()
        Dim d As dalvobex.dalbevio = Connect()
        Dim retinfo As String = ""
        Dim rdr As Integer = &H12AC
        ' no transponder in the field: no data, which 001 answers with "present the transponder"
        Assert.Equal(-4, d.Send_Command(&H33, rdr, "S", 0, 500, 2000, 0, False, True, False, True, False, retinfo))
        Sim.StandardInput.WriteLine("tag 0C12345678")
        Assert.Equal("ok", Sim.StandardOutput.ReadLine())
        Assert.Equal(0, d.Send_Command(&H33, rdr, "S", 0, 500, 2000, 0, False, True, False, True, False, retinfo))
        Assert.Equal("0C12345678", Mid(retinfo, 5, 10))
        Assert.Equal("01", Mid(retinfo, 15, 2))
        Assert.Equal(16, Len(retinfo))

        ' the header block ("Z8": Z with bit 7) and the password parameter (Z, block 11)
        d.Set_EpromAddr(16, -1)
        d.Set_EpromHexBuf("00112233445566778899AABBCCDDEEFF")
        Assert.Equal(-4, d.Send_Command(&H33, rdr, Chr(&HDA), 1, 500, 2000, 0, False, True, False, True, False, retinfo))
        d.Set_EpromAddr(4, -1)
        d.Set_EpromHexBuf("0000ABCD")
        Assert.Equal(-4, d.Send_Command(&H33, rdr, "Z", 11, 500, 2000, 0, False, True, False, True, False, retinfo))
        Assert.Equal(0, d.Send_Command(&H33, rdr, "S", 0, 500, 2000, 0, False, True, False, True, False, retinfo))
        Assert.Equal(16, Len(retinfo))

        Sim.StandardInput.WriteLine("show")
        Dim kept As New List(Of String)
        Do
            Dim s As String = Sim.StandardOutput.ReadLine()
            If s Is Nothing OrElse s = "ok" Then Exit Do
            kept.Add(s)
        Loop
        Assert.Contains("tag block 1 00112233445566778899AABBCCDDEEFF", kept)
        Assert.Contains("tag block 11 0000ABCD", kept)
    End Sub

    ''' <summary>
    ''' All blocks at once ("1", as 001's HitagSTrsProg writes them in bulk: the header and the
    ''' blocks it numbers from 3): each lands on the block the single-block writes ("Z8") give it.
    ''' </summary>
    <Fact>
    Public Sub HitagS_BlocksWrittenAtOnce_LandWhereSingleBlocksDo()
        Dim d As dalvobex.dalbevio = Connect()
        Dim retinfo As String = ""
        Sim.StandardInput.WriteLine("tag 0C12345678")
        Assert.Equal("ok", Sim.StandardOutput.ReadLine())
        d.Set_EpromAddr(48, -1)
        d.Set_EpromHexBuf(New String("1"c, 32) & New String("3"c, 32) & New String("4"c, 32))
        Assert.Equal(-4, d.Send_Command(&H33, &H12AC, "1", -1, 500, 2000, 0, False, True, False, True, False, retinfo))

        Sim.StandardInput.WriteLine("show")
        Dim kept As New List(Of String)
        Do
            Dim s As String = Sim.StandardOutput.ReadLine()
            If s Is Nothing OrElse s = "ok" Then Exit Do
            If s.StartsWith("tag block ") Then kept.Add(s)
        Loop
        Assert.Equal({"tag block 1 " & New String("1"c, 32), "tag block 3 " & New String("3"c, 32), "tag block 4 " & New String("4"c, 32)}, kept)
    End Sub

End Class
