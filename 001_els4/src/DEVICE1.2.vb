' Deletes devices and handhelds together with their dependent rows in many tables, all inside one
' database transaction. Delete_Devices_lv2 is the list-view entry point. It reads the single or
' multiple selection, asks for confirmation, calls Delete_Device for each key, then updates the
' tree and lists and sends online commands. Delete_Device reads the device row and uses its type
' code to choose which tables to clear. For a cross-client device viewed by a selected client, it
' narrows every criterion to that client and removes only the client's link row. Device keys carry
' the type code in characters 3–4 and the device number from character 6 on.
Option Strict Off
Option Explicit On

Imports skctrl4
Partial Module DEVICE1

    '*********************************************************************************************
    ' Proc:   Delete_Device
    ' Descr.: Löscht ein Gerät / einen Handheld
    ' Par.:   
    ' Rc.:    
    '*********************************************************************************************
    Public Function Delete_Device(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean, _
                                  ByRef DeleteDone As Boolean) As Boolean
        ' Deletes the device named by xKey and returns True once it is done. It also returns True
        ' when a cross-client check stops the delete without a prompt. DeleteDone tells the two
        ' cases apart. abfragen shows the confirmation and error prompts. DoCommit decides whether
        ' this call commits or leaves the transaction open for the caller.
        Dim loError As Boolean
        Dim HHdevice As Boolean
        Dim HHsps As Boolean
        Dim LeserText As String
        Dim ReturnBOOL As Boolean
        Dim ReEntry As Boolean
        Dim ReadAll As Boolean
        Dim HandheldMitBereichGruppen As Boolean
        'now 08.07.08
        Dim mandanteinträge As Boolean
        '
        Dim CRFields As String
        Dim DC As Integer
        Dim DF(,) As String
        Dim DeviceNr As Integer
        Dim DeviceName As String
        Dim DeviceSerienNr As String
        Dim DeviceTyp As String
        Dim DeviceTyp2 As String
        Dim Beschreibung As String
        Dim DT_Beschreibung As String
        Dim MandantNr As Integer
        Dim EArray() As String
        Dim GruppenNr As Integer
        Dim historymeldung As String
        Dim GruppenNrList As String = ""
        Dim gtemp As Integer
        Dim Leser As String
        Dim meldung As String
        Dim mNr As Integer
        Dim HNrgz As Integer
        Dim ReadMsgDone As Boolean
        Dim ReadCount As Integer
        Dim SquareL As Integer
        Dim HHstaemme As Integer
        Dim RechteLaufNr As Integer
        Dim LaufNr As Integer
        Dim RT As String
        Dim wal As String
        Dim TabName As String
        Dim CRit As String
        Dim HHState As String
        Dim GZuoState As String
        Dim gal As String
        Dim gal1 As String
        Dim gal2 As String
        Dim gal3 As String
        Dim gal4 As String
        Dim gzal As String
        Dim gz2al As String

        gal1 = ""
        gal2 = ""
        gal = ""
        gal3 = ""
        gal4 = ""
        ' Cleared first so every early exit reports that nothing was deleted. The function result
        ' also stays False unless it is set explicitly.
        DeleteDone = False

        ' For a key whose characters 3–4 are "0A" and whose text from character 6 is "123",
        ' DeviceTyp is "0A" and DeviceNr is 123.
        DeviceNr = valI(Mid(xKey, 6))
        '***************************************************
        ' Gruppenzugehörigkeit und Handheld-Bereichsgruppe checken
        '***************************************************
        If BEREICHGRUPPEN Then
            DeviceTyp = Mid(xKey, 3, 2)
            Select Case DeviceTyp
                Case "0A", "0B", "FF"
                    wal = "where DeviceNr=" & DeviceNr
                    ' Both branches return the handheld's area group numbers as one
                    ' comma-separated string. The second branch builds it with a LIST aggregate,
                    ' the first through Get_FieldList.
                    If USE_MSSQL Or USE_FBSQL Then
                        RT = "GruppenNr"
                        GruppenNrList = DATABASE.Get_FieldList("quadalin.Device_GpZuordnung",
                                                               RT, wal, loError, False)
                    Else
                        '..........conv...........
                        RT = "LIST(GruppenNr)"
                        GruppenNrList = Get_Field("quadalin.Device_GpZuordnung",
                                                  RT, wal, loError, False)
                    End If
                    ' A read error leaves the function with False before anything has been
                    ' deleted.
                    If loError Then Exit Function
                    HandheldMitBereichGruppen = True
            End Select
        End If
        '********************************************************

        LaufNr = 1
        DC = 1
        ' DF is indexed as row by field and read 1-based, so DF(1,1) is the first field of the
        ' first row.
        ReDim DF(DC, LaufNr)
        RT = "count(StammNr)"
        wal = "where DeviceNr=" & DeviceNr
        CRFields = ""
        ' Counts the access-rights rows of this device. SquareL decides later whether the prompt
        ' mentions rights and whether Device_Rechte is cleared.
        ReturnBOOL = ReadXRowsXFields("quadalin.Device_Rechte", RT, wal, CRFields,
                                      LaufNr, DC, DF, 100, ReadCount, ReadAll, 0, 0)
        If ReturnBOOL = False Then
            DF = Nothing
            Exit Function
        End If
        If ReadCount > 0 Then
            SquareL = valI(DF(1, 1))
        End If
        '
        DC = 1
        LaufNr = 6
        ReDim DF(DC, LaufNr)

        RT = "DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,DT_Beschreibung,MandantNr"
        ReturnBOOL = ReadXRowsXFields("quadalin.VDevices",
                                      RT, wal, CRFields, LaufNr, DC, DF, 100, ReadCount, ReadAll, 0, 0)
        If ReturnBOOL = False Then
            DF = Nothing
            Exit Function
        End If
        ' No row in VDevices means the key points to no device. The function shows a message and
        ' returns False.
        If ReadCount = 0 Then
            MsgBoxDbg(using1S(LG(136), wal), MsgBoxStyle.Exclamation, "")
            DF = Nothing
            Exit Function
        End If

        ' ReadMsgDone True selects the extra cleanup of temp rights, IO links, Aufenthalt and
        ' event data, plus the "DD" online command. Handheld codes and "0E", "31", "33", "35",
        ' "3D" turn it off. "12" keeps it and also marks an SPS device.
        ReadMsgDone = True
        Select Case DF(1, 1)
            Case "04", "05", "06", "07", "08", "09"
                HHdevice = True
                ReadMsgDone = False
            Case "0A", "0B"
                HHdevice = True
                ReadMsgDone = False
            'TZdevices ohne Gruppen
            Case "0E", "31", "33", "35", "3D"
                ReadMsgDone = False
            Case "12"
                HHsps = True
            Case "FF"
                HHdevice = True
                ReadMsgDone = False
        End Select
        ' DF columns follow the order of the RT field list. DeviceTyp2 joins the type code and the
        ' serial number for the history entry and the online command.
        DeviceTyp = DF(1, 1)
        DeviceSerienNr = DF(1, 2)
        DeviceTyp2 = DeviceTyp & DeviceSerienNr
        DeviceName = DF(1, 3)
        Beschreibung = DF(1, 4)
        DT_Beschreibung = DF(1, 5)
        MandantNr = valI(DF(1, 6))
        DF = Nothing

        LeserText = LeserName(DeviceNr, DeviceName, Beschreibung, DeviceTyp)
        ' All four criteria start as the plain device filter. They are narrowed only in the
        ' cross-client branch below.
        CRFields = wal
        HHState = wal
        gz2al = wal
        GZuoState = wal
        mNr = MandantNr

        ' MandantNr 0 marks a device that belongs to no single client. With a client selected, the
        ' delete is either refused or limited to that client's data.
        If MandantNr = 0 Then
            'Mandantenübergreifendes Gerät muss bei Sel9-Benutzer
            If mandant.MandantSel = True Then
                If HAENDLER_VERSION = False Then '10.08.08
                    meldung = using1S(LG(850), AddHk(LeserText))
                    MandantDeviceErrInfo(DeviceTyp, DeviceNr, meldung, loError)
                    ' With abfragen the function returns False. Without it, it returns True while
                    ' DeleteDone stays False, so a batch caller skips this device instead of
                    ' aborting.
                    If abfragen Then Exit Function
                    Delete_Device = True
                    Exit Function
                End If
                If HHdevice = True Then 'Handheld gehört zu nur einem Mandanten
                    ' A handheld that still has device assignments cannot be removed from one
                    ' client, so the same refuse-and-return rule applies.
                    HNrgz = Get_DeviceZuoCnt(DeviceNr, loError)
                    If loError Then Exit Function
                    If HNrgz > 0 Then
                        meldung = using1S(LG(1054), AddHk(LeserText)) & vbNewLine
                        meldung = meldung & LG(1055)
                        MsgBox1(meldung, MsgBoxStyle.Exclamation, "")
                        If abfragen Then Exit Function
                        Delete_Device = True
                        Exit Function
                    End If
                End If
                ' From here on, every delete is limited to the selected client. With client 3,
                ' CRFields becomes "where DeviceNr=N and StammNr in (select StammNr from
                ' quadalin.Stamms where MandantNr=3)". HHState also accepts that client's
                ' VMandantenStamm entries.
                mandanteinträge = True
                mNr = mandant.MandantNr
                gal = " MandantNr=" & mNr
                gal1 = "StammNr in (select StammNr from quadalin.Stamms where" & gal & ")"
                gal2 = "StammNr in (select StammNr from quadalin.VMandantenStamm where" & gal & ")"
                gal3 = "DeviceNr in (select DeviceNr from quadalin.Devices where" & gal & ")"
                gal4 = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where" & gal & ")"
                CRFields = wal & " and " & gal1
                HHState = wal & " and (" & gal1 & " or " & gal2 & ")"  'now 08.07.08
                gz2al = wal & " and " & gal
                GZuoState = wal & " and (select MandantNr from quadalin.Devices where DeviceNr=" & DeviceNr & ") = " & mNr
                ' HHstaemme counts rights for the client's own Stamms, and SquareL is recounted
                ' with its Mandanten Stamms added. When HHstaemme < SquareL, the prompt appends
                ' LG(890).
                HHstaemme = Get_Count("quadalin.Device_Rechte", CRFields, 0, loError)
                If loError = False Then
                    SquareL = Get_Count("quadalin.Device_Rechte", HHState, 0, loError) 'now 08.07.08
                End If
                If loError Then Exit Function
            End If
        End If

        If abfragen Then
            Dim hs As String = ""
            ' A count of 1 uses the singular text LG(888). Larger counts insert the number into
            ' LG(285). The opening bracket is closed when the message is assembled.
            If SquareL > 0 Then
                If SquareL = 1 Then
                    hs = vbCrLf & "(" & LG(888)
                Else
                    hs = vbCrLf & "(" & using1I(LG(285), SquareL)
                End If
            End If

            If mandanteinträge Then
                meldung = using2S(LG(886), DT_Beschreibung, LeserText)

                If SquareL > 0 Then
                    meldung = meldung & hs
                    If HHstaemme < SquareL Then meldung = meldung & " " & LG(890)
                    meldung = meldung & ")"
                End If
            Else
                meldung = using2S(LG(284), DT_Beschreibung, LeserText)
                If SquareL > 0 Then
                    meldung = meldung & hs & ")"
                End If
            End If
            ' DefaultButton2 makes No the default. Any answer other than Yes returns False with
            ' nothing deleted.
            If MsgBox1(meldung, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <>
                vbYes Then
                Exit Function
            End If
        End If

        If ReadMsgDone = True Then
            TabName = "quadalin.Device_TempRechte"
            CRit = using2S("DELETE FROM # #", TabName, CRFields)
            ReturnBOOL = SQL_ExecDeleteStatement(TabName, "", "", CRit, 100, ReEntry, "", -1, False)
            If ReturnBOOL = False Then Exit Function

            TabName = "quadalin.IO_Device_Zuordnung"
            ' Removes IO links where the device is either the input or the output side.
            gzal = using2I("where (I_DeviceNr=#) or (O_DeviceNr=#)", DeviceNr, DeviceNr)
            CRit = using2S("DELETE FROM # #", TabName, gzal)
            ReturnBOOL = SQL_ExecDeleteStatement(TabName, "", "", CRit, 100, ReEntry, "", -1, False)
            If ReturnBOOL = False Then Exit Function

            TabName = "quadalin.Aufenthalt"
            CRit = using2S("DELETE FROM # #", TabName, CRFields)
            ' The text uses TabName while the logging call gets the constant TBL_AUFENTHALT, the
            ' same split as in the other deletes.
            ReturnBOOL = SQL_ExecDeleteStatement(TBL_AUFENTHALT, "", "", CRit, 100, ReEntry, "", -1, False)
            If ReturnBOOL = False Then Exit Function

            'mandanteneinträge
            If mandanteinträge = False Then
                ' Only type "12" sets HHsps. Its SPS mapping is deleted with the plain device
                ' filter and logged with the reader name, operator and client.
                If HHsps = True Then
                    TabName = "quadalin.MFS_SPS_Zuordnung"
                    CRit = using2S("DELETE FROM # #", TabName, wal)
                    Leser = LeserText
                    ReturnBOOL = SQL_ExecDeleteStatement(TBL_SPSZUORDNUNG, "", Leser, CRit, 100100, ReEntry, _
                                                         bediener, mNr, False)
                    If ReturnBOOL = False Then Exit Function
                End If
                '
                'ev Löschung aus ev. vorhandener Ereignis_Info_Devices-Tabelle wegen
                'Freigabeoption für Einzelereign.
                '
                TabName = "quadalin.Ereignis_Info_Devices"
                CRit = using2S("DELETE FROM # #", TabName, wal)
                ReturnBOOL = SQL_ExecDeleteStatement(TabName, "", "", CRit, 100, ReEntry, "", -1, False)
                If ReturnBOOL = False Then Exit Function
                '
                'ev Löschung / Bereinigung: Kommunikationsserver- Devices-Tabellen
                '
                ReturnBOOL = DeleteDeviceStammOtherData(DeviceNr, False)
                If ReturnBOOL = False Then Exit Function

            End If
        End If
        '***************************************************
        ' Gruppenzugehörigkeit und Handheld-Bereichsgruppe checken
        '***************************************************
        If HandheldMitBereichGruppen And GruppenNrList <> "" Then
            ' Removes group rights for each area group read at the start. RechteLaufNr is passed
            ' to every call and, after the commit, to RechteAenderungenAnzeigen. The first failure
            ' leaves the function without a commit.
            EArray = Split(GruppenNrList, ",", -1, CompareMethod.Text)
            For gtemp = LBound(EArray) To UBound(EArray)
                GruppenNr = valI(EArray(gtemp))
                ReturnBOOL = Delete_Gruppen_Rechte(GruppenNr, DeviceNr, mNr, False, RechteLaufNr)
                If ReturnBOOL = False Then Exit Function
            Next
        End If
        '***************************************************
        ' Gruppenzugehörigkeit und Handheld-Bereichsgruppe löschen
        If ReadMsgDone Or HandheldMitBereichGruppen Then
            ' In the client-limited case gz2al adds "and MandantNr=mNr", so only that client's
            ' group assignments go.
            TabName = "quadalin.Device_GpZuordnung"
            CRit = using2S("DELETE FROM # #", TabName, gz2al)
            Leser = LeserText
            ReturnBOOL = SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", Leser, CRit, 100100,
                                                 ReEntry, bediener, mNr, False)
            If ReturnBOOL = False Then Exit Function
        End If

        TabName = "quadalin.OnlineCmd"
        CRit = using2S("DELETE FROM # #", TabName, HHState)
        ReturnBOOL = SQL_ExecDeleteStatement(TBL_ONLINE_CMD, "", "", CRit, 100,
                                             ReEntry, "", -1, False)
        If ReturnBOOL = False Then Exit Function

        TabName = "quadalin.HandheldCmd"
        ' Handheld commands of a handheld are found by HandheldNr. In the client-limited case, a
        ' command must touch the client's Stamms or devices through any of the four subqueries.
        If HHdevice Then
            'handheld edv/tn oder allgemein
            wal = "where HandheldNr=" & DeviceNr
            If mandanteinträge Then
                wal = wal & " and (" & gal1 & " or " & gal2 & " or " & gal3 & " or " & gal4 & ")"
            End If
        Else
            wal = HHState
        End If
        CRit = using2S("DELETE FROM # #", TabName, wal)
        ReturnBOOL = SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", CRit, 100,
                                             ReEntry, "", -1, False)
        If ReturnBOOL = False Then Exit Function

        If HHdevice Then
            TabName = "quadalin.HandheldStamm"
            ' Handheld Stamm rows exist only for handhelds and are narrowed to the client's Stamms
            ' in the client-limited case.
            wal = "where HandheldNr=" & DeviceNr
            If mandanteinträge Then
                wal = wal & " and (" & gal1 & " or " & gal2 & ")"
            End If
            CRit = using2S("DELETE FROM # #", TabName, wal)
            ReturnBOOL = SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", "", CRit, 100,
                                                 ReEntry, "", -1, False)
            If ReturnBOOL = False Then Exit Function
        End If

        If ReadMsgDone = True Then
            If mandanteinträge = False Then
                ' The "DD" command goes out only for a full delete of a device that got the extra
                ' cleanup. It is sent before the final deletes and the commit.
                Send_OnlineCmd("DD", DeviceNr, 0, DeviceTyp2, False, 0, False)
            End If
        End If

        '1. Devices aus Zuordnungstabelle löschen
        TabName = "quadalin.Device_Zuordnung"
        ' Assignments of a handheld are keyed by HandheldNr. Other devices use GZuoState, which in
        ' the client-limited case also compares the device's own MandantNr with the selected
        ' client.
        If HHdevice Then
            wal = "where HandheldNr=" & DeviceNr
            If mandanteinträge Then
                wal = wal & " and (" & gal3 & " or " & gal4 & ")"
            End If
        Else
            wal = GZuoState
        End If
        CRit = using2S("DELETE FROM # #", TabName, wal)
        Leser = LeserText
        ReturnBOOL = SQL_ExecDeleteStatement(TBL_GERAETEZUORDNUNG, "", Leser, CRit, 100100,
                                             ReEntry, bediener, mNr, False)
        If ReturnBOOL = False Then Exit Function
        '2.
        If SquareL > 0 Then
            'Gerätezugriffsrechte für Btr. löschen
            TabName = "quadalin.Device_Rechte"
            ' Runs only when rights were counted. In the client-limited case both the count and
            ' the criteria are limited to the client. The log text adds LG(286) to the reader
            ' name.
            CRit = using2S("DELETE FROM # #", TabName, HHState)
            Leser = LeserText & " " & LG(286)
            ReturnBOOL = SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", Leser, CRit, 100, ReEntry,
                                                 bediener, mNr, False)
            If ReturnBOOL = False Then Exit Function

        End If
        '

        '... aus Devices/Handhelds löschen
        If mandanteinträge = True Then
            ' In the client-limited case only the client's MandantenDevice link row is removed.
            ' Otherwise a history entry is written first and then the Devices row itself is
            ' deleted.
            TabName = "quadalin.MandantenDevice"
        Else
            '_______________________________history
            TabName = "quadalin.Devices"
            historymeldung = DeviceTyp & "." & DeviceSerienNr & " " & CheckSql(LG(719), True)
            ReturnBOOL = Write_DeviceHistory(DeviceTyp2, "", historymeldung, 0, 0, bediener, MandantNr, False)
            If ReturnBOOL = False Then Exit Function
        End If

        ' gz2al is the plain device filter for a full delete, or that filter plus the client
        ' number for the link row.
        CRit = using2S("DELETE FROM # #", TabName, gz2al)
        Leser = LeserText
        ReturnBOOL = SQL_ExecDeleteStatement(TBL_LESER, DeviceTyp, Leser,
                                             CRit, 100, ReEntry, bediener, mNr, False)
        If ReturnBOOL = False Then Exit Function
        '
        '_______________________________________Rückgabe zu disable_commit_transactions:
        '
        If DoCommit Then ReturnBOOL = Commit() Else ReturnBOOL = True
        ' Without DoCommit the caller owns the transaction and gets True here. Earlier failures
        ' exit without a rollback, so the caller must roll back on a False result.
        If ReturnBOOL = False Then
            Rollback()
            Exit Function
        End If
        ' The rights changes are shown only after a successful commit or hand-off.
        If HandheldMitBereichGruppen Then Call RechteAenderungenAnzeigen(0, RechteLaufNr, 0)

        ' Closes the device search form if it is loaded.
        If searchdeviceF_loaded Then searchdeviceF.Unload()
        '
        DeleteDone = True
        Delete_Device = True
    End Function


    ''' <summary>
    ''' Returns True only for the listed two-character type codes, for example "12" or "3C", and
    ''' False for others such as "0A". Delete_Devices_lv2 uses it to add the LG(287) warning to the
    ''' batch prompt.
    ''' </summary>
    Public Function Device_IsAccessDevice(ByVal DeviceTyp2 As String) As Boolean
        ' Handhelds Zuordnung von Gruppen Handheld-Bereichsgruppen
        Select Case DeviceTyp2
            'access-devices
            Case "11", "12", "13", "14", "15", "16", "18"
                Return True
            Case "20", "21", "22" 'TZTR
                Return True
            Case "32", "34", "36", "3C", "3E", "3F"
                Return True
            'hhusr
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Deletes the devices selected in lv2. A single selection is prompted and committed inside
    ''' Delete_Device, device by device. A multiple selection gets one prompt and one transaction,
    ''' which is committed once after the loop.
    ''' </summary>
    Public Sub Delete_Devices_lv2(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv)
        Dim ReEntry As Boolean
        Dim del_ok, del_one As Boolean
        Dim ListIndex As Integer
        Dim li As ListViewItem
        Dim meldung As String
        Dim n1, n2 As Integer
        Dim key, key2 As String
        Dim Kn As TreeNode
        Dim MDevType As String
        Dim MNr As Integer
        Dim LineNr As Integer
        Dim lError As Boolean
        Dim ZAntwortCnt As Integer
        Dim SavedCursor As Integer
        Dim Zugriffsmedium As Boolean
        Dim HHonlinePrompt As Boolean
        Dim lOnline() As Boolean
        Dim i As Integer


        key = ""
        ' An empty SelectedKey means nothing is selected, so the method only beeps.
        If SelectedKey = "" Then
            BeepZ() : Exit Sub
        End If
        ' In multiselect mode ListIndex holds the number of selected items. The scan only records
        ' whether any of them is an access device.
        If SelectedKey = "multiselect" Then
            With lv2
                ListIndex = .SelectCount
                For n1 = 0 To ListIndex - 1
                    li = CType(lv2, ListView).SelectedItems(n1)
                    key = li.Name
                    MDevType = Mid(key, 3, 2)
                    If Device_IsAccessDevice(MDevType) = True Then
                        Zugriffsmedium = True
                    End If
                Next
            End With
        Else
            ' A single key counts as one item. Its line number and online capability are read now,
            ' because the device row is gone after the delete.
            ListIndex = 1
            key = SelectedKey
            MDevType = Mid(key, 3, 2)
            MNr = valI(Mid(key, 6))
            LineNr = LINE1.Get_LineNr(MNr, lError)
            If lError Then Exit Sub
            Zugriffsmedium = Device_IsAccessDevice(MDevType)
            HHonlinePrompt = ONLINE.Device_IsOnline2Device(MDevType, True)
        End If
        ' ListIndex picks the path: 0 beeps, 1 runs the single delete with its own prompt, and any
        ' higher count runs the batch.
        Select Case ListIndex
            Case 0
                BeepZ()
                Exit Sub

            Case 1
                '__________________________________________________________________________state
                If IsHheldTv = True Then
                    ' key2 is the matching key in tv1/lv1, and the function used depends on which
                    ' tree view is shown.
                    key2 = tvlvHheldKey(key) 'übergibt tv1 key
                ElseIf IsAreaTv = True Then
                    key2 = tvlvAreaKey(key) 'übergibt tv1 key
                Else
                    key2 = tvlvDeviceKey(key, els4F.lv1.lKey, lError)

                End If
                If lError Then Exit Sub
                ' abfragen and DoCommit are both True, so the prompt and the commit happen inside.
                ' A False result is rolled back here because Delete_Device exits without a
                ' rollback.
                del_ok = Delete_Device(key, True, True, del_one)
                If del_ok = False Then
                    Rollback()
                    Exit Sub
                End If
                ' Only an actual delete updates the views. The entry is removed from lv1/tv1 if
                ' lv1 holds key2, or otherwise directly from its parent node in tv1.
                If del_one Then
                    If lv1.ItemExists(key2) Then
                        els4F.Remove_lv1tv1(key2)
                    Else
                        Kn = tv1.FindNode(key2)
                        If Not Kn Is Nothing Then
                            n2 = Kn.Index
                            If Not Kn.Parent Is Nothing Then
                                SavedCursor = els4F.MousePointer
                                els4F.MousePointer = 13
                                Kn.Parent.Nodes.RemoveAt(n2)
                                els4F.MousePointer = SavedCursor
                            End If
                            Kn = Nothing
                        End If
                    End If
                    If lv2.ItemExists(key) Then
                        ' Removes the first selected item, which is the only one in single mode.
                        lv2.ListItems.RemoveAt(CType(lv2, ListView).SelectedItems(0).Index)
                    End If
                    ReEntry = True

                    '...........................................................................online
                    If LineNr > 0 Then
                        ' An online-capable device on a known line gets an "RD" command with its
                        ' own number and the line, sent after the commit.
                        If HHonlinePrompt Then
                            Send_OnlineCmd("RD", MNr, 0, "null", True, LineNr, False)
                        End If
                    End If
                End If
            Case Else
                If IsHheldList Then
                    meldung = using2S(LG(999), LG(1056), els4F.lblTitle.Text) 'n Geräte aus "%1" löschen?
                ElseIf IsAreaList Then
                    meldung = using2S(LG(999), LG(1042), els4F.lblTitle.Text) 'n Geräte aus "%1" löschen?
                ElseIf IsModemList Then
                    meldung = using2S(LG(999), LG(811), els4F.lblTitle.Text) 'n Geräte aus "%1" löschen?
                Else
                    meldung = using2S(LG(999), LG(67), els4F.lblTitle.Text) 'n Geräte aus "%1" löschen?
                End If
                ' The access-device warning is added only for the general device list, not for
                ' handheld, area or modem lists.
                If IsHheldList = False And IsAreaList = False And IsModemList = False Then 'HHList
                    If Zugriffsmedium = True Then
                        meldung = meldung & vbNewLine
                        meldung = meldung & LG(287)
                    End If
                End If
                If MsgBox1(meldung, MsgBoxStyle.Question _
                    Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "") <> vbOK Then Exit Sub
                ' One flag per line, by its place 1 to xLineCount in LineArray (0 for none). Each line
                ' gets a single RD after the commit, however many of its devices were deleted.
                ReDim lOnline(UBound(LINE1.LineArray))
                With lv2
                    Do
                        ' Get_NextSelected starts again from the top on every pass. Deleted items
                        ' are removed and skipped ones deselected, so each pass returns a new
                        ' item.
                        ZAntwortCnt = 0
                        li = .Get_NextSelected(ZAntwortCnt)
                        If li Is Nothing Then Exit Do
                        key = li.Name
                        If IsHheldTv = True Then
                            key2 = tvlvHheldKey(key) 'übergibt tv1 key
                        ElseIf IsAreaTv = True Then
                            key2 = tvlvAreaKey(key) 'übergibt tv1 key
                        Else
                            key2 = tvlvDeviceKey(key, lv1.lKey, lError)
                        End If
                        If lError Then Exit Do

                        MDevType = Mid(key, 3, 2)
                        MNr = valI(Mid(key, 6))
                        LineNr = LINE1.Get_LineNr(MNr, lError)
                        If lError Then Exit Do

                        If ONLINE.Device_IsOnline2Device(MDevType, True) Then
                            ' IndexOf searches LineArray from position 1. With LineArray {x, 7, 9}
                            ' and LineNr 9 it returns 2 and sets lOnline(2). A line that is not
                            ' found returns -1, which MaxI turns into slot 0.
                            lOnline(MaxI(0, Array.IndexOf(LINE1.LineArray, LineNr, 1))) = True
                        End If

                        ' On the first failure all deletes of this batch are rolled back, and
                        ' lv2 is reloaded if items were already removed.
                        del_ok = Delete_Device(key, False, False, del_one)
                        ' Any False result ends the loop. The rollback below also undoes the
                        ' devices already deleted in this batch.
                        If Not del_ok Then
                            lError = True
                            Exit Do
                        End If
                        If del_one Then
                            If lv1.ItemExists(key2) Then
                                els4F.Remove_lv1tv1(key2)
                            End If
                            If lv2.ItemExists(key) Then
                                .ListItems.RemoveAt(li.Index)
                            End If
                            ReEntry = True
                        Else
                            ' A device that was refused but not failed stays in the list.
                            ' Deselecting it keeps Get_NextSelected from returning it again.
                            li.Selected = False
                        End If
                    Loop
                End With
                If lError Then
                    Rollback()
                    If ReEntry Then Get_Devices_lv2(-1, lv2, True)
                ElseIf ReEntry Then
                    'evtl kommunikationsserverseitig löschen
                    '______________________________________________________________________________
                    If Commit() = True Then
                        'kommunikationsserverseitig löschen
                        For i = 1 To LINE1.xLineCount
                            If lOnline(i) Then
                                Send_OnlineCmd("RD", 0 - LINE1.LineArray(i), 0, "null", True, 0, False)
                            End If
                        Next i
                    Else
                        Rollback()
                        Get_Devices_lv2(-1, lv2, True)
                    End If
                End If
        End Select

        ' After any removal the title is restored, tv1 is reloaded and the selection is cleared.
        If ReEntry Then
            els4F.lblTitle.Text = Last_EditTitle
            els4F.Refresh_tv1(False, False, True)
            SelectedKey = ""
        End If

    End Sub

    ''' <summary>
    ''' Removes one device's assignments, the group rights that depend on them and its handheld
    ''' commands. zrDeleteCnt returns the count set by CheckAndDeleteGroupRights. The result is True
    ''' only on success, and after a commit when DoCommit is set.
    ''' </summary>
    Public Function Delete_Device_Zuordnung(ByVal DeviceNr As Integer, ByVal uid As String, _
                                            ByVal MandantNr As Integer, ByVal DoCommit As Boolean, _
                                            ByRef zrDeleteCnt As Integer) As Boolean
        Dim Devtyp, DevTyp2 As String
        Dim loError, ReturnBOOL, ReEntry As Boolean
        Dim CRit As String
        Dim Tabname As String
        Dim Leser, OrderCrit As String

        ' In intelligent transfer mode with a client number of 0 or more, the listed device types
        ' whose assigned device has type "FF" get their program flag reset to 0 first.
        If PRO_TRSMODE_INTELLIGENT Then
            If MandantNr >= 0 Then
                Devtyp = Get_DeviceTyp(DeviceNr, loError)
                If loError Then GoTo ex
                Select Case Devtyp
                    Case "21", "22", "36", "3F", "41", "49", "4B", "4D", "4F"
                        'hhus
                        DevTyp2 = Get_Device_ZuoDevTyp2(DeviceNr, loError)
                        If loError Then GoTo ex
                        'dtz = 0, wenn IP-SPS-Mandant zugewiesen wurde
                        If DevTyp2 = "FF" Then
                            If Write_ProgFlag(0, DeviceNr, False) = False Then loError = True : GoTo ex
                        End If
                End Select
            End If
        End If
        '
        '
        If GRUPPE1.CheckAndDeleteGroupRights(DeviceNr, zrDeleteCnt, False) = False Then loError = True : GoTo ex
        'DELETE Handhelds CMD  Auftragsinhalte
        Tabname = "quadalin.HandheldCmd"
        ' Here commands and assignments are matched by the DeviceNr column, not by HandheldNr as
        ' in Delete_Device.
        OrderCrit = "where DeviceNr=" & DeviceNr
        CRit = using2S("DELETE FROM # #", Tabname, OrderCrit)
        ReturnBOOL = SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", _
                                             "", CRit, 100, ReEntry, "", -1, False) '16.07.07
        If ReturnBOOL = False Then loError = True : GoTo ex

        ' The "DN" command is sent before the assignment rows are deleted and before the commit.
        ONLINE.Send_OnlineCmd("DN", DeviceNr, 0, "null", False, 0, False)

        Tabname = "quadalin.Device_Zuordnung"
        CRit = using2S("DELETE FROM # #", Tabname, OrderCrit)
        ' The reader name, uid and MandantNr are passed to the logged delete.
        Leser = Get_LeserName20(DeviceNr)
        ReturnBOOL = SQL_ExecDeleteStatement(TBL_GERAETEZUORDNUNG, "", Leser, CRit, 100,
                                             ReEntry, uid, MandantNr, False)
        If ReturnBOOL = False Then loError = True : GoTo ex


ex:
        ' Every error jumps here with loError set. The rollback happens here only when this call
        ' owns the transaction. Otherwise the caller gets False and must roll back itself.
        If loError = False Then
            If DoCommit Then
                If Commit() Then
                    Delete_Device_Zuordnung = True
                Else
                    Rollback()
                End If
            Else
                Delete_Device_Zuordnung = True
            End If
        Else
            If DoCommit Then Rollback()
        End If
    End Function
End Module
