' Coordinates reader-based pass control for one line: it reads the line's status bits from the
' database, builds a reader-to-reader assignment matrix, decides when control may start or stop,
' and sends card lock and release commands to readers. Init_PassControl loads the status through
' Get_UmStatus and fills xxxFoLeser and the UmStatus bits through Get_FO_Zuordnung. Handle_UmCmd
' compares each new status read with the stored one and starts or stops control on a change.
' Check_PassControl switches control on once enough readers qualify, and Stop_PassControl switches
' it off. MakeAcmUMMELD and MakePtgUMMELD use the matrix to pick which readers get which value for
' a card event.
Imports Microsoft.VisualBasic.Compatibility

Module PTG_ACM_RDR

    Public Const MAX_DENIED_PER_MINUTE As Integer = 20      'Freigabeverweigerung im gleichen Einlaufabschnitt auf allen Lesern (Dauerattacke)
    Public Const MAX_DENIED_PER_10_SEC_ALL As Integer = 1      'Freigabeverweigerung im gleichen Einlaufabschnitt auf allen Lesern (Dauerattacke)
    ''' <summary>
    ''' Card events for the two reader families; MakePtgUMMELD reads PtgUmCard and MakeAcmUMMELD
    ''' reads AcmUmCard, so callers fill them before calling.
    ''' </summary>
    Public PtgUmCard As PtgUmCardType
    Public AcmUmCard As AcmUmCardType

    Public PTG_CUSTOM_DATA As String
    Public LastAcmTrsTypSNr As String
    Public LastPtgTrsNr As Integer          'letzte Übertragunsnummer eines Transponders = letzter unterschiedlicher Event einer Karte

    Public PassDeniedSekX As Integer
    Public PassDeniedSekAll As Integer       'Freigabeverweigerung im gleichen Einlaufabschnitt auf allen Lesern (Dauerattacke)
    Public PassDeniedCntX As Integer        'bei Freigabe reset !!!
    Public PassDeniedCntAll As Integer      'Freigabeverweigerung im gleichen Einlaufabschnitt auf allen Lesern (Dauerattacke)

    ''' <summary>
    ''' Mirrors bit 2 of the line status value; Handle_UmCmd logs a message when it changes.
    ''' </summary>
    Public PassControlMode2 As Boolean
    Public PassControlActive As Boolean
    Public Counter60_UM As Boolean    'Counter 60 sek Timeout beginnen mit Auslösen PS1 oder Selbsttest des zugh. Lesers
    ''' <summary>
    ''' Cleared whenever a reader fails an online or AkStatus check. While False, Check_PassControl
    ''' only retries on a call that follows a set Counter60_UM.
    ''' </summary>
    Public PassControlOk As Boolean
    ''' <summary>
    ''' Row dIdx lists, as 1 entries, the readers assigned to reader dIdx; row and column indexes
    ''' are 1-based reader indexes. Sized by Init_PassControl.
    ''' </summary>
    Private xxxFoLeser() As FoLeserType
    ''' <summary>
    ''' Last raw status value read; Handle_UmCmd compares the next read against it to detect bit
    ''' changes.
    ''' </summary>
    Private xxxUmStatus As Integer
    Private DoPassControl As Boolean
    ''' <summary>
    ''' One-shot flag: offline messages are shown only while it is True, then it is cleared.
    ''' Get_UmStatus re-arms it whenever pass control is enabled.
    ''' </summary>
    Private UmAkFailedMsg As Boolean

    ''' <summary>
    ''' One matrix row; the array field is Nothing on a new structure, so Initialize must run before
    ''' any index is used.
    ''' </summary>
    Public Structure FoLeserType
        <VBFixedArray(254)> Dim FoLeser() As Byte
        Public Sub Initialize()
            ReDim FoLeser(254)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize must run before use, because fixed-length string fields are Nothing on a new
    ''' structure; it fills them with spaces of the declared widths.
    ''' </summary>
    Public Structure AcmUmCardType
        <VBFixedString(2)> Public TrspTyp2 As VB6.FixedLengthString
        <VBFixedString(8)> Public TrspSNr8 As VB6.FixedLengthString
        <VBFixedString(4)> Public TrspIdx4 As VB6.FixedLengthString
        Public StammNr As Integer
        Public DeviceIndex As Integer
        Public SetCardFree As Boolean
        Public Sub Initialize()
            TrspTyp2 = New VB6.FixedLengthString(2, " ")
            TrspSNr8 = New VB6.FixedLengthString(8, " ")
            TrspIdx4 = New VB6.FixedLengthString(4, " ")
        End Sub
    End Structure

    Public Structure PtgUmCardType
        Public CardNumber As Integer
        Public DeviceIndex As Integer
        Public SetCardFree As Boolean
    End Structure

    Sub PTG_ACM_RDR_Initialize()
        PtgUmCard = New PtgUmCardType
        AcmUmCard = New AcmUmCardType
        AcmUmCard.Initialize()
    End Sub

#Region " Serienausgabe xxxUM "

    ''' <summary>
    ''' Swaps the middle and last byte pairs of the six-digit hex text, then hex-encodes the ASCII
    ''' code of each character. If hex0 gives "123456", xs2 becomes "125634", and the result is
    ''' "313235363334".
    ''' </summary>
    Private Function CardLongToHex12(ByVal cardL As Integer) As String
        Dim xcard12, xs1, xs2 As String
        xs1 = hex0(cardL, 6)
        xs2 = Mid(xs1, 1, 2) & Mid(xs1, 5, 2) & Mid(xs1, 3, 2)
        xs1 = hex0(Asc(Mid(xs2, 1, 1)), 2)
        For i As Integer = 2 To 6
            xs1 = xs1 & hex0(Asc(Mid(xs2, i, 1)), 2)
        Next
        xcard12 = xs1
        Return xcard12
    End Function

    ''' <summary>
    ''' Scratch flags per reader index, cleared at the start of each MakeAcmUMMELD/MakePtgUMMELD.
    ''' umgemeldet stops a reader from getting a second command in one call; umsperren collects
    ''' readers that get the release value.
    ''' </summary>
    Private umgemeldet(254) As Boolean
    Private umsperren(254) As Boolean

    ''' <summary>
    ''' A negative OnlineStatus counts as online. Otherwise the reader name is logged unless
    ''' suppressed, and the function returns its default False.
    ''' </summary>
    Private Function LeserIsOnline(ByVal i As Integer, Optional ByVal DisplayErrMsg As Boolean = True) As Boolean
        If xDevice(i).OnlineStatus < 0 Then
            Return True
        End If
        If DisplayErrMsg Then
            Dim xxx As String = LeserNameX(xDevice(i))
            onlineF.AddToText(vbTab & using1S(lg(89), xxx), 12)
        End If
    End Function

    ''' <summary>
    ''' Reads the LX_I1 field of the current line's row; DbError reports failure, and then umStat
    ''' should not be trusted.
    ''' </summary>
    Private Sub Get_UmStatX(ByRef umStat As Integer, ByRef DbError As Boolean)
        Const R_TBL As String = "quadalin.Lines"
        Const R_FIELD As String = "LX_I1"
        Dim R_COND As String = "where LineNr=" & xLineNr
        umStat = Get_Result(R_TBL, R_FIELD, R_COND, DbError)
    End Sub

    ''' <summary>
    ''' On a database error it returns False and leaves every flag unchanged.
    ''' </summary>
    Private Function Get_UmStatus() As Boolean           'Letzer Status Um_Control
        Dim dbError As Boolean
        Dim istStat As Integer
        Get_UmStatX(istStat, dbError)
        If dbError Then
            Exit Function
        End If
        ' Bit 1 enables pass control, and bit 2 selects mode 2. PassControlOk and UmAkFailedMsg
        ' start out True only when control is enabled.
        DoPassControl = ((istStat And 1) = 1)
        PassControlMode2 = ((istStat And 2) = 2)
        PassControlOk = DoPassControl
        UmAkFailedMsg = DoPassControl
        xxxUmStatus = istStat
        Return True
    End Function

    ''' <summary>
    ''' Edge-detects bit 1 against the stored xxxUmStatus. On 1 to 0, control stops. On 0 to 1, it
    ''' is re-initialised. With no edge, only a mode-bit change is reported.
    ''' </summary>
    Public Sub Handle_UmCmd(ByRef DbError As Boolean)
        Dim istStat As Integer
        Dim stat As String
        Dim m1 As Boolean = ((xxxUmStatus And 1) = 1)
        Get_UmStatX(istStat, DbError)
        If DbError Then
            Exit Sub
        End If
        Dim m2 As Boolean = ((istStat And 1) = 1)
        If (m1 = True) And (m2 = False) Then
            Stop_PassControl(True)
            DoPassControl = False
            xxxUmStatus = istStat
            Exit Sub
        ElseIf (m1 = False) And (m2 = True) Then
            onlineF.AddToText(lg(185), 3)
            If Init_PassControl() = False Then
                DbError = True
            End If
            Exit Sub
        End If
        'Liniennr muss identisch sein da 90% Update
        Dim m3 As Boolean = ((istStat And 2) = 2)
        ' The message is picked by the new mode bit; with control off, Format2 combines it with
        ' lg(189).
        If m3 <> PassControlMode2 Then
            If m2 Then
                If m3 Then
                    stat = lg(183)
                Else
                    stat = lg(184)
                End If
            Else
                If m3 Then
                    stat = Format2(lg(183), lg(189))
                Else
                    stat = Format2(lg(184), lg(189))
                End If
            End If
            onlineF.AddToText(stat, 2)
            PassControlMode2 = m3
        End If
        xxxUmStatus = istStat
    End Sub

    ''' <summary>
    ''' The card's own reader gets newvalue (1 when SetCardFree is False, else 0). When the card is
    ''' not freed, the readers assigned to it get 0 and the related readers get 1. Any offline
    ''' reader or failed send stops pass control and ends the call. The matrix must already be
    ''' filled by Init_PassControl.
    ''' </summary>
    Public Sub MakeAcmUMMELD()      'muss auch im Bereich 240-254 für ak-Messages gesendet werden und für Send UM-Cmd Button, sonst müssen alle device.UmStatus gesendet werden.
        Dim dval As Integer
        Dim cmddef As String
        Dim xTrsTypSNr As String
        Dim newvalue As Integer
        Dim xstat As Boolean
        Dim dIdx As Integer
        Dim xstr As String = ""
        Array.Clear(umgemeldet, 0, umgemeldet.Length)
        Array.Clear(umsperren, 0, umsperren.Length)
        xTrsTypSNr = AcmUmCard.TrspTyp2.Value & AcmUmCard.TrspSNr8.Value
        dIdx = AcmUmCard.DeviceIndex
        If AcmUmCard.SetCardFree Then
            newvalue = 0
        Else
            newvalue = 1
        End If
        If Not LeserIsOnline(dIdx) Then
            Stop_PassControl(False)
            Exit Sub
        End If
        dval = newvalue
        cmddef = "X8"
        ' Type 3C readers, and type 36 readers in indexed mode, address the card by its
        ' 4-character index at EPROM address 2. Others take the 10-character type plus serial text
        ' at address 5. A zero StammNr means no index exists, so nothing is sent.
        If xDevice(dIdx).DeviceTyp.Value = "3C" Then     'Nr5 Kartengruppen Idx4
            If AcmUmCard.StammNr = 0 Then Exit Sub        'Transponder kann nicht als UM-Trp definiert werden
            dalbevio.Set_EpromHexBuf(AcmUmCard.TrspIdx4.Value)
            dalbevio.Set_EpromAddr(2, -1)
        ElseIf PRO_TRSMODE_INDIZIERT AndAlso xDevice(dIdx).DeviceTyp.Value = "36" Then  'Nr5 Kartengruppen PRO36 Idx4
            If AcmUmCard.StammNr = 0 Then Exit Sub        'Transponder kann nicht als UM-Trp definiert werden
            dalbevio.Set_EpromHexBuf(AcmUmCard.TrspIdx4.Value)
            dalbevio.Set_EpromAddr(2, -1)
        Else
            dalbevio.Set_EpromHexBuf(xTrsTypSNr)
            dalbevio.Set_EpromAddr(5, -1)
        End If

        ' Prepares the thread send data before any SetDCThreadSendStruc call queues a command.
        SetDCThreadsSendDataAll()
        ' When SetDCThreadSendStruc returns False, the command goes out directly through
        ' Send_DalbeVio.
        If SetDCThreadSendStruc(dIdx, cmddef, dval, False) = False Then
            If Send_DalbeVio(xDevice(dIdx), cmddef, newvalue, 2, xstr) = False Then
                SetNoConnection(xDevice(dIdx))
                Stop_PassControl(False)
                Exit Sub
            End If
        End If
        ' Marked so that none of the later passes sends to the card's own reader again.
        umgemeldet(dIdx) = True
        If AcmUmCard.SetCardFree = False Then
            newvalue = 0
            dval = newvalue            'verwehren
            'alle Zonenleser mit UM-Trsp an einem Leser verriegeln
            For i As Integer = 1 To ActiveDevices
                ' Pass 1: each reader assigned to dIdx gets 0, and every reader assigned to that
                ' reader is collected in umsperren. For example, if reader 3 lists 5 and 7,
                ' readers 5 and 7 get 0, and the rows of 5 and 7 are collected.
                If xxxFoLeser(dIdx).FoLeser(i) = 1 Then
                    For ii As Integer = 1 To ActiveDevices
                        If xxxFoLeser(i).FoLeser(ii) = 1 Then umsperren(ii) = True
                    Next
                    If umgemeldet(i) = False Then
                        If Not LeserIsOnline(i) Then
                            Stop_PassControl(False)
                            Exit Sub
                        End If
                        If SetDCThreadSendStruc(i, cmddef, dval, False) = False Then
                            If Send_DalbeVio(xDevice(i), cmddef, dval, 2, xstr) = False Then
                                SetNoConnection(xDevice(i))
                                Stop_PassControl(False)
                                Exit Sub
                            End If
                        End If
                        umgemeldet(i) = True
                    End If
                End If
            Next
            'alle gesperrten Leser + Lesergruppe
            For i As Integer = 1 To ActiveDevices
                ' Pass 2 works in the other direction: any unreported reader with UmStatus bits
                ' whose row contains dIdx is collected together with its whole row.
                If xDevice(i).UmStatus > 0 AndAlso umgemeldet(i) = False Then
                    For ii As Integer = 1 To ActiveDevices
                        If xxxFoLeser(i).FoLeser(ii) = 1 AndAlso ii = dIdx Then  'UM-Leser
                            umsperren(i) = True
                            For iii As Integer = 1 To ActiveDevices
                                If xxxFoLeser(i).FoLeser(iii) = 1 Then umsperren(iii) = True
                            Next
                        End If
                    Next
                End If
            Next
            ' Pass 3: every collected reader not yet reported gets 1.
            newvalue = 1
            dval = newvalue            'freigeben
            For i As Integer = 1 To ActiveDevices
                If umsperren(i) AndAlso umgemeldet(i) = False Then
                    If Not LeserIsOnline(i) Then
                        Stop_PassControl(False)
                        Exit Sub
                    End If
                    If SetDCThreadSendStruc(i, cmddef, dval, False) = False Then
                        If Send_DalbeVio(xDevice(i), cmddef, dval, 2, xstr) = False Then
                            SetNoConnection(xDevice(i))
                            Stop_PassControl(False)
                            Exit Sub
                        End If
                    End If
                    umgemeldet(i) = True
                End If
            Next
        End If
        xstat = True    '(xServerMode <> "TEST")
        ' Queued commands are sent now. Control stops only when the threads exist and RunDCThreads
        ' reports failure.
        If RunDCThreads(xstat, dIdx) OrElse Not DCThreadsAvailable() Then Exit Sub
        Stop_PassControl(False)
    End Sub

    ''' <summary>
    ''' Same sequence as MakeAcmUMMELD for PtgUmCard, but with command "9", values 117 and 112, and
    ''' direct Send_DalbeVio calls. It has no pass that marks readers whose zone contains dIdx.
    ''' </summary>
    Public Sub MakePtgUMMELD()      'muss auch im Bereich 240-254 für ak-Messages gesendet werden und für Send UM-Cmd Button, sonst müssen alle device.UmStatus gesendet werden.
        Dim dval, newvalue As Integer
        Dim xTrsTypSNr, cmddef As String
        Dim dIdx, ii As Integer
        Dim b1 As Byte
        Dim xstr As String = ""
        Array.Clear(umgemeldet, 0, umgemeldet.Length)
        Array.Clear(umsperren, 0, umsperren.Length)
        ' The 24-bit card number becomes 12 hex characters, stored at EPROM address 6 for command
        ' "9".
        xTrsTypSNr = CardLongToHex12(PtgUmCard.CardNumber)
        If PtgUmCard.SetCardFree = True Then
            b1 = 117
        Else
            b1 = 112
        End If

        dIdx = PtgUmCard.DeviceIndex
        ' The card's own reader gets 117 when the card is freed, otherwise 112; the passes below
        ' then use 117 for the assigned readers and 112 for the collected ones.
        newvalue = b1
        cmddef = "9"
        dalbevio.Set_EpromHexBuf(xTrsTypSNr)
        dalbevio.Set_EpromAddr(6, -1)

        If LeserIsOnline(dIdx) = False Then
            Stop_PassControl(False)
            Exit Sub
        End If
        'dIdx Zone Freigeben
        If Send_DalbeVio(xDevice(dIdx), cmddef, newvalue, 2, xstr) = False Then
            SetNoConnection(xDevice(dIdx))
            Stop_PassControl(False)
            Exit Sub
        End If
        umgemeldet(dIdx) = True

        If PtgUmCard.SetCardFree = False Then
            b1 = 117
            newvalue = b1

            'alle Zonenleser mit UM-Trsp an einem Leser verriegeln
            For i As Integer = 1 To MinI(ActiveDevices, 254)
                ' MinI keeps i and ii within 254, the upper bound of the FoLeser rows and of the
                ' scratch arrays.
                If xxxFoLeser(dIdx).FoLeser(i) = 1 Then
                    For ii = 1 To MinI(ActiveDevices, 254)
                        If xxxFoLeser(i).FoLeser(ii) = 1 Then umsperren(ii) = True
                    Next
                    If umgemeldet(i) = False Then
                        If Not LeserIsOnline(i) Then
                            Stop_PassControl(False)
                            Exit Sub
                        End If
                        If Send_DalbeVio(xDevice(i), cmddef, newvalue, 2, xstr) = False Then
                            SetNoConnection(xDevice(i))
                            Stop_PassControl(False)
                            Exit Sub
                        End If
                        umgemeldet(i) = True
                    End If
                End If
            Next
            b1 = 112
            newvalue = b1

            'alle gesperrten Leser
            For i As Integer = 1 To MinI(ActiveDevices, 254)
                If umsperren(i) AndAlso umgemeldet(i) = False Then
                    If Not LeserIsOnline(i) Then
                        Stop_PassControl(False)
                        Exit Sub
                    End If
                    If Send_DalbeVio(xDevice(i), cmddef, newvalue, 2, xstr) = False Then
                        SetNoConnection(xDevice(i))
                        Stop_PassControl(False)
                        Exit Sub
                    End If
                    umgemeldet(i) = True
                End If
            Next
        End If
    End Sub

    Public Sub Stop_PassControl(ByVal DoInfoMsg As Boolean)
        ' The server-side lock is released first, on every path, even when control was not active.
        SetPSrvUmmeld(False)        'Um freigeben
        If PassControlActive = False Then
            If DoInfoMsg = False Then Exit Sub
        Else
            ' Lets the next Check_PassControl retry a restart although PassControlOk may be False.
            Counter60_UM = True     'Counter60 from StopPassControl
            onlineF.AddToText(lg(188) & "...", 3)
            ' Type 32 lines release through the ACM broadcast and re-lock the server when it
            ' fails; other lines send PTG command 75 to the type 18 readers.
            If TYP_UM_RDR1 = "32" Then
                PassControlOk = Send_AcmUMcmd_All()
                If Not PassControlOk Then
                    SetPSrvUmmeld(True) 'Um verriegeln wenn keine Freigabe läuft
                End If
            Else
                Dim cmdA As Byte = 75
                PassControlOk = Send_PtgUMcmd_All(cmdA)
            End If
            PassControlActive = False
            onlineF.stb2.Items(9).Visible = False
            PassDeniedCntX = 0
            PassDeniedCntAll = 0
        End If
        onlineF.AddToText(lg(189), 1)
    End Sub

    Public Sub Check_PassControl()
        Dim nActivU As Integer
        Static cn As Integer
        ' No check runs during the first 60 seconds after PServStartSek. Clearing it afterwards
        ' skips this test on later calls.
        If PServStartSek > 0 AndAlso TagesSekDiff(PServStartSek) < 60 Then Exit Sub
        PServStartSek = 0

        ' Counter60_UM is consumed by every call; only the call straight after it was set may
        ' clear a False PassControlOk.
        Dim c60U As Boolean = Counter60_UM
        Counter60_UM = False
        If Not DoPassControl Then Exit Sub
        If PassControlActive Then Exit Sub
        If Not PassControlOk Then
            If Not c60U Then Exit Sub
            PassControlOk = True
        End If

        ' Only the four UM reader types with UmStatus bits count. An offline one makes the check
        ' fail; its name is logged only while UmAkFailedMsg is set, with the header shown once.
        For i As Integer = 1 To ActiveDevices
            Select Case xDevice(i).DeviceTyp.Value
                Case TYP_UM_RDR1      '32 Multiramset
                Case TYP_UM_RDR2      '3C Access Control 256 Karten
                Case TYP_UM_RDR3      '3D Single+Multramset
                Case TYP_UM_RDR4      '3C Access Control 256 Karten
                Case Else
                    Continue For
            End Select
            If xDevice(i).UmStatus = 0 Then Continue For
            If xDevice(i).OnlineStatus <> -1 Then
                If UmAkFailedMsg = False Then
                    PassControlOk = False
                    Exit Sub
                End If
                If PassControlOk Then
                    onlineF.AddToText(lg(186), 4)  'Lesereinheit(en) nicht im Online
                    PassControlOk = False
                End If
                Dim kstr2 As String = LeserNameX(xDevice(i))
                onlineF.AddToText(vbTab & using1S(lg(89), kstr2), 12)
            End If
            ' Counts readers that have their own assignments (bit 1). Readers that are only
            ' targets (bit 2) are checked for online but not counted.
            If (xDevice(i).UmStatus And 1) = 1 Then nActivU += 1
        Next

        ' After a failure the messages are shown only once, until Get_UmStatus re-arms them.
        If Not PassControlOk Then
            UmAkFailedMsg = False
            Exit Sub
        End If

        ' At least two source readers are required; with one, control stays off.
        If nActivU < 2 Then
            If UmAkFailedMsg Then
                onlineF.AddToText(lg(186), 4)  'Lesereinheit(en) nicht im Online
                UmAkFailedMsg = False
            End If
            PassControlOk = False
            Exit Sub
        End If

        ' Activation needs two calls that reach this point, because cn is static and is not reset
        ' by the early exits. The first call leaves cn at 1, and the second resets it and goes on.
        cn += 1
        If cn < 2 Then Exit Sub
        cn = 0
        ' Type 32 lines activate by locking on the server side only, and no reader command is
        ' sent.
        If TYP_UM_RDR1 = "32" Then
            onlineF.AddToText(lg(187), 1)   'Passkontrolle aktiv
            PassDeniedCntX = 0
            PassDeniedCntAll = 0
            SetPSrvUmmeld(True)     'Um verriegeln
            PassControlActive = True
            onlineF.stb2.Items(9).Visible = True
            Exit Sub

        End If


        ' PTG lines send 127 first; if any reader is offline or a send fails, activation is
        ' abandoned.
        Dim cmdA As Byte = 127
        'commit status for check online Stat
        If Send_PtgUMcmd_All(cmdA) = False Then
            PassControlOk = False
            Exit Sub
        End If

        ' Command 74 activates control on the readers; on success the deny counters reset and the
        ' status bar item is shown.
        cmdA = 74
        If Send_PtgUMcmd_All(cmdA) = True Then
            onlineF.AddToText(lg(187), 1)    'Passkontrolle aktiv
            PassDeniedCntX = 0
            PassDeniedCntAll = 0
            PassControlActive = True
            onlineF.stb2.Items(9).Visible = True
            Exit Sub
        End If

        ' If 74 fails, 75 is sent as a fallback; its result is ignored, and control stays off.
        cmdA = 75
        Send_PtgUMcmd_All(cmdA)           'commit unbekannter Fehler ?
        PassControlOk = False
    End Sub

    Public Function Build_PtgVersion(ByRef xdev As DeviceType, ByRef xEvent() As Byte, ByVal DoCommit As Boolean) As Boolean
        ' Only bytes 4 and 3 of the event go into the text; for example 5 and 12 give "Vx.x -
        ' xx.05.12" if str0 pads to two digits. On a failed database write it returns False,
        ' although xdev.DeviceVersion is already changed.
        Dim xVers As String = "Vx.x - xx." & str0(xEvent(4), 2) & "." & str0(xEvent(3), 2)
        xdev.DeviceVersion = xVers
        If Set_DeviceVersion(xdev.DeviceNr, xVers, DoCommit) = False Then Exit Function
        Return True
    End Function
