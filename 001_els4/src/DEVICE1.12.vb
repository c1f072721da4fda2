' Lets the user pick card-reading devices from a list and then opens the card display form, or, in
' Excel mode, hands the picked devices back to the plan form. Execute_ShowCards loads the devices
' into selectF and turns the selection into a device string, which Execute_ShowCardsX passes to a
' fresh cardshowF. The reader-name helpers build display labels from a device's description,
' reader number and type. The Device_OtherData helpers read or write one named column per device
' and reader index, and the write inserts or updates depending on whether a row exists.
Option Strict Off
Option Explicit On


Partial Module DEVICE1

    ''' <summary>
    ''' Any already loaded cardshowF is unloaded first, so a new instance picks up the tag, tenant
    ''' number and show-all value set below.
    ''' </summary>
    Public Sub Execute_ShowCardsX(ByVal DeviceNrX As String, ByVal MandantSelected As Boolean, ByVal MandantNr As Integer, _
                                 ByVal DontShowAll As Boolean)
        If ELS_4.cardshowF_loaded Then
            cardshowF.Unload()
            pause(100)
        End If
        cardshowF.Tag = DeviceNrX
        If MandantSelected Then
            cardshowF.UsedMandantNr = CStr(MandantNr)
        Else
            cardshowF.UsedMandantNr = ""
        End If
        ' DoShowAll holds a string: either the fixed "7", which equals MsgBoxResult.No, or
        ' whatever MsgBox1 returns for the LG(342) question.
        If V10_VERSION And Not XXX_TRANSPONDER Then
            cardshowF.DoShowAll = CStr(7)
        Else
            ' In a tenant build with no tenant chosen, the question is never asked and the fixed
            ' value is used.
            If (Not DontShowAll) AndAlso MANDANTEN_VERSION AndAlso (Not MandantSelected) Then
                DontShowAll = True
            End If
            If DontShowAll Then
                cardshowF.DoShowAll = CStr(7)
            Else
                cardshowF.DoShowAll = CStr(ELS4_FCT.MsgBox1(ELS_4.LG(342), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ""))
            End If
        End If
        cardshowF.Show()
    End Sub

    Public Function Execute_ShowCards(ByVal IsExcelSelect As Boolean, ByVal MandantSelected As Boolean, ByVal MandantNr As Integer) As Boolean
        Dim err As Boolean
        Dim dr As System.Windows.Forms.DialogResult
        Dim icon As Integer
        Dim ggg_FullSelection As Boolean
        Dim ty As CONSTS.DeviceType
        ty.Initialize()
        Dim x As System.Windows.Forms.ListViewItem
        Dim tabname1, fields1, Filter, SortierFields As String
        Dim ii, Anzahl As Integer
        Dim ignore As Boolean
        Dim snr_myMA As String

        ' The function returns True only from the Excel path after the dialog is confirmed. Every
        ' other path, including a normal show, returns False.
        Execute_ShowCards = False

        tabname1 = "quadalin.Devices"
        Filter = ""
        If Not IsExcelSelect Then
            Dim Anz2 As Integer
            ' The tenant prompt appears only when the Devices table holds more than one distinct
            ' MandantNr. Cancelling it ends the function.
            If ShowMandant Then
                fields1 = "MandantNr"
                Anz2 = Get_CountDistinctResult(tabname1, fields1, Filter, err)
                If err Then Exit Function
                If Anz2 > 1 Then
                    If Not Select_Mandant(False, MandantNr) Then Exit Function
                    MandantSelected = True
                End If
            End If

            ' Whatever was set above, the flag ends up true only in a tenant build with a nonzero
            ' MandantNr.
            MandantSelected = MANDANTEN_VERSION And (MandantNr <> 0)
        End If

        tabname1 = "quadalin.Devices"
        ' The row count of the whole Devices table sizes the buffer. Rows are read from index 1 up
        ' to ii, and the six columns follow the order of fields1.
        Anzahl = Get_Count(tabname1, "", 1, err)
        If err Then Exit Function
        Dim rows As Integer = 6
        Dim fehler As Boolean
        Dim arr(Anzahl, rows) As String
        tabname1 = "quadalin.VDevices"
        fields1 = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,Max_Transponder"
        Filter = using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
        MandantSelectX1(MandantNr, tabname1, Filter)
        SortierFields = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        ii = 0
        ignore = False
        fehler = ReadXRowsXFields(tabname1, fields1, Filter, SortierFields, rows, Anzahl, arr, 100, ii, ignore, 0, 0)

        ' ReadXRowsXFields returns True on success, so False here aborts without showing the
        ' dialog.
        If Not fehler Then
            arr = Nothing
            Exit Function
        End If
        With selectF
            If IsExcelSelect Then
                .Text = RemoveShortCut(splanF.cmdShow.Text) & " (Microsoft Excel)"
            Else
                .Text = LG(338)
            End If
            .lvSelect.Clear(True)
            .lblSelect.Text = LG(339)
            .lvSelect.ColumnHeaders.Add(LG(255))
            .lvSelect.ColumnHeaders.Add(LG(256), CPixelsX(1545))
            .lvSelect.ColumnHeaders.Add(LG(169), CPixelsX(750), HorizontalAlignment.Center)
            ' The reader column grows with LeserNrLen. For example, 15 gives 15 * 105 = 1575,
            ' which is wider than the 1200 minimum.
            .lvSelect.ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            .lvSelect.ColumnHeaders.Add(LG(196), CPixelsX(2400))
            .lvSelect.MultiSelect = True

            .lvSelect.FitColumnWidth1(1, 1500)
        End With
        ' The columns are set up even when no rows came back. The message is shown only after
        ' that.
        If ii = 0 Then
            ELS4_FCT.MsgBox1(LG(340), MsgBoxStyle.Information, "")
            arr = Nothing
            Exit Function
        End If
        For jj As Integer = 1 To ii
            fehler = True

            Dim DeviceTyp As String = arr(jj, 2)
            ' The item key joins type and number, so type "3C" with device 17 gives "D-3C-17".
            Dim zuo_DeviceNr_X As String = using2S("D-#-#", DeviceTyp, arr(jj, 1))
            Dim zuoDeviceNr As Integer = valI(arr(jj, 1))
            ' Each device type maps to an image index in the list. A type not listed here is
            ' skipped without being added.
            Select Case DeviceTyp
                Case "11"
                    icon = 3
                Case "12"
                    icon = 6
                Case "13"
                    icon = 10
                Case "14"
                    icon = 11
                Case "15"
                    icon = 17
                Case "16"
                    icon = 19
                Case "18"
                    icon = 24
                Case "20", "21", "22"
                    icon = 35
                Case "32", "34", "36", "3C", "3E"
                    icon = 30
                Case "3F"
                    icon = 34
                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    icon = 33
                Case "FF"
                    icon = 12
                Case Else
                    fehler = False
            End Select
            If fehler Then
                x = selectF.lvSelect.ListItems.Add(zuo_DeviceNr_X, arr(jj, 5), icon)
                ' Column 3, the type description, is rewritten by Check_XL using the
                ' Max_Transponder value before it is shown.
                arr(jj, 3) = Check_XL(DeviceTyp, arr(jj, 3), arr(jj, 6))
                x.SubItems.Add(arr(jj, 3))
                x.SubItems.Add(arr(jj, 1))
                x.SubItems.Add(arr(jj, 4))
                ' A failed lookup of the assigned device closes the whole function and the dialog
                ' is never shown. The last column is added only when DeviceTyp is non-empty after
                ' the call.
                If Not Get_ZuoDevice_TypAndDesc(zuoDeviceNr, DeviceTyp, snr_myMA) Then
                    arr = Nothing
                    Exit Function
                End If
                If DeviceTyp <> "" Then x.SubItems.Add(Format2(DeviceTyp, snr_myMA))
            End If
        Next
        arr = Nothing
        ScreenMousePointer = 0
        selectF.Width = 620 + 20
        CenterForm(selectF, Nothing)
        selectF.HelpContextID = 6510
        dr = selectF.ShowDialog()
        DoEvents(False)
        If dr = System.Windows.Forms.DialogResult.OK Then
            Dim DeviceNrX As String = ""
            Dim AnzSel As Integer = 0
            ' Build_DeviceNrX reports whether everything was selected and how many items were
            ' picked. In Excel mode both results travel on splanF tags.
            DeviceNrX = Build_DeviceNrX(selectF.lvSelect, ggg_FullSelection, AnzSel)
            If IsExcelSelect Then
                splanF.Tag = DeviceNrX
                splanF.cmdShow.Tag = CStr(AnzSel)
                Execute_ShowCards = True
            Else
                ' A partial selection is passed as DontShowAll = True, so only a full selection
                ' can lead to the show-all question.
                Execute_ShowCardsX(DeviceNrX, MandantSelected, MandantNr, Not ggg_FullSelection)
            End If
        End If
    End Function

    '*************************************************
    '*************************************************

    Public Function LeserName(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, _
                             ByVal DeviceTyp As String) As String
        Dim snr_y As String

        ' Terminal and the other listed types show only a bracketed reader number, or nothing at
        ' all. All other types always get a labelled bracket, falling back to the device number
        ' when LeserNr is empty.
        Select Case DeviceTyp
                'TERMINAL
            Case "04", "05", "06", "07", "08", "09"
                If LeserNr = "" Then snr_y = "" Else snr_y = "[" & LeserNr & "]"
            Case "0A", "0B", "0E", "31", "33", "35", "3D", "FF"
                If LeserNr = "" Then snr_y = "" Else snr_y = "[" & LeserNr & "]"
            Case Else
                If LeserNr = "" Then snr_y = "[" & LG(169) & ": " & CStr(DeviceNr) & "]" Else snr_y = "[" & leser & ": " & LeserNr & "]"
        End Select

        ' The description and the bracket are joined with a space when both are present. For
        ' example, "Door" with reader "5" on type "11" gives "Door [" & leser & ": 5]". If both
        ' are empty, the result is "".
        If DeviceDesc = "" Then
            LeserName = snr_y

        ElseIf snr_y = "" Then
            LeserName = DeviceDesc

        Else
            LeserName = DeviceDesc & " " & snr_y
        End If

    End Function

    Public Function lesername20(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, _
                               ByVal DeviceTyp As String) As String
        Dim x As String
        ' The description is cut to at most 20 characters before the label is built, so a shorter
        ' description is used whole.
        x = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 20))
        lesername20 = LeserName(DeviceNr, LeserNr, x, DeviceTyp)
    End Function

    Function Get_LeserName20(ByVal DeviceNr As Integer) As String
        Dim anzfields, Anzrow As Integer
        Dim fehler As Boolean
        Dim ignore As Boolean
        Dim ii As Integer
        Dim tabname, fields, wherepart, sortfields As String
        anzfields = 3
        Anzrow = 1
        Dim arr(Anzrow, anzfields) As String
        tabname = "quadalin.Devices"
        fields = "LeserNr,Beschreibung,DeviceTyp"
        wherepart = "where DeviceNr=" & CStr(DeviceNr)
        sortfields = ""
        fehler = ReadXRowsXFields(tabname, fields, wherepart, sortfields, anzfields, Anzrow, arr, 100, ii, ignore, 0, 0)
        ' If the read fails or no row is found, the label falls back to the plain device number,
        ' for example "17".
        If Not fehler Or ii = 0 Then
            arr = Nothing
            Get_LeserName20 = CStr(DeviceNr)
        Else
            Get_LeserName20 = lesername20(DeviceNr, arr(1, 1), arr(1, 2), arr(1, 3))
            arr = Nothing
        End If
    End Function

    '-----------------------------------------------------------------------------
    Private Function Get_AdditionalReader(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal ReaderIdx As Integer, ByRef ReaderTypSNr As String) As Boolean
        Dim ZC_DeviceTyp As String
        Dim sno, tabname_OD, Fields_OD, Filter_OD As String
        Dim err As Boolean
        ReaderTypSNr = ""
        ' Each supported type maps to its companion type one step lower, for example "3C" to "3B".
        ' Any other type beeps and returns True with an empty ReaderTypSNr.
        Select Case DeviceTyp
            Case "32"
                ZC_DeviceTyp = "31"

            Case "34"
                ZC_DeviceTyp = "33"
            Case "36"
                ZC_DeviceTyp = "35"
            Case "3C"
                ZC_DeviceTyp = "3B"
            Case "3E"
                ZC_DeviceTyp = "3D"
            Case Else
                BeepX()
                Return True
        End Select

        tabname_OD = "quadalin.Device_OtherData"
        Fields_OD = "DeviceSerienNr"
        Filter_OD = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(ZC_DeviceTyp)
        Filter_OD = Filter_OD & " and LeserIdx=" & ReaderIdx
        ' The serial number is looked up by device, companion type and reader index. A query error
        ' returns False.
        sno = Get_Field(tabname_OD, Fields_OD, Filter_OD, err, False)
        If err Then
            Exit Function
        End If

        If sno <> "" Then
            ' The result is the companion type followed by the serial, so "31" with serial "0042"
            ' gives "310042". If no serial is found, the result stays empty.
            ReaderTypSNr = ZC_DeviceTyp & sno
        End If
        Get_AdditionalReader = True

    End Function


    Public Function Get_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, _
                                       ByRef xdata As String, ByVal DefaultValue As String) As Boolean
        Dim tabname_OD, Fields_OD, Filter_OD As String
        Dim err As Boolean
        tabname_OD = "quadalin.Device_OtherData"
        Fields_OD = xfield
        Filter_OD = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & LeserIdx
        ' An empty stored value cannot be told apart from a missing row, and both give
        ' DefaultValue.
        xdata = Get_Field(tabname_OD, Fields_OD, Filter_OD, err, False)
        If err Then Exit Function
        If xdata = "" Then xdata = DefaultValue
        Get_DeviceOtherData = True
    End Function

    Public Function Write_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, _
                                         ByVal xdata As String) As Boolean
        Dim zData, Filter_OD, tabname_OD, Mandantnr, insValues, InsStmt As String
        Dim err As Boolean
        tabname_OD = "quadalin.Device_OtherData"
        Filter_OD = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & LeserIdx

        ' An empty MandantNr is taken to mean that no row exists for this device and reader index,
        ' which leads to an insert with tenant 0.
        Mandantnr = Get_Field(tabname_OD, "MandantNr", Filter_OD, err, False)
        If err Then Exit Function
        If Mandantnr = "" Then
            Mandantnr = "0"
            zData = " (DeviceNr,LeserIdx," & xfield & ",LetzteAenderung_am,LetzteAenderung_von,MandantNr)"

            insValues = CStr(DeviceNr) & "," & LeserIdx & "," & AddHk(xdata)
            ' The insert stamps the change time with now(*) and the operator name, cut to its
            ' first 20 characters.
            insValues = insValues & ",now(*)," & AddHk(Mid(bediener, 1, 20)) & "," & Mandantnr
            InsStmt = using2S("insert into # values(#)", tabname_OD & zData, insValues)

            If Not SQL_ExecInsertStatement(tabname_OD, "", "", InsStmt, 0, err, "", -1, True) Then Exit Function
            Write_DeviceOtherData = True
        Else
            'update
            Dim xfieldData As String = Get_Field(tabname_OD, xfield, Filter_OD, err, False)
            If err Then Exit Function
            ' The update runs only when the stored value differs, so writing an unchanged value
            ' leaves the change stamp alone and still returns True.
            If xfieldData <> xdata Then
                InsStmt = "update " & tabname_OD
                InsStmt = InsStmt & using2S(" set #=#", xfield, AddHk(xdata))
                InsStmt = InsStmt & ",LetzteAenderung_am=now(*)"
                InsStmt = InsStmt & ",LetzteAenderung_von=" & AddHk(Mid(bediener, 1, 20))
                InsStmt = InsStmt & " " & Filter_OD
                If Not SQL_ExecUpdateStatement(tabname_OD, "", "", InsStmt, 0, err, "", -1, True) Then Exit Function
            End If
            Write_DeviceOtherData = True
        End If

    End Function

End Module
