' Reads one record into each of three record structures, boxing each through a ValueType variable
' so FileGet can fill it.
Imports skwsock4
Imports CONFIG
Module STRICT_OFF

    Public Sub FileGet_TE1Ptr(ByVal XF As Integer, ByRef TcpEvent1Ptr As TcpEvent1PtrType, ByVal recNr As Long)
        Dim v As ValueType
        ' FileGet fills the boxed copy in v, not the caller's structure, so v must be unboxed back
        ' afterwards; that implicit narrowing needs Option Strict off.
        v = TcpEvent1Ptr
        FileGet(XF, v, recNr)
        TcpEvent1Ptr = v
    End Sub
    Public Sub FileGet_TE2Ptr(ByVal XF As Integer, ByRef TcpEvent2Ptr As TcpEvent2PtrType, ByVal recNr As Long)
        Dim v As ValueType
        v = TcpEvent2Ptr
        FileGet(XF, v, recNr)
        TcpEvent2Ptr = v
    End Sub
    Public Sub FileGet_TE(ByVal XF As Integer, ByRef TcpEvent As TcpEventType, ByVal recNr As Long)
        Dim v As ValueType
        v = TcpEvent
        FileGet(XF, v, recNr)
        TcpEvent = v
    End Sub

End Module
