' Converts IPv4 addresses between dotted text, an eight-digit hex string and an Integer, checks
' host names and address formats, and resolves host names through DNS. IpToLong goes from text to
' hex through IpToString4Hex, then to a number through valHexStrI; LongToIP reverses this pair by
' pair. Get_RemoteIP returns text that IsIpAddr accepts unchanged and otherwise asks RemoteHostIP,
' which returns "" on any failure.
Imports System.Net
Imports System.Net.Sockets

Friend Class IP_FCT

    Public Function IpToLong(ip As String) As Integer
        Dim hex As String

        ' Input that IsIpAddr rejects returns the default 0.
        If Not IsIpAddr(ip) Then Exit Function

        hex = IpToString4Hex(ip)
        IpToLong = valHexStrI(hex)
    End Function

    Public Function LongToIP(ByVal lIP As Integer) As String
        Dim bVal As Byte
        Dim hex As String
        Dim ip As String
        Dim i As Integer

        ' The loop reads the hex text in pairs starting at positions 1, 3, 5 and 7.
        hex = hex0(lIP, 8)
        ip = ""
        For i = 1 To 2 * 4 - 1 Step 2

            bVal = valHexStrB(Mid(hex, i, 2))

            If i = 1 Then
                ip = bVal
            Else
                ip = ip & "." & bVal
            End If
        Next i

        LongToIP = ip

    End Function

    Public Function IpToString4Hex(ip As String) As String
        Dim hex As String
        Dim i1 As Integer
        Dim i2 As Integer

        ' A missing dot makes InStr return 0, so Mid gets a negative length and raises an error.
        ' The handler then returns eight "0" characters.
        On Error GoTo Errout_1

        i1 = 1
        i2 = InStr(i1, ip, ".")
        hex = hex0(Val(Mid(ip, i1, i2 - i1)), 2)

        i1 = i2 + 1
        i2 = InStr(i1, ip, ".")
        hex = hex & hex0(Val(Mid(ip, i1, i2 - i1)), 2)

        i1 = i2 + 1
        i2 = InStr(i1, ip, ".")
        hex = hex & hex0(Val(Mid(ip, i1, i2 - i1)), 2)

        i1 = i2 + 1
        ' The last octet runs to the end of the string.
        hex = hex & hex0(Val(Mid(ip, i1)), 2)

Errout:
        IpToString4Hex = hex

        Exit Function

        '---------------------------------------------------------------------------
Errout_1:
        hex = StrDup(2 * 4, "0")
        Resume Errout
    End Function

    Public Function IsIpAddr(ip As String) As Boolean
        Dim xArr() As String
        Dim IsValid As Boolean
        Dim nUB As Integer
        Dim sub_net As String
        Dim idx As Integer

        If Len(ip) <= 15 Then

            xArr = Split(ip, ".")

            nUB = UBound(xArr)
            If nUB = 3 Then

                idx = 0
                Do
                    sub_net = xArr(idx)

                    If Len(sub_net) = 0 Or Len(sub_net) > 3 Then Exit Do
                    If Not IsNumeric(sub_net) Then Exit Do

                    idx = idx + 1
                    If idx > 3 Then

                        ' All four parts have been checked; only this path sets IsValid.
                        IsValid = True
                        Exit Do

                    End If
                Loop

            End If
        End If

        IsIpAddr = IsValid


    End Function

    '----------------------------------------------------------------------------
    ' Function RemoteHostIP
    '  Returns the IP address of a remote host given its host name.
    ' Parameters:
    '  hostname (I) - Name of the host
    '  IPIndex (I) - IP address index (0 for first address)
    '  IPAddr (O) - Returns an IP address in dot-notation
    Private Function RemoteHostIP(ByVal hostname As String _
                                , ByVal IPIndex As Integer) As String 'IPAddress

        Dim lError As Integer
        Dim sError As String

        Dim ipdom As System.Net.IPHostEntry = Nothing
        Dim ipadr As Net.IPAddress = Nothing
        Dim l_i As Integer
        Dim ip_count As Integer
        Dim ip_cnt_UB As Integer

        ' Any exception, such as a failed lookup, goes to Errout_1 and returns "".
        On Error GoTo Errout_1

        ' Retrieve the host information
        ipdom = System.Net.Dns.GetHostEntry(hostname)

        'die IP-Adressen in "hostname" aufzählen
        ip_count = -1
        ip_cnt_UB = UBound(ipdom.AddressList)
        ' IPIndex is checked against the whole address list but counted only over IPv4
        ' (InterNetwork) entries. For example, IPIndex 1 returns the second IPv4 address, or "" if
        ' there is none.
        If IPIndex >= 0 And IPIndex <= ip_cnt_UB Then

            For l_i = 0 To ip_cnt_UB

                ipadr = ipdom.AddressList(l_i)

                If ipadr.AddressFamily = AddressFamily.InterNetwork Then

                    ip_count = ip_count + 1

                    If ip_count = IPIndex Then
                        RemoteHostIP = ipadr.ToString
                        Exit Function
                    End If

                End If
            Next l_i

        End If

Errout_0:
        RemoteHostIP = ""
        Exit Function

Errout_1:
        lError = Err.Number
        sError = Err.Description
        Resume Errout_0
    End Function

    Public Function IsInvalidHostname(ByVal hostname As String) As Boolean
        Dim l As Integer
        Dim i As Integer
        Dim h As String
        Dim s As String

        ' Blank input is invalid. Otherwise only letters, digits, "-" and "." are allowed,
        ' compared after UCase so lower case passes. When every character passes, the default
        ' False is returned.
        If Trim(hostname) = "" Then IsInvalidHostname = True : Exit Function

        h = UCase(hostname)
        l = Len(h)
        For i = 1 To l
            s = Mid(h, i, 1)
            Select Case s
                Case "-", "."
                Case "0" To "9"
                Case "A" To "Z"
                Case Else
                    IsInvalidHostname = True
                    Exit Function
            End Select
        Next i
    End Function

    Public Function IsIncompleteIpAddr(ip As String) As Boolean
        Dim h As String
        Dim i As Integer

        ' Returns True for text that contains a dot and is numeric once the dots are removed. For
        ' example, "192.168" becomes "192168", which is numeric. Blank or dot-free text gives
        ' False, and a complete address also returns True.
        If Trim(ip) = "" Then Exit Function

        i = InStr(1, ip, ".")
        If i = 0 Then Exit Function

        h = Replace(ip, ".", "")

        If Not IsNumeric(h) Then Exit Function

        IsIncompleteIpAddr = True

    End Function

    Public Function Get_RemoteIP(hostname As String _
                               , Optional ByVal IPIndex As Integer = 0) As String 'IPAddress
        'Ermittle die IP aus einer Host-Adresse oder dem Hostnamen

        If IsIpAddr(hostname) Then
            Return hostname
        End If

        Return RemoteHostIP(hostname, IPIndex)

        '---------------------------------------------------------------------------

    End Function

End Class
