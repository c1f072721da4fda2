''' <summary>
''' Keeps the shared line list and supplies the routines that work on lines. Read_Lines fills
''' LineArray and xLineCount from quadalin.Lines. Select_LineNr, Get_LineIPData, Check_LineNr and
''' Check_PtgMultiReader read that list, so it must be current before they run; Select_LineNr and
''' Delete_Lines_lv12 reload it themselves. The network-adapter choice flows from
''' SelectNetworkCardDialog through SelectNetworkCard into SelectIPAddr2. SelectIPAddr2 stores the
''' chosen address in the ini file or in LX_C2 of quadalin.Lines, and Get_LineIPData reads LX_C2
''' back to find a line's server address and port. The remaining routines check device-type and IP
''' conflicts, keep line-server files in step, report online status and fill or clear the line list
''' views. Most functions report database failure through a ByRef DbError and leave by Exit
''' Function, so they return False, 0 or "".
''' </summary>
Module LINE1
    ''' <summary>
    ''' 1-based list of line numbers in ascending order; slot 0 is unused. Read_Lines sizes it to at
    ''' least one usable slot, even when there are no lines.
    ''' </summary>
    Public LineArray() As Integer
    ''' <summary>
    ''' Number of lines with LineNr &gt; 0 as counted by Read_Lines, or 1 when ELSLINE_ONLINE2 is
    ''' off. It can be 0 while LineArray still has slot 1.
    ''' </summary>
    Public xLineCount As Integer
    ''' <summary>
    ''' Set elsewhere. It gates the multi-reader checks in Check_PtgMultiReader and Select_LineNr.
    ''' </summary>
    Public MultiLine As Boolean
    Public SingleLine As Boolean
    ''' <summary>
    ''' Service name that CheckLineServerFiles writes into a line's els4.ini; it is used only while
    ''' ASANYServiceFound is True.
    ''' </summary>
    Public ASANYServiceName As String
    ''' <summary>
    ''' Also decides whether Get_LineStat looks for a ServiceName in the line's elbemex.ini before
    ''' it picks where to read the status flag.
    ''' </summary>
    Public ASANYServiceFound As Boolean

    '### 18:39 30/10/2011
    Public Sub Translate1IP(ByRef ipLG As String, ByRef maskLG As String, ByRef gateLG As String, ByRef LabelNrLG As String)
        ' Only fills the caller's four label strings from fixed LG text indices; no other state is
        ' touched.
        ipLG = LG(209)
        maskLG = LG(1301)
        gateLG = LG(1302)
        LabelNrLG = LG(1333)
    End Sub

    '### 18:39 30/10/2011
    Public Sub Translate2IP(ByRef portLG As String, ByRef lineLG As String, ByRef statusLG As String, ByRef NMFlagLG As String)
        ' Same pattern as Translate1IP, filling four further labels.
        portLG = LG(210)
        lineLG = LG(1117)
        statusLG = LG(206)
        NMFlagLG = LG(1300)
    End Sub

    '### 18:39 30/10/2011
    Public Function DeleteDeviceStammOtherData(ByVal DeviceNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim SearchStr As String

        Dim FromWhereStr As String = "quadalin.Stamm_OtherData"
        ' The device number is matched as text in STOD_C1, and only rows with STOD_I1 from 1 to 4
        ' are removed. For example, DeviceNr 57 gives where STOD_I1 in (1,2,3,4) and STOD_C1='57'.
        Dim WhereStr As String = using1I("where STOD_I1 in (1,2,3,4) and STOD_C1='#'", DeviceNr)

        ' using2S fills the two # marks in order, giving the DELETE FROM quadalin.Stamm_OtherData
        ' where ... statement.
        SearchStr = using2S("DELETE FROM # #", FromWhereStr, WhereStr)
        Dim RowsAffected As Boolean

        ' The result depends only on whether SQL_ExecDeleteStatement reports success; the
        ' RowsAffected flag it sets is not read here. DoCommit is passed through so the caller can
        ' group this delete with other work.
        If Not SQL_ExecDeleteStatement(FromWhereStr, "", "", SearchStr, 100, RowsAffected, "", -1, DoCommit) Then
            Return False
        End If
        Return True
    End Function

    '### 18:39 30/10/2011
    Public Function NetworkCardCount(ByVal PCName As String, ByVal SearchForIP As String, ByRef IPfound As Boolean) As Integer
        Dim i As Integer
        ' -1 means no adapter found yet, so the count below comes out as 0.
        Dim LastCard As Integer = -1
        Dim ncCnt As Integer

        Dim itesocket As New IP_FCT

        Dim RemoteIP(3) As String
        ' Probes at most four adapter slots of PCName. The first empty answer ends the scan, so
        ' gaps after it are never seen.
        For i = 0 To 3
            RemoteIP(i) = itesocket.Get_RemoteIP(PCName, i)

            If RemoteIP(i) = "" Then
                Exit For
            End If

            ' IPfound is only ever set to True, never reset, so the caller must start it as False.
            ' A match counts only if it comes before the first empty slot.
            If RemoteIP(i) = SearchForIP Then IPfound = True

            LastCard = i
        Next i
        RemoteIP = Nothing

        itesocket = Nothing
        ncCnt = LastCard + 1

        Return ncCnt
    End Function

    ''' <summary>
    ''' Dialog zur Auswahl der Ethernet-Adapter im User PC oder auf dem Rechner, auf dem der Server Prozess läuft
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>SingleLine=True: nur ein Link, sonst mehrere Links</remarks>
    Public Function SelectNetworkCardDialog() As Boolean
        ' A nonzero counter means a TCP link on xSock1 is in use. The link is closed and
        ' LastIP/LastPort are cleared so the next connection starts from nothing instead of
        ' reusing the old endpoint.
        If TCP_CloseCounter > 0 Then
            TCP_CloseCounter = 10
            CloseSock(xSock1, False)
            TCP_CloseCounter = 0 '#! 8/05
            LastIP = ""
            LastPort = ""
        End If

        ' The stored local address is both the preselection and, through the ByRef ip parameter,
        ' the result of the dialog chain.
        Dim xIP = SearchIniString(ELS4_Inifile, "Settings", "LocalHostIP2", "")
        Dim xQ As Integer

        If SingleLine Then
            SelectNetworkCard(PC_NAME, xIP, xQ, 1, True)
        Else
            SelectNetworkCard(PC_NAME, xIP, xQ, 0, False)
        End If

        ' An empty result means the dialog was cancelled. The function then falls through and
        ' returns False with the ini file untouched.
        If xIP <> "" Then
            ' xQ is the adapter count from SelectNetworkCard. With exactly one adapter there is
            ' nothing to choose, so the ini key is cleared instead of holding that address; with
            ' two or more the chosen address is stored.
            If xQ = 1 Then
                xSock1.LocalHostIP2 = "" : WriteIniString(ELS4_Inifile, "Settings", "LocalHostIP2", "")
            Else
                xSock1.LocalHostIP2 = xIP : WriteIniString(ELS4_Inifile, "Settings", "LocalHostIP2", xIP)
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Auswahl Netzwerkkarte oder IP-Adresse festlegen
    ''' </summary>
    ''' <param name="PCName"></param>
    ''' <param name="ip"></param>
    ''' <param name="NetCardCnt"></param>
    ''' <param name="LineNr"></param>
    ''' <param name="SaveLineIPAddr"></param>
    ''' <remarks>Rückschluß: NetCardCnt>1:multinet#! 19/07/05</remarks>
    Public Sub SelectNetworkCard(ByVal PCName As String, _
                                 ByRef ip As String, _
                                 ByRef NetCardCnt As Integer, _
                                 ByVal LineNr As Integer, _
                                 ByVal SaveLineIPAddr As Boolean)

        ' Counts adapters the same way NetworkCardCount does, but keeps the addresses so the
        ' dialog can list them.
        Dim i As Integer

        Dim itesocket As New IP_FCT
        ' The incoming ip is kept for preselection because the ByRef ip is overwritten by the
        ' dialog result below.
        Dim RecentIP As String = ip

        Dim RemoteIP(3) As String
        ' Reset first so a PC with no reachable adapter yields 0 and an empty list.
        NetCardCnt = 0
        For i = 0 To 3
            RemoteIP(i) = itesocket.Get_RemoteIP(PCName, i)
            If RemoteIP(i) = "" Then
                Exit For
            End If
            NetCardCnt = i + 1
        Next i

        itesocket = Nothing

        ' ip receives the selected address, or "" on cancel, which SelectNetworkCardDialog reads
        ' as cancellation.
        ip = SelectIPAddr2(RecentIP, PCName, RemoteIP, NetCardCnt, LineNr, SaveLineIPAddr)
        RemoteIP = Nothing
    End Sub

    ''' <summary>
    ''' Auswahl Netzwerkkarte oder IP-Adresse darstellen
    ''' </summary>
    ''' <param name="PCName"></param>
    ''' <param name="xIP">Array enthaelt maximal 4 Netzwerkkarten</param>
    ''' <param name="NetCardCnt"></param>
    ''' <param name="LineNr"></param>
    ''' <param name="RecentIP"></param>
    ''' <param name="SaveIPAddr"></param>
    ''' <returns>Die ausgewaehlte IP-Adresse</returns>
    ''' <remarks></remarks>
    Private Function SelectIPAddr2(ByVal RecentIP As String, _
                                   ByVal PCName As String, _
                                   ByRef xIP() As String, _
                                   ByVal NetCardCnt As Integer, _
                                   ByVal LineNr As Integer, _
                                   ByVal SaveIPAddr As Boolean _
                                  ) As String

        Dim i As Integer

        ' For the local choice (LineNr 0) or single-line mode, an empty preselection falls back to
        ' the address last stored in xSock1.LocalHostIP2.
        If (LineNr = 0 Or SingleLine) AndAlso RecentIP = "" Then
            RecentIP = xSock1.LocalHostIP2 ' Linie 1 vorauswaehlen
        End If
        With selectF
            ' xLG_PG 1 gives the German title; any other value gives English.
            If xLG_PG = 1 Then
                .Text = "Netzwerkkarte auswählen"
            Else
                .Text = "Select Ethernet-Adapter"
            End If
            ' The PC name is shown only when it differs from the first adapter's address, so an
            ' address passed as the PC name is not shown twice.
            If PCName = xIP(0) Then
                .lblSelect.Text = ""
            Else
                .lblSelect.Text = PCName
            End If
            ' selectF is shared with Select_LineNr, so columns and rows are rebuilt from scratch
            ' on every call.
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(209), CPixelsX(3000))
            .lvSelect.MultiSelect = False
        End With

        Dim itemX As ListViewItem
        ' Only the first NetCardCnt entries are listed, which are exactly the non-empty ones
        ' counted by the caller.
        For i = 0 To NetCardCnt - 1
            itemX = selectF.lvSelect.ListItems.Add(xIP(i), 28)
            ' The row whose address equals RecentIP starts selected. If none matches, no row is
            ' preselected.
            itemX.Selected = (xIP(i) = RecentIP)
        Next i
        itemX = Nothing

        selectF.HelpContextID = 0
        Dim ret As DialogResult = selectF.ShowDialog()
        DoEvents(False)

        ' Any result other than OK returns "", which every caller in this module treats as cancel.
        If ret <> DialogResult.OK Then
            Return ""
        End If

        Dim retS As String = selectF.lvSelect.SelectedItem.Text
        Dim Done1 As Boolean

        ' The selected address is kept apart because retS may be blanked before the database
        ' write, while the caller still needs the real choice.
        Dim ipS2 = retS

        ' The address is saved for a real line only when the caller asks for it; LineNr 0 never
        ' writes to quadalin.Lines.
        If LineNr > 0 Then
            If SaveIPAddr Then
                If NetCardCnt < 2 Then
                    retS = "" '# 16/08/05
                End If
                Dim SQLstr As String

                ' LX_C2 is the column Get_LinePSrvIP2 reads. The value goes through EncloseOrNull
                ' before it is placed in the statement.
                SQLstr = using2S("update # set LX_C2=#", "quadalin.Lines", EncloseOrNull(retS))
                SQLstr &= " where LineNr=" & CStr(LineNr)

                If Not SQL_ExecUpdateStatement(TBL_LINE, "", "", SQLstr, 0, Done1, "", -1, True) Then
                End If
            End If
        End If

        ' The selected address is returned whether or not the update statement ran.
        Return ipS2
    End Function

    ''' <summary>
    ''' Fehlermeldung ausgeben
    ''' </summary>
    ''' <param name="IPHostname"></param>
    ''' <param name="DoIPInfo"></param>
    ''' <remarks>19/07/05</remarks>
    Public Sub Display_HostnameErrorMsg(ByVal IPHostname As String, Optional ByVal DoIPInfo As Boolean = True)
        Dim Msg As String

        ' The message is the LG(1323) prefix, then LG(185) with the host filled in, then a line in
        ' the user's language.
        Msg = LG(1323) & ": " & using1S(LG(185), IPHostname) & vbCrLf ' : in '+Hostname
        If xLG_PG = 1 Then
            Msg &= "(Hostname wurde nicht gefunden.!)"
            ' The hint to use an IP address is added only when DoIPInfo is True, which is the
            ' default.
            If DoIPInfo Then
                Msg &= vbCrLf & "(IP-Adresse benutzen, wenn verfügbar.!)" '# 22/09
            End If
        Else
            Msg &= "(Host not found)"
            If DoIPInfo Then
                Msg &= vbCrLf & "(Use IP-Address, if available)" '# 22/09
            End If
        End If

        MsgBox1(Msg, MsgBoxStyle.Exclamation, "")
    End Sub

    Public Function CheckForDoubleIPAddress(ByVal IPAddress As String, ByVal ExcludeDeviceNr As String, ByRef DeviceNr As Integer, ByRef IPItemData As Integer, ByRef DbError As Boolean) As Boolean

        Dim XField As String = "DeviceNr"
        ' Single quotes are doubled so the address stays one SQL literal; for example o'x becomes
        ' o''x. Only devices with DX_S0 from 1 to 4 are considered.
        Dim wh As String = using1S("where (TCP_HostAdresse='#') and (DX_S0 in (1,2,3,4))", Replace(IPAddress, "'", "''"))
        ' An empty ExcludeDeviceNr checks every device. Otherwise the device being edited is left
        ' out, so it does not clash with itself.
        If ExcludeDeviceNr <> "" Then
            wh &= using1S(" and not (DeviceNr=#)", CStr(valI(ExcludeDeviceNr)))
        End If
        ' Get_Result yields one matching DeviceNr, or 0 when no other device uses the address.
        DeviceNr = Get_Result("quadalin.Devices", XField, wh, DbError)
        ' Returns False both on a database error and when there is no duplicate. Callers tell
        ' these apart through DbError.
        If DbError Or DeviceNr = 0 Then Exit Function
        XField = "DX_S0"
        wh = WhereDeviceNr(DeviceNr)
        ' Only when a duplicate exists is its DX_S0 fetched, so the caller can report what kind of
        ' entry holds the address.
        IPItemData = Get_Result("quadalin.Devices", XField, wh, DbError)
        If DbError Then Exit Function

        ' True means another device already holds this address, with DeviceNr and IPItemData
        ' filled in.
        Return True
    End Function

    Public Function StatusNotSetAllIPxAddress(ByVal DXS0 As Integer, ByVal IPAddress1 As String, ByVal IPAddress2 As String, ByRef DbError As Boolean) As Boolean
        Dim XField As String = "DeviceNr"
        Dim wh As String
        ' Equal addresses produce a single condition; different ones produce an OR over both
        ' columns values.
        If StrEqual(IPAddress1, IPAddress2) Then
            wh = using1S("where (TCP_HostAdresse='#')", Replace(IPAddress1, "'", "''"))
        Else
            wh = using2S("where ((TCP_HostAdresse='#') or (TCP_HostAdresse='#'))", Replace(IPAddress1, "'", "''"), Replace(IPAddress2, "'", "''"))
        End If
        ' Only devices of the given DX_S0 whose Status is 1 count.
        wh &= using1I(" and (DX_S0=#) and (Status=1)", DXS0)
        ' XField is reused to hold the first matching DeviceNr as text, or "" when none matches.
        XField = Get_Field("quadalin.Devices", XField, wh, DbError, False)
        If DbError Then Exit Function

        ' True when no device of that kind with Status 1 uses either address. A database error
        ' returns False.
        Return (XField = "")
    End Function

    Public Function CheckForDoubleIPxAddress(ByVal DXS0 As Integer, ByVal IPAddress1 As String, ByVal IPAddress2 As String, ByVal ExcludeDeviceNr As Integer, _
                                                ByRef DeviceNr As Integer, ByRef TheklaPara As String, ByRef DbError As Boolean) As Boolean

        ' Outputs are cleared first so an early exit never leaves values from an earlier call.
        DeviceNr = 0 : TheklaPara = "" : DbError = False

        Dim FromWhereStr As String = "quadalin.Devices"

        Dim XFields As String = "DeviceNr,DX_C3"

        Dim wh As String
        If StrEqual(IPAddress1, IPAddress2) Then
            wh = using1S("where (TCP_HostAdresse='#')", Replace(IPAddress1, "'", "''"))
        Else
            wh = using2S("where ((TCP_HostAdresse='#') or (TCP_HostAdresse='#'))", Replace(IPAddress1, "'", "''"), Replace(IPAddress2, "'", "''"))
        End If
        ' The device being edited is excluded, and only entries of the same DX_S0 are compared.
        wh &= using2I(" and (DX_S0=#) and not (DeviceNr=#)", DXS0, ExcludeDeviceNr)

        Dim order As String = "order by DeviceNr"

        ' The count sizes the result array and gives the quick exit: no match, or an error,
        ' returns False.
        Dim ntot As Integer = Get_Count(FromWhereStr, wh, 0, DbError)

        If DbError Or ntot = 0 Then
            Exit Function
        End If

        Const numFields As Integer = 2
        ' Rows 1 to ntot and columns 1 to 2 are used; index 0 of both dimensions stays empty.
        Dim arr(ntot, numFields) As String
        Dim rows As Integer
        Dim moreData As Boolean

        If Not ReadXRowsXFields(FromWhereStr, XFields, wh, order, numFields, ntot, arr, 0, rows, moreData, 0, 0) Then
            DbError = True : Exit Function
        End If

        Dim i As Integer

        ' Rows come in DeviceNr order. DeviceNr follows each row, and the loop stops at the first
        ' row whose DX_C3 is exactly 46 characters long, returning that text in TheklaPara. If no
        ' row qualifies, DeviceNr holds the last row's number and TheklaPara stays "".
        For i = 1 To rows

            DeviceNr = valI(arr(i, 1))

            If Len(arr(i, 2)) = 46 Then
                TheklaPara = arr(i, 2)
                Exit For
            End If

        Next i

        ' True means at least one other device of this kind shares an address; TheklaPara may
        ' still be empty.
        Return True
    End Function

    ''' <summary>
    ''' Leser-Nummer fuer die Zeiterfassung bilden
    ''' </summary>
    ''' <param name="DeviceSNr"></param>
    ''' <returns></returns>
    ''' <remarks>04/29/07</remarks>
    Public Function Build_PtgLeserNr(ByVal DeviceSNr As String) As String
        ' Without XXX_PTG_DEVICES there is no reader number and the caller receives "".
        If Not XXX_PTG_DEVICES Then
            Return ""
        End If

        Dim PtgLeserNr As Integer
        Dim PtgCntHi As Integer

        ' Characters 7-8 of the serial give the base number and character 5 a high counter, both
        ' read by valHexStrI. A counter above 1 adds counter × 1000. For example, serial 00003009
        ' gives 9 plus 3 × 1000, returned as "3009"; with counter 0 or 1 it stays 9.
        PtgLeserNr = valHexStrI(Mid(DeviceSNr, 7, 2)) '# 13/05/06
        PtgCntHi = valHexStrI(Mid(DeviceSNr, 5, 1))

        If PtgCntHi > 1 Then
            PtgLeserNr = PtgLeserNr + (PtgCntHi * 1000)
        End If

        Return CStr(PtgLeserNr)
    End Function

    Public Function Check_PtgMultiReader(ByRef DbError As Boolean) As Boolean
        ' Only a multi-line installation with the PTG feature and more than one line can have
        ' reader clashes; otherwise the result is False.
        If XXX_PTG_DEVICES = False Then Exit Function
        If MultiLine = False Then Exit Function
        If xLineCount <= 1 Then Exit Function

        Dim cnt As Integer
        Dim FromWhereStr As String

        ' Type 18 devices are the readers counted here.
        FromWhereStr = "where DeviceTyp='" & "18" & "'"
        cnt = Get_Count("quadalin.Devices", FromWhereStr, 0, DbError)
        If DbError Then Exit Function
        ' Fewer than two readers cannot share a suffix.
        If cnt < 2 Then Exit Function

        Dim rows, n As Integer
        Dim moreData As Boolean
        Dim arr(cnt, 1) As String

        ' Reads the distinct last two serial characters of all type 18 devices; n receives how
        ' many different suffixes exist.
        If Not ReadXRowsXFields("quadalin.Devices", _
                                "distinct right(DeviceSerienNr,2)", _
                                FromWhereStr, _
                                "", _
                                1, _
                                cnt, _
                                arr, _
                                100, _
                                n, _
                                moreData, _
                                0, _
                                0) Then

            DbError = True
            Exit Function
        End If

        ' True when some readers share a suffix. For example, three readers ending 01, 02, 01 give
        ' n = 2 < cnt = 3, so True.
        Check_PtgMultiReader = (n < cnt)
    End Function

    Public Function Check_LineDeviceTypOk(ByVal LineNr As Integer, _
                                          ByVal ZuoDeviceTyp As String, _
                                          ByRef DbError As Boolean) As Boolean
        ' With a single line every device type may use it, so no database check is made.
        If ELSLINE_ONLINE2 = False Then
            Return True
        End If

        Dim i As Integer
        Dim cnt As Integer
        Dim FromWhereStr As String

        FromWhereStr = "where LineNr=" & LineNr
        cnt = Get_Count("quadalin.Devices", FromWhereStr, 0, DbError)

        If DbError Then
            Exit Function
        End If

        ' An empty line accepts any device type.
        If cnt = 0 Then
            Return True
        End If

        Dim rows, n As Integer
        Dim moreData As Boolean
        Dim arr(cnt, 1) As String

        ' Only the distinct types already on the line matter, one row per type.
        If Not ReadXRowsXFields("quadalin.Devices", _
                                "distinct DeviceTyp", _
                                FromWhereStr, _
                                "", _
                                1, _
                                cnt, _
                                arr, _
                                100, _
                                n, _
                                moreData, _
                                0, _
                                0) Then

            DbError = True : Exit Function
        End If

        ' Every type already present must allow the new type, and the first refusal returns False.
        ' 0A/0B allow anything. The 1x, 22, 3x and 4x groups listed allow anything except 18. A
        ' line holding 18 accepts only 0A, 0B and 18, and any unlisted present type refuses
        ' everything. For example, a line with 18 and 0A refuses a new 22.
        For i = 1 To n
            Select Case arr(i, 1)
                Case "0A", "0B" 'ELS0A, ELS0B
                Case "11", "12", "13", "15", "16"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Return False ' no way
                    End Select
                Case "18"
                    Select Case ZuoDeviceTyp
                        Case "0A", "0B", "18"
                            ' possible
                        Case Else
                            Return False ' no way
                    End Select
                Case "22"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Return False ' no way
                    End Select
                Case "32", "34", "36", "3C", "3E", "3F"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Return False ' no way
                    End Select
                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Return False ' no way
                    End Select
                Case Else
                    Return False ' no way
            End Select
        Next i

        Return True
    End Function

    Public Function Check_MultiLine_IniFile() As Boolean
        ' The multi-line setting is evaluated only in the multi-line build; otherwise the result
        ' is False.
        If ELSLINE_ONLINE2 = False Then Exit Function

        Dim ExpLongX As Integer
        Dim FwordXOrX As Integer
        Dim IniStr As String
        ' The key name carries ANLAGEN_NR, so each installation number has its own entry;
        ' ANLAGEN_NR 5 reads MultiLine_5.
        Dim sKeyPara As String = using1I("MultiLine_#", ANLAGEN_NR)
        Dim ExpString1 As String
        Dim lngS As Integer
        Dim iRotate As Integer
        Dim TheklaPara As String = "21972302"
        Dim FwordS As String
        Dim FwordX As Integer
        Dim sRotateLeft As String

        ' The default "@" is one character long, so a missing key fails the length test below and
        ' yields False.
        ExpString1 = SearchIniString(ELS4_Inifile, "Settings", sKeyPara, "@")
        lngS = Len(ExpString1)
        ' Only an 8-character value is evaluated.
        If lngS = 8 Then
            ExpLongX = valHexStrI(ExpString1)
            ' The value read is combined by XOR with a word built from two bytes, "0000" and
            ' ANLAGEN_NR, and with the constant string rotated left by ANLAGEN_NR Mod 8 positions.
            ' The setting holds only when the hex text of the result is exactly "1".
            sKeyPara = Hex(77) : ExpString1 = Hex(76) ' M=77, L=76
            ExpString1 = sKeyPara & ExpString1 & "0000"
            FwordXOrX = valHexStrI(ExpString1)
            FwordXOrX = FwordXOrX + ANLAGEN_NR
            ' The rotation count is between 0 and 7 for a non-negative installation number; for
            ' example ANLAGEN_NR 10 rotates by 2.
            iRotate = ANLAGEN_NR Mod 8
            sRotateLeft = RotateStringLeft(TheklaPara, iRotate)
            FwordX = valHexStrI(sRotateLeft)
            IniStr = Hex(ExpLongX Xor FwordXOrX Xor FwordX)
            If IniStr = "1" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same check as Check_MultiLine_IniFile with its own key name and byte pair, but not gated by
    ''' ELSLINE_ONLINE2. It returns False by falling off the end when the check fails.
    ''' </summary>
    Public Function Check_RFNM_eXtendedDevices_IniFile() As Boolean
        Dim ExpLongX As Integer
        Dim FwordXOrX As Integer
        Dim IniStr As String
        Dim sKeyPara As String = using1I("RFNM_eXtendedDevices_#", ANLAGEN_NR)
        Dim ExpString1 As String
        Dim lngS As Integer
        Dim iRotate As Integer
        Dim TheklaPara As String = "21972302"
        Dim FwordS As String
        Dim FwordX As Integer
        Dim sRotateLeft As String

        ExpString1 = SearchIniString(ELS4_Inifile, "Settings", sKeyPara, "@")
        lngS = Len(ExpString1)
        If lngS = 8 Then
            ExpLongX = valHexStrI(ExpString1)
            sKeyPara = Hex(88) : ExpString1 = Hex(68) ' X=88, D=68
            ExpString1 = sKeyPara & ExpString1 & "0000"
            FwordXOrX = valHexStrI(ExpString1)
            FwordXOrX = FwordXOrX + ANLAGEN_NR
            iRotate = ANLAGEN_NR Mod 8
            sRotateLeft = RotateStringLeft(TheklaPara, iRotate)
            FwordX = valHexStrI(sRotateLeft)
            IniStr = Hex(ExpLongX Xor FwordXOrX Xor FwordX)
            If IniStr = "1" Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Same check again for the RFNM_IOConfig key, with its own byte pair and no ELSLINE_ONLINE2
    ''' gate.
    ''' </summary>
    Public Function Check_RFNM_IOConfig_IniFile() As Boolean
        Dim ExpLongX As Integer
        Dim FwordXOrX As Integer
        Dim IniStr As String
        Dim sKeyPara As String = using1I("RFNM_IOConfig_#", ANLAGEN_NR)
        Dim ExpString1 As String
        Dim lngS As Integer
        Dim iRotate As Integer
        Dim TheklaPara As String = "21972302"
        Dim FwordS As String
        Dim FwordX As Integer
        Dim sRotateLeft As String

        ExpString1 = SearchIniString(ELS4_Inifile, "Settings", sKeyPara, "@")
        lngS = Len(ExpString1)
        If lngS = 8 Then
            ExpLongX = valHexStrI(ExpString1)
            sKeyPara = Hex(73) : ExpString1 = Hex(79) ' I=73, O=79
            ExpString1 = sKeyPara & ExpString1 & "0000"
            FwordXOrX = valHexStrI(ExpString1)
            FwordXOrX = FwordXOrX + ANLAGEN_NR
            iRotate = ANLAGEN_NR Mod 8
            sRotateLeft = RotateStringLeft(TheklaPara, iRotate)
            FwordX = valHexStrI(sRotateLeft)
            IniStr = Hex(ExpLongX Xor FwordXOrX Xor FwordX)
            If IniStr = "1" Then
                Return True
            End If
        End If
    End Function

    Public Function Get_LineNr(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        ' On a database error the function leaves early and returns 0; otherwise the LineNr text
        ' is converted by StringToInt.
        Dim wh As String = "where DeviceNr=" & CStr(DeviceNr)
        Dim SytaxoO As String = Get_Field("quadalin.Devices", "LineNr", wh, DbError, False)
        If DbError Then Exit Function

        Return StringToInt(SytaxoO, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Auslesen PC_Name aus der Tabelle Lines
    ''' </summary>
    ''' <param name="LineNr"></param>
    ''' <param name="DbError"></param>
    ''' <returns>PC_Name oder leer</returns>
    ''' <remarks>#! 20/06/06</remarks>
    Public Function Get_LinePCName(ByVal LineNr As Integer, ByRef DbError As Boolean) As String
        ' "" on error or when the line has no PC name. Get_LineIPData then falls back to the local
        ' PC_NAME.
        Dim SytaxoO As String = Get_Field("quadalin.Lines", "PC_Name", "where LineNr=" & LineNr, DbError, False)
        If DbError Then Return ""
        Return SytaxoO
    End Function

    Public Function Get_LinePSrvIP2(ByVal LineNr As Integer, ByRef DbError As Boolean) As String
        ' LX_C2 holds the adapter address SelectIPAddr2 saved for the line, or an empty value.
        Dim SytaxoO As String = Get_Field("quadalin.Lines", "LX_C2", "where LineNr=" & LineNr, DbError, False)
        If DbError Then Return ""
        Return SytaxoO
    End Function

    Public Function Get_LinePSrvPort(ByVal LineNr As Integer, ByRef DbError As Boolean) As Integer
        ' LX_I2 is the stored port. Get_LineIPData replaces out-of-range values.
        Dim SytaxoO As String = Get_Field("quadalin.Lines", "LX_I2", "where LineNr=" & LineNr, DbError, False)
        If DbError Then Exit Function

        Return valI(SytaxoO)
    End Function

    Public Function Get_LineIPData(ByVal LineNr As Integer, _
                                   ByVal NetManFlag As Integer, _
                                   ByRef PSrvIP As String, _
                                   ByRef PSrvPort As Integer, _
                                   ByRef DbError As Boolean) As Boolean
        Dim ncmax As Integer
        Dim Done As Boolean
        ' A NetManFlag of 3 marks a NetMan device, for which no line IP data is produced.
        Dim IsNetMan As Boolean = (NetManFlag = 3)

        'New 19/07/05
        'Fuer ELSLINE_ONLINE2: Ausgabe IP-Adresse

        If ELSLINE_ONLINE2 = False Then
            ' In a single-line build the function returns False and leaves PSrvIP and PSrvPort
            ' unchanged.
            Exit Function
        End If

        Dim Xnr As Integer
        Dim TraceIP As String
        Dim TPSrvIP As String
        Dim n As Integer

        If IsNetMan Then Exit Function '# 13/02/06

        If LineNr = 0 Then
            TraceIP = xSock1.LocalHostIP2

            If TraceIP <> "" Then
                'Vorgabewert vorhanden
                For Xnr = 1 To xLineCount
                    TPSrvIP = Get_LinePSrvIP2(LineArray(Xnr), DbError)
                    If DbError Then Exit Function

                    If TraceIP = TPSrvIP Then
                        LineNr = LineArray(Xnr) : Exit For
                    End If
                Next Xnr

                If LineNr = 0 Then
                    LineNr = 1
                End If
            Else
                LineNr = 1
            End If
        End If

        Dim PC_NAME1 As String
        PC_NAME1 = Get_LinePCName(LineNr, DbError)
        If DbError Then Exit Function
        ' A line without a PC name is taken to run on this PC.
        If PC_NAME1 = "" Then
            PC_NAME1 = PC_NAME
        End If

        PSrvIP = ""
        TPSrvIP = Get_LinePSrvIP2(LineNr, DbError)

        If DbError Then Exit Function

        Dim teSocket As New IP_FCT

        ' With no stored address, the first adapter of the line PC is used.
        If TPSrvIP = "" Then
            PSrvIP = teSocket.Get_RemoteIP(PC_NAME1, 0)
        Else
            ' Default setzen
            For n = 0 To 3
                TraceIP = teSocket.Get_RemoteIP(PC_NAME1, n)
                If TraceIP = "" Then Exit For
                If TraceIP = TPSrvIP Then PSrvIP = TraceIP : Exit For
            Next
            If PSrvIP = "" Then
                PSrvIP = teSocket.Get_RemoteIP(PC_NAME1, 0)
            End If
        End If

        teSocket = Nothing

        PSrvPort = Get_LinePSrvPort(LineNr, DbError)
        If DbError Then Exit Function

        If PSrvPort < 1024 Or PSrvPort > 32000 Then
            PSrvPort = (9600 + LineNr) '#19/07/05
        End If

        ' True only on this path, with both PSrvIP and PSrvPort set.
        Return True
    End Function

    ''' <summary>
    ''' Prueft, dass DeviceLineNr denselben Wert hat wie vorgegeben.
    ''' Ansonsten wird DeviceLineNr gesetzt (Meldung nur im DM_DEBUGMODE=1)
    ''' </summary>
    ''' <param name="xdev"></param>
    ''' <param name="xvalue">-1: LineNr muss ungleich 0 sein, sonst Check LineNr=vorgegeben</param>
    ''' <returns></returns>
    ''' <remarks>#! 06/10/10 -1</remarks>
    Public Function Check_LineNr(ByRef xdev As CONSTS.DeviceType, ByVal xvalue As Integer) As Boolean
        Dim m As String
        Dim Fehler As Boolean

        Dim DeviceLineNr As Integer = xdev.LineNr


        ' xvalue -1 accepts any nonzero line; any other xvalue must match exactly.
        If xvalue = -1 Then
            Fehler = (DeviceLineNr = 0)
        Else
            Fehler = (xvalue <> DeviceLineNr)
        End If

        ' True means the device's line was already right and nothing is changed.
        If Not Fehler Then Return True

        ' The wrong line is reported only in debug mode; the correction below happens either way.
        If DO_DEBUGMODE Then
            m = using2S("DeviceNr: # (#)", CStr(xdev.DeviceNr), xdev.DeviceDesc) & vbCrLf
            m &= using2I("Falsche LineNr: # (Erwartet wurde LineNr: #)", DeviceLineNr, xvalue)
            MsgBox1(m, MsgBoxStyle.Exclamation, "")
        End If

        ' xdev is ByRef, so the correction reaches the caller: -1 puts the device on the first
        ' line in LineArray (Read_Lines must have run), otherwise on xvalue. The function then
        ' falls off the end, so False signals that a correction was made.
        If xvalue = -1 Then
            xdev.LineNr = LineArray(1)
        Else
            xdev.LineNr = xvalue
        End If
    End Function

