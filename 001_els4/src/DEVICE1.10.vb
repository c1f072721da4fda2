' Handles three device workflows: choosing card devices from a list built from the device view,
' opening the access-grant dialog for tagged access devices, and running the programming dialogs
' for one device number. Execute_Carddev fills the shared selectF list and checks which mix of
' device types was chosen. Each rule it breaks returns the user to the same dialog, and a valid
' choice goes on to Execute_CarddevX. Execute_Accessdev builds a SQL query, counts the matching
' tagged devices and exchanges values with granteditF through control Tag properties.
' Execute_ProgdevX runs three checks before showing progselF and then progdevF.
Partial Module DEVICE1

    ''' <summary>
    ''' Lists the active devices, lets the user pick them, enforces which type combinations may be
    ''' chosen together, then hands the chosen device numbers to Execute_CarddevX.
    ''' </summary>
    Public Sub Execute_Carddev()
        Dim notFound As Boolean
        Dim count, imgidx As Integer
        Dim SearchString As String
        Dim Selection As DialogResult

        SearchString = "quadalin.Devices"
        ' The device count only sizes the result array; if nothing is found the routine ends
        ' before any dialog is shown.
        count = Get_Count(SearchString, "", 1, notFound)
        If notFound Then Return

        Dim maxFields As Integer = 7
        ' Rows are used from index 1, and fields are addressed 1-based in Felder order, so field 1
        ' is DeviceNr, 2 DeviceTyp, 3 DT_Beschreibung, 4 LeserNr, 5 Beschreibung and 7
        ' Max_Transponder.
        Dim output(count, maxFields) As String
        Dim errMask As Integer
        Dim ok As Boolean

        SearchString = "quadalin.VDevices"
        Dim Felder As String = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,MandantNr,Max_Transponder"

        Dim where, order As String
        ' In online mode only types 04, 05, 08 and 09 are read, so the other type branches below
        ' see no rows.
        If ELSLINE_ONLINE2 Then
            where = using1S("where Status=1 and DeviceTyp in (#)", "'04','05','08','09'")
        Else
            where = "where Status=1"
        End If
        order = "order by DeviceTyp,Beschreibung,LeserNr"
        CheckMandant = True
        ' errMask comes back as the number of rows read; it is used as MaxRows below.
        ok = ReadXRowsXFields(SearchString, Felder, where, order, maxFields, count, output, 100, errMask, notFound, 0, 0)
        If Not ok Then
            output = Nothing
            Return
        End If

        With selectF
            If ELSLINE_ONLINE2 Then
                .Text = LG(316)
            Else
                .Text = LG(317)
            End If
            .lblSelect.Text = LG(310)

            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(255), 126)
            .lvSelect.ColumnHeaders.Add(LG(256), 126)
            .lvSelect.ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center)
            ' The reader column is at least 80 wide and grows by 7 per character of LeserNrLen.
            .lvSelect.ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)    ' Leser
            .lvSelect.MultiSelect = True
            .lvSelect.FitColumnWidth0(0, 126)
        End With

        ' With no rows the user gets a notice and the dialog is never opened.
        If errMask = 0 Then
            If ELSLINE_ONLINE2 Then
                MsgBox1(LG(311), MsgBoxStyle.Information, "")
            Else
                MsgBox1(LG(312), MsgBoxStyle.Information, "")
            End If
            output = Nothing
            Return
        End If

        Dim ix, MaxRows As Integer
        MaxRows = errMask
        Dim devTyp, DeviceKey, textline As String
        Dim devNr As Integer
        Dim AusgabeMaske As Integer
        Dim item As ListViewItem

        For ix = 1 To MaxRows
            devTyp = output(ix, 2)
            ' The key has the form D-tt-n, for example "D-04-123"; the selection loop later reads
            ' the type from characters 3–4 and the number from character 6 on, so the type must
            ' stay two characters long.
            DeviceKey = using2S("D-#-#", devTyp, output(ix, 1))
            ok = True
            Select Case devTyp
                Case "04", "05"
                    imgidx = 4
                Case "08", "09"
                    imgidx = 18
                Case "0A", "0B"
                    imgidx = 7
                    ' Types 0A/0B are listed only when Check_DeviceZuo_ButPtg accepts the device.
                    ok = Check_DeviceZuo_ButPtg(output(ix, 1))
                Case "11"
                    imgidx = 3
                Case "12"
                    imgidx = 6
                Case "13"
                    imgidx = 10
                Case "15"
                    imgidx = 17
                Case "16"
                    imgidx = 19
                Case "20", "21", "22"
                    imgidx = 35
                Case "32", "34", "36", "3E"
                    imgidx = 30
                Case "3F"
                    imgidx = 34
                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    imgidx = 33
                Case Else
                    ' Rows with any other type are skipped and add nothing to AusgabeMaske.
                    ok = False
            End Select

            If ok Then
                item = selectF.lvSelect.ListItems.Add(DeviceKey, output(ix, 5), imgidx)
                incrI(AusgabeMaske, 1)
                ' Column 3 is replaced by the Check_XL result, which is based on the type and
                ' Max_Transponder.
                output(ix, 3) = Check_XL(devTyp, output(ix, 3), output(ix, 7))
                item.SubItems.Add(output(ix, 3))
                item.SubItems.Add(output(ix, 1))    ' Device-Nr
                item.SubItems.Add(output(ix, 4))    ' Leser-Nr
            End If
        Next ix
        output = Nothing

        ' A single listed entry is preselected; if it is type 04/05 (image 4) and ShowMandant is
        ' off, the dialog is skipped and that entry is evaluated directly.
        If AusgabeMaske = 1 Then
            item = selectF.lvSelect.ListItems.Item(0)
            item.Selected = True
            If item.ImageIndex = 4 AndAlso Not ShowMandant Then GoTo ShowDeviceSelectF
        End If


