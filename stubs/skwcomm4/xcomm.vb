' Stand-in for skwcomm4.xcomm, the maker's MSComm-style serial port (polled: CommPort, Settings,
' PortOpen, InBufferCount, Input, Output), over System.IO.Ports.SerialPort; a device that
' SerialPort cannot open as a serial port (a pseudo-terminal) is driven as a raw terminal (PtyPort).
' COM port n is the device named by the key COMn in section [Settings] of the els4.ini beside the
' program (e.g. COM1=/dev/pts/3 for a pseudo-terminal), else /dev/ttyS<n-1>.
' Strings carry one byte per character, as in the MSComm control: a byte is read as Chr(b) (the
' code page of VB's Chr and Asc), a character is sent as its code when below 256, else as Asc(c).
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Ports

Namespace skwcomm4

    Public Class xcomm

        Public Enum HandshakeEnum
            comNone = 0
            comXOnXoff = 1
            comRTS = 2
            comRTSXOnXOff = 3
        End Enum

        Private Port As SerialPort
        Private Tty As PtyPort
        Private _CommPort As Integer = 1
        Private _Settings As String = "9600,n,8,1"
        Private _Handshaking As HandshakeEnum = HandshakeEnum.comNone
        Private _RTSEnable As Boolean
        Private _DTREnable As Boolean

        Public Property CommPort() As Integer
            Get
                Return _CommPort
            End Get
            Set(ByVal Value As Integer)
                If PortOpen Then Throw New InvalidOperationException("Port already open")
                _CommPort = Value
            End Set
        End Property

        ''' <summary>"baud,parity,data,stop", e.g. "9600,n,8,1"; parity n, e, o, m or s.</summary>
        Public Property Settings() As String
            Get
                Return _Settings
            End Get
            Set(ByVal Value As String)
                _Settings = Value
                If Port IsNot Nothing Then Apply()
            End Set
        End Property

        Public Property Handshaking() As HandshakeEnum
            Get
                Return _Handshaking
            End Get
            Set(ByVal Value As HandshakeEnum)
                _Handshaking = Value
                If Port IsNot Nothing Then Apply()
            End Set
        End Property

        Public Property RTSEnable() As Boolean
            Get
                Return _RTSEnable
            End Get
            Set(ByVal Value As Boolean)
                _RTSEnable = Value
                If Port IsNot Nothing AndAlso Port.IsOpen AndAlso Port.Handshake <> Handshake.RequestToSend AndAlso Port.Handshake <> Handshake.RequestToSendXOnXOff Then Port.RtsEnable = Value
            End Set
        End Property

        Public Property DTREnable() As Boolean
            Get
                Return _DTREnable
            End Get
            Set(ByVal Value As Boolean)
                _DTREnable = Value
                If Port IsNot Nothing AndAlso Port.IsOpen Then Port.DtrEnable = Value
            End Set
        End Property

        Public Property PortOpen() As Boolean
            Get
                Return (Port IsNot Nothing AndAlso Port.IsOpen) OrElse Tty IsNot Nothing
            End Get
            Set(ByVal Value As Boolean)
                If Value Then
                    If PortOpen Then Throw New InvalidOperationException("Port already open")
                    Dim dev As String = DeviceName(_CommPort)
                    Port = New SerialPort(dev)
                    Apply()
                    Try
                        Port.Open()
                    Catch ex As IO.IOException
                        Port.Dispose()
                        Port = Nothing
                        Try
                            Tty = New PtyPort(dev)
                        Catch
                            Throw ex
                        End Try
                        Exit Property
                    Catch
                        Port.Dispose()
                        Port = Nothing
                        Throw
                    End Try
                    Port.DtrEnable = _DTREnable
                    If _Handshaking = HandshakeEnum.comNone OrElse _Handshaking = HandshakeEnum.comXOnXoff Then Port.RtsEnable = _RTSEnable
                ElseIf Tty IsNot Nothing Then
                    Tty.Close()
                    Tty = Nothing
                ElseIf Port IsNot Nothing Then
                    Port.Close()
                    Port.Dispose()
                    Port = Nothing
                End If
            End Set
        End Property

        ''' <summary>Bytes received and not yet read; setting 0 empties the receive buffer.</summary>
        Public Property InBufferCount() As Integer
            Get
                If Not PortOpen Then Return 0
                If Tty IsNot Nothing Then Return Tty.Count()
                Return Port.BytesToRead
            End Get
            Set(ByVal Value As Integer)
                If Value <> 0 OrElse Not PortOpen Then Exit Property
                If Tty IsNot Nothing Then Tty.Discard() Else Port.DiscardInBuffer()
            End Set
        End Property

        ''' <summary>Takes every byte received so far.</summary>
        Public ReadOnly Property Input() As String
            Get
                If Not PortOpen Then Throw New InvalidOperationException("Port not open")
                Dim b() As Byte
                Dim n As Integer
                If Tty IsNot Nothing Then
                    b = Tty.Read()
                    n = b.Length
                Else
                    n = Port.BytesToRead
                    If n = 0 Then Return ""
                    ReDim b(n - 1)
                    n = Port.Read(b, 0, n)
                End If
                Dim sb As New System.Text.StringBuilder(n)
                For i As Integer = 0 To n - 1
                    sb.Append(Chr(b(i)))
                Next
                Return sb.ToString()
            End Get
        End Property

        Public WriteOnly Property Output() As String
            Set(ByVal Value As String)
                If Not PortOpen Then Throw New InvalidOperationException("Port not open")
                Dim b(Value.Length - 1) As Byte
                For i As Integer = 0 To Value.Length - 1
                    b(i) = ByteOf(Value(i))
                Next
                If Tty IsNot Nothing Then Tty.Write(b) Else Port.Write(b, 0, b.Length)
            End Set
        End Property

        Private Sub Apply()
            Dim f() As String = _Settings.Split(","c)
            If f.Length > 0 AndAlso f(0).Trim() <> "" Then Port.BaudRate = CInt(f(0))
            If f.Length > 1 Then
                Select Case f(1).Trim().ToLowerInvariant()
                    Case "e" : Port.Parity = Parity.Even
                    Case "o" : Port.Parity = Parity.Odd
                    Case "m" : Port.Parity = Parity.Mark
                    Case "s" : Port.Parity = Parity.Space
                    Case Else : Port.Parity = Parity.None
                End Select
            End If
            If f.Length > 2 AndAlso f(2).Trim() <> "" Then Port.DataBits = CInt(f(2))
            If f.Length > 3 Then
                Select Case f(3).Trim()
                    Case "2" : Port.StopBits = StopBits.Two
                    Case "1.5" : Port.StopBits = StopBits.OnePointFive
                    Case Else : Port.StopBits = StopBits.One
                End Select
            End If
            Select Case _Handshaking
                Case HandshakeEnum.comXOnXoff : Port.Handshake = Handshake.XOnXOff
                Case HandshakeEnum.comRTS : Port.Handshake = Handshake.RequestToSend
                Case HandshakeEnum.comRTSXOnXOff : Port.Handshake = Handshake.RequestToSendXOnXOff
                Case Else : Port.Handshake = Handshake.None
            End Select
        End Sub

        ''' <summary>The device of COM port n: key COMn of [Settings] in els4.ini beside the program, else /dev/ttyS(n-1).</summary>
        Private Shared Function DeviceName(ByVal n As Integer) As String
            Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "els4.ini")
            If File.Exists(ini) Then
                Dim inSettings As Boolean
                For Each line As String In File.ReadAllLines(ini)
                    Dim t As String = line.Trim()
                    If t.StartsWith("[") Then
                        inSettings = String.Equals(t, "[Settings]", StringComparison.OrdinalIgnoreCase)
                    ElseIf inSettings Then
                        Dim p As Integer = t.IndexOf("="c)
                        If p > 0 AndAlso String.Equals(t.Substring(0, p).Trim(), "COM" & n, StringComparison.OrdinalIgnoreCase) Then
                            Return t.Substring(p + 1).Trim()
                        End If
                    End If
                Next
            End If
            If Path.DirectorySeparatorChar = "\"c Then Return "COM" & n
            Return "/dev/ttyS" & (n - 1)
        End Function

        Private Shared Function ByteOf(ByVal c As Char) As Byte
            If AscW(c) < 256 Then Return CByte(AscW(c))
            Return CByte(Asc(c) And &HFF)
        End Function

    End Class

End Namespace
