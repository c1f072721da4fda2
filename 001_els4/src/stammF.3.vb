' Form code that fills the rights list view with devices already assigned to a record and devices
' that could still be assigned, rebuilds the record's stored picture from hex-encoded database
' blocks, checks the validity date and time fields, and lets the user load a picture from the
' clipboard or a file. Get_Device_Rechte_All uses lstSort as a staging list and then builds
' lvRechte in lstSort's item order. Get_PicData and Handle_PicUser share Valid_Picture:
' Handle_PicUser clears it, so the next Get_PicData call reads the blocks again instead of reusing
' the temp file. GueltigCheck sets gueltig, and Check_Gueltig reads it.
Imports GenTRSData.Stamm
Imports GenTRSData.Daten
Imports skwsock4.SKSocket

Partial Friend Class stammF
	Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------------------------------
    ' Procedure : Get_Device_Rechte_All. ELS-CR
    ' DateTime  : 09.09.2006
    '
    ' 5105: Die Liste mit den möglichen zuzuweisenden Devices und die ListView mit den
    ' bereits zugewiesenen Devices wird geladen.
    '---------------------------------------------------------------------------------------
    '
    Private Function Get_Device_Rechte_All(ByVal StammNr As Integer) As Boolean
        Dim iIcon As Integer
        Dim i, k, iy, j As Integer
        Dim Std0 As String
        Dim itmFnd As ListViewItem
        Dim AnzRow As Integer
        Dim Row0 As Integer
        Dim AnzFeld As Integer
        Dim Felder As String
        Dim Where0 As String
        Dim OrderX As String
        Dim ModuleOK As Boolean
        Dim TitlUsed As Boolean
        Dim AddModuleCount As Integer
        Dim Std1 As String
        Dim Std2 As String
        Dim Grp0 As String = ""
        Dim LineCount1 As Integer
        Dim LineCount2 As Integer
        Dim SB_Zm_RDCount As Integer
        Dim AB_ZV_BE_Count As Integer
        Dim ModulAbZ As Boolean
        Dim ItmXGefunden As Boolean

        '5104
        If (lvRechte.ListItems.Count > 0) Then lvRechte.Clear(False)
        ' Both lists are emptied first, so calling this again for another record never mixes
        ' entries.
        If lstSort.ListCount > 0 Then lstSort.Items.Clear()

        j = MANDANT1.Get_MandantNr_cb(cbMandant) '5104
        Std0 = "quadalin.Devices"
        AnzRow = ELS_4.Get_Count(Std0, "", 1, ModuleOK)
        ' When the count call sets ModuleOK, nothing is loaded and the function returns its
        ' default False.
        If ModuleOK Then 'Not Table
        Else
            AnzFeld = 6
            ' Both arrays are sized from the row count of quadalin.Devices. Rows and columns are
            ' read from index 1.
            Dim Devices(AnzRow, AnzFeld) As String
            Std0 = "quadalin.VDevice_Rechte" '5104
            Felder = "DeviceTyp,DeviceNr,LeserNr,ZeitzonenNr,Device_Beschreibung,DX_I4"
            Where0 = "where StammNr=" & StammNr
            OrderX = "order by DeviceTyp,Device_Beschreibung,LeserNr,DeviceNr"
            ' While the form is activating, only the CheckMandant flag is set. Otherwise
            ' MandantSelectX1 gets the selected mandant number together with the table and filter.
            If Activating Then
                ELS_4.CheckMandant = True
            Else
                MANDANT1.MandantSelectX1(j, Std0, Where0)
            End If
            '5105
            If Not ReadXRowsXFields(Std0, Felder, Where0, OrderX, AnzFeld, AnzRow, Devices, 100, _
                        Row0, TitlUsed, 0, 0) Then
                Devices = Nothing
            Else
                ' The item text is DeviceTyp followed by the description. ItemData "1" & i marks
                ' the row as an assigned right.
                ZutrittsRechteCount = Row0
                With lstSort
                    For i = 1 To Row0
                        k = .AddItem(Devices(i, 1) & Devices(i, 5))
                        .ItemData(k) = valI("1" & i)
                        ' The first assigned row whose DeviceNr equals ZuoDeviceNr is remembered
                        ' in Grp0 so that it can be selected later. Any later matches are ignored.
                        If ELS_4.stamm.ZuoDeviceNr > 0 Then
                            If Not ItmXGefunden Then
                                ItmXGefunden = (Devices(i, 2) = CStr(ELS_4.stamm.ZuoDeviceNr))
                                If ItmXGefunden Then Grp0 = "1" & i
                            End If
                        End If
                    Next i
                End With
                ' 5517
                AnzFeld = 4
                Dim TSNR(,) As String
                ReDim TSNR(AnzRow, AnzFeld)
                Std0 = "quadalin.Devices" '5104
                Felder = "DeviceTyp,DeviceNr,LeserNr,Beschreibung"
                OrderX = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
                ' In this branch, a device is read from the Devices table only when ZuoDeviceNr is
                ' set and was not found among the assigned rights. That device is listed only if
                ' exactly one row comes back.
                If V10_VERSION And Not (xxx_Gruppen Or xxx_Transponder) Then
                    If ELS_4.stamm.ZuoDeviceNr > 0 Then ' 05.01.07 b
                        If Not ItmXGefunden Then
                            Where0 = "where DeviceNr=" & ELS_4.stamm.ZuoDeviceNr
                            MANDANT1.MandantSelectX1(j, Std0, Where0)
                            '5105
                            If Not ReadXRowsXFields(Std0, Felder, Where0, OrderX, AnzFeld, AnzRow, TSNR, 100, _
                                Row0, TitlUsed, 0, 0) Then 'Not Table
                                TSNR = Nothing
                                Devices = Nothing
                                GoTo Get_Device_Rechte_Exit
                            Else
                                ' muss immer einzeilig sein!
                                With lstSort
                                    If Row0 = 1 Then
                                        i = 1
                                        k = .AddItem(TSNR(i, 1) & TSNR(i, 4))
                                        .ItemData(k) = valI("2" & i)
                                        Grp0 = "2" & i
                                    End If
                                End With
                            End If
                        End If
                    End If
                Else
                    ' The allowed DeviceTyp codes are chosen from the record's TransponderTyp, and
                    ' some feature flags add more codes. For "FF" and any unknown type the list is
                    ' "null", so the filter "DeviceTyp in (null)" matches no rows in SQL.
                    Std2 = ELS_4.stamm.TransponderTyp.Value
                    If (Std2 = "00") Or (Std2 = "01") Then
                        Std1 = "'11','12','13','14','15','20','21','22','32','34','36','3E','3F'"
                        Std1 = AddByComma1(Std1, "'40','41','42','49','4B','4D','4F'") ' ### 5807 add Pro-Deister-Geschoss
                    ElseIf (Std2 = "02") Then
                        Std1 = "'11','12','13'" '5580
                        If xxx_PTG_DEVICES Then
                            Std1 = AddByComma1(Std1, "'18'")
                            Std1 = AddByComma1(Std1, "'3C'") ' kombinierte 4DL
                        End If
                        Std1 = AddByComma1(Std1, "'34'") ' Türkamera
                        If xxx_PRO_DEISTER Then Std1 = AddByComma1(Std1, "'40','41','42','49','4B','4D','4F'") ' ### 5807 add Pro-Deister-Geschoss
                    ElseIf (Std2 = "03") Then
                        Std1 = "'11','12','13'" '4539
                        If xxx_PTG_DEVICES Then
                            Std1 = AddByComma1(Std1, "'18'")
                            Std1 = AddByComma1(Std1, "'3C'") ' kombinierte 4DL
                        End If
                        Std1 = AddByComma1(Std1, "'34'") ' Türkamera
                        If xxx_PRO_DEISTER Then Std1 = AddByComma1(Std1, "'40','41','42','49','4B','4D','4F'") ' ### 5807 add Pro-Deister-Geschoss
                    ElseIf (Std2 = "0A") Then
                        Std1 = "'16'"   '5580 Codetastatur
                    ElseIf (Std2 = "0C") Then
                        Std1 = "'20','21','22','32','34','36','3E','3F','40','41','42','49','4B','4D','4F'" '5580
                    ElseIf (Std2 = "2A") Or (Std2 = "2B") Then
                        Std1 = "'20','21','22','34','36','3E','3F'" ' 6229
                        Std1 = AddByComma1(Std1, "'40','41','42','49','4B','4D','4F'") ' ### 5807 add Pro-Deister-Geschoss
                    ElseIf (Std2 = "FF") Then
                        Std1 = "null" 'Prommit z-Modul
                    Else
                        MsgBoxDbg("Internal error in 'Get_Device_Rechte_All()'", MsgBoxStyle.Exclamation, "")
                        Std1 = "null"
                    End If
                    ' The # placeholder receives the quoted type list built above.
                    Where0 = using1S("where DeviceTyp in (#)", Std1)

                    ' Geräte nicht selektieren, die derselben Person bereits zugewiesen wurden! 5108
                    Std1 = "select DeviceNr from quadalin.Device_Rechte where StammNr=" & StammNr
                    ' The subquery keeps out devices that already have a Device_Rechte row for
                    ' this StammNr, so no device appears in both groups.
                    Where0 = Where0 & " and not DeviceNr in (" & Std1 & ")"

                    MANDANT1.MandantSelectX1(j, Std0, Where0)
                    '5105
                    If Not ReadXRowsXFields(Std0, Felder, Where0, OrderX, AnzFeld, AnzRow, TSNR, 100, _
                        Row0, TitlUsed, 0, 0) Then 'Not Table
                        TSNR = Nothing
                        Devices = Nothing
                        GoTo Get_Device_Rechte_Exit
                    Else
                        With lstSort
                            For i = 1 To Row0
                                k = .AddItem(TSNR(i, 1) & TSNR(i, 4))
                                .ItemData(k) = valI("2" & i)
                                ' The same first-match rule is used for the offered devices.
                                ' Because ItmXGefunden is never reset, a match in the assigned
                                ' rows takes priority.
                                If ELS_4.stamm.ZuoDeviceNr > 0 Then ' 05.01.07 b
                                    If Not ItmXGefunden Then
                                        ItmXGefunden = (TSNR(i, 2) = CStr(ELS_4.stamm.ZuoDeviceNr))
                                        If ItmXGefunden Then Grp0 = "2" & i
                                    End If
                                End If
                            Next i
                        End With
                    End If

                End If

                ' Each lstSort entry is decoded back to its source. The first digit of ItemData
                ' picks the array, and the remaining digits give the row. For example, 212 means
                ' TSNR row 12. The list view rows follow lstSort's item order.
                With lstSort
                    For i = 0 To .ListCount - 1
                        Std0 = .ItemData(i)
                        ItmXGefunden = False
                        ' ItmXGefunden is now reused to mark only the entry whose code equals
                        ' Grp0.
                        If ELS_4.stamm.ZuoDeviceNr > 0 Then ' 05.01.07 b
                            If Std0 = Grp0 Then ItmXGefunden = True
                        End If
                        iy = valI(Mid(Std0, 2))
                        If Mid(Std0, 1, 1) = "1" Then ' Devices-Boards
                            iIcon = ELS_4.IconIdx_Device(Devices(iy, 1))
                            ' Assigned rows show the description and then DeviceNr, LeserNr padded
                            ' by strSpaceS to width 5, and ZeitzonenNr. ZeitzonenNr is also kept
                            ' in Tag.
                            itmDx = lvRechte.ListItems.Add(Devices(iy, 5), iIcon)
                            If ItmXGefunden Then itmFnd = itmDx
                            itmDx.SubItems.Add(Devices(iy, 2))
                            itmDx.SubItems.Add(ELS_4.strSpaceS(Devices(iy, 3), 5))
                            itmDx.SubItems.Add(Devices(iy, 4))
                            itmDx.Tag = Devices(iy, 4)
                            If Devices(iy, 1) = "15" Then ' Ständerbus 5269: Anzahl Module für Anzeige "mÖgliche Entspr."
                                ' For type "15", an empty or "0" DX_I4 counts toward
                                ' SB_Zm_RDCount. Any other value counts toward AB_ZV_BE_Count.
                                ModulAbZ = (Not ((Devices(iy, 6) = "") Or (Devices(iy, 6) = "0"))) ' mind.1 Modul kann abzuziehen sein
                                If ModulAbZ Then
                                    AB_ZV_BE_Count = AB_ZV_BE_Count + 1
                                Else
                                    SB_Zm_RDCount = SB_Zm_RDCount + 1
                                End If
                            End If
                            ' 5259 5278: Kaminofenschl., Schliessbolzenschl.
                            If Devices(iy, 1) = "4D" _
                                Or Devices(iy, 1) = "4F" Then
                                LineCount1 = LineCount1 + 1
                            End If
                        Else ' Gruppen U-Boards
                            iIcon = ELS_4.IconIdx_Device_ZE0(TSNR(iy, 1))
                            itmDx = lvRechte.ListItems.Add(TSNR(iy, 4), iIcon)
                            If ItmXGefunden Then itmFnd = itmDx
                            itmDx.SubItems.Add(TSNR(iy, 2))
                            itmDx.SubItems.Add(ELS_4.strSpaceS(TSNR(iy, 3), 5))
                            ' Offered devices have no time zone yet, so "---" is shown and stored
                            ' in Tag.
                            itmDx.SubItems.Add("---")
                            itmDx.Tag = "---"
                            If TSNR(iy, 1) = "15" Then SB_Zm_RDCount = SB_Zm_RDCount + 1 ' 4473
                            ' 5259 5278: Kaminofenschl., Schliessbolzenschl.
                            If TSNR(iy, 1) = "4D" _
                                Or TSNR(iy, 1) = "4F" Then
                                LineCount2 = LineCount2 + 1
                            End If
                        End If
                    Next
                End With

                TSNR = Nothing
                Devices = Nothing

                ' The matched row is selected, focused and scrolled into view.
                If Not itmFnd Is Nothing Then ' 06.01.07 b
                    itmFnd.Selected = True
                    itmFnd.Focused = True
                    itmFnd.EnsureVisible()
                    itmFnd = Nothing
                End If

                ' Anzahl freie Plätze im Ständerbus ermitteln...
                If SB_Zm_RDCount > 0 Or AB_ZV_BE_Count > 0 Then
                    AddModuleCount = SB_ZM_RD.Get_AddModuleCnt(j, ModuleOK)
                    cmdSBitsZuo.Visible = (AddModuleCount > 0)
                    If AddModuleCount > 0 Then
                        If cmdSBitsZuo.Enabled Then
                            cmdSBitsZuo.Enabled = AB_ZV_BE_Count > 0
                        End If
                    End If
                Else
                    cmdSBitsZuo.Visible = False
                End If
                ' cmdABZuo follows the same pattern with the "4D"/"4F" counts. It is shown for
                ' assigned or offered rows but stays enabled only if LineCount1 is greater than
                ' zero.
                If PRO_TRSMODE_INTELLIGENT Then
                    cmdABZuo.Visible = False 'Schliessbolzen-Zuweisungs-Button nicht anbieten
                ElseIf LineCount2 > 0 Or LineCount1 > 0 Then
                    cmdABZuo.Visible = True
                    If cmdABZuo.Enabled Then
                        cmdABZuo.Enabled = LineCount1 > 0
                    End If
                Else
                    cmdABZuo.Visible = False
                End If
                Get_Device_Rechte_All = True
            End If
        End If

