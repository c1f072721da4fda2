' Device stand-in (devsim): plays the door devices and NetManager network modules that 007's
' dalbevio talks to, on 127.0.0.1 and on a pseudo-terminal, written from dalbevio's own send and
' receive code. Each command frame is answered with the reply frame dalbevio's receive side checks:
' - door devices (the standard frame: "A", type, serial, command, length, data, checksum, CR, with
'   the type/serial scramble): handhelds (4-9), OEM (21) and ACM (49-63) answer each command with
'   a data reply (4 and 5 first answer a lone "A" with "a");
'   the other types first with the 12-byte acknowledge and then with the data reply to the data
'   request ("Z"), but the status ("R") at once. Each device keeps what it is written (clock "D", time zones "L", holidays "K",
'   cards "F" and a handheld's "D8", "H" clears them, "G" takes off those it names (type, serial))
'   and gives back the clock ("E"), its status ("R", the message bit
'   set while it holds events), the events ("V", "W", "I", "J"),
'   the cards ("T") and its version ("Q", 1.6; handhelds 4.4); a programming reader gives the transponder in its field
'   ("S") and writes blocks to it ("Z", "Z" with bit 7, all at once "1"); the SPS module a door is
'   written ("F8": OEM and ACM into its memory at the address given, the others their TAB_VZ;
'   "G8" the others' logic tables, "T8" the ACM parameters, "Q8" the ACM module's name) is kept too;
'   "Y" at a programming reader gives a page (4 bytes) of the transponder, page 8 the number "tag" gives;
'   "V8" at an ACM door gives the additional reader of a slot (type, serial) "U8" wrote, else FF FFFFFFFF;
'   "S8X" at OEM and ACM gives memory type 03, the number of those readers, no add-on modules, which are present;
'   "C" gives the bytes at an address of a door's memory: byte 4 the memory type 08 (002 reads it for
'   a door's transponder limit), every other byte 0;
' - a Butler (16) or Butler reader (0E), which dalbevio talks to in BI frames (command, four bytes,
'   XOR; no type or serial, no short request), answers each with command, the two address bytes,
'   two data bytes and XOR: 8 reads its EEPROM (version 1.6 at 0F and 0E, the clock BCD at 61-67),
'   9 writes it (the clock too), 70 gives its version data, 10 an empty event;
' - a handheld (4-9) answers for the doors it carries cards for: "B8" lists these doors, "O8" those it
'   holds events for; "T", "I", "J" through it give a door's cards and events in the layout 001
'   reads for that door through that handheld; "C8" with flag 4 clears the events of the doors
'   it names; "S" descriptions are kept, and a PDA (8, 9) gives those of transponders back with
'   "E8" and takes from them the mode, validity and first status byte of a card written by "D8";
' - NetManagers (STX, length, AES blocks, CRC-16, ETX; TCP and UDP broadcast): every command is
'   echoed with its data, what is set with S/T/Q/L (device, address, server, push data) is read
'   back with G/H/R/J, Alive ("A") reports status 0, a key set with "K" holds after the saving
'   logout, broadcasts "D"/"V" name the module and "P" sets and confirms its address; a door frame
'   in the module's AES blocks (a device behind the NetManager, DX_S0 2-4) goes to the door device
'   and its reply comes back in them.
' Console: "card TTSSSSSSSS [code]" presents a card (transponder type and serial) at every door
' device and records an access event (code 128 unless given), a handheld one for each door it
' carries cards for, as if collected there, until "C8" clears it; "tag TTSSSSSSSS [PPPPPPPP]" puts a Hitag-S
' transponder (with its page 8) into the field of every device ("tag" alone takes it out); "show" prints what the
' devices and the NetManager keep; "quit" ends. Settings (arguments): /dev=TTSSSSSSSS per door
' device (type and serial in hex), /nm=TTSSSSSSSS the NetManager, /tcp=port (door devices and
' NetManager, default 10002, the port 001 gives a device behind a NetManager), /thk=port
' (NetManager, default 19000), /udp=port (broadcasts and door devices on UDP, default 19001), /pty
' (serial families on a pseudo-terminal, its path is printed: COMn=<path> in els4.ini), /modem (the
' pseudo-terminal is a modem line with the devices behind it: AT commands, a dial (D) connects,
' +++ gives back the command mode).
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports dalvobex.FUNCTIONS