#End Region

#Region " Amk Standleitungen "

    ''' <summary>
    ''' Sends command "C" with value -1 to every other UDP2 reader of types 32, 34, 36 or 3C that
    ''' has UmStatus bits. An offline reader, a failed direct send or a failed thread run reaches
    ''' FehlerUM and stops pass control.
    ''' </summary>
    Public Sub Check_TheklaDevices(ByVal dIdx As Integer)  'Fehler bei UDP2 Gruppenbetrieb beim Entsperren aller Leser
        Dim dcDef As String
        Dim err2 As String = ""
        Dim dcVal As Integer
        If Udp2DeviceCnt = 0 Then Exit Sub
        dcDef = "C"
        dcVal = -1
        dalbevio.Set_EpromAddr(1, 4)    '8.2.0. AMK THEKLA Length2 5,Offset3 4, MemNr=1, Addr=IDX_ADDR    
        SetDCThreadsSendDataAll()
        'Abruf "C" an alle Udp2Devices    -1 = mit einem Befehl alle freigeben
        For i As Integer = 1 To ActiveDevices
            Select Case xDevice(i).DeviceTyp.Value
                Case "32"
                Case "34"
                Case "36"
                Case "3C"
                Case Else
                    Continue For
            End Select
            If xDevice(i).IsUdp2Device = False Then Continue For
            If xDevice(i).UmStatus <= 0 Then Continue For
            If i = dIdx Then Continue For
            ' An offline reader aborts the remaining readers at once, unlike Send_AcmUMcmd_All,
            ' which continues.
            If LeserIsOnline(i, False) = False Then GoTo FehlerUM
            If SetDCThreadSendStruc(i, dcDef, dcVal, False) = True Then Continue For
            If Send_DalbeVio(xDevice(i), dcDef, dcVal, 2, err2) = False Then
                SetNoConnection(xDevice(i))
                GoTo FehlerUM
            End If
        Next

        Dim xstat As Boolean = True    '(xServerMode <> "TEST")
        ' A successful run, or no threads at all, leaves control running; otherwise execution
        ' falls through to the label.
        If RunDCThreads(xstat, 1) OrElse Not DCThreadsAvailable() Then Exit Sub
FehlerUM:
        Stop_PassControl(False)
    End Sub

    ''' <summary>
    ''' Broadcasts "X8" with value 2 to the UM-capable reader types with UmStatus bits. Returns
    ''' False when there are no active devices or when any reader is offline, fails a direct send or
    ''' fails the thread run; remaining readers are still tried.
    ''' </summary>
    Private Function Send_AcmUMcmd_All() As Boolean        'Abruf aller Teilnehmer mit Kommando 

        Dim dcDef As String
        Dim err1 As String = ""
        Dim dcVal As Integer
        If ActiveDevices = 0 Then Exit Function
        dcDef = "X8"
        dcVal = 2
        dalbevio.Set_EpromAddr(0, -1)
        SetDCThreadsSendDataAll()
        Send_AcmUMcmd_All = True
        For i As Integer = 1 To ActiveDevices
            Select Case xDevice(i).DeviceTyp.Value
                Case "32"
                Case "34"
                Case "36"
                Case "3C"
                Case Else
                    Continue For
            End Select
            If xDevice(i).UmStatus <= 0 Then Continue For
            If LeserIsOnline(i, False) = False Then
                Send_AcmUMcmd_All = False
                Continue For
            End If
            If SetDCThreadSendStruc(i, dcDef, dcVal, False) = True Then Continue For
            If Send_DalbeVio(xDevice(i), dcDef, dcVal, 2, err1) = False Then
                SetNoConnection(xDevice(i))
                Send_AcmUMcmd_All = False
            End If
        Next

        Dim xstat As Boolean = True    '(xServerMode <> "TEST")
        ' A thread run failure counts only when threads are available at all.
        If RunDCThreads(xstat, 1) = False AndAlso DCThreadsAvailable() Then Send_AcmUMcmd_All = False
    End Function

    ''' <summary>
    ''' Only readers of type "18" with non-zero UmStatus are sent to, directly through Send_DalbeVio.
    ''' Returns False when ActiveDevices is 0.
    ''' </summary>
    Private Function Send_PtgUMcmd_All(ByVal ptgcmd As Byte) As Boolean        'Abruf aller Teilnehmer mit Kommando 

        Dim dcDef As String
        Dim err1 As String = ""
        Dim dcVal As Integer
        If ActiveDevices = 0 Then Exit Function
        dcDef = "9"
        dcVal = ptgcmd
        dalbevio.Set_EpromAddr(0, -1)

        Send_PtgUMcmd_All = True
        For i As Integer = 1 To ActiveDevices
            ' Unlike the ACM broadcast, a negative UmStatus is not skipped here, and no thread
            ' queue is used.
            If xDevice(i).UmStatus = 0 Then Continue For
            Select Case xDevice(i).DeviceTyp.Value
                Case "18"     'Singleramset
                Case Else
                    Continue For
            End Select

            ' An offline reader sets the result to False, but the loop still sends to the others.
            If LeserIsOnline(i, False) = False Then
                Send_PtgUMcmd_All = False
                Continue For
            End If

            If Send_DalbeVio(xDevice(i), dcDef, dcVal, 2, err1) = False Then
                SetNoConnection(xDevice(i))
                Send_PtgUMcmd_All = False
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns False without sending unless the reader is type 18 and OnlineStatus is exactly -1;
    ''' otherwise it returns the result of the direct send.
    ''' </summary>
    Public Function Send_PtgCmd(ByVal dIdx As Integer, ByVal ptgcmd As Byte) As Boolean        'Abruf einzelner Leser mit Kommando  

        Dim dcDef As String
        Dim err1 As String = ""
        Dim dcVal As Integer
        dcDef = "9"
        dcVal = ptgcmd
        dalbevio.Set_EpromAddr(0, -1)

        With xDevice(dIdx)
            Dim stok As Boolean
            Select Case .DeviceTyp.Value
                Case "18"     'Singleramset
                Case Else
                    Exit Function
            End Select
            If .OnlineStatus <> -1 Then Exit Function
            stok = Send_DalbeVio(xDevice(dIdx), dcDef, dcVal, 2, err1)
            Return stok
        End With
    End Function

    ''' <summary>
    ''' Rebuilds the matrix from scratch and returns False only on a database error. With no
    ''' devices, or with control disabled, the matrix is shrunk to two rows and True is returned.
    ''' </summary>
    Public Function Init_PassControl() As Boolean
        If ActiveDevices = 0 Then
            ReDim xxxFoLeser(1)
            Return True
        End If
        ' Every UmStatus is cleared before any Get_FO_Zuordnung call, because those calls OR bits
        ' into both source and target readers; clearing inside the loop would wipe bit 2 already
        ' set on a later reader.
        ReDim xxxFoLeser(ActiveDevices)
        For i As Integer = 1 To ActiveDevices
            xDevice(i).UmStatus = 0
            xxxFoLeser(i).Initialize()
        Next
        If Get_UmStatus() = False Then Exit Function
        If DoPassControl = False Then
            ReDim xxxFoLeser(1)
            Return True
        End If
        For i As Integer = 1 To ActiveDevices
            Select Case xDevice(i).DeviceTyp.Value
                Case TYP_UM_RDR1 '32 Multiramset
                Case TYP_UM_RDR2 '3C Access Control 256 Karten
                Case TYP_UM_RDR3 '3D Single+Multramset
                Case TYP_UM_RDR4 '3C Access Control 256 Karten
                Case Else : Continue For
            End Select
            If Get_FO_Zuordnung(i) = False Then Exit Function  'dbErr
        Next
        Init_PassControl = True
    End Function

    ''' <summary>
    ''' Reads the O_DeviceNr values of the assignment rows with Eingang=0 for this reader. It sets
    ''' bit 1 on the reader when rows exist, marks each target in the matrix and sets bit 2 on it. A
    ''' reader or target with a False AkStatus clears PassControlOk.
    ''' </summary>
    Private Function Get_FO_Zuordnung(ByVal dIdx As Integer) As Boolean
        Const R_TBL As String = "quadalin.IO_Device_Zuordnung"
        Dim R_FIELD As String = "O_DeviceNr"
        Dim xCmd As String = " where I_DeviceNr=" & xDevice(dIdx).DeviceNr & " and Eingang=0"
        Dim SortFields As String = ""
        Dim dbError As Boolean
        Dim row1 As Integer
        Dim deviceNr1 As Integer
        Dim dIdx1 As Integer
        Dim foSw As Boolean = False
        Dim tabx(,) As String
        Dim nFO As Integer = Get_Count(R_TBL, xCmd, 1, dbError)
        If dbError Then Exit Function
        Dim anzC As Integer = 1
        ReDim tabx(nFO, anzC)
        If Not ReadXRowsXFields(R_TBL, R_FIELD, xCmd, SortFields, anzC, nFO, tabx, 100, foSw, row1, dbError, 0) Then
            Erase tabx
            Exit Function
        End If
        ' OR then XOR leaves bit 1 set only when rows were found, and clears it when there are
        ' none.
        xDevice(dIdx).UmStatus = xDevice(dIdx).UmStatus Or 1
        If row1 = 0 Then
            xDevice(dIdx).UmStatus = xDevice(dIdx).UmStatus Xor 1
        ElseIf Not xDevice(dIdx).AkStatus Then
            PassControlOk = False
            If UmAkFailedMsg Then
                Dim kstr2 As String = LeserNameX(xDevice(dIdx))
                onlineF.AddToText(lg(186), 4)  'Lesereinheit(en) nicht im Online
                onlineF.AddToText(vbTab & using1S(lg(89), kstr2), 12)
                UmAkFailedMsg = False
            End If
        End If
        ' tabx rows are 1-based, and column 1 holds the device number.
        For i As Integer = 1 To row1
            deviceNr1 = valI(tabx(i, 1))
            dIdx1 = Get_DeviceIndex(deviceNr1)
            ' Indexes outside 1..254 would exceed the 255-entry FoLeser row, and non-UM targets
            ' are ignored.
            If dIdx1 < 1 Or dIdx1 > 254 Then Continue For
            Select Case xDevice(dIdx1).DeviceTyp.Value
                Case TYP_UM_RDR1 '32 Multiramset
                Case TYP_UM_RDR2 '3C Access Control 256 Karten
                Case TYP_UM_RDR3 '3D Single+Multramset
                Case TYP_UM_RDR4 '3C Access Control 256 Karten
                Case Else : Continue For
            End Select
            xxxFoLeser(dIdx).FoLeser(dIdx1) = 1
            xDevice(dIdx1).UmStatus = xDevice(dIdx1).UmStatus Or 2
            If Not xDevice(dIdx1).AkStatus Then
                PassControlOk = False
                If UmAkFailedMsg Then
                    Dim kstr2 As String = LeserNameX(xDevice(dIdx1))
                    onlineF.AddToText(lg(186), 4)  'Lesereinheit(en) nicht im Online
                    onlineF.AddToText(vbTab & using1S(lg(89), kstr2), 12)
                    UmAkFailedMsg = False
                End If
            End If
        Next
        Erase tabx
        Return True
    End Function

#End Region

End Module