Get_Device_Rechte_Exit:
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : Get_PicData. ELS-CR
    ' DateTime  : 16.07.2009
    '
    ' Description : 5773
    '---------------------------------------------------------------------------------------
    '
    Private Function Get_PicData(ByVal StammNr As Integer) As Boolean
        Static bLetzteaenderung_am As String
        Static lStammNr As Integer
        Dim BLen As Integer
        Dim AnzBlocks As Integer
        Dim KeepOn As Boolean
        Dim i As Integer
        Dim Std0 As String
        Dim Std1 As String
        Dim FF1 As Integer
        Dim FF2 As Integer
        Dim BlockStr As String
        Dim StrX As String
        Dim len0 As Integer
        Dim k As Integer
        Dim dx As Integer
        Dim Row11 As Integer
        Dim AnzField As Integer
        Dim AnzRow As Integer
        Dim File11 As String = ""
        Dim TitlUsed As Boolean
        Dim Felder As String
        Dim Where0 As String

        ' BLen is the number of bytes per stored block. Each byte is stored as two hex characters,
        ' so a full block is read as BLen * 2 characters.
        If DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL Then
            BLen = 3000
        Else
            BLen = 4096
        End If
        AnzField = 2
        AnzRow = 1
        Dim StammBild(AnzRow, AnzField) As String
        Std0 = "quadalin.Stamm_PicData"
        Felder = "picfile_len,letzteaenderung_am"
        Where0 = "where StammNr=" & StammNr
        If Not ReadXRowsXFields(Std0, Felder, Where0, "", AnzField, AnzRow, StammBild, 100, _
            Row11, TitlUsed, 0, 0) Then ' Not Table
            StammBild = Nothing
            Valid_Picture = False
            Exit Function
        ElseIf Row11 = 0 Then
            StammBild = Nothing
            Valid_Picture = False
            Exit Function
        End If
        Std1 = StammBild(1, 2) 'letzteaenderung_am
        FF1 = valI(StammBild(1, 1)) ' picfile_len
        ' Worked example: with BLen 4096, a picfile_len of 10000 gives 3 blocks. The last one
        ' holds 10000 Mod 4096 = 1808 bytes, which is 3616 characters. A length of 8192 also gives
        ' 3, but that last block has length 0, so the loop stops after 2 blocks.
        AnzBlocks = FF1 \ BLen + 1
        ' If the same record with the same change stamp was loaded successfully before, the
        ' existing temp file is reused without reading the database.
        If Valid_Picture _
                And StammNr = lStammNr _
                And Std1 = bLetzteaenderung_am Then
            File11 = AppDir & TS_SESSION_ID & "PicData0.$$$"
        Else
            Valid_Picture = False
            File11 = AppDir & TS_SESSION_ID & "PicData0.$$$"
            KillX(File11)
            FF2 = FreeFile()

            FileOpen(FF2, File11, OpenMode.Binary)

            ' On MSSQL and Firebird, each block is its own row, selected by BlockNr. Otherwise the
            ' blocks are columns of one row, named from str0(i, 2), and Where0 keeps the StammNr
            ' filter set above.
            If DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL Then
                Std0 = "quadalin.Stamm_PicDataX"
            Else
                Std0 = "quadalin.Stamm_PicData"
            End If
            For i = 1 To AnzBlocks
                If DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL Then
                    Felder = "PicData"
                    Where0 = using2I("where StammNr=# and BlockNr=#", StammNr, i)
                Else
                    Felder = using1S("PicData_#", str0(i, 2))
                End If
                Select Case i
                    Case AnzBlocks ' letzter Block
                        len0 = (FF1 Mod BLen) * 2
                        If len0 = 0 Then
                            AnzBlocks = AnzBlocks - 1
                            Exit For
                        End If
                        ' The buffer is filled with Chr(0) up front to the expected character
                        ' count, and that count is passed as len0 to Read_BinData.
                        BlockStr = New String(Chr(0), len0)
                    Case Else
                        len0 = BLen * 2
                        BlockStr = New String(Chr(0), len0)
                End Select
                ' On a failed block read the file is closed and the function returns False. The
                ' partial file remains, but Valid_Picture is already False, so it is rebuilt next
                ' time.
                If Not Read_BinData(Std0, Felder, Where0, BlockStr, len0, 0, KeepOn) Then
                    FileClose(FF2)
                    Exit Function
                End If

                ' StrX receives one character per hex pair. Row11 is reused here as the output
                ' position.
                StrX = StringC(Chr(0), len0 \ 2)
                Row11 = 1
                For k = 1 To len0 Step 2
                    dx = valHexStrB(Mid(BlockStr, k, 2))
                    Mid(StrX, Row11, 1) = Chr(dx)
                    Row11 = Row11 + 1
                    ' Every 500 output characters, DoEvents keeps the UI responsive. If the form
                    ' has been hidden in the meantime, decoding stops and True is returned without
                    ' loading the picture. Because Valid_Picture stays False, the cache is not
                    ' trusted later.
                    If Row11 Mod 500 = 0 Then
                        If Me.Visible Then
                            System.Windows.Forms.Application.DoEvents()
                        Else
                            FileClose(FF2)
                            Get_PicData = True
                            Exit Function
                        End If
                    End If
                Next
                ' The decoded block is written at the file's current position, so the blocks are
                ' appended in order.
                FilePut(FF2, StrX)
            Next i

            FileClose(FF2)
        End If

        If Not Me.Visible Then
            Get_PicData = True
            Exit Function
        End If

        ' The cache stamp and record number are stored only after Load_Picture succeeds.
        If Load_Picture(picTemp, picUser, File11, False) Then
            bLetzteaenderung_am = Std1
            lStammNr = StammNr
            Valid_Picture = True
            Get_PicData = True
        End If

    End Function

    ' Vaplist.EXE 5106 CR-Nr
    Private Function GueltigCheck_TrsMode(ByVal LastTrsValidFrom As String, ByVal LastTrsValidTo As String, _
                        ByVal guVon As String, ByVal guBis As String) As Boolean
        Dim guBis100 As Double
        Dim LastTo100 As Double
        Dim DateTime100 As Double
        Dim ValidFromStr As String
        Dim ValidToStr As String
        Dim Std0 As String

        ' Gültigkeitsdauer nur in automat. bzw. indizierter Transpondersuche kürzen: 5106
        If Not PRO_TRSMODE_INTELLIGENT _
                    And Not PRO_TRSMODE_INDIZIERT Then
            GueltigCheck_TrsMode = True
            Exit Function
        End If

        ' gültigen LastTrsValidTo-Wert vergleichen...
        DateTime100 = valD(DateToInteger() & str0(TimeToInteger(), 4))
        LastTo100 = DateTimeDbToDouble(LastTrsValidTo)
        guBis100 = DateTimeDbToDouble(guBis)
        ' Before the message, the first tab is shown and the end date field is focused. The
        ' message shows guBis and LastTrsValidTo converted by DateTimeDbToGr.
        If LastTo100 <> guBis100 AndAlso guBis100 < LastTo100 Then
            ' Nicht mehr zulässige Gültigkeitsdauer gefunden: Meldung ausgeben
            tabStamm.SelectedTab = _tabStamm_TabPage0
            xSetFocus(txtEdit(10), False)
            pause(300)

            ValidFromStr = DateTimeDbToGr(LastTrsValidTo)
            ValidToStr = DateTimeDbToGr(guBis)
            Std0 = LG(1262) & vbCrLf 'Gültigkeitsdauer zu lang
            Std0 = Std0 & using2S(LG(1356), ValidToStr, ValidFromStr) _
                        & vbCrLf & vbCrLf 'Gültigkeitsdauer maximal bis z-transp. Benutzung ist möglich: # bis #
            Std0 = Std0 & LG(405)
            MsgBox1(Std0, MsgBoxStyle.Exclamation, "")
        Else
            GueltigCheck_TrsMode = True
            Exit Function
        End If

    End Function

    '---------------------------------------------------------------------------------------
    ' DateTime  : 16.07.2008
    '---------------------------------------------------------------------------------------
    '
    Private Function GueltigCheck(ByRef guVon As String, ByRef guBis As String, _
                ByVal DoAction As Boolean) As Boolean
        Dim Integer1 As Double
        Dim Integer2 As Double
        Dim IntTime As Double
        Dim Valid11 As String
        Dim Time11 As String

        Valid11 = ""
        Time11 = ""
        ' gueltig is cleared first, so every failed check leaves it False.
        gueltig = False
        If Not DateCheck(txtEdit(8).Text, Valid11) Then
            If DoAction Then
                BeepZ()
                tabStamm.SelectedTab = _tabStamm_TabPage0
                xSetFocus(txtEdit(8), False)
            End If
            Exit Function
        End If
        If DoAction Then txtEdit(8).Text = Valid11
        If Not TimeCheck(txtEdit(9).Text, Time11) Then
            If DoAction Then
                BeepZ() ' 4340
                tabStamm.SelectedTab = _tabStamm_TabPage0
                xSetFocus(txtEdit(9), False)
            End If
            Exit Function
        End If
        If DoAction Then txtEdit(9).Text = Time11
        ' The start gets seconds ":00" and the end gets ":59", so the end covers its whole last
        ' minute.
        guVon = Date10ToDb(Valid11) & " " & Time11 & ":00"
        Integer1 = valD(Date10ToInteger(Valid11) & str0(Time5ToInteger(Time11), 4))
        If Not DateCheck(txtEdit(10).Text, Valid11) Then
            If DoAction Then
                BeepZ()
                tabStamm.SelectedTab = _tabStamm_TabPage0
                xSetFocus(txtEdit(10), False)
            End If
            Exit Function
        End If
        If DoAction Then txtEdit(10).Text = Valid11
        If Not TimeCheck(txtEdit(11).Text, Time11) Then
            If DoAction Then
                BeepZ()
                tabStamm.SelectedTab = _tabStamm_TabPage0
                xSetFocus(txtEdit(11), False)
            End If
            Exit Function
        End If
        If DoAction Then txtEdit(11).Text = Time11
        guBis = Date10ToDb(Valid11) & " " & Time11 & ":59"
        Integer2 = valD(Date10ToInteger(Valid11) & str0(Time5ToInteger(Time11), 4))
        ' An end earlier than the start is rejected, and the focus goes to the end date.
        If Integer2 < Integer1 Then ' 4248
            If DoAction Then
                BeepZ()
                tabStamm.SelectedTab = _tabStamm_TabPage0
                xSetFocus(txtEdit(10), False)
            End If
            Exit Function
        End If
        IntTime = valD(DateToInteger() & str0(TimeToInteger(), 4))
        ' gueltig means the current moment lies in the range, both ends included. gueltigX means
        ' the range has not started yet.
        gueltig = (Integer1 <= IntTime And Integer2 >= IntTime)
        gueltigX = (Integer1 > IntTime) ' 5106

        GueltigCheck = True
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : check_gueltig. ELS-CR
    ' DateTime  : 16.07.2008
    '---------------------------------------------------------------------------------------
    '
    Private Sub Check_Gueltig(ByVal DoAction As Boolean)
        Dim guVon As String
        Dim guBis As String

        guVon = ""
        guBis = ""
        ' Cleared on every check so that a key-up flag left over from the passive checkbox does
        ' not carry over.
        GueltigKeyUp = False ' falls die Passiv-Checkbox gedrückt war! 4572

        If Not GueltigCheck(guVon, guBis, DoAction) Then
            picNichtGueltig.Visible = True
            Exit Sub
        End If
        picNichtGueltig.Visible = Not gueltig
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : Handle_PicUser. ELS-CR
    ' DateTime  : 25.10.2005
    '---------------------------------------------------------------------------------------
    '
    Private Sub Handle_PicUser()
        Static bUser_AttachDirExt As String
        Dim Error11 As Integer
        Dim errtext As String = ""
        Dim PicFromClipbd As Boolean
        Dim Std0 As String
        Dim Cancel1 As Boolean
        Dim DResult0 As System.Windows.Forms.DialogResult

        Valid_Picture = False

        If USER1.ZUGRIFFSRECHT(10 + SelStammTypNr) <= 1 Then
            BeepZ()
            Exit Sub
        End If

        On Error GoTo ErrorHandler

        MousePointer = 11

        ' A clipboard picture is used only when the answer is Yes. With No or Cancel, the
        ' clipboard is still cleared and the file dialog opens.
        If PictureOnClipboard() Then
            If MsgBox1(LG(499), CType(MsgBoxStyle.YesNoCancel + _
                    MsgBoxStyle.Question, MsgBoxStyle), "") = MsgBoxResult.Yes Then
                ' Error11 is reset right before GetImage so that only an error from that call is
                ' detected.
                Error11 = 0
                picTemp.Image = My.Computer.Clipboard.GetImage()
                If Error11 <> 0 Then
                    MsgBox1(LG(500) & vbCrLf & errtext, MsgBoxStyle.Exclamation, "")
                    My.Computer.Clipboard.Clear()
                    MousePointer = 0
                    Exit Sub
                End If
                My.Computer.Clipboard.Clear()
                PicFromClipbd = True
                Me.cDlg1Open.FileName = "clipboard"
                GoTo Pic_Load
            End If
            My.Computer.Clipboard.Clear()
        End If

        If cDlg1Open.FileName = "clipboard" Then cDlg1Open.FileName = ""
        cDlg1Open.Title = LG(501)
        ' The two # placeholders receive the texts LG(502) and LG(345) for the two filter entries.
        Std0 = "# (*.bmp;*.jpg;*.ico;*.png)|*.bmp;*.jpg;*.ico;*.png|# (*.*)|*.*"
        cDlg1Open.Filter = using2S(Std0, LG(502), LG(345))
        cDlg1Open.FilterIndex = 1
        cDlg1Open.ShowReadOnly = False
        ' The dialog opens in the folder used last time, or in the application folder on the first
        ' call.
        If bUser_AttachDirExt = "" Then
            cDlg1Open.InitialDirectory = My.Application.Info.DirectoryPath
        Else
            cDlg1Open.InitialDirectory = bUser_AttachDirExt
        End If
        DResult0 = cDlg1Open.ShowDialog()
        DoEvents(False)
        Cancel1 = (DResult0 = System.Windows.Forms.DialogResult.Cancel)
        ' The chosen file's folder is kept for the next call (Mono's file dialog leaves the working
        ' directory as it was), and then the working directory is set back to AppDir0.
        bUser_AttachDirExt = Extract_Pathname(cDlg1Open.FileName)
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
        ChDir(AppDir0)

        ' The remembered folder is updated even when the dialog is cancelled.
        If Cancel1 Then
            MousePointer = 0
            Exit Sub
        End If

Pic_Load:
        picUser.Image = Nothing
        cmdPicUser.Visible = False
        ' The picture box is emptied, and the code waits while pumping events until xTimer1(0, 2)
        ' reports that the timer started with xTimer1(100, 1) is done.
        xTimer1(100, 1)
        Do Until xTimer1(0, 2)
            DoEvents(True)
        Loop
        ' On success the source name (a path or "clipboard") is kept in picUser.Tag and cmdBadge
        ' is disabled. On failure Tag is emptied and cmdPicUser is shown again.
        If Load_Picture(picTemp, picUser, cDlg1Open.FileName, PicFromClipbd) Then
            picUser.Visible = True
            picUser.Tag = cDlg1Open.FileName
            cmdBadge.Enabled = False
        Else
            picUser.Tag = ""
            cmdPicUser.Visible = True
        End If
        MousePointer = 0
        Exit Sub

ErrorHandler:
        Error11 = Err.Number
        errtext = "<" & Err.Description & ">"
        Resume Next

    End Sub

End Class