Module DEVSIM

    Private Const EVT_CARD As Byte = 128

    Private Class Door
        Public Typ As Byte
        Public SNr(3) As Byte
        Public ClockOffset As TimeSpan
        Public Holidays2() As Byte = New Byte(7) {}
        Public Zones As New SortedDictionary(Of Integer, Byte())
        Public Holidays() As Byte = New Byte() {}
        Public Cards As New List(Of Byte())
        Public Events As New List(Of Byte())
        Public PendingCmd As Byte
        Public PendingData() As Byte
        ''' <summary>The transponder in a programming reader's field (type, serial), and the blocks
        ''' written to it.</summary>
        Public Tag() As Byte
        Public TagBlocks As New SortedDictionary(Of Integer, Byte())
        ''' <summary>The SPS module written: OEM's and ACM's memory ("F8"), the blocks of "F8" (other
        ''' types), "G8" and "T8" by their first byte, and "Q8".</summary>
        Public SpsMemory As New List(Of Byte)
        Public Sps As New SortedDictionary(Of String, Byte())
        ''' <summary>What a handheld is written with "S" (type, serial, two texts, for a PDA
        ''' also the transponder's data), once for each type and serial.</summary>
        Public Descs As New List(Of Byte())
        ''' <summary>The memory "C" reads: byte 4 the memory type 08, the others zeros.</summary>
        Public Eprom() As Byte = {0, 0, 0, 0, 8}
        ''' <summary>A Butler's EEPROM (BI commands 8 and 9), its version 1.6 at &amp;HF and &amp;HE;
        ''' addresses 61-67 are its clock, written one field after the other (ClockSet).</summary>
        Public BiMemory() As Byte = New Byte(32767) {}
        Public ClockSet() As Byte
    End Class

    Private Class NetManager
        Public Typ As Byte
        Public SNr(3) As Byte
        Public Key As String
        Public NewKey As String
        ''' <summary>Data written with S, T, Q, L, read back with G, H, R, J; a new module holds
        ''' zeros as device data (S: type, serial, dialog type, RS232 setting, 7 bytes) and port
        ''' server data (Q: port, 2 bytes, and address, 4 bytes), and as IP data (T: address, mask,
        ''' gateway, 4 bytes each) the address it is reached at, 127.0.0.1/255.0.0.0, no gateway.</summary>
        Public Kept As New Dictionary(Of String, Byte()) From {{"S", New Byte(6) {}}, {"Q", New Byte(5) {}},
            {"T", New Byte() {127, 0, 0, 1, 255, 0, 0, 0, 0, 0, 0, 0}}}
    End Class

    Private ReadOnly ReadOf As New Dictionary(Of String, String) From {{"G", "S"}, {"H", "T"}, {"R", "Q"}, {"J", "L"}}

    Private ReadOnly Doors As New List(Of Door)
    Private NM As NetManager
    Private ReadOnly Aes As New AES128
    Private ReadOnly Lock As New Object

    Private Function ParseDevice(ByVal s As String, ByRef typ As Byte, ByRef snr() As Byte) As Boolean
        If Len(s) <> 10 Then Return False
        typ = CByte(Val("&H" & Mid(s, 1, 2)))
        For i As Integer = 0 To 3
            snr(i) = CByte(Val("&H" & Mid(s, 3 + i * 2, 2)))
        Next
        Return True
    End Function

    Private Function Hex2(ByVal b() As Byte) As String
        Return BitConverter.ToString(b).Replace("-", "")
    End Function

    Sub Main(ByVal args() As String)
        Dim tcpPort As Integer = 10002, thkPort As Integer = 19000, udpPort As Integer = 19001
        Dim usePty, useModem As Boolean
        NM = New NetManager With {.Typ = &HC0, .SNr = {0, 0, 0, 1}, .Key = Aes(False)}
        For Each a As String In args
            Dim k As String = LCase(a.Split("="c)(0)), v As String = If(a.Contains("="), a.Substring(a.IndexOf("="c) + 1), "")
            Select Case k
                Case "/dev"
                    Dim d As New Door
                    d.BiMemory(&HF) = 1 : d.BiMemory(&HE) = 6
                    If ParseDevice(v, d.Typ, d.SNr) Then Doors.Add(d)
                Case "/nm" : ParseDevice(v, NM.Typ, NM.SNr)
                Case "/tcp" : tcpPort = CInt(v)
                Case "/thk" : thkPort = CInt(v)
                Case "/udp" : udpPort = CInt(v)
                Case "/pty" : usePty = True
                Case "/modem" : usePty = True : useModem = True
            End Select
        Next
        For Each p As Integer In {tcpPort, thkPort}
            If p <= 0 Then Continue For
            Dim l As New TcpListener(IPAddress.Loopback, p)
            l.Start()
            StartThread(Sub() AcceptLoop(l))
        Next
        If udpPort > 0 Then
            Dim u As New UdpClient(New IPEndPoint(IPAddress.Any, udpPort))
            StartThread(Sub() UdpLoop(u))
        End If
        If usePty Then Console.WriteLine("pty " & Pty.Open(useModem))
        Console.WriteLine("ready")
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing OrElse line.Trim() = "quit" Then Exit Do
            Dim w() As String = line.Trim().Split(" "c)
            SyncLock Lock
                Select Case w(0)
                    Case "card"
                        Dim t As Byte, s(3) As Byte
                        If w.Length > 1 AndAlso ParseDevice(w(1), t, s) Then
                            For Each d As Door In Doors
                                If d.Typ >= 4 AndAlso d.Typ <= 9 Then
                                    HandheldCard(d, If(w.Length > 2, CByte(w(2)), EVT_CARD), t, s)
                                Else
                                    d.Events.Add(CardEvent(d, If(w.Length > 2, CByte(w(2)), EVT_CARD), t, s))
                                End If
                            Next
                            Console.WriteLine("ok")
                        Else
                            Console.WriteLine("card TTSSSSSSSS [code]")
                        End If
                    Case "tag"
                        ' a Hitag-S transponder put into (or, without one, taken out of) the field
                        ' of every door device, with the number printed on it as its page 8
                        Dim t As Byte, s(3) As Byte
                        Dim ok As Boolean = w.Length > 1 AndAlso ParseDevice(w(1), t, s)
                        For Each d As Door In Doors
                            d.Tag = If(ok, New Byte() {t}.Concat(s).ToArray(), Nothing)
                            d.TagBlocks.Clear()
                            If ok AndAlso w.Length > 2 Then d.TagBlocks(8) = Enumerable.Range(0, 4).Select(Function(i) CByte(Val("&H" & Mid(w(2), 1 + i * 2, 2)))).ToArray()
                        Next
                        Console.WriteLine("ok")
                    Case "show"
                        For Each d As Door In Doors
                            Console.WriteLine("device " & Hex2({d.Typ}) & Hex2(d.SNr) & " clock " & Format(Now + d.ClockOffset, "dd.MM.yyyy HH:mm:ss"))
                            For Each z As KeyValuePair(Of Integer, Byte()) In d.Zones
                                Console.WriteLine("zone " & z.Key & " " & Hex2(z.Value))
                            Next
                            Console.WriteLine("holidays " & Hex2(d.Holidays))
                            For Each c As Byte() In d.Cards
                                Console.WriteLine("cards " & Hex2(c))
                            Next
                            Console.WriteLine("events " & d.Events.Count)
                            If d.Tag IsNot Nothing Then Console.WriteLine("tag " & Hex2(d.Tag))
                            For Each b As KeyValuePair(Of Integer, Byte()) In d.TagBlocks
                                Console.WriteLine("tag block " & b.Key & " " & Hex2(b.Value))
                            Next
                            If d.SpsMemory.Count > 0 Then Console.WriteLine("sps memory " & Hex2(d.SpsMemory.ToArray()))
                            For Each b As KeyValuePair(Of String, Byte()) In d.Sps
                                Console.WriteLine("sps " & b.Key & " " & Hex2(b.Value))
                            Next
                        Next
                        Console.WriteLine("netmanager " & Hex2({NM.Typ}) & Hex2(NM.SNr))
                        For Each k As KeyValuePair(Of String, Byte()) In NM.Kept
                            Console.WriteLine("netmanager " & k.Key & " " & Hex2(k.Value))
                        Next
                        Console.WriteLine("ok")
                End Select
            End SyncLock
        Loop
    End Sub

    Private Sub StartThread(ByVal a As ThreadStart)
        Dim t As New Thread(a)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub AcceptLoop(ByVal l As TcpListener)
        Do
            Dim c As TcpClient = l.AcceptTcpClient()
            StartThread(Sub()
                            Dim s As NetworkStream = c.GetStream()
                            Serve(Function(b) s.Read(b, 0, b.Length), Sub(b) s.Write(b, 0, b.Length))
                            c.Close()
                        End Sub)
        Loop
    End Sub

    ''' <summary>
    ''' Takes frames out of a byte stream (socket or terminal) and writes each reply. With modem,
    ''' the stream is a modem line: its AT commands (lines ending in CR) are answered OK, a dial
    ''' (the command D anywhere in the line, as in ATDT... or AT X3 DT 0,,,...) with CONNECT, after
    ''' which the frames go to the devices behind it until the escape (+++) gives back OK and the
    ''' command mode (ATH hangs up: OK).
    ''' </summary>
    Public Sub Serve(ByVal read As Func(Of Byte(), Integer), ByVal write As Action(Of Byte()), Optional ByVal modem As Boolean = False)
        Dim buf As New List(Of Byte)
        Dim chunk(4095) As Byte
        Dim online As Boolean = Not modem
        Dim thk As Boolean
        Try
            Do
                Dim n As Integer = read(chunk)
                If n <= 0 Then Exit Do
                buf.AddRange(chunk.Take(n))
                Do While Not online
                    Dim cr As Integer = buf.IndexOf(13)
                    If cr < 0 Then Exit Do
                    Dim cmd As String = UCase(Trim(System.Text.Encoding.ASCII.GetString(buf.Take(cr).ToArray()).Replace(vbLf, "")))
                    buf.RemoveRange(0, cr + 1)
                    If Not cmd.StartsWith("AT") Then Continue Do
                    ' D (tone T, pulse P) after other commands such as X3, spaces ignored; &D2 is no dial
                    online = Regex.IsMatch(cmd.Replace(" ", ""), "^AT(?:(?:[&\\%][A-Z]|[A-CE-Z])\d*(?:=\d*)?)*D[TP]?[\d,]")
                    write(System.Text.Encoding.ASCII.GetBytes(vbCrLf & If(online, "CONNECT", "OK") & vbCrLf))
                Loop
                If modem AndAlso online AndAlso buf.Count >= 3 AndAlso buf.Skip(buf.Count - 3).All(Function(x) x = Asc("+")) Then
                    buf.Clear()
                    online = False
                    write(System.Text.Encoding.ASCII.GetBytes(vbCrLf & "OK" & vbCrLf))
                End If
                If online AndAlso buf.Count = 1 AndAlso buf(0) = &H41 AndAlso Doors.Any(Function(x) x.Typ = 4 OrElse x.Typ = 5) Then
                    ' a handheld of type 4 or 5 acknowledges the lone "A" in front of each command
                    buf.Clear()
                    write({&H61})
                End If
                Do While online AndAlso buf.Count >= 2
                    Dim flen As Integer
                    If thk OrElse buf(0) <> 2 AndAlso buf(0) <> &H41 AndAlso buf(0) <> Asc("+") Then
                        ' a door frame the NetManager passes on to the device behind it, in its AES blocks
                        Dim t() As Byte = Tunnel(buf, flen)
                        If t IsNot Nothing Then
                            thk = True
                            buf.RemoveRange(0, flen)
                            SyncLock Lock
                                t = DoorFrame(t)
                            End SyncLock
                            If t IsNot Nothing Then write(Frame(t, NM.Key).Skip(2).Take(((t.Length + 14) \ 15) * 16).ToArray())
                            Continue Do
                        End If
                        If flen = 0 AndAlso (thk OrElse buf.Count >= 16) Then Exit Do
                    End If
                    If buf(0) = 2 Then
                        flen = buf(1) + 3
                    ElseIf buf(0) = &H41 Then
                        If buf.Count < 8 Then Exit Do
                        flen = buf(7) + 10
                    ElseIf buf(0) = Asc("+") Then
                        Exit Do
                    ElseIf Doors.Any(Function(x) IsButler(x.Typ)) Then
                        flen = 6
                    Else
                        buf.RemoveAt(0)
                        Continue Do
                    End If
                    If buf.Count < flen Then Exit Do
                    Dim f() As Byte = buf.Take(flen).ToArray()
                    buf.RemoveRange(0, flen)
                    Dim reply() As Byte
                    SyncLock Lock
                        If f(0) = 2 Then
                            reply = NetManagerFrame(f)
                        ElseIf f(0) = &H41 Then
                            reply = DoorFrame(f)
                        Else
                            reply = ButlerFrame(f)
                        End If
                    End SyncLock
                    If reply IsNot Nothing Then write(reply)
                Loop
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A door frame that 001 and 002 send over TCP to a device behind a NetManager (DX_S0 2-4),
    ''' in the module's AES blocks (dalbevio's THK_Encode_1_15: 15 bytes a block, the last marked 16
    ''' + its count): the frame once all its blocks are in buf (n their bytes), else Nothing with n
    ''' 0 (more to come) or -1 (buf starts with no such block).
    ''' </summary>
    Private Function Tunnel(ByVal buf As List(Of Byte), ByRef n As Integer) As Byte()
        Dim plain As New List(Of Byte)
        n = 0
        Do While n + 16 <= buf.Count
            Dim blk() As Byte = buf.Skip(n).Take(16).ToArray()
            Aes.Decrypt4(blk, NM.Key, 10)
            If blk(0) <> 15 AndAlso (blk(0) And &HF0) <> 16 Then n = -1 : Return Nothing
            n += 16
            plain.AddRange(blk.Skip(1).Take(If(blk(0) = 15, 15, blk(0) And 15)))
            If blk(0) <> 15 Then
                If plain.Count > 0 AndAlso plain(0) = &H41 Then Return plain.ToArray()
                n = -1 : Return Nothing
            End If
        Loop
        n = 0
        Return Nothing
    End Function

    '---------------------------------------------------------------- door devices

    ''' <summary>dalbevio's Crypto: XOR with a key stream from type and serial, bytes 2-6 and 9-N.</summary>
    Private Sub Scramble(ByVal typ As Byte, ByVal snr() As Byte, ByVal b() As Byte)
        Dim k(5) As Byte
        k(0) = typ Xor &H48 : k(1) = snr(0) Xor &H61 : k(2) = snr(1) Xor &H72 : k(3) = snr(2) Xor &H72 : k(4) = snr(3) Xor &H79
        Dim idx As Integer = 2, ki As Integer = 4
        For cnt As Integer = 1 To b(0) - 3
            b(idx) = b(idx) Xor k(ki)
            If idx = 6 Then idx += 3 Else idx += 1
            If ki = 0 Then
                k(5) = k(0)
                For j As Integer = 0 To 4
                    k(j) = CByte(((k(j) And &H1F) * 8 + (k(j + 1) And &HE0) \ 32) And &HFF)
                Next
                ki = 4
            Else
                ki -= 1
            End If
        Next
    End Sub

    Private Function Sum(ByVal b() As Byte, ByVal first As Integer, ByVal last As Integer) As Byte
        Dim s As Integer
        For i As Integer = first To last
            s += b(i)
        Next
        Return CByte(s And &HFF)
    End Function

    ''' <summary>A reply in dalbevio's layout: "a", type, serial, code, length, echo, status, data.</summary>
    Private Function DoorReply(ByVal d As Door, ByVal code As Byte, ByVal echo As Byte, ByVal data() As Byte) As Byte()
        Dim n As Integer = 12 + data.Length
        Dim r(n) As Byte
        r(0) = CByte(n) : r(1) = Asc("a") : r(2) = d.Typ
        Array.Copy(d.SNr, 0, r, 3, 4)
        r(7) = code : r(8) = CByte(n - 10) : r(9) = echo : r(10) = 0
        Array.Copy(data, 0, r, 11, data.Length)
        r(n - 1) = Sum(r, 2, n - 2) : r(n) = 13
        Scramble(d.Typ, d.SNr, r)
        Return r.Skip(1).ToArray()
    End Function

    ''' <summary>The Butler (16) and the Butler reader (0E), which dalbevio addresses as a Butler.</summary>
    Private Function IsButler(ByVal typ As Byte) As Boolean
        Return typ = &H16 OrElse typ = &HE
    End Function

    ''' <summary>The Butler's clock as its EEPROM holds it at 61-67: second, minute, hour, weekday
    ''' (Sunday 0), day, month, year, in BCD.</summary>
    Private Function ButlerClock(ByVal d As Door) As Byte()
        Dim t As DateTime = Now + d.ClockOffset
        Return {Bcd(t.Second), Bcd(t.Minute), Bcd(t.Hour), CByte(t.DayOfWeek), Bcd(t.Day), Bcd(t.Month), Bcd(t.Year Mod 100)}
    End Function

    ''' <summary>
    ''' A Butler's BI frame (dalbevio's Send_BI_Command): command, four bytes, the XOR of them; no
    ''' type or serial, so the first Butler answers. The reply is the command, the two address bytes
    ''' echoed and two data bytes, with its XOR; 8 reads a byte of the EEPROM (the first data byte), 9
    ''' writes one, 70 gives the version data (four bytes), 10 (an event) 12 bytes, all FF: none.
    ''' </summary>
    Private Function ButlerFrame(ByVal f() As Byte) As Byte()
        Dim d As Door = Doors.FirstOrDefault(Function(x) IsButler(x.Typ))
        If d Is Nothing OrElse f.Length <> 6 OrElse (f(0) Xor f(1) Xor f(2) Xor f(3) Xor f(4)) <> f(5) Then Return Nothing
        Dim adr As Integer = f(1) + f(2) * 256
        Dim r() As Byte = {f(0), f(1), f(2), 0, 0, 0}
        Select Case f(0)
            Case 8
                r(3) = If(adr >= 61 AndAlso adr <= 67, ButlerClock(d)(adr - 61), d.BiMemory(adr And &H7FFF))
            Case 9
                If adr >= 61 AndAlso adr <= 67 Then
                    ' dalbevio's "D" writes year, month, day, weekday, hour, minute, second
                    If d.ClockSet Is Nothing Then d.ClockSet = ButlerClock(d)
                    d.ClockSet(adr - 61) = f(3)
                    Dim c() As Integer = d.ClockSet.Select(Function(b) CInt(b \ 16) * 10 + (b And 15)).ToArray()
                    Dim t As DateTime
                    If DateTime.TryParse(String.Format("{0}-{1}-{2} {3}:{4}:{5}", 2000 + c(6), c(5), c(4), c(2), c(1), c(0)), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, t) Then d.ClockOffset = t - Now
                    If adr = 61 Then d.ClockSet = Nothing
                Else
                    d.BiMemory(adr And &H7FFF) = f(3)
                End If
            Case 70
                r = {f(0), CByte(FirmwareDate.Month * 16), Bcd(FirmwareDate.Day), Bcd(FirmwareDate.Minute), Bcd(FirmwareDate.Year Mod 100), 0}
            Case 10
                r = {f(0), f(1), f(2), &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, 0}
        End Select
        Dim bcc As Byte = 0
        For i As Integer = 0 To r.Length - 2
            bcc = bcc Xor r(i)
        Next
        r(r.Length - 1) = bcc
        Return r
    End Function

    ''' <summary>The types that answer each command with its data reply: the handhelds (4-9), OEM and ACM.</summary>
    Private Function IsDirect(ByVal typ As Byte) As Boolean
        Return (typ >= 4 AndAlso typ <= 9) OrElse typ = 21 OrElse (typ >= 49 AndAlso typ <= 63)
    End Function

    Private Function DoorFrame(ByVal w() As Byte) As Byte()
        For Each d As Door In Doors
            Dim b(w.Length) As Byte
            b(0) = CByte(w.Length)
            Array.Copy(w, 0, b, 1, w.Length)
            Scramble(d.Typ, d.SNr, b)
            If b(2) <> d.Typ OrElse Not b.Skip(3).Take(4).SequenceEqual(d.SNr) Then Continue For
            Dim n As Integer = b(0)
            If b(n) <> 13 OrElse b(n - 1) <> Sum(b, 2, n - 2) Then Continue For
            Dim cmd As Byte = b(7)
            Dim payload() As Byte = b.Skip(9).Take(b(8)).ToArray()
            ' the status: dalbevio asks every type with "R" itself, not "Z", and reads its data reply at once
            If IsDirect(d.Typ) OrElse cmd = Asc("R") Then Return DoorReply(d, CByte((cmd + 32) And &HFF), b(n - 1), DoorCommand(d, cmd, payload))
            If cmd = &H5A Then
                ' the data request: the reply to the command acknowledged before
                Dim data() As Byte = If(d.PendingData, New Byte() {})
                Dim code As Byte = If(d.PendingData Is Nothing, cmd, d.PendingCmd)
                d.PendingData = Nothing
                Return DoorReply(d, CByte((code + 32) And &HFF), b(n - 1), data)
            End If
            d.PendingCmd = cmd
            d.PendingData = DoorCommand(d, cmd, payload)
            Dim a(12) As Byte
            a(0) = 12 : a(1) = Asc("a") : a(2) = d.Typ
            Array.Copy(d.SNr, 0, a, 3, 4)
            a(7) = &H7A : a(8) = 2 : a(9) = b(n - 1) : a(10) = 0 : a(11) = Sum(a, 2, 10) : a(12) = 13
            Scramble(d.Typ, d.SNr, a)
            Return a.Skip(1).ToArray()
        Next
        Return Nothing
    End Function

    ''' <summary>Does what the command asks and returns the data of its reply.</summary>
    Private Function DoorCommand(ByVal d As Door, ByVal cmd As Byte, ByVal p() As Byte) As Byte()
        If d.Typ >= 4 AndAlso d.Typ <= 9 Then
            Dim r() As Byte = HandheldCommand(d, cmd, p)
            If r IsNot Nothing Then Return r
        End If
        Select Case Chr(cmd)
            Case "D"
                If p.Length >= 8 Then
                    Dim t As New DateTime(p(2) * 100 + p(3), p(1), p(0), p(5), p(6), p(7))
                    d.ClockOffset = t - Now
                    If p.Length >= 16 Then Array.Copy(p, 8, d.Holidays2, 0, 8)
                End If
            Case "E"
                Dim t As DateTime = Now + d.ClockOffset
                Dim r As New List(Of Byte)({CByte(t.Day), CByte(t.Month), CByte(t.Year \ 100), CByte(t.Year Mod 100), CByte((t.DayOfWeek + 6) Mod 7), CByte(t.Hour), CByte(t.Minute), CByte(t.Second)})
                If Not IsDirect(d.Typ) Then r.AddRange(d.Holidays2)
                Return r.ToArray()
            Case "L"
                If p.Length > 0 Then d.Zones(p(0)) = p
            Case "K"
                d.Holidays = p
            Case "F", Chr(&HC4), "G"
                ' each card (behind a handheld's 5 bytes of the device it carries them to: type
                ' first) is held once: a card written again (type, serial) takes its former place.
                ' Cards of OEM and ACM (and all that handhelds 8 and 9 carry) are 21 bytes, the
                ' others' 6 (type, serial, zone); "D8" (&HC4, a handheld's "F" for the newer
                ' families) carries 9 (type, serial, zone, three status bytes); "G" takes the cards
                ' it names off, OEM and ACM 5 bytes each (type, serial), the others 6 as "F"
                Dim pre As Integer = If(d.Typ >= 4 AndAlso d.Typ <= 9, 5, 0)
                Dim t As Byte = If(pre > 0, p.FirstOrDefault(), d.Typ)
                Dim size As Integer = If(cmd = &HC4, 9, If(d.Typ = 8 OrElse d.Typ = 9 OrElse t = 21 OrElse t >= 49 AndAlso t <= 63, If(cmd = Asc("G"), 5, 21), 6))
                For i As Integer = pre To p.Length - size Step size
                    Dim c() As Byte = p.Take(pre).Concat(p.Skip(i).Take(size)).ToArray()
                    Dim at As Integer = d.Cards.FindIndex(Function(x) x.Take(pre + 5).SequenceEqual(c.Take(pre + 5)))
                    If cmd <> Asc("G") Then
                        If at < 0 Then d.Cards.Add(c) Else d.Cards(at) = c
                    ElseIf at >= 0 Then
                        d.Cards.RemoveAt(at)
                    End If
                Next
            Case "H"
                d.Cards.Clear()
            Case "T"
                ' the cards it holds, 21 bytes each as "F" wrote them, five a block (block number
                ' low byte first, from 0), the types with the acknowledge 6 bytes each (type,
                ' serial, zone), ten a block (its number one byte); past the last card the reply is empty
                If Not IsDirect(d.Typ) AndAlso p.Length > 0 Then Return d.Cards.SelectMany(Function(c) c).Skip(p(0) * 60).Take(60).ToArray()
                If p.Length < 2 Then Exit Select
                Return d.Cards.SelectMany(Function(c) c).Skip((p(0) + p(1) * 256) * 105).Take(105).ToArray()
            Case "C"
                ' the memory at an address: count, address low byte first (OEM and ACM a third byte)
                If p.Length >= 3 Then Return Enumerable.Range(p(1) + p(2) * 256, p(0)).Select(Function(i) If(i < d.Eprom.Length, d.Eprom(i), CByte(0))).ToArray()
            Case "S"
                ' a programming reader: the transponder in its field (two bytes 001 doesn't read,
                ' type, serial, authentication mode 1); no transponder, no data
                If d.Tag IsNot Nothing Then Return New Byte() {0, 0}.Concat(d.Tag).Concat({CByte(1)}).ToArray()
            Case "Y"
                ' a programming reader: a page (4 bytes) of the transponder in its field, as kept
                ' (page 8 the number printed on it, as "tag" gives it), else zeros
                If d.Tag IsNot Nothing AndAlso p.Length > 0 Then Return If(d.TagBlocks.ContainsKey(p(0)), d.TagBlocks(p(0)).Take(4).ToArray(), New Byte(3) {})
            Case "Z", Chr(&HDA)
                ' a block (number, data) written to the transponder in the field
                If d.Tag IsNot Nothing AndAlso p.Length > 1 Then d.TagBlocks(p(0)) = p.Skip(1).ToArray()
            Case "1"
                ' all blocks at once, 16 bytes each: the header (block 1), then the blocks from 3
                ' on (block 2 holds the parameters 9-11 that "Z" writes)
                If d.Tag IsNot Nothing Then
                    For i As Integer = 0 To p.Length \ 16 - 1
                        d.TagBlocks(If(i = 0, 1, i + 2)) = p.Skip(i * 16).Take(16).ToArray()
                    Next
                End If
            Case Chr(&HC6)
                ' "F8": OEM and ACM write a count of bytes at an address (low byte first) into the
                ' SPS module's memory (its byte 0 "60" opens and "61" locks it); the others get
                ' their TAB_VZ (times, time zone) whole
                If d.Typ = 21 OrElse d.Typ >= 49 AndAlso d.Typ <= 63 Then
                    If p.Length < 3 Then Exit Select
                    Dim a As Integer = p(1) + p(2) * 256
                    Do While d.SpsMemory.Count < a + p(0)
                        d.SpsMemory.Add(0)
                    Loop
                    For i As Integer = 0 To Math.Min(p(0), p.Length - 3) - 1
                        d.SpsMemory(a + i) = p(3 + i)
                    Next
                Else
                    d.Sps("F8") = p
                End If
            Case Chr(&HC7), Chr(&HD4), Chr(&HD5)
                ' "G8" a logic table ("00" AND, "01" OR), "T8" an ACM parameter (number, value),
                ' "U8" an ACM door's additional reader (slot 1-3, type, serial), each kept by its first byte
                If p.Length > 0 Then d.Sps(If(cmd = &HC7, "G8 ", If(cmd = &HD4, "T8 ", "U8 ")) & Hex2({p(0)})) = p
            Case Chr(&HD6)
                ' "V8": the additional reader in the slot named (type, serial) as "U8" wrote it, an
                ' empty slot FF FFFFFFFF
                If p.Length > 0 Then Return If(d.Sps.ContainsKey("U8 " & Hex2({p(0)})), d.Sps("U8 " & Hex2({p(0)})).Skip(1).ToArray(), Enumerable.Repeat(CByte(255), 5).ToArray())
            Case Chr(&HD3)
                ' "S8X" at OEM and ACM: memory type 03 (as 001 makes it up for a V1 door), the number of
                ' additional readers (the slots "U8" filled), five bytes of add-on modules (none),
                ' the readers present (bit 0 slot 1), two bytes 0
                Dim rd As List(Of Byte) = d.Sps.Where(Function(x) x.Key.StartsWith("U8 ") AndAlso x.Value.Length > 1 AndAlso x.Value(1) <> 255).Select(Function(x) x.Value(0)).ToList()
                If d.Typ = 21 OrElse d.Typ >= 49 AndAlso d.Typ <= 63 Then Return {3, CByte(rd.Count), 0, 0, 0, 0, 0, CByte(rd.Sum(Function(x) 1 << (x - 1)) And 255), 0, 0}
            Case Chr(&HD1)
                ' "Q8": the name of the ACM module
                d.Sps("Q8") = p
            Case "Q"
                ' firmware date (day, month, year as BCD digits) and version (major, minor nibbles):
                ' 1.6, and 4.4 for the handhelds, the newest handheld layout dalbevio knows (44)
                Return {Bcd(FirmwareDate.Day), Bcd(FirmwareDate.Month), Bcd(FirmwareDate.Year Mod 100), CByte(If(d.Typ >= 4 AndAlso d.Typ <= 9, &H44, &H16))}
            Case "R"
                ' the status: two bytes, the message bit (bit 7) of the second set while events
                ' wait; ACM and OEM (with handhelds 8 and 9) give six, of which 002 takes the first
                ' and the fifth
                Dim msg As Byte = CByte(If(d.Events.Count > 0, &H80, 0))
                If d.Typ = 8 OrElse d.Typ = 9 OrElse d.Typ = 21 OrElse d.Typ >= 49 AndAlso d.Typ <= 63 Then Return {0, 0, 0, 0, msg, 0}
                Return {0, msg}
            Case "V", "W", "I", "J"
                Dim r As New List(Of Byte)
                Do While d.Events.Count > 0 AndAlso r.Count + d.Events(0).Length <= 240
                    r.AddRange(d.Events(0))
                    d.Events.RemoveAt(0)
                Loop
                Return r.ToArray()
        End Select
        Return New Byte() {}
    End Function

    ''' <summary>The date devsim was built, which it gives as its firmware's.</summary>
    Private ReadOnly FirmwareDate As DateTime = IO.File.GetLastWriteTime(Reflection.Assembly.GetExecutingAssembly().Location)

    Private Function Bcd(ByVal n As Integer) As Byte
        Return CByte((n \ 10) * 16 + n Mod 10)
    End Function

    ''' <summary>
    ''' An access event at the device's clock: 10 bytes (code, packed date and time, transponder
    ''' type, serial) for the types whose events 002 reads as 10 bytes, else 8 bytes (code, day and
    ''' hour, minute, month and type, serial).
    ''' </summary>
    Private Function CardEvent(ByVal d As Door, ByVal code As Byte, ByVal ttyp As Byte, ByVal tsnr() As Byte) As Byte()
        Dim t As DateTime = Now + d.ClockOffset
        Select Case d.Typ
            Case &H14, &H15, &H16, &H18, &H22, &H32, &H34, &H36, &H3C, &H3E, &H3F, &H4B, &H4F
                Dim e(9) As Byte
                e(0) = code
                e(1) = CByte(t.Day * 8 + t.Month \ 2)
                e(2) = CByte((t.Month And 1) * 128 + (t.Year - 2000) * 2 + t.Hour \ 16)
                e(3) = CByte((t.Hour And 15) * 16 + t.Minute \ 4)
                e(4) = CByte((t.Minute And 3) * 64 + t.Second)
                e(5) = CByte(ttyp And 63)
                Array.Copy(tsnr, 0, e, 6, 4)
                Return e
            Case Else
                Dim e(7) As Byte
                e(0) = code
                e(1) = CByte(t.Day * 8 + t.Hour \ 4)
                e(2) = CByte((t.Hour And 3) * 64 + t.Minute)
                e(3) = CByte(t.Month * 16 + (ttyp And 15))
                Array.Copy(tsnr, 0, e, 4, 4)
                Return e
        End Select
    End Function

    '---------------------------------------------------------------- handhelds

    ''' <summary>The transponder types whose descriptions a PDA gives back with "E8" (those carddevF takes).</summary>
    Private ReadOnly TransponderTypes() As Byte = {0, 1, 2, 3, &HA, &HC, &H2A, &H2B}

    ''' <summary>The doors (type, serial) in front of what a handheld keeps, each once, in the order first kept.</summary>
    Private Function Carried(ByVal kept As List(Of Byte())) As List(Of Byte())
        Return kept.Select(Function(x) x.Take(5).ToArray()).GroupBy(Function(x) Hex2(x)).Select(Function(g) g.First()).ToList()
    End Function

    ''' <summary>A card presented at a handheld: an event at each door it carries cards for, in the
    ''' door type's layout, kept behind the door's five bytes as if collected there.</summary>
    Private Sub HandheldCard(ByVal d As Door, ByVal code As Byte, ByVal ttyp As Byte, ByVal tsnr() As Byte)
        For Each door As Byte() In Carried(d.Cards)
            d.Events.Add(door.Concat(CardEvent(New Door With {.Typ = door(0), .ClockOffset = d.ClockOffset}, code, ttyp, tsnr)).ToArray())
        Next
    End Sub

    ''' <summary>
    ''' A card of a door as a handheld gives it back with "T": 6 bytes (type, serial, zone) or 21
    ''' (type, serial, mode, valid from and to, zone, four status bytes). A card written with "D8"
    ''' lacks mode, validity and the first status byte: a PDA takes them from the transponder's
    ''' description ("S"), else they are 255 (undefined).
    ''' </summary>
    Private Function CardRecord(ByVal d As Door, ByVal c() As Byte, ByVal wide As Boolean) As Byte()
        If Not wide Then Return c.Take(5).Concat({c(If(c.Length = 21, 16, 5))}).ToArray()
        If c.Length = 21 Then Return c
        Dim t() As Byte = d.Descs.Find(Function(x) x.Length >= 65 AndAlso x.Take(5).SequenceEqual(c.Take(5)))
        Dim r As New List(Of Byte)(c.Take(5))
        r.Add(If(t Is Nothing, CByte(255), t(56)))
        r.AddRange(If(t Is Nothing, Enumerable.Repeat(CByte(255), 10), t.Skip(45).Take(10)))
        r.Add(c(5))
        r.Add(If(t Is Nothing, CByte(255), t(55)))
        r.AddRange(If(c.Length = 9, c.Skip(6), Enumerable.Repeat(CByte(255), 3)))
        Return r.ToArray()
    End Function

    ''' <summary>
    ''' What a handheld (types 4-9) answers for the doors it carries, as 001 reads it (carddevF,
    ''' eventF, HANDHELD1); Nothing leaves the command to DoorCommand. "B8" and "O8" (block in the
    ''' first byte) list the doors it holds cards and events for, 5 bytes each, 40 a block; "T",
    ''' "I", "J" go through it to the door in front of their data (the block after it, two bytes
    ''' for a PDA, OEM and ACM doors, else one); "C8" (list flags, then doors) with flag 4 clears
    ''' the events of the doors it names; "S" keeps a description; "E8" (a PDA, block in two
    ''' bytes) gives the descriptions of transponders, 65 bytes each, three a block.
    ''' </summary>
    Private Function HandheldCommand(ByVal d As Door, ByVal cmd As Byte, ByVal p() As Byte) As Byte()
        Dim pda As Boolean = d.Typ = 8 OrElse d.Typ = 9
        Select Case cmd
            Case &HC2, &HCF
                If p.Length < 1 Then Return New Byte() {}
                Return Carried(If(cmd = &HC2, d.Cards, d.Events)).Skip(p(0) * 40).Take(40).SelectMany(Function(x) x).ToArray()
            Case &HC3
                If p.Length > 0 AndAlso (p(0) And 4) <> 0 Then
                    For i As Integer = 1 To p.Length - 5 Step 5
                        Dim door() As Byte = p.Skip(i).Take(5).ToArray()
                        d.Events.RemoveAll(Function(x) x.Take(5).SequenceEqual(door))
                    Next
                End If
                Return New Byte() {}
            Case &HC5
                If Not pda OrElse p.Length < 2 Then Return New Byte() {}
                Return d.Descs.Where(Function(x) x.Length >= 65 AndAlso TransponderTypes.Contains(x(0))).Skip((p(0) + p(1) * 256) * 3).Take(3).SelectMany(Function(x) x.Take(65)).ToArray()
            Case Asc("S")
                If p.Length < 5 Then Return New Byte() {}
                d.Descs.RemoveAll(Function(x) x.Take(5).SequenceEqual(p.Take(5)))
                d.Descs.Add(p)
                Return New Byte() {}
            Case Asc("T"), Asc("I"), Asc("J")
                If p.Length < 6 Then Return Nothing
                Dim door() As Byte = p.Take(5).ToArray()
                Dim wide As Boolean = pda OrElse door(0) = 21 OrElse door(0) >= 49 AndAlso door(0) <= 63
                Dim block As Integer = If(wide AndAlso p.Length > 6, p(5) + p(6) * 256, p(5))
                Dim mine As Func(Of List(Of Byte()), List(Of Byte())) = Function(l) l.Where(Function(x) x.Take(5).SequenceEqual(door)).Select(Function(x) x.Skip(5).ToArray()).ToList()
                If cmd = Asc("T") Then
                    ' 5 cards a block of 21 bytes, 12 of 6
                    Dim per As Integer = If(wide, 5, 12)
                    Return mine(d.Cards).Select(Function(c) CardRecord(d, c, wide)).Skip(block * per).Take(per).SelectMany(Function(x) x).ToArray()
                End If
                Dim ev As List(Of Byte()) = mine(d.Events)
                ' a PDA: "I", 10 bytes each (an 8-byte event filled up with 255), 8 a block
                If pda Then Return ev.Select(Function(e) e.Concat({CByte(255), CByte(255)}).Take(10)).Skip(block * 8).Take(8).SelectMany(Function(x) x).ToArray()
                ' the others: "J" gives the door's event memory, 174 slots of 8 bytes (255 where
                ' empty) behind a 16-byte header whose bytes 3 and 4 hold the end of the newest
                ' (low byte first), 64 bytes a block; "I", read after it, finds no event in it;
                ' no events, no data
                If ev.Count = 0 Then Return New Byte() {}
                If cmd = Asc("I") Then ev.Clear()
                ev = ev.Skip(Math.Max(0, ev.Count - 174)).ToList()
                Dim mem As New List(Of Byte)({0, 0, CByte((ev.Count * 8) And 255), CByte((ev.Count * 8) >> 8)})
                mem.AddRange(New Byte(11) {})
                mem.AddRange(ev.SelectMany(Function(x) x))
                mem.AddRange(Enumerable.Repeat(CByte(255), 16 + 174 * 8 - mem.Count))
                Return mem.Skip(block * 64).Take(64).ToArray()
        End Select
        Return Nothing
    End Function

    '---------------------------------------------------------------- NetManager

    Private Function Crc(ByVal b() As Byte, ByVal first As Integer, ByVal last As Integer) As Short
        Dim r As Short
        For i As Integer = first To last
            r = M16C_crc16(b(i), r)
        Next
        Return r
    End Function

    ''' <summary>STX, length, the AES blocks (15 or 16 + count in front of each), CRC low first, ETX.</summary>
    Private Function Frame(ByVal plain() As Byte, ByVal key As String) As Byte()
        Dim n As Integer = Math.Max(1, (plain.Length + 14) \ 15)
        Dim f(n * 16 + 4) As Byte
        f(0) = 2 : f(1) = CByte(n * 16 + 2)
        For i As Integer = 0 To n - 1
            Dim blk(15) As Byte
            Dim cnt As Integer = Math.Min(15, plain.Length - i * 15)
            blk(0) = CByte(If(i = n - 1, 16 + cnt, 15))
            Array.Copy(plain, i * 15, blk, 1, cnt)
            Aes.Encrypt4(blk, key, 10)
            Array.Copy(blk, 0, f, 2 + i * 16, 16)
        Next
        Dim c As Integer = Crc(f, 2, n * 16 + 1) And &HFFFF
        f(n * 16 + 2) = CByte(c And &HFF) : f(n * 16 + 3) = CByte(c >> 8) : f(n * 16 + 4) = 3
        Return f
    End Function

    Private Function Unframe(ByVal f() As Byte, ByVal key As String) As Byte()
        If f.Length < 21 OrElse f(f.Length - 1) <> 3 OrElse (f.Length - 5) Mod 16 <> 0 OrElse Crc(f, 2, f.Length - 2) <> 0 Then Return Nothing
        Dim plain As New List(Of Byte)
        For i As Integer = 2 To f.Length - 4 Step 16
            Dim blk(15) As Byte
            Array.Copy(f, i, blk, 0, 16)
            Aes.Decrypt4(blk, key, 10)
            If blk(0) <> 15 AndAlso (blk(0) And &HF0) <> 16 Then Return Nothing
            plain.AddRange(blk.Skip(1).Take(If(blk(0) = 15, 15, blk(0) And 15)))
        Next
        Return plain.ToArray()
    End Function

    Private Function Identity() As List(Of Byte)
        Dim r As New List(Of Byte)({NM.Typ})
        r.AddRange(NM.SNr)
        Return r
    End Function

    Private Function NetManagerFrame(ByVal f() As Byte) As Byte()
        Dim p() As Byte = Unframe(f, NM.Key)
        If p Is Nothing OrElse p.Length = 0 Then
            ' Not readable with the module's key: the "AES" error reply, under the module's key.
            Dim e As List(Of Byte) = Identity()
            e.Insert(0, Asc("E") + 32)
            e.AddRange({Asc("A"), Asc("E"), Asc("S")})
            Return Frame(e.ToArray(), NM.Key)
        End If
        Dim r As New List(Of Byte)(p)
        r(0) = CByte((p(0) + 32) And &HFF)
        Dim key As String = NM.Key
        Select Case Chr(p(0))
            Case "A" : r.Add(0)
            Case "K" : If p.Length >= 22 Then NM.NewKey = New String(p.Skip(6).Take(16).Select(Function(x) Chr(x)).ToArray())
            Case "O" : If p.Length >= 7 AndAlso p(6) = 1 AndAlso NM.NewKey IsNot Nothing Then NM.Key = NM.NewKey : NM.NewKey = Nothing
            Case "V"
                r = Identity() : r.Insert(0, Asc("v")) : r.AddRange(VersionLabel())
            Case "S", "T", "Q", "L" : NM.Kept(Chr(p(0))) = p.Skip(6).ToArray()
            Case "G", "H", "R", "J"
                r = Identity() : r.Insert(0, CByte(p(0) + 32))
                If NM.Kept.ContainsKey(ReadOf(Chr(p(0)))) Then r.AddRange(NM.Kept(ReadOf(Chr(p(0)))))
        End Select
        Return Frame(r.ToArray(), key)
    End Function

    ''' <summary>Version 1.6 and the label number in the form 005 reads: "12??01" and the serial's low word.</summary>
    Private Function VersionLabel() As Byte()
        Dim r As New List(Of Byte)({1, 6})
        r.AddRange(System.Text.Encoding.ASCII.GetBytes(Hex2({NM.SNr(0)}) & "??01" & Format(NM.SNr(2) * 256 + NM.SNr(3), "00000")))
        Return r.ToArray()
    End Function

    Private Sub UdpLoop(ByVal u As UdpClient)
        Do
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Dim p() As Byte
            Dim raw() As Byte
            Try
                raw = u.Receive(from)
            Catch ex As SocketException
                Continue Do
            End Try
            If raw.Length > 0 AndAlso raw(0) = &H41 OrElse raw.Length = 6 AndAlso raw(0) <> 2 Then
                ' a door device's frame, as dalbevio sends it to a device on UDP, or a Butler's BI frame
                Dim a() As Byte
                SyncLock Lock
                    a = If(raw(0) = &H41, DoorFrame(raw), ButlerFrame(raw))
                End SyncLock
                If a IsNot Nothing Then u.Send(a, a.Length, from)
                Continue Do
            End If
            p = Unframe(raw, Aes(False))
            If p Is Nothing OrElse p.Length = 0 Then Continue Do
            Dim r As List(Of Byte) = Identity()
            r.Insert(0, CByte(p(0) Xor &H20))
            Select Case Chr(p(0))
                Case "D", "V" : r.AddRange(VersionLabel())
                Case "P"
                    If p.Length < 18 OrElse Not p.Skip(1).Take(5).SequenceEqual(Identity()) Then Continue Do
                    SyncLock Lock
                        NM.Kept("T") = p.Skip(6).Take(12).ToArray()
                    End SyncLock
                    r.AddRange(NM.Kept("T"))
                Case Else : Continue Do
            End Select
            Dim f() As Byte = Frame(r.ToArray(), Aes(False))
            u.Send(f, f.Length, from)
        Loop
    End Sub

End Module
