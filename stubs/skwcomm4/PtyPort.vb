' Part of the skwcomm4.xcomm stand-in: a terminal device driven through libc (open, raw mode,
' FIONREAD, read, write), for the devices Mono's SerialPort cannot open: a pseudo-terminal has no
' modem lines, and Mono 6.8 fails when it sets DTR on one (ENOTTY).
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace skwcomm4

    Friend Class PtyPort

        Private Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer) As Integer
        Private Declare Function close Lib "libc" (ByVal fd As Integer) As Integer
        Private Declare Function read Lib "libc" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
        Private Declare Function write Lib "libc" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
        Private Declare Function ioctl Lib "libc" (ByVal fd As Integer, ByVal request As IntPtr, ByRef arg As Integer) As Integer
        Private Declare Function tcgetattr Lib "libc" (ByVal fd As Integer, ByVal termios() As Byte) As Integer
        Private Declare Function tcsetattr Lib "libc" (ByVal fd As Integer, ByVal action As Integer, ByVal termios() As Byte) As Integer
        Private Declare Sub cfmakeraw Lib "libc" (ByVal termios() As Byte)

        Private Const O_RDWR As Integer = 2
        Private Const O_NOCTTY As Integer = &H100
        Private Const O_NONBLOCK As Integer = &H800
        Private Const FIONREAD As Integer = &H541B

        Private fd As Integer = -1

        ''' <summary>Opens the device in raw mode (no echo, no line editing, bytes as they are).</summary>
        Public Sub New(ByVal device As String)
            fd = open(device, O_RDWR Or O_NOCTTY Or O_NONBLOCK)
            If fd < 0 Then Throw New IO.IOException("Cannot open " & device & " (errno " & Marshal.GetLastWin32Error() & ")")
            Dim t(255) As Byte
            If tcgetattr(fd, t) <> 0 Then
                close(fd)
                Throw New IO.IOException(device & " is not a terminal")
            End If
            cfmakeraw(t)
            tcsetattr(fd, 0, t)
        End Sub

        Public Function Count() As Integer
            Dim n As Integer
            If ioctl(fd, New IntPtr(FIONREAD), n) <> 0 Then Return 0
            Return n
        End Function

        Public Function Read() As Byte()
            Dim n As Integer = Count()
            Dim b(Math.Max(n, 1) - 1) As Byte
            Dim got As Integer = CInt(read(fd, b, New IntPtr(b.Length)))
            If got <= 0 Then Return New Byte() {}
            ReDim Preserve b(got - 1)
            Return b
        End Function

        Public Sub Write(ByVal b() As Byte)
            Dim done As Integer = 0
            Dim t As Date = Now.AddSeconds(5)
            Do While done < b.Length
                Dim rest(b.Length - done - 1) As Byte
                Array.Copy(b, done, rest, 0, rest.Length)
                Dim n As Integer = CInt(write(fd, rest, New IntPtr(rest.Length)))
                If n > 0 Then
                    done += n
                ElseIf Now > t Then
                    Throw New TimeoutException("Write timeout")
                Else
                    Threading.Thread.Sleep(5)
                End If
            Loop
        End Sub

        Public Sub Discard()
            Do While Count() > 0
                Read()
            Loop
        End Sub

        Public Sub Close()
            If fd >= 0 Then close(fd)
            fd = -1
        End Sub

    End Class

End Namespace
