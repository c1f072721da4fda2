' Part of the device stand-in (devsim): the pseudo-terminal for the serial families. devsim holds
' the master side; the program opens the slave (printed path) as its COM port through skwcomm4.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Module Pty

    Private Declare Function posix_openpt Lib "libc" (ByVal flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr
    Private Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer) As Integer
    Private Declare Function read Lib "libc" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    Private Declare Function write Lib "libc" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    Private Declare Function tcgetattr Lib "libc" (ByVal fd As Integer, ByVal termios() As Byte) As Integer
    Private Declare Function tcsetattr Lib "libc" (ByVal fd As Integer, ByVal action As Integer, ByVal termios() As Byte) As Integer
    Private Declare Sub cfmakeraw Lib "libc" (ByVal termios() As Byte)

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100

    ''' <summary>
    ''' Opens a pseudo-terminal, sets its slave side raw (kept open so the master stays readable
    ''' between the program's sessions), serves the master (as a modem line with modem) and returns
    ''' the slave's path.
    ''' </summary>
    Public Function Open(ByVal modem As Boolean) As String
        Dim m As Integer = posix_openpt(O_RDWR Or O_NOCTTY)
        If m < 0 OrElse grantpt(m) <> 0 OrElse unlockpt(m) <> 0 Then Throw New IO.IOException("No pseudo-terminal")
        Dim path As String = Marshal.PtrToStringAnsi(ptsname(m))
        Dim s As Integer = open(path, O_RDWR Or O_NOCTTY)
        Dim t(255) As Byte
        If s >= 0 AndAlso tcgetattr(s, t) = 0 Then
            cfmakeraw(t)
            tcsetattr(s, 0, t)
        End If
        Dim th As New Threading.Thread(Sub() DEVSIM.Serve(Function(b) CInt(read(m, b, New IntPtr(b.Length))), Sub(b) write(m, b, New IntPtr(b.Length)), modem))
        th.IsBackground = True
        th.Start()
        Return path
    End Function

End Module