#Region "Line Selection"
    ''' <summary>
    ''' Auswahl-Dialog LineNr. Liste
    ''' </summary>
    ''' <param name="DeviceNr"></param>
    ''' <param name="xDeviceTyp">Wenn leer: DeviceNr=gueltig: Typ aus Devices auslesen, ansonsten Geraeteverwaltung/Devices=neu</param>
    ''' <param name="xDeviceSNr">Wenn leer: DeviceNr=gueltig: SNr aus Devices auslesen, ansonsten Geraeteverwaltung/Devices=neu</param>
    ''' <param name="DbError"></param>
    ''' <param name="CancelDone"></param>
    ''' <returns>LineNr aus TBL_LINE</returns>
    ''' <remarks>1-1-30 CancelDone.</remarks>
    Public Function Select_LineNr(ByVal DeviceNr As Integer, _
                                  ByVal xDeviceTyp As String, _
                                  ByVal xDeviceSNr As String, _
                                  ByRef DbError As Boolean, _
                                  ByRef CancelDone As Boolean) As Integer

        Dim xMask As String
        Dim Selection As String
        Dim PtgRdrNr As String = ""

        ' Both flags are cleared first. A return of 0 can mean no line possible, a database error
        ' or a cancel, and these flags tell which.
        DbError = False : CancelDone = False

        Dim DeviceTyp As String
        ' An empty type or serial is fetched from Devices by DeviceNr; a passed value is used as
        ' is, which also covers devices not yet stored.
        If xDeviceTyp = "" Then
            DeviceTyp = DEVICE1.Get_DeviceTyp(CStr(DeviceNr), DbError)
            If DbError Then Exit Function
        Else
            DeviceTyp = xDeviceTyp
        End If

        Dim DeviceSNr As String
        If xDeviceSNr = "" Then
            DeviceSNr = DEVICE1.Get_DeviceSNr(CStr(DeviceNr), DbError)
            If DbError Then Exit Function
        Else
            DeviceSNr = xDeviceSNr
        End If

        Select Case DeviceTyp

            ' These device types never get a line, so 0 is returned without a dialog.
            Case "04", "05", "06", "07", "08", "09"
                Return 0 '	Kein Ziel möglich

            Case "0E", "31", "33", "35", "3D", "FF" 'ELS_FP_TERM, ELS_AZ_TERM, ELS_AZT, ELS_ACM_TERM, ELS_ACM_MULTI, ELS_PLATZBEL
                Return 0

            Case Else
                Dim TheNeuerEintrag, MultiReaders As Boolean
                Dim Item As ListViewItem

                ' LineArray is refreshed here, so the list shown matches the database.
                If Not Read_Lines() Then
                    DbError = True : Exit Function
                End If

                'Bei nur einer Leitung: keine DlgBox ausgeben, LineNr setzen
                If xLineCount = 1 Then
                    ' With exactly one compatible line it is returned without a dialog. If that
                    ' single line is incompatible, the dialog still opens, with no rows.
                    TheNeuerEintrag = Check_LineDeviceTypOk(LineArray(1), DeviceTyp, DbError)
                    If DbError Then Exit Function
                    If TheNeuerEintrag Then
                        Return LineArray(1)
                    End If
                End If

                ' A reader in a multi-line setup may go only on a line that has no reader with the
                ' same number suffix.
                MultiReaders = (DeviceTyp = "18" And (MultiLine And xLineCount > 1))

                If MultiReaders Then
                    ' The reader suffix is taken from serial character 7 onwards and passed
                    ' through AddHk. It is compared below with RIGHT(DeviceSerienNr,2).
                    PtgRdrNr = AddHk(Mid(DeviceSNr, 7))
                End If

                xMask = LG(1144)
                ' Falls vorhanden, Geraet ausgeben
                If DeviceNr <> 0 Then xMask = xMask & " -> " & DEVICE1.Get_LeserName20(DeviceNr)

                ' selectF is shared with SelectIPAddr2, so title, label and both columns are
                ' rebuilt each time.
                With selectF
                    .Text = xMask
                    .lblSelect.Text = LG(1145) & " ..."
                    .lvSelect.Clear(True)
                    .lvSelect.ColumnHeaders.Add(LG(1118), CPixelsX(2100))
                    .lvSelect.ColumnHeaders.Add(LG(1119), CPixelsX(2100))
                    .lvSelect.MultiSelect = False
                End With

                Dim xKey As String
                Dim LinePC As String
                Dim i As Integer

                Dim FromWhereStr, XFields, WhereStr As String

                FromWhereStr = "quadalin.Lines"

                ' Each line costs two Get_Field reads (description and PC name) plus, for readers,
                ' one clash check.
                For i = 1 To xLineCount
                    WhereStr = "where LineNr=" & CStr(LineArray(i))
                    XFields = "Beschreibung"
                    xMask = Get_Field(FromWhereStr, XFields, WhereStr, DbError, False)
                    If DbError Then Exit Function

                    XFields = "PC_Name"
                    LinePC = Get_Field(FromWhereStr, XFields, WhereStr, DbError, False)
                    If DbError Then Exit Function

                    ' The key line-<n> is what the result is parsed from after the dialog.
                    xKey = using1S("line-#", CStr(LineArray(i)))
                    ' The display text is the line number padded to 3, formatted together with the
                    ' description.
                    Selection = Format2(strSpaceS(CStr(LineArray(i)), 3), xMask)

                    XFields = "DeviceSerienNr"
                    TheNeuerEintrag = True

                    ' For readers, the line is offered only when no type 18 device on it already
                    ' ends in the same two serial characters.
                    If MultiReaders Then
                        'MultiReaders Handling: nur neue PtgReader akzeptieren
                        Dim xwhere As String = WhereStr & using2S(" and DeviceTyp='#' and RIGHT(DeviceSerienNr,2)=#", "18", PtgRdrNr)
                        XFields = Get_Field("quadalin.Devices", XFields, xwhere, DbError, False)
                        If DbError Then Exit Function

                        TheNeuerEintrag = (XFields = "")
                    End If

                    ' Compatibility with the device types already on the line is checked only for
                    ' lines still in the running.
                    If TheNeuerEintrag Then
                        TheNeuerEintrag = Check_LineDeviceTypOk(LineArray(i), DeviceTyp, DbError)
                        If DbError Then Exit Function
                    End If

                    If TheNeuerEintrag Then
                        Item = selectF.lvSelect.ListItems.Add(xKey, _
                                                              Selection, _
                                                              13)
                        Item.SubItems.Add(LinePC)
                    End If
                Next

                selectF.HelpContextID = 0

                ' DoEvents after the modal dialog lets pending UI messages run before the result
                ' is read.
                Dim retdlg As DialogResult = selectF.ShowDialog()
                DoEvents(False)

                ' Cancel returns 0 with CancelDone set so the caller can tell it from "no line
                ' possible".
                If retdlg <> DialogResult.OK Then
                    CancelDone = True
                    Exit Function
                End If

                ' The chosen line comes from selectF.Tag, not from the list. Replace strips the
                ' first line- prefix ignoring case, so a Tag of line-3 gives 3.
                Dim xtag As String = CStr(selectF.Tag)
                Dim xnr As String = Replace(xtag, "line-", "", 1, 1, CompareMethod.Text)
                Select_LineNr = valI(xnr)
        End Select
    End Function
