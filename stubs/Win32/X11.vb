' Part of the Windows API stand-in (DECLARES): the top-level windows of the X display (libX11),
' which stand for the windows EnumWindows, GetWindowText, ShowWindow ... see on Windows.
' Without a display there are no windows. X errors (a window that is gone) are ignored.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text

Friend Module X11

    Private Delegate Function XErrorHandler(ByVal display As IntPtr, ByVal ev As IntPtr) As Integer

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal display As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef n As Integer) As Integer
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
    Private Declare Function XGetWindowProperty Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByVal prop As IntPtr, ByVal offset As IntPtr, ByVal length As IntPtr, ByVal delete As Boolean, ByVal reqType As IntPtr, ByRef actualType As IntPtr, ByRef actualFormat As Integer, ByRef nItems As IntPtr, ByRef bytesAfter As IntPtr, ByRef data As IntPtr) As Integer
    Private Declare Function XGetWindowAttributes Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByVal attr As IntPtr) As Integer
    Private Declare Function XMapRaised Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr) As Integer
    Private Declare Function XUnmapWindow Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr) As Integer
    Private Declare Function XGetInputFocus Lib "libX11.so.6" (ByVal display As IntPtr, ByRef w As IntPtr, ByRef revert As Integer) As Integer
    Private Declare Function XSync Lib "libX11.so.6" (ByVal display As IntPtr, ByVal discard As Boolean) As Integer
    Private Declare Function XFlush Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
    Private Declare Function XFree Lib "libX11.so.6" (ByVal data As IntPtr) As Integer
    Private Declare Function XSetErrorHandler Lib "libX11.so.6" (ByVal handler As XErrorHandler) As IntPtr
    Private Declare Function XSetErrorHandlerPtr Lib "libX11.so.6" Alias "XSetErrorHandler" (ByVal handler As IntPtr) As IntPtr

    Private ReadOnly Sync As New Object
    Private Display As IntPtr
    Private Opened As Boolean
    Private Failed As Boolean
    Private ReadOnly Handler As XErrorHandler = AddressOf OnError

    Private Function OnError(ByVal d As IntPtr, ByVal ev As IntPtr) As Integer
        Failed = True
        Return 0
    End Function

    ' Runs job with the display open and X errors caught (Failed tells of one).
    Private Function Run(Of T)(ByVal job As Func(Of IntPtr, T), ByVal none As T) As T
        SyncLock Sync
            If Not Opened Then
                Opened = True
                If Environment.GetEnvironmentVariable("DISPLAY") <> "" Then
                    Try
                        Display = XOpenDisplay(IntPtr.Zero)
                    Catch ex As Exception
                        Display = IntPtr.Zero
                    End Try
                End If
            End If
            If Display = IntPtr.Zero Then Return none
            Dim old As IntPtr = XSetErrorHandler(Handler)
            Try
                Failed = False
                Dim r As T = job(Display)
                XSync(Display, False)
                Return If(Failed, none, r)
            Finally
                XSetErrorHandlerPtr(old)
            End Try
        End SyncLock
    End Function

    Private Function Children(ByVal d As IntPtr, ByVal w As IntPtr) As List(Of IntPtr)
        Dim root, parent, kids As IntPtr, n As Integer
        Dim l As New List(Of IntPtr)
        If XQueryTree(d, w, root, parent, kids, n) = 0 Then Return l
        For i As Integer = 0 To n - 1
            l.Add(Marshal.ReadIntPtr(kids, i * IntPtr.Size))
        Next
        If kids <> IntPtr.Zero Then XFree(kids)
        Return l
    End Function

    Private Function Prop(ByVal d As IntPtr, ByVal w As IntPtr, ByVal name As String, ByRef format As Integer) As Byte()
        Dim atom As IntPtr = XInternAtom(d, name, True)
        If atom = IntPtr.Zero Then Return Nothing
        Dim typ, n, after, data As IntPtr
        If XGetWindowProperty(d, w, atom, IntPtr.Zero, New IntPtr(4096), False, IntPtr.Zero, typ, format, n, after, data) <> 0 Then Return Nothing
        If data = IntPtr.Zero Then Return Nothing
        Dim size As Integer = If(format = 32, IntPtr.Size, format \ 8) * n.ToInt32()
        Dim b(size - 1) As Byte
        Marshal.Copy(data, b, 0, size)
        XFree(data)
        Return b
    End Function

    ' The window itself when it has a name, else the first named child (a window manager's frame).
    Private Function Client(ByVal d As IntPtr, ByVal w As IntPtr) As IntPtr
        Dim f As Integer
        If Prop(d, w, "WM_NAME", f) IsNot Nothing Then Return w
        For Each c As IntPtr In Children(d, w)
            If Prop(d, c, "WM_NAME", f) IsNot Nothing Then Return c
        Next
        Return w
    End Function

    Public Function TopWindows() As List(Of Integer)
        Return Run(Function(d)
                       Dim l As New List(Of Integer)
                       For Each w As IntPtr In Children(d, XDefaultRootWindow(d))
                           l.Add(Client(d, w).ToInt32())
                       Next
                       Return l
                   End Function, New List(Of Integer))
    End Function

    Public Function Title(ByVal hwnd As Integer) As String
        Return Run(Function(d)
                       Dim f As Integer
                       Dim b() As Byte = Prop(d, New IntPtr(hwnd), "_NET_WM_NAME", f)
                       If b IsNot Nothing Then Return Encoding.UTF8.GetString(b)
                       b = Prop(d, New IntPtr(hwnd), "WM_NAME", f)
                       If b IsNot Nothing Then Return Encoding.GetEncoding(28591).GetString(b)
                       Return ""
                   End Function, "")
    End Function

    Public Function ClassNames(ByVal hwnd As Integer) As String()
        Return Run(Function(d)
                       Dim f As Integer
                       Dim b() As Byte = Prop(d, New IntPtr(hwnd), "WM_CLASS", f)
                       If b Is Nothing Then Return New String() {}
                       Return Encoding.GetEncoding(28591).GetString(b).Split(New Char() {ControlChars.NullChar}, StringSplitOptions.RemoveEmptyEntries)
                   End Function, New String() {})
    End Function

    Public Function WindowPid(ByVal hwnd As Integer) As Integer
        Return Run(Function(d)
                       Dim f As Integer
                       Dim b() As Byte = Prop(d, New IntPtr(hwnd), "_NET_WM_PID", f)
                       If b Is Nothing OrElse b.Length < 4 Then Return 0
                       Return BitConverter.ToInt32(b, 0)
                   End Function, 0)
    End Function

    ' The parent of a window (Mono's form handle is the client window inside its X top-level).
    Public Function ParentOf(ByVal hwnd As Integer) As Integer
        Return Run(Function(d)
                       Dim root, parent, kids As IntPtr, n As Integer
                       If XQueryTree(d, New IntPtr(hwnd), root, parent, kids, n) = 0 Then Return 0
                       If kids <> IntPtr.Zero Then XFree(kids)
                       Return parent.ToInt32()
                   End Function, 0)
    End Function

    ' -1 no such window, 0 unmapped (minimised), 1 unviewable, 2 viewable.
    Public Function MapState(ByVal hwnd As Integer) As Integer
        If hwnd = 0 Then Return -1
        Return Run(Function(d)
                       Dim attr As IntPtr = Marshal.AllocHGlobal(256)
                       Try
                           If XGetWindowAttributes(d, New IntPtr(hwnd), attr) = 0 Then Return -1
                           ' map_state follows 23 fields of XWindowAttributes: at 92 on 64-bit, 68 on 32-bit.
                           Return Marshal.ReadInt32(attr, If(IntPtr.Size = 8, 92, 68))
                       Finally
                           Marshal.FreeHGlobal(attr)
                       End Try
                   End Function, -1)
    End Function

    Public Sub MapRaise(ByVal hwnd As Integer)
        Run(Function(d) XMapRaised(d, New IntPtr(hwnd)), 0)
    End Sub

    Public Sub Unmap(ByVal hwnd As Integer)
        Run(Function(d) XUnmapWindow(d, New IntPtr(hwnd)), 0)
    End Sub

    Public Function FocusWindow() As Integer
        Return Run(Function(d)
                       Dim w As IntPtr, r As Integer
                       XGetInputFocus(d, w, r)
                       Return w.ToInt32()
                   End Function, 0)
    End Function

End Module