' Every rule violation below jumps back here, so lvX is emptied first and keys from an earlier
' pass do not survive.
ShowDeviceSelect:
        If selectF.lvX.ListItems.Count > 0 Then selectF.lvX.Clear(False)

        With selectF
            .Width = CPixelsX(8400)
            CenterForm(selectF, Nothing)
            .HelpContextID = 6410
            Selection = .ShowDialog()
            DoEvents(False)
            ' Cancelling ends the routine without calling Execute_CarddevX.
            If Selection <> DialogResult.OK Then Return
        End With

ShowDeviceSelectF:

        Dim signX As String
        Dim aCount, nCount, altCount, xAltRolle As Integer
        Dim warnRO As Integer
        Dim warnCC As Integer
        Dim warnTP As Integer

        aCount = 0
        nCount = 0
        altCount = 0
        signX = ""
        warnCC = 0
        warnTP = 0
        warnRO = 0
        xAltRolle = 0

        With selectF.lvSelect
            For ix = 0 To .ListItems.Count - 1
                If .ListItems.Item(ix).Selected Then
                    devTyp = Mid$(.ListItems.Item(ix).Name, 3, 2)
                    Select Case devTyp
                        Case "04", "05", "08", "09"
                            ' signX is overwritten rather than appended; this is harmless because
                            ' more than one selection of this group is rejected below.
                            signX = Mid$(.ListItems.Item(ix).Name, 6)
                            aCount += 1
                        Case "0A", "0B"
                            devNr = valI(Mid$(.ListItems.Item(ix).Name, 6))
                            DeviceKey = str0(devNr, 8)
                            ' Types 0A/0B do not go into signX; their number is stored zero-padded
                            ' to 8 digits as a key in lvX.
                            item = selectF.lvX.ListItems.Add(DeviceKey)
                            incrI(nCount, 1)
                        Case Else
                            ' All other types build a comma list, and the counters below record
                            ' which restricted groups occur in it.
                            If signX <> "" Then signX = signX & ","
                            signX = signX & Mid$(.ListItems.Item(ix).Name, 6)
                            incrI(altCount, 1)
                            Select Case devTyp
                                Case "15"
                                    incrI(warnCC, 1)
                                Case "16"
                                    incrI(warnTP, 1)
                                Case "20", "21", "22"
                                    incrI(xAltRolle, 1)
                                Case "32", "34", "36", "3E", "3F"
                                    incrI(warnRO, 1)
                                Case "40", "41", "42", "49", "4B", "4D", "4F"
                                    incrI(xAltRolle, 1)
                            End Select
                    End Select
                End If
            Next ix
        End With

        ' A 04/05/08/09 device must be chosen alone: mixing it with other types or choosing two of
        ' them shows a warning and reopens the dialog.
        If aCount > 0 Then
            textline = ""
            If altCount > 0 Then
                textline = LG(313)
            ElseIf aCount > 1 Then
                textline = LG(314)
            End If
            If textline <> "" Then
                textline = textline & vbNewLine & LG(315)
                MsgBox1(textline, MsgBoxStyle.Exclamation, "")
                GoTo ShowDeviceSelect
            End If
        End If

        ' The same rule holds for 0A/0B devices, which also may not be combined with the 04–09
        ' group.
        If nCount > 0 Then
            textline = ""
            If altCount > 0 OrElse aCount > 0 Then
                textline = LG(828)
            ElseIf nCount > 1 Then
                textline = LG(829)
            End If
            If textline <> "" Then
                textline = textline & vbNewLine & LG(315)
                MsgBox1(textline, MsgBoxStyle.Exclamation, "")
                GoTo ShowDeviceSelect
            End If
        End If

        ' Type 15 devices may not be mixed with other non-card types, but several of them together
        ' are allowed.
        If warnCC > 0 AndAlso altCount > warnCC Then
            devTyp = "ELS-P"
            textline = using1S(LG(1062), devTyp)
            textline = textline & vbNewLine & LG(315)
            MsgBox1(textline, MsgBoxStyle.Exclamation, "")
            GoTo ShowDeviceSelect
        End If

        ' Type 16 must stand alone and singly; for example two 16s give altCount 2 = warnTP 2, so
        ' the first test fails and warnTP > 1 shows LG(1061), while one 16 plus one 11 gives 2 > 1
        ' and LG(1062).
        If warnTP > 0 Then
            If altCount > warnTP Then
                devTyp = "DOM butler"
                textline = using1S(LG(1062), devTyp)
                textline = textline & vbNewLine & LG(315)
                MsgBox1(textline, MsgBoxStyle.Exclamation, "")
                GoTo ShowDeviceSelect
            ElseIf warnTP > 1 Then
                devTyp = "DOM butler"
                textline = using1S(LG(1061), devTyp)
                textline = textline & vbNewLine & LG(315)
                MsgBox1(textline, MsgBoxStyle.Exclamation, "")
                GoTo ShowDeviceSelect
            End If
        End If

        ' Types 32, 34, 36, 3E and 3F may only be combined with each other.
        If warnRO > 0 AndAlso altCount > warnRO Then
            devTyp = "DOM AccessManager"
            textline = using1S(LG(1062), devTyp)
            textline = textline & vbNewLine & LG(315)
            MsgBox1(textline, MsgBoxStyle.Exclamation, "")
            GoTo ShowDeviceSelect
        End If

        ' Types 20–22 and 40–4F are accepted only as the single selection.
        If xAltRolle > 0 AndAlso altCount > 1 Then
            Dim DeviceList As String = selectF.lvSelect.SelectedItemsString(3, ",")
            textline = Format2(LG(317), DeviceList)
            textline = textline & vbNewLine & LG(315)
            MsgBox1(textline, MsgBoxStyle.Exclamation, "")
            GoTo ShowDeviceSelect
        End If

        ' For a 0A/0B choice signX is still empty and the device key is held in selectF.lvX.
        Execute_CarddevX(signX)

    End Sub

    ''' <summary>
    ''' Shows the access-grant dialog for tagged access-type devices; DeviceSelect, if given, is
    ''' appended as an extra SQL condition.
    ''' </summary>
    Public Sub Execute_Accessdev(ByVal DeviceSelect As String)
        ' This call is refused when the client view is active unless Mandant0_AllOk allows it.
        If ShowMandant AndAlso Not Mandant0_AllOk Then
            MsgBoxDbg("Invalid call to Execute_Accessdev(): (ShowMandant=True)", MsgBoxStyle.Exclamation, "ELS4 <Internal error>")
            Return
        End If

        Dim notFound As Boolean
        Dim Selection As DialogResult
        Dim messageText As String
        Dim caseDevice, EscCount As Integer

        Dim SearchString As String = "quadalin.Devices"
        Dim Where As String = "select DeviceNr from " & SearchString
        Where = Where & using1S(" where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
        ' DeviceSelect must be a valid SQL condition, because it is joined with " and ".
        If DeviceSelect <> "" Then Where = Where & " and " & DeviceSelect
        MandantSelectX1(mandant.MandantNr, SearchString, Where)

        Dim nPkgs As Integer = 0
        ' nPkgs receives the count of tagged devices; on failure the routine ends before
        ' connecting.
        If Not Get_TaggedDevices(Where, nPkgs, False, False, notFound, False) Then Return

        If nPkgs = 0 Then
            MsgBox1(LG(318), MsgBoxStyle.Information, "")
            Return
        End If

        If ConnectAsQuadalin() Then
            With granteditF
                ' The Tags carry input to the dialog (package count, whether a filter was used)
                ' and receive its results in cmdOk.Tag and cmdEsc.Tag.
                .Tag = CStr(nPkgs)
                .cmdOk.Tag = "Key_Stamms"
                .cmdEsc.Tag = "0"
                If DeviceSelect = "" Then
                    .lvDevices.Tag = ""
                Else
                    .lvDevices.Tag = "1"
                End If

                Selection = .ShowDialog()
                DoEvents(False)

                If Selection = DialogResult.OK Then
                    ' cmdOk.Tag now holds a number that chooses the summary: 0, 1 or a count put
                    ' into LG(1082).
                    caseDevice = valI(CStr(.cmdOk.Tag))

                    Select Case caseDevice
                        Case 0
                            messageText = LG(1083)
                        Case 1
                            messageText = LG(1081)
                        Case Else
                            messageText = using1I(LG(1082), caseDevice)
                    End Select

                    ' cmdEsc.Tag holds a count; if it is above zero, an extra paragraph with
                    ' singular or plural wording is appended.
                    EscCount = valI(CStr(.cmdEsc.Tag))
                    If EscCount > 0 Then
                        messageText = messageText & ControlChars.NewLine & ControlChars.NewLine
                        If EscCount = 1 Then
                            messageText = messageText & LG(319)
                        Else
                            messageText = messageText & using1I(LG(320), EscCount)
                        End If
                        messageText = messageText & vbNewLine & LG(321)
                    End If
                    MsgBox1(messageText, MsgBoxStyle.Information, "")
                End If
                .Unload()
            End With
        End If

        ' Disconnect is called even when ConnectAsQuadalin returned False.
        DisconnectQuadalin()

    End Sub

    ''' <summary>
    ''' Runs three checks, then shows progselF; only after OK does it show progdevF for DeviceNrX.
    ''' </summary>
    Public Sub Execute_ProgdevX(ByVal DeviceNrX As String)
        Dim Selection As DialogResult
        Dim oldPointer As Integer = ScreenMousePointer
        ' The pointer is switched to value 11 only when it is at 0 during the checks, and the
        ' saved value is restored afterwards.
        If oldPointer = 0 Then ScreenMousePointer = 11
        Check_StammGueltigVon()
        Check_StammGueltigBis()
        Check_StammGueltigX()
        ScreenMousePointer = oldPointer

        With progselF
            .HelpContextID = 6110
            Selection = .ShowDialog()
            DoEvents(False)
            If Selection <> DialogResult.OK Then
                .Unload()
                Return
            End If

            With progdevF
                ' progdevF gets the device number through its Tag.
                .Tag = DeviceNrX
                .ShowDialog()
                DoEvents(False)
                .Unload()
            End With
            ' SelectedHhXxx is cleared only on the OK path; after a cancel it keeps its value.
            SelectedHhXxx = ""
            .Unload()
        End With
    End Sub

End Module