#End Region ' Select Line Nr

    ''' <summary>
    ''' Prüfung, ob Serverdateien auf dem lokalen PSrv oder LinSv identisch zum el4-File-Server
    ''' </summary>
    ''' <param name="SourcePath">im Netzwerk</param>
    ''' <param name="DestPath">auf den lokalen PCs</param>
    ''' <param name="LineNr"></param>
    ''' <returns></returns>
    ''' <remarks>#! 16/09</remarks>
    Public Function CheckLineServerFiles(ByVal SourcePath As String, _
                                         ByVal DestPath As String, _
                                         ByVal LineNr As Integer) As Boolean
        Dim i As Integer
        Dim srcPath1 As String
        Dim dstPath1 As String
        Dim p1 As String
        Dim p2 As String
        Dim fl1 As Long
        Dim fl2 As Long
        Dim d1 As String
        Dim d2 As String
        Dim xOK() As Boolean
        Dim xlist() As String
        Dim n As Integer

        Dim q1 As String = ""

        Dim msg As String
        Dim errNr As Integer
        Dim erg As Boolean

        Dim FileNameES As String

        srcPath1 = Add_BS(SourcePath)
        dstPath1 = Add_BS(DestPath)

        ' On the server PC source and destination are the same folder. Nothing is copied and
        ' els4.ini is left alone; only LineNr in elbemex.ini is set.
        If StrEqual(SourcePath, DestPath) Then 'Server PC
            GoTo SkipUpd1
        End If

        If LineNr = 1 Then
            n = 23 + Math.Abs(CInt(USE_FBSQL))
        Else
            n = 20
        End If

        ' Three extra slots are reserved for the optional area-config files appended below.
        ReDim xlist(n + 3) ' +3: Areacfg.exe, areacfg-gr.chm, areacfg-uk.chm
        ReDim xOK(n + 3)


        xlist(1) = "vbntsvc.dll" 'VB6 Dll		#24/10/00
        xlist(2) = "elbemex.exe"
        xlist(3) = "elbemex.lg"
        xlist(4) = "OEMANSI.DAT" ' as els4 and elbemex read it (the name's case counts off Windows)
        xlist(5) = "capt4line.exe" 'neu 10/03/06
        xlist(6) = "ralvavel.exe"
        xlist(7) = "ralvavel.lg"
        xlist(8) = "capt4psrv.exe" 'neu 10/03/06
        xlist(9) = "rtdsk50.exe"
        xlist(10) = "dbstop.exe"
        xlist(11) = "wsqlcalt.dll" 'replace 10/02/06 v1.2.9.22 wsq50t.dll
        xlist(12) = "dbl50t.dll" 'replace 10/02/06 dbl50.dll
        xlist(13) = "dbtl50t.dll" 'replace 10/02/06
        xlist(14) = "wl50ent.dll" ' weiter 10/02/06 v1.2.9.22
        xlist(15) = "wtr50t.dll" ' weiter 10/02/06 v1.2.9.22
        xlist(16) = "skctrl4.dll"
        xlist(17) = "hli2odbc4.dll"
        xlist(18) = "dalvobex.dll"
        xlist(19) = "skwsock4.dll"
        xlist(20) = "skwcomm4.dll"

        If LineNr = 1 Then
            xlist(21) = "evt4-export.exe"
            xlist(22) = "evt4-exp.lg"
            xlist(23) = "evt4.db0"
            If USE_FBSQL Then
                xlist(23) = "evt4!0.fdb"
            End If
        End If

        FileNameES = "els4-areacfg.exe"
        If FileExists(srcPath1 & FileNameES, False) Then
            n = n + 1
            xlist(n) = FileNameES
        End If
        FileNameES = "areacfg-gr.chm"
        If FileExists(srcPath1 & FileNameES, False) Then
            n = n + 1
            xlist(n) = FileNameES
        End If
        FileNameES = "areacfg-uk.chm"
        If FileExists(srcPath1 & FileNameES, False) Then
            n = n + 1
            xlist(n) = FileNameES
        End If

        ' Off Windows the line server also needs this build's stand-ins for what Windows brings (Win32
        ' calls and vbntsvc.dll's, VB6 compatibility, the SQL Anywhere ODBC driver, resource reading).
        If Not IsWinNT() Then
            For Each FileNameES In Split("Win32.dll Microsoft.VisualBasic.Compatibility.dll saodbc.dll elbemex.exe.config System.Resources.Extensions.dll System.Memory.dll System.Buffers.dll System.Numerics.Vectors.dll System.Runtime.CompilerServices.Unsafe.dll")
                n = n + 1
                ReDim Preserve xlist(n) : ReDim Preserve xOK(n)
                xlist(n) = FileNameES
            Next
        End If

        ' The destination folder is created if missing. If that fails, the function ends through
        ' End1 and returns False.
        If Not CheckCreateDirectory(dstPath1) Then GoTo End1

        erg = True

        ' A file matches only when size and modification time text are equal in both folders; erg
        ' becomes False at the first mismatch.
        For i = 1 To n
            p1 = srcPath1 & xlist(i)
            p2 = dstPath1 & xlist(i)

            ' Off Windows vbntsvc.dll (service host), the log viewers capt4line.exe and capt4psrv.exe and
            ' line 1's evt4-export.exe, evt4-exp.lg and evt4.db0 (SQL Anywhere) can't be had: they count as matching.
            If Not IsWinNT() And (i = 1 Or i = 5 Or i = 8 Or (LineNr = 1 And i > 20 And i < 24)) Then
                xOK(i) = True
                Continue For
            End If
            ' With ODBC and SQLANY1X of 10 or more, entries 9 to 15 are not compared and count as
            ' matching.
            If USE_ODBC Then
                If SQLANY1X >= 10 Then
                    Select Case i
                        Case 9, 10, 11, 12, 13, 14, 15
                            xOK(i) = True
                            Continue For
                    End Select
                End If
            End If

            ' If a source file cannot be read, ErrG1 shows it in debug mode and resumes at
            ' Updates. The remaining comparisons and any copying are then skipped, but the ini
            ' updates still run.
            On Error GoTo ErrG1
            fl1 = FileLen(p1)
            d1 = CStr(FileDateTime(p1))

            ' A missing destination file (error 53) is counted in errNr and execution resumes on
            ' the next line. q1 makes sure the two failing calls for the same missing file count
            ' only once.
            On Error GoTo ErrG2
            fl2 = FileLen(p2)
            d2 = CStr(FileDateTime(p2))

            On Error GoTo 0
            xOK(i) = (fl1 = fl2)

            If xOK(i) Then
                xOK(i) = StrEqual(d1, d2)
            End If

            If erg Then
                erg = xOK(i)
            End If
        Next i
        On Error GoTo ErrG6

        ' A nonzero errNr picks message LG(1135) for missing files; otherwise LG(1136) is used for
        ' differing files.
        If Not erg Then
            If errNr > 0 Then
                msg = using2S(LG(1135), CStr(LineNr), DestPath)
            Else
                msg = using2S(LG(1136), CStr(LineNr), DestPath)
            End If
            msg &= vbCrLf & LG(1137)

            ' Declining the copy ends through End1 and returns False, without touching any ini
            ' file.
            If MsgBox1(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then
                GoTo End1
            End If

            ' Only entries marked as not matching are copied. A copy error jumps to ErrG6 and ends
            ' with False.
            For i = 1 To n
                If Not xOK(i) Then
                    p1 = srcPath1 & xlist(i)
                    p2 = dstPath1 & xlist(i)
                    FileCopy(p1, p2)
                End If
            Next i
        End If

' Reached after copying, when everything already matched, or after a source read error.
Updates:
        On Error GoTo 0

        '1+2: Kopfdaten
        p1 = dstPath1 & "els4.ini"
        ' The line's els4.ini gets this PC's database server name when it differs.
        p2 = SearchIniString(p1, "Settings", "SQLservername", "@")

        If p2 <> DB_SERV Then
            WriteIniString(p1, "Settings", "SQLservername", DB_SERV)
        End If

        'SQLstartxx kopieren m. Win32/64 eingefuegt am 28/05/09
        p2 = SearchIniString(ELS4_Inifile, DB_SERV, "SQLstart", "@")
        ' For the SQL Anywhere 12 OEM setup outside the IDE, a leading $(ODBC)sqlany12\Bin32\ in
        ' SQLstart is replaced by $(ODBC) plus SybaseWin32Dir. Only a match at position 1 is
        ' changed.
        If SQLANY1201_OEM Then
            If IDE_ACTIVE = False Then
                Dim findS As String = "$(ODBC)sqlany12\Bin32\"
                If InStr(1, p2, findS, CompareMethod.Text) = 1 Then
                    p2 = Replace(p2, findS, "$(ODBC)" & SybaseWin32Dir, 1, 1, CompareMethod.Text)
                End If
            End If
        End If
        ' SQLstart is written every time, whether or not it changed.
        WriteIniString(p1, DB_SERV, "SQLstart", p2)

        'Sprachanpassungen 20/02/06
        p2 = SearchIniString(p1, "Settings", "Language", "@")
        ' The comparison is case-sensitive but the value is written upper-cased, so a lower-case
        ' table entry is rewritten on each run.
        If p2 <> xLG_xx(xLG_PG) Then
            WriteIniString(p1, "Settings", "Language", UCase(xLG_xx(xLG_PG)))
        End If

        ' The service name is written only when one was found and the line's stored name differs.
        If ASANYServiceFound Then                                          '# 09/04/10
            p2 = SearchIniString(p1, "Settings", "ServiceName", "ASANYs_els4dbsvc")
            If p2 <> ASANYServiceName Then
                WriteIniString(p1, "Settings", "ServiceName", ASANYServiceName)
            End If
        End If

        ' The SQLAnywhere12 setting is copied from this PC's ini file when it differs, written
        ' through AddChr34.
        If SQLANY1201_OEM Then
            p2 = SearchIniString(ELS4_Inifile, "Settings", "SQLAnywhere12", "@")
            d2 = SearchIniString(p1, "Settings", "SQLAnywhere12", "@")
            If d2 <> p2 Then
                WriteIniString(p1, "Settings", "SQLAnywhere12", AddChr34(p2))
            End If
        End If

        '3:
SkipUpd1:
        ' Reached in every mode that gets here, including server-PC mode: elbemex.ini always ends
        ' up with this LineNr.
        p1 = dstPath1 & "elbemex.ini"
        p2 = SearchIniString(p1, "Settings", "LineNr", "@")

        If p2 <> CStr(LineNr) Then
            WriteIniString(p1, "Settings", "LineNr", CStr(LineNr))
        End If

        CheckLineServerFiles = True

End1:
        ' n > 0 holds on every path except a jump from server-PC mode.
        If n > 0 Then
            Erase xlist
            Erase xOK
        End If
        Exit Function

ErrG1:
        MsgBoxDbg(p1 & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume Updates

ErrG2:
        ' 53 is the Visual Basic "file not found" error; only that case counts as a missing
        ' destination file.
        If Err.Number = 53 Then
            If q1 <> p2 Then
                incrI(errNr, 1)
                q1 = p2
            End If
            Resume Next ' 53: NICHT vorhanden -> Datei kopieren
        End If
        ' Any other destination error ends the check with False.
        MsgBoxDbg(p2 & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume End1

ErrG6:
        MsgBoxDbg(p1 & " > " & p2 & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume End1
    End Function

    Private Function CheckCreateDirectory(ByVal d As String) As Boolean
        Dim diObj As IO.DirectoryInfo

        ' An existing folder needs nothing. If creation throws, the message goes to MsgBoxDbg and
        ' the result is False.
        diObj = New IO.DirectoryInfo(d)
        Try
            If Not diObj.Exists Then
                diObj.Create()
            End If
        Catch ex As Exception
            MsgBoxDbg(ex.Message, MsgBoxStyle.Exclamation, "")
            Exit Function
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Berechnung des Online Status der Linie
    ''' </summary>
    ''' <param name="LineNr">Nr. aus TBL_LINE</param>
    ''' <param name="StatCnt">Rueckgabe: ungleich 0 = online</param>
    ''' <param name="DbError"></param>
    ''' <param name="pcName1">Wenn Rechner-Name festgelegt, kein Zugriff auf Lines-Table</param>
    ''' <param name="xPath1">Wenn Rechner-Name festgelegt, kein Zugriff auf Lines-Table</param>
    ''' <returns>Online oder Offline</returns>
    ''' <remarks>#! 21/01/09</remarks>
    Public Function Get_LineStat(ByVal LineNr As String, _
                                 ByRef StatCnt As Integer, _
                                 ByRef DbError As Boolean, _
                                 Optional ByVal pcName1 As String = "x", _
                                 Optional ByVal xPath1 As String = "x") As String

        Dim dStatus As Double
        Dim timeLS1, StatDiff As Double

        Dim tAnzeige, tStatus As String
        Dim tMand, RegStrValue, RegStrKey As String

        Dim pcName As String
        Dim xPath As String

        tAnzeige = ""
        RegStrValue = ""
        RegStrKey = ""

        ' The sentinel "x" means no PC name was passed, so PC_Name and LX_C1 are read from
        ' quadalin.Lines. Get_Lines_lv12 passes the row values and skips those reads.
        If pcName1 <> "x" Then
            pcName = pcName1 : xPath = xPath1
        Else
            Dim wh As String = "where LineNr=" & CStr(valI(LineNr))
            Dim xField As String
            xField = "PC_Name"
            pcName = Get_Field("quadalin.Lines", xField, wh, DbError, False)
            If DbError Then Return ""
            xField = "LX_C1"
            xPath = Get_Field("quadalin.Lines", xField, wh, DbError, False)
            If DbError Then Return ""
        End If

        ' A line on this PC, or with no PC name, is judged by its settings; a line on another PC
        ' is judged by its devices' online rows.
        If pcName = PC_NAME Or pcName = "" Then

            tMand = "ELS4 LINE" & LineNr
            ' With a service installed, a ServiceName in the line's elbemex.ini makes the status
            ' come from HKEY_USERS\.DEFAULT instead of the current user's settings.
            If ASANYServiceFound Then
                Dim IniFile As String = Add_BS(xPath) & "elbemex.ini"
                tAnzeige = SearchIniString(IniFile, "Settings", "ServiceName", "") '# 09/04/10
            End If

            If tAnzeige <> "" Then
                RegStrKey = ".DEFAULT\Software\VB and VBA Program Settings\" & tMand & "\Settings"
                GetKeyValue(&H80000003, RegStrKey, "onlineF_Running", RegStrValue) ' HKEY_USERS
                StatCnt = valI(RegStrValue)
            Else
                ' CInt(True) is -1, so a running flag of "1" gives StatCnt -1 and anything else
                ' gives 0.
                StatCnt = CInt(GetSetting(tMand, "Settings", "onlineF_Running", "0") = "1")
            End If

            ' A set running flag alone is not trusted. The stored timestamp onlineF_Running_1 must
            ' differ from now by less than 3 in DateTimeDbToDouble's units, otherwise the line
            ' counts as offline.
            If StatCnt <> 0 Then
                timeLS1 = DateTimeDbToDouble(DateTimeToDB())

                If tAnzeige <> "" Then
                    GetKeyValue(&H80000003, RegStrKey, "onlineF_Running_1", RegStrValue)
                    dStatus = DateTimeDbToDouble(RegStrValue)
                Else
                    dStatus = DateTimeDbToDouble(GetSetting(tMand, "Settings", "onlineF_Running_1", "0")) '# 09/09/05
                End If

                StatDiff = Math.Abs(timeLS1 - dStatus)
                ' StatCnt becomes -1 for a fresh timestamp and 0 for a stale one.
                StatCnt = CInt(StatDiff < 3)
            End If
        Else
            ' Linie auf anderem Rechner: Online-Status der Geraete zaehlen

            Dim SubQuery As String
            Dim FromWhereStr As String

            ' Counts OnlineStat rows with a non-null Status for devices on this line; StatCnt is
            ' that count.
            SubQuery = using2S("select DeviceNr from # where LineNr=#", "quadalin.Devices", CStr(valI(LineNr)))
            FromWhereStr = using1S("where DeviceNr in (#) and Status is NOT null", SubQuery)
            StatCnt = Get_Count("quadalin.OnlineStat", FromWhereStr, 0, DbError)
            If DbError Then Return ""
        End If

        ' Any nonzero StatCnt, positive or -1, shows Online.
        If StatCnt = 0 Then
            tStatus = LG(351)  ' Offline
        Else
            tStatus = LG(1110)  ' Online
        End If

        Return tStatus
    End Function

    ''' <summary>
    ''' Alle Geraete einer Leitung aufnehmen. Diese Funktion wird bei einem
    ''' "Refresh" ausgeloest
    ''' </summary>
    ''' <param name="LineNr">Anschlussnummer</param>
    ''' <param name="lvX">ListView-Tool anhaengen</param>
    ''' <param name="PtgRdrFound">Rueckschluß: Reader vorhanden, true: Lesen/Schreiben von Chipkarten moeglich</param>
    ''' <param name="AcmRdrFound">Rueckschluß: Reader vorhanden, Falls true: Zugangskontrolle an den Geraeten usw</param>
    ''' <returns>True, wird gebraucht fuer MultiLine (16/08/05)</returns>
    ''' <remarks>/#16/08/05:Abfrage True</remarks>
    Public Function Get_LineDevices_lvX(ByVal LineNr As Integer, _
                                        ByVal lvX As skctrl4.ctrl_lv, _
                                        ByRef PtgRdrFound As Boolean, _
                                        ByRef AcmRdrFound As Boolean) As Boolean

        Dim ItemX As ListViewItem

        Dim DeviceNr As Integer
        Dim IconIx As Integer
        Dim zDeviceTyp As String
        Dim zuoArea As String
        Dim DbError As Boolean

        Dim rows, n As Integer
        Dim moreData As Boolean
        Dim arr(,) As String

        Dim ZuoDeviceType As CONSTS.ZuoDeviceType
        ' Filled per device by Get_Device_Zuordnung below.
        ZuoDeviceType.Initialize()

        ' Any runtime error shows a debug message and ends through ExitX with False, keeping rows
        ' already added.
        On Error GoTo ErrX1
        lvX.Clear(False)

        Dim FromWhereStr As String = "quadalin.Devices"
        Dim WhereStr As String = "where LineNr=" & LineNr
        Dim ntot As Integer = Get_Count(FromWhereStr, WhereStr, 1, DbError)
        Dim XFields As String

        If DbError Then Exit Function

        XFields = "DeviceTyp,Beschreibung,LeserNr,DeviceNr,Status"
        Dim order As String = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        Dim numFields As Integer = 5
        ' Rows 1 to ntot and five columns indexed from 1.
        ReDim arr(ntot, numFields)

        If Not ReadXRowsXFields(FromWhereStr, XFields, WhereStr, order, numFields, ntot, arr, 100, rows, moreData, 0, 0) Then
            GoTo ExitX
        End If

        Dim i, cnt As Integer

        For i = 1 To rows
            DeviceNr = valI(arr(i, 4))
            zDeviceTyp = arr(i, 1)

            ' IconIdx_Device chooses the icon; an index of 0 hides the device from the list.
            IconIx = IconIdx_Device(zDeviceTyp)
            ' Both reader flags are only ever set to True, so the caller must clear them. They can
            ' then collect results across several lines.
            If Not PtgRdrFound Then
                PtgRdrFound = (zDeviceTyp = "18")
            End If

            If Not AcmRdrFound Then
                ' These four types count as access-control readers.
                Select Case zDeviceTyp
                    Case "32", "34", "36", "3C"
                        AcmRdrFound = True
                End Select
            End If

            Get_Device_Zuordnung(DeviceNr, ZuoDeviceType, DbError)
            If DbError Then GoTo ExitX

            ' Devices assigned as modem or programmer are hidden, and reported only in debug mode.
            If ZuoDeviceType.IsModem Or ZuoDeviceType.IsProgramer Then '#! 16/08/05 Filter + DM_DEBUGMODE
                If DO_DEBUGMODE Then
                    MsgBox1("Zuordnungsfehler: " & arr(i, 2), MsgBoxStyle.Exclamation, "DEBUG")
                End If

                IconIx = 0
            End If

            If IconIx > 0 Then
                ' Columns after the description are DeviceNr, the padded LeserNr, the area when
                ' USE_AREA_ZUO is set, and the status text.
                ItemX = lvX.ListItems.Add(arr(i, 2), IconIx)
                incrI(cnt, 1)
                ItemX.SubItems.Add(arr(i, 4))
                ItemX.SubItems.Add(strSpaceS(arr(i, 3), DEVICE1.LeserNrLen))

                If USE_AREA_ZUO Then
                    zuoArea = ""
                    ' Only an area assignment puts the area's description in the column; otherwise
                    ' it stays empty.
                    If ZuoDeviceType.IsArea Then '# 26/09/06
                        zuoArea = DEVICE1.Get_DeviceDesc(CStr(ZuoDeviceType.DeviceNr), DbError)
                        If DbError Then GoTo ExitX
                    End If
                    ItemX.SubItems.Add(zuoArea)
                End If

                ' Status "1" shows LG(249); any other value shows LG(248).
                If arr(i, 5) = "1" Then
                    ItemX.SubItems.Add(LG(249))
                Else
                    ItemX.SubItems.Add(LG(248))
                End If
            End If
        Next i

        ' True only when every row was processed; a read or assignment error returns False.
        Get_LineDevices_lvX = True

ExitX:
        Erase arr
        Exit Function

ErrX1:
        MsgBoxDbg("Error in function: Get_LineDevices_lvX()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume ExitX
    End Function

    ''' <summary>Liest die Nummern aller Leitungen in LineArray</summary>
    ''' <remarks>#! 29/07/06</remarks>
    Public Function Read_Lines() As Boolean
        ' Without ELSLINE_ONLINE2 there is exactly one line, number 1, and no database access.
        If ELSLINE_ONLINE2 = False Then
            xLineCount = 1
            ReDim LineArray(1)
            LineArray(1) = 1
            Return True
        End If

        Dim rows, n As Integer
        Dim moreData As Boolean
        Dim DbError As Boolean
        Dim arr(,) As String

        Dim WhereStr As String = "where LineNr >0" '#

        xLineCount = Get_Count("quadalin.Lines", WhereStr, 1, DbError)

        If DbError Then Exit Function

        ' At least one slot is kept so LineArray(1) exists even with no lines; xLineCount then
        ' stays 0 and LineArray(1) holds 0.
        n = MaxI(xLineCount, 1)

        ReDim LineArray(n)

        ReDim arr(n, 1)
        ' Ascending order makes LineArray(1) the lowest line number, which Check_LineNr and
        ' Select_LineNr use as the first line.
        If Not ReadXRowsXFields("quadalin.Lines", "LineNr", WhereStr, "order by LineNr", 1, n, arr, 100, rows, moreData, 0, 0) Then
            Erase arr
            Exit Function
        End If

        Dim i As Integer

        ' Only the rows actually read are stored; any remaining slots keep 0.
        For i = 1 To rows
            LineArray(i) = valI(arr(i, 1))
        Next i

        Erase arr
        Return True
    End Function

    Public Function Delete_Line(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean) As Boolean
        Dim xAnz As String
        Dim DeleteStr As String
        Dim Done1 As Boolean

        ' The line number is taken from character 6 of the key, so LINE-003 from Get_Lines_lv12
        ' gives 3.
        Dim LineNrKey As Integer = valI(Mid(xKey, 6))

        If LineNrKey = 1 Then
            MsgBox1(LG(1139), MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        Dim numFields, n As Integer
        Dim moreData As Boolean
        Dim arr(,) As String
        Dim MandNr As Integer

        Dim FromWhereStr, Fields, WhereStr As String

        FromWhereStr = "quadalin.Lines"
        Fields = "LineNr,Beschreibung,MandantNr"
        WhereStr = using1I("where LineNr=#", LineNrKey)

        numFields = 3
        ReDim arr(1, numFields)
        If Not ReadXRowsXFields(FromWhereStr, Fields, WhereStr, "", numFields, 1, arr, 100, n, moreData, 0, 0) Then
            Erase arr
            Exit Function
        End If

        ' A line that no longer exists is reported in debug mode, and the function returns False.
        If n = 0 Then
            MsgBoxDbg(using1S(LG(136), WhereStr), MsgBoxStyle.Exclamation, "")
            Erase arr
            Exit Function
        End If

        ' Number and description form the text used in the prompt, in the messages and in the
        ' delete call.
        Dim xLO As String = Format2(arr(1, 1), arr(1, 2))
        MandNr = valI(arr(1, 3))

        Erase arr

        If abfragen Then
            xAnz = using1S(LG(1138), xLO) 'delete
            ' The No button is the default, so pressing Enter keeps the line.
            If MsgBox1(xAnz, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                Exit Function
            End If
        End If

        FromWhereStr = "quadalin.Lines"
        DeleteStr = using2S("DELETE FROM # #", FromWhereStr, WhereStr)

        If Not SQL_ExecDeleteStatement(TBL_LINE, "", xLO, DeleteStr, -198, Done1, bediener, MandNr, DoCommit) Then
            Exit Function
        End If

        ' When SQL_ExecDeleteStatement sets Done1, the deletion is not kept: it is rolled back
        ' here when this call owns the commit, LG(1140) is shown, and the result is False.
        If Done1 Then
            If DoCommit Then
                Rollback()
            End If
            xAnz = using1S(LG(1140), xLO)
            MsgBox1(xAnz, MsgBoxStyle.Information, "")
            Exit Function
        End If

        Return True
    End Function

    Private Sub Delete_Lines_lv12(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
        Dim n, i As Integer
        Dim xItemKey As String
        Dim ItemKey As String
        Dim TelSussessFlag As Boolean

        ' Counts the selected rows to choose between nothing, single and multiple deletion.
        With lv2
            For i = 0 To .ListItems.Count - 1
                If (.ListItems(i).Selected) Then
                    n += 1 '#03/11/05
                End If
            Next
        End With
        Select Case n
            Case 0 ' keine Zeile ausgewaehlt
                BeepZ() : Exit Sub
            Case 1 ' eine Zeile ausgewaehlt
                xItemKey = lv2.SelectedItem.Name
                ' The tree key is derived from the list key, so the matching node in the main view
                ' can be removed too.
                ItemKey = tvlvLineKey(xItemKey)

                ' A single line is deleted with its own prompt and commit.
                If Delete_Line(xItemKey, True, True) Then
                    els4F.Remove_lv1tv1(ItemKey)
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                    TelSussessFlag = True
                End If
            Case Else ' mehr als eine Zeile ausgewaehlt
                ' Several lines get one shared prompt; each Delete_Line then runs without a prompt
                ' and without a commit.
                xItemKey = using1S(LG(1141), els4F.lblTitle.Text)
                If MsgBox1(xItemKey, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                    Exit Sub
                End If

                With lv2
                    i = -1
                    Do
                        i += 1
                        If i >= .ListItems.Count Then Exit Do
                        If (.ListItems(i).Selected) Then
                            xItemKey = .ListItems(i).Name
                            ItemKey = tvlvLineKey(xItemKey)

                            If Delete_Line(xItemKey, False, False) Then
                                els4F.Remove_lv1tv1(ItemKey)
                                .ListItems.RemoveAt(.ListItems(i).Index)
                                ' RemoveAt shifts later rows down, so the index steps back to look
                                ' at the row that moved into this place.
                                i -= 1
                                TelSussessFlag = True
                            End If
                        End If
                    Loop
                    ' All deletions are committed together. If the commit fails, everything is
                    ' rolled back and both lists are reloaded; if nothing was deleted, the open
                    ' work is rolled back.
                    If TelSussessFlag Then
                        If Not Commit() Then
                            Rollback()
                            Get_Lines_lv12(lv1, lv2, -1, False)
                        End If
                    Else
                        Rollback()
                    End If
                End With
        End Select

        ' LineArray is reloaded in every case, then "RL" is sent to the online side.
        Read_Lines()        ' es kann immer noch Geraete auf der Leitung geben
        Send_OnlineCmd("RL", 0, 0, "null", True, 0, False)

        If TelSussessFlag Then
            els4F.lblTitle.Text = LG(1114) & " ..."
            Last_Edit = UCase(LG(1111))
            Last_EditTitle = els4F.lblTitle.Text

            ' SelectedKey is cleared because the selected line may be gone.
            SelectedKey = ""
        End If
    End Sub

    Public Function Get_LinesShort_lvX(ByVal lvX As skctrl4.ctrl_lv) As Boolean
        With lvX
            .Clear(True)
            .ColumnHeaders.Add(LG(1118), CPixelsX(2100))
        End With

        Const numFields As Integer = 1
        Dim arr(1, numFields) As String
        Dim itemX As ListViewItem

        Dim xcnt, i, num As Integer
        Dim recount As Boolean

        ' The count is read first to size the array; no lines gives True with an empty list.
        If Not ReadXRowsXFields("quadalin.Lines", "count(*)", "where LineNr >0", "", numFields, 1, arr, 100, xcnt, recount, 0, 0) Then
            Erase arr
            Return False
        End If

        num = valI(arr(1, 1))

        If num = 0 Then
            Erase arr
            Return True '#! 19/11/06
        End If

        ReDim arr(num, 2)
        If Not ReadXRowsXFields("quadalin.Lines", "LineNr,Beschreibung", "where LineNr >0", "order by LineNr", 2, num, arr, 100, xcnt, recount, 0, 0) Then
            Erase arr
            Return False
        End If

        For i = 1 To xcnt
            ' These keys use the tvlv-line_<n> form, unlike the LINE-nnn keys in lv2.
            Dim sKey As String = "tvlv-line_" & arr(i, 1)
            Dim sAnz As String = Format2(strSpaceS(arr(i, 1), 3), arr(i, 2))
            itemX = lvX.ListItems.Add(sKey, sAnz, 33)
        Next i
        Erase arr
        itemX = Nothing

        Return True
    End Function

    Public Function Get_Lines_lv12(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv, ByVal xLineNr As Integer, ByVal IsRefresh As Boolean) As Boolean
        Dim i As Integer
        Dim rows As Integer
        Dim recount As Boolean
        Dim SpecFound, ok1 As Boolean
        Dim xKeyI As String
        Dim xKey As String, xAnz As String
        Dim scItemX As ListViewItem
        Dim RRecount As Integer
        Dim xcount As Integer
        Dim item, SpecItem As ListViewItem
        SpecItem = Nothing

        ' Title and status bar are set before loading, so they are right even when no lines exist.
        els4F.lv2_ClearTitle(True)
        lv2.Tag = "Key_Lines"
        els4F.lblTitle.Text = LG(1114) & " ..."
        Last_EditTitle = els4F.lblTitle.Text
        Last_Edit = UCase(LG(1111))
        els4F.sb2.Items(0).Text = Last_Edit
        els4F.HelpContextID = 0

        ' lvCol serves as a header template: columns are built there and copied to lv1, then
        ' rebuilt for lv2.
        With els4F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(1118), CPixelsX(2100))
            .ColumnHeaders.Add(LG(1119), CPixelsX(1500))
            .ColumnHeaders.Add(LG(206), CPixelsX(1200)) ' Status
            .SetColumnTag("stat")
            .FitColumnWidth1(1, 2100)
        End With

        CopyColumnHeaders(els4F.lvCol, lv1)

        With els4F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(1118), CPixelsX(2100))
            .ColumnHeaders.Add(LG(1119), CPixelsX(1500))
            .ColumnHeaders.Add(LG(1120), CPixelsX(2100))

            .ColumnHeaders.Add(LG(1121), CPixelsX(800), HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(206), CPixelsX(1200)) ' Status
            .SetColumnTag("stat")

            .ColumnHeaders.Add(LG(150), CPixelsX(1545)) ' letzte Aenderung am
            .ColumnHeaders.Add(LG(151), CPixelsX(1685)) ' von

            .FitColumnWidth1(1, 2100)
        End With

        CopyColumnHeaders(els4F.lvCol, lv2)

        Const numFields As Integer = 1
        Dim arr(1, numFields) As String

        Dim FromWhereStr As String = "quadalin.Lines"
        Dim WhereStr As String = "where LineNr >0" '#
        Dim SelectStr As String = "count(*)"

        ' The count decides both the array size and the early True for an empty table.
        ok1 = ReadXRowsXFields(FromWhereStr, SelectStr, WhereStr, "", numFields, 1, arr, 100, rows, recount, 0, 0)

        If Not ok1 Then
            Erase arr
            Return False
        End If

        xcount = valI(arr(1, 1))

        If xcount = 0 Then
            Erase arr
            Return True '#19/07/05
        End If

        ReDim arr(xcount, 7)

        Dim DbError As Boolean

        SelectStr = "LineNr,Beschreibung,PC_Name,LX_S1,LX_C1,LetzteAenderung_am,LetzteAenderung_von"

        ok1 = ReadXRowsXFields(FromWhereStr, SelectStr, WhereStr, "order by LineNr", 7, xcount, arr, 100, rows, recount, 0, 0)
        If Not ok1 Then
            Erase arr
            Exit Function
        End If

        Dim x1 As String

        For i = 1 To rows
            ' Each row's PC name and LX_C1 are passed in, so Get_LineStat does not read
            ' quadalin.Lines again; a database error aborts the whole fill.
            x1 = Get_LineStat(arr(i, 1), RRecount, DbError, arr(i, 3), arr(i, 5))
            If DbError Then
                Erase arr
                Exit Function
            End If

            ' lv1 uses the tree-style key tvlv-line_<n>.
            xKeyI = "tvlv-line_" & arr(i, 1)
            xAnz = Format2(strSpaceS(arr(i, 1), 3), arr(i, 2))
            scItemX = lv1.ListItems.Add(xKeyI, xAnz, 33)
            scItemX.SubItems.Add(arr(i, 3))
            scItemX.SubItems.Add(x1)

            ' lv2 keys are LINE- plus the number zero-padded to 3, for example LINE-007.
            ' Delete_Line and Handle_Lines read the number from character 6.
            xKey = "LINE-" & str0S(arr(i, 1), 3)

            xAnz = Format2(strSpaceS(arr(i, 1), 3), arr(i, 2))

            item = lv2.ListItems.Add(xKey, xAnz, 33)

            item.SubItems.Add(arr(i, 3)) ' PC_Name
            item.SubItems.Add(arr(i, 5)) ' LX_C1
            item.SubItems.Add(arr(i, 4)) ' LX_S1
            item.SubItems.Add(x1) ' Online/Offline
            item.SubItems.Add(DateTimeDbToSort(arr(i, 6))) ' letzte Aenderung am
            item.SubItems.Add(arr(i, 7)) ' von

            ' The requested line is reselected after the reload; -1 matches no row, so nothing is
            ' selected.
            If CStr(xLineNr) = arr(i, 1) Then
                SpecItem = item : SpecFound = True
            End If
        Next i

        If SpecFound Then
            SpecItem.EnsureVisible()
            SpecItem.Selected = True
            ' DoClick runs the list's click handling, so the detail view follows the restored
            ' selection.
            lv2.DoClick(True)
            SpecItem = Nothing
        End If

        Erase arr
        item = Nothing
        scItemX = Nothing

        Return True
    End Function

    ''' <summary>
    ''' 14/03/06 Aufruf Handle_Lines1 nur, wenn valide ausgewaehlt
    ''' </summary>
    ''' <param name="lv1"></param>
    ''' <param name="lv2"></param>
    ''' <param name="IdxMode"></param>
    ''' <remarks></remarks>
    Public Sub Handle_Lines(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv, ByVal IdxMode As Integer)
        Dim ln2 As Integer, xItemKey As String
        Select Case IdxMode
            Case 0 ' Leitung neu
                ' Creating a line needs access right (2,2), a DBA user and no client selection.
                If Not Check_Access(2, 2) Then Exit Sub

                If Not UserIsDBA Then
                    MsgBox1(LG(1124), MsgBoxStyle.Information, "")
                    Exit Sub
                End If

                If mandant.MandantSel Then
                    MsgBox1(LG(1104), MsgBoxStyle.Information, "")
                    Exit Sub
                End If

                ' The form is told by Tag whether to insert or update; UsedLineNr 0 means a new
                ' line.
                lineF.Tag = "insert"
                lineF.UsedLineNr = 0
                lineF.ShowDialog()
                DoEvents(False)
                lineF.Unload()

            Case 1 ' Leitung aendern (Einzelzeile oder Multizeile)
                If Not Check_Access(2, 4) Then Exit Sub

                ' SelectedKey is empty when nothing is chosen and "multiselect" when several rows
                ' are chosen; only a single line can be edited.
                xItemKey = SelectedKey

                If xItemKey = "" Then
                    BeepZ()
                ElseIf xItemKey = "multiselect" Then
                    If Not Check_Access(2, 4) Then Exit Sub
                    MsgBox1(LG(153), MsgBoxStyle.Information, "")
                Else
                    If mandant.MandantSel Then
                        MsgBox1(LG(1104), MsgBoxStyle.Information, "")
                        Exit Sub
                    End If

                    ' Like Delete_Line, this takes the number from character 6 of the LINE-nnn
                    ' key.
                    ln2 = valI(Mid(SelectedKey, 6))

                    lineF.Tag = "update"
                    lineF.UsedLineNr = ln2
                    lineF.ShowDialog()
                    DoEvents(False)
                    lineF.Unload()

                End If
            ' Mode 3 does nothing.
            Case 3 ' Leitung neu starten
            Case 5 ' Leitung(en) loeschen
                ' Deleting needs access right (2,8) on top of the DBA and client checks.
                If Not Check_Access(2, 8) Then Exit Sub

                If Not UserIsDBA Then
                    MsgBox1(LG(1124), MsgBoxStyle.Information, "")
                    Exit Sub
                End If

                If mandant.MandantSel Then
                    MsgBox1(LG(1104), MsgBoxStyle.Information, "")
                    Exit Sub
                End If

                Delete_Lines_lv12(lv1, lv2)

            Case 6 ' Refresh
                ' The list reloads with the current line reselected. If lv2 still reports a
                ' selected item that is no longer marked selected, -1 is passed so nothing is
                ' reselected.
                ln2 = valI(Mid(SelectedKey, 6))
                If lv2.SelectedItem IsNot Nothing AndAlso Not lv2.SelectedItem.Selected Then
                    ln2 = -1
                End If
                Get_Lines_lv12(lv1, lv2, ln2, True)
        End Select
    End Sub
End Module
