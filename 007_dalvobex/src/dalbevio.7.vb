' Sends command frames to a device through Comm_Output and reads the replies with Get_CommData,
' using xTimer as a deadline. SendToKDS checks the command letter, has Build_KDS_Command fill
' sendbuf, then calls Send_KDS_Command, which sends sendbuf and checks the reply in recvbuf
' against it. Send_ShortAck1_Request is a separate one-character handshake. All three report
' failure through retcode and retinfo: -1 for a bad command, -5 for no usable reply, -8 for a
' malformed reply, and other negatives passed on from Get_CommData.
Option Compare Text
Option Strict Off
Option Explicit On 

Imports skwcomm4

Partial Public Class dalbevio


    ''' <summary>
    ''' Returns True only when the reply frame passes every check, with xdata set to bytes 7 to 9 as
    ''' six hex digits.
    ''' </summary>
    Private Function Send_KDS_Command(ByVal cmd1 As String, ByVal xwait As Integer, ByRef retcode As Integer, ByRef xdata As String, ByRef retinfo As String) As Boolean
        Dim cnt, i As Integer
        Dim retcodex As Integer
        Dim lastblock, sendOK As Boolean
        Dim output_s, datax As String
        output_s = ""
        datax = ""
        retcode = 0
        xdata = ""
        Clear_Comm()
        ' sendbuf(0) holds the frame length and bytes 1 onward hold the frame.
        For cnt = 1 To sendbuf(0)
            output_s = output_s & (Chr(sendbuf(cnt)))
        Next
        Comm_Output = output_s

        Application.DoEvents()
        ' As used here, xTimer(n, 1) starts a deadline and xTimer(0, 2) returns True once it has
        ' passed.
        xTimer(xwait, 1)
        sendOK = True
        datax = ""
        Do
            retcodex = Get_CommData(datax)
            If retcodex < 0 Then
                retinfo = datax
                retcode = retcodex
                Exit Function
            ElseIf (retcodex > 0) Then
                i = Len(datax)
                ' More than 10 characters counts as a reply, so sendOK False means data arrived,
                ' not that sending failed.
                If i > 10 Then
                    sendOK = False
                    Exit Do
                End If
                ' Each arriving chunk restarts the deadline, so a slow reply is not cut off.
                xTimer(xwait, 1)
            Else
                Application.DoEvents()
            End If
            If xTimer(0, 2) = True Then Exit Do
        Loop
        If sendOK = True Then
            retinfo = HexAsciiStr(datax)
            retcode = -5
        Else
            ' Capped so that the length fits in recvbuf(0) as a byte.
            If i > 255 Then i = 255
            recvbuf(0) = CByte(i)
            For cnt = 1 To i
                recvbuf(cnt) = CByte(Asc(Mid(datax, cnt, 1)))
            Next
            ' The reply must be exactly TYP_ISDN_TA bytes long, start with 109 and repeat bytes 2
            ' to 6 of the sent frame.
            lastblock = (i = TYP_ISDN_TA)
            If lastblock Then
                lastblock = (recvbuf(1) = 109)
            End If
            If lastblock Then
                lastblock = (recvbuf(2) = sendbuf(2))
            End If
            If lastblock Then
                lastblock = (recvbuf(3) = sendbuf(3))
            End If
            If lastblock Then
                lastblock = (recvbuf(4) = sendbuf(4))
            End If
            If lastblock Then
                lastblock = (recvbuf(5) = sendbuf(5))
            End If
            If lastblock = True Then
                lastblock = (recvbuf(6) = sendbuf(6))
            End If
            If lastblock = True Then
                Dim checksum As Integer
                checksum = 0
                ' The checksum is the low byte of the sum of bytes 2 to i-2, compared with byte
                ' i-1; for example, a sum of &H1A3 must match &HA3.
                For cnt = 2 To i - 2
                    checksum = checksum + recvbuf(cnt)
                Next
                checksum = checksum And &HFF
                lastblock = (recvbuf(i - 1) = checksum)
            End If
            If lastblock Then
                ' The last byte must equal the sent frame's byte at index TYP_ISDN_TA.
                lastblock = (recvbuf(i) = sendbuf(TYP_ISDN_TA))
            End If
            If lastblock = False Then
                datax = ""
                For cnt = 1 To i
                    datax = datax & Chr(recvbuf(cnt))
                Next
                retinfo = HexAsciiStr(datax)
                retcode = -8
            Else
                xdata = hex0(recvbuf(7), 2) & hex0(recvbuf(8), 2) & hex0(recvbuf(9), 2)
                Send_KDS_Command = True
            End If
        End If
        Exit Function
    End Function

    Private Function SendToKDS(ByVal cmd1 As String, ByVal xwait As Integer, ByVal block As Integer, ByVal DeviceSNr As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        Dim bycode As Boolean
        Dim xdata As String
        xdata = ""
        ' Option Compare Text makes this match case-insensitive, so "m" and "r" are accepted too.
        Select Case cmd1
            Case "M", "R"
            Case Else
                retcode = -1
                Exit Function
        End Select
        ' sendbuf must be filled first, because Send_KDS_Command sends whatever it holds.
        Build_KDS_Command(cmd1, DeviceSNr, block)
send_main1:
        bycode = Send_KDS_Command(cmd1, xwait, retcode, xdata, retinfo)
        If bycode = False Then Exit Function
        Select Case cmd1
            Case "M"
                ' Even a valid "M" reply ends with False and -4; only "R" returns True.
                retcode = -4
                Exit Function
            Case "R"
                retinfo = xdata
            Case Else
                retcode = -1
                Exit Function
        End Select
        SendToKDS = True
    End Function

    Private Function Send_ShortAck1_Request(ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        Dim res, cmplen As Integer
        Dim datax As String
        Dim nothing_received As Boolean
        cmplen = 1
        Application.DoEvents()
        Comm_Output = "A"

        Application.DoEvents()
        ' Unlike in Send_KDS_Command, arriving data does not restart this deadline.
        xTimer(400, 1)
        nothing_received = True
        datax = ""
        Do While xTimer(0, 2) = False
            res = Get_CommData(datax)
            If res < 0 Then
                retinfo = datax
                retcode = res
                Exit Function
            ElseIf (res > 0) Then
                ' The loop ends early only when datax is exactly one character long.
                If Len(datax) = cmplen Then
                    nothing_received = False
                    Exit Do
                End If
            Else
                Application.DoEvents()
            End If
        Loop
        If nothing_received = True Then
            retinfo = HexAsciiStr(datax)
            retcode = -5
            Send_ShortAck1_Request = False
        ElseIf datax <> "a" Then
            retinfo = HexAsciiStr(datax)
            retcode = -8
            Send_ShortAck1_Request = False
        Else
            Send_ShortAck1_Request = True
        End If
    End Function
End Class
