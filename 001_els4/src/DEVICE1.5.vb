' Holds the device helpers for the main window. Small lookups read a device's serial number,
' status and type description from the quadalin tables through Get_Field and Get_Result, and
' report failure through a ByRef DbError flag that callers check before going on. Get_Device_Typen
' fills the shared xDeviceTypen cache from those lookups. Handle_Devices dispatches a menu or
' toolbar action by IdxMode: add, edit, delete, connect modem, show cards, program, read events or
' direct connect. It uses Build_DeviceNrX and Display_DeviceInactive to turn the list selection
' into device numbers and to refuse actions on inactive devices.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports skctrl4
Partial Module DEVICE1

    ''' <summary>
    ''' Returns the DeviceSerienNr column of the Devices row whose DeviceNr matches. xDeviceNr is
    ''' appended to the where clause as given, so it must already be a plain number string. DbError
    ''' is set by Get_Field.
    ''' </summary>
    Public Function Get_DeviceSNr(ByVal xDeviceNr As String, ByRef DbError As Boolean) As String
        Const Table1 As String = "quadalin.Devices"
        Const Field1 As String = "DeviceSerienNr"
        Dim Where1 As String = "where DeviceNr=" & xDeviceNr

        Get_DeviceSNr = Get_Field(Table1, Field1, Where1, DbError, False)

    End Function

    ''' <summary>
    ''' Resolves a two-character type code to display text. Codes "0A", "0B" and "FF" come from the
    ''' language table LG without a database call, and DbError is then left unchanged, so callers
    ''' must start it at False.
    ''' </summary>
    Public Function Get_DeviceTypDesc(ByVal DeviceTyp As String, ByRef DbError As Boolean) As String
        Select Case DeviceTyp
            Case "0A", "0B" : Get_DeviceTypDesc = LG(1072)
            Case "FF" : Get_DeviceTypDesc = LG(1040)

            Case Else

                Const Table1 As String = "quadalin.Device_Typen"
                Const Field1 As String = "Beschreibung"
                ' Single quotes are doubled so that the code stays one SQL string literal inside
                ' the where clause.
                Dim Where1 As String = "where DeviceTyp='" & Replace(DeviceTyp, "'", "''") & "'"

                Get_DeviceTypDesc = Get_Field(Table1, Field1, Where1, DbError, False)

        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the xDeviceTypen cache, indexed by numeric type code. Returns True only after every
    ''' range has been read. On the first DbError it returns False, and entries not yet reached stay
    ''' empty.
    ''' </summary>
    Public Function Get_Device_Typen() As Boolean
        Dim DbError As Boolean
        Dim i As Integer

        ' All entries are blanked first, so indices outside the ranges below, and any left unread
        ' after an error, read as "" rather than stale text.
        For i = 0 To UBound(xDeviceTypen)
            xDeviceTypen(i) = ""
        Next

        ' Index i is passed through hex0 with width 2 to form the code key. Codes 4 to 24 run up
        ' to 0x18; indices 10 and 11 are the codes Get_DeviceTypDesc answers from LG.
        For i = 4 To 24
            xDeviceTypen(i) = Get_DeviceTypDesc(hex0(i, 2), DbError)
            If DbError Then Exit Function
        Next

        ' 0x20 to 0x22 is 32 to 34 decimal. The ranges do not overlap, so each index is written at
        ' most once.
        For i = &H20 To &H22
            xDeviceTypen(i) = Get_DeviceTypDesc(hex0(i, 2), DbError)
            If DbError Then Exit Function
        Next

        For i = &H31 To &H3F
            xDeviceTypen(i) = Get_DeviceTypDesc(hex0(i, 2), DbError)
            If DbError Then Exit Function
        Next

        For i = &H40 To &H4F
            xDeviceTypen(i) = Get_DeviceTypDesc(hex0(i, 2), DbError)
            If DbError Then Exit Function
        Next

        Get_Device_Typen = True

    End Function

    ''' <summary>
    ''' Reads the Status column of one device as an Integer. Display_DeviceInactive treats 0 as
    ''' inactive.
    ''' </summary>
    Public Function Get_Device_Status(ByVal DeviceNr As Integer, ByRef Get_ResultError As Boolean) As Integer
        Dim Table1 As String = "quadalin.Devices"
        Dim Result1 As String = "Status"
        Dim Where1 As String = "where DeviceNr=" & DeviceNr
        Get_Device_Status = Get_Result(Table1, Result1, Where1, Get_ResultError)
    End Function

    ''' <summary>
    ''' Fills a combo box with the non-empty xZEBucDesc entries. Each item stores its array index,
    ''' so a selection maps back to xZEBucDesc. Always returns True.
    ''' </summary>
    Public Function Get_KomGeh_cb(ByVal cb As ComboBox, ByVal DeviceKomGeh As Boolean) As Boolean
        Dim LastIdx As Integer
        Dim i As Integer

        cb.Items.Clear()
        ' Only entries 0 to 2 are offered when DeviceKomGeh is set and the global KOMGEH is off.
        ' Otherwise 0 to 4 are offered.
        If DeviceKomGeh And Not KOMGEH Then LastIdx = 2 Else LastIdx = 4
        For i = 0 To LastIdx
            If xZEBucDesc(i) <> "" Then cb.Items.Add(New VB6.ListBoxItem(xZEBucDesc(i), i))
        Next
        Get_KomGeh_cb = True
    End Function

    ''' <summary>
    ''' IdxMode picks the action. Add, Edit and Delete first pass Check_Access with a different
    ''' second argument each, and return silently if it fails. Other modes act on the tree node tv1
    ''' or the list selection lv2, where item names hold the type code in characters 3 to 4 and the
    ''' device number from character 6 on.
    ''' </summary>
    Public Sub Handle_Devices(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)
        Dim xTyp As String
        Dim Key1 As String
        Dim DeviceTyp As String
        Dim KeyStr As String
        Dim ItemKey As String
        Dim bDbError As Boolean
        Dim Unload1 As Boolean
        Dim SelectedDevices As Integer

        Select Case IdxMode

            Case 0 'Add
                If Not Check_Access(2, 2) Then Exit Sub

                ' In area view, the second part of the selected node name is the parent key. An
                ' empty key inserts a top-level device of type "FF"; otherwise the allowed child
                ' types are collected.
                If IsAreaTv Then

                    Key1 = tvlv_SplitX(tv1.SelectedNode.Name, 2)
                    If Key1 = "" Then
                        Insert_Device("", "FF")
                    Else
                        ' DeviceTyp is built as a list of quoted type codes, one group per enabled
                        ' device family. For example, with only the ELS and V10 flags on, it
                        ' starts as "'11','12','13'" and then gets "'14'" added through
                        ' AddByComma1.
                        DeviceTyp = ""
                        If XXX_ELS_DEVICES Then DeviceTyp = "'11','12','13'"
                        If XXX_V10_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                        If XXX_OEM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                        If XXX_BUT_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                        If XXX_PTG_DEVICES Then
                            DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                            DeviceTyp = AddByComma1(DeviceTyp, "'3C'")
                        End If
                        If XXX_ACM_DEVICES Then
                            DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                            ' '3E' and '3F' need the intelligent transfer mode. '3F' further needs
                            ' UserIsQuadalin, or else an ELSLINE_ONLINE2 setup that is neither the
                            ' runtime engine nor SQLANY1201_OEM.
                            If PRO_TRSMODE_INTELLIGENT Then
                                DeviceTyp = AddByComma1(DeviceTyp, "'3E'")
                                If UserIsQuadalin Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                Else
                                    If ELSLINE_ONLINE2 AndAlso Not IsRuntimeEngine AndAlso Not SQLANY1201_OEM Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                    End If
                                End If
                            End If
                        End If
                        If XXX_PRO_DEVICES Then
                            DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                            DeviceTyp = AddByComma1(DeviceTyp, "'21'")
                        End If
                        ' An empty list means no family is enabled for this parent, so the LG(401)
                        ' message is shown and nothing is inserted.
                        If DeviceTyp = "" Then
                            MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                            Exit Sub
                        End If
                        Insert_Device(Key1, DeviceTyp)
                    End If

                Else

                    ' Outside area view, the first part of the node name selects the branch, and
                    ' the third part, when present, is the key of an existing parent device.
                    xTyp = tvlv_SplitX(tv1.SelectedNode.Name, 1)

                    If USE_AREA_ZUO Then

                        Select Case xTyp
                            ' Under a modem node with no parent key, the types come from
                            ' Get_ModemTypes. Under a specific modem, only a reduced list is
                            ' allowed, without '16', '3C', '3E', '3F', '49' or '21'.
                            Case "MX"
                                'Moeler
                                KeyStr = tvlv_SplitX(tv1.SelectedNode.Name, 3)
                                If KeyStr = "" Then
                                    xTyp = Get_ModemTypes(bDbError)
                                    If bDbError Then Exit Sub
                                    Insert_Device("", xTyp)
                                Else
                                    DeviceTyp = ""
                                    If XXX_ELS_DEVICES Then DeviceTyp = "'11','12','13'"
                                    If XXX_V10_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                    If XXX_OEM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                    If XXX_PTG_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    If XXX_ACM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If DeviceTyp = "" Then
                                        MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                                        Exit Sub
                                    End If
                                    Insert_Device(KeyStr, DeviceTyp)
                                End If

                            ' Any other node gets the same full list as the area view. The one
                            ' difference is that '49' and '21' are left out when ELSLINE_ONLINE2
                            ' is set and the node type is "X1".
                            Case Else
                                'AZO
                                DeviceTyp = ""
                                If XXX_ELS_DEVICES Then DeviceTyp = "'11','12','13'"
                                If XXX_V10_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                If XXX_OEM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                If XXX_BUT_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                                If XXX_PTG_DEVICES Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    DeviceTyp = AddByComma1(DeviceTyp, "'3C'")
                                End If
                                If XXX_ACM_DEVICES Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If PRO_TRSMODE_INTELLIGENT Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'3E'")
                                        If UserIsQuadalin Then
                                            DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                        Else
                                            If ELSLINE_ONLINE2 AndAlso Not IsRuntimeEngine AndAlso Not SQLANY1201_OEM Then
                                                DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                            End If
                                        End If
                                    End If
                                End If
                                If XXX_PRO_DEVICES Then
                                    If ELSLINE_ONLINE2 And xTyp = "X1" Then
                                        'pass
                                    Else
                                        DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'21'")
                                    End If
                                End If
                                If DeviceTyp = "" Then
                                    MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                                    Exit Sub
                                End If
                                ' The node type xTyp, not a device key, is passed as the first
                                ' argument here.
                                Insert_Device(xTyp, DeviceTyp)

                        End Select

                    Else

                        Select Case xTyp
                            Case "HX"
                                'Handheld
                                KeyStr = tvlv_SplitX(tv1.SelectedNode.Name, 3)
                                ' With no handheld selected, handheld types are offered. The
                                ' odd-numbered variants "05", "07" and "09" are added only for
                                ' UserIsQuadalin.
                                If KeyStr = "" Then

                                    DeviceTyp = ""
                                    If XXX_PG1_DEVICES Then
                                        DeviceTyp = AddHk("04")
                                        If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("05"))
                                    End If
                                    If XXX_V10_DEVICES Then
                                        DeviceTyp = AddByComma1(DeviceTyp, AddHk("06"))
                                        If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("07"))
                                    End If
                                    If XXX_PDA_DEVICES Then
                                        DeviceTyp = AddByComma1(DeviceTyp, AddHk("08"))
                                        If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("09"))
                                    End If
                                    If XXX_BUT_LESER Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("0E"))
                                    If XXX_ACM_LESER Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("31"))
                                    If DeviceTyp = "" Then
                                        MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                                        Exit Sub
                                    End If
                                    Insert_Device("", DeviceTyp)

                                Else
                                    ' With a handheld selected, its own type decides which child
                                    ' types may be attached. Type "04"/"05" takes ELS types,
                                    ' "06"/"07" takes '14', and "08"/"09" depends on the PDA
                                    ' version.
                                    xTyp = Get_DeviceTyp(KeyStr, bDbError)
                                    If bDbError Then Exit Sub
                                    If xTyp = "04" Or xTyp = "05" Then
                                        Insert_Device(KeyStr, "'11','12','13'")
                                    ElseIf xTyp = "06" Or xTyp = "07" Then
                                        Insert_Device(KeyStr, "'14'")
                                    ElseIf xTyp = "08" Or xTyp = "09" Then
                                        DeviceTyp = ""
                                        ' The PDA version checks are applied in turn. ELS types
                                        ' need V21 but not V40, '16' is barred on V40, '32' needs
                                        ' V21 and '49' needs V30. A V40 PDA with only the OEM flag
                                        ' therefore gets just '15'.
                                        If IsPdaV21(KeyStr) AndAlso Not IsPdaV40(KeyStr) Then DeviceTyp = AddByComma1(DeviceTyp, "'11','12','13'")
                                        If XXX_OEM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                        If XXX_BUT_DEVICES AndAlso Not IsPdaV40(KeyStr) Then DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                                        If XXX_ACM_DEVICES AndAlso IsPdaV21(KeyStr) Then DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                        If XXX_PRO_DEVICES AndAlso IsPdaV30(KeyStr) Then DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                                        If DeviceTyp = "" Then
                                            MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                                            Exit Sub
                                        End If
                                        Insert_Device(KeyStr, DeviceTyp)
                                    Else
                                        ' Handheld types other than these six cannot take
                                        ' children, so only the LG(401) message is shown.
                                        MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                                    End If
                                End If

                            Case "MX"
                                'Moeler
                                KeyStr = tvlv_SplitX(tv1.SelectedNode.Name, 3)

                                If KeyStr = "" Then
                                    xTyp = Get_ModemTypes(bDbError)
                                    If bDbError Then Exit Sub
                                    Insert_Device("", xTyp)

                                Else
                                    DeviceTyp = ""
                                    If XXX_ELS_DEVICES Then DeviceTyp = "'11','12','13'"
                                    If XXX_V10_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                    If XXX_OEM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                    If XXX_PTG_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    If XXX_ACM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If DeviceTyp = "" Then
                                        MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                                        Exit Sub
                                    End If
                                    Insert_Device(KeyStr, DeviceTyp)
                                End If

                            ' This list matches the area and AZO branches, including skipping '49'
                            ' and '21' for "X1" when ELSLINE_ONLINE2 is set.
                            Case "X1", "X0"
                                'PRO, BIO
                                DeviceTyp = ""
                                If XXX_ELS_DEVICES Then DeviceTyp = "'11','12','13'"
                                If XXX_V10_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                If XXX_OEM_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                If XXX_BUT_DEVICES Then DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                                If XXX_PTG_DEVICES Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    DeviceTyp = AddByComma1(DeviceTyp, "'3C'")
                                End If
                                If XXX_ACM_DEVICES Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If PRO_TRSMODE_INTELLIGENT Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'3E'")
                                        If UserIsQuadalin Then
                                            DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                        Else
                                            If ELSLINE_ONLINE2 AndAlso Not IsRuntimeEngine AndAlso Not SQLANY1201_OEM Then
                                                DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                            End If
                                        End If
                                    End If
                                End If
                                If XXX_PRO_DEVICES Then
                                    If ELSLINE_ONLINE2 And xTyp = "X1" Then
                                        'pass
                                    Else
                                        DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'21'")
                                    End If
                                End If

                                If DeviceTyp = "" Then
                                    MsgBox1(LG(401), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                                    Exit Sub
                                End If
                                Insert_Device(xTyp, DeviceTyp)

                            Case Else
                                ' Unrecognised node types call Insert_Device with no parent and an
                                ' empty type list.
                                Insert_Device("", "")

                        End Select
                    End If

                End If

            Case 1 'Edit
                If Not Check_Access(2, 1) Then Exit Sub

                ' SelectedKey is "" when nothing is selected, "multiselect" for several items, or
                ' an item key whose device number starts at character 6.
                Select Case SelectedKey
                    Case ""
                        BeepZ()
                    Case "multiselect"
                        ' Editing several devices at once needs ELSDB_ONLINE1 and is refused from
                        ' the handheld and area lists. Otherwise the LG(297) or LG(153) message is
                        ' shown.
                        If ELSDB_ONLINE1 Then
                            If IsHheldList Or IsAreaList Then
                                MsgBox1(LG(153), vbInformation Or vbOKOnly, "")
                            Else
                                optiondeviceF.ShowDialog()
                                DoEvents(False)
                                optiondeviceF.Unload()
                            End If
                        Else
                            MsgBox1(LG(297), vbInformation Or vbOKOnly, "") ' Option nur online
                        End If
                    Case Else
                        ' deviceF is opened in update mode after the shared device record is given
                        ' its number, type and line number. A failed lookup stops before the
                        ' dialog opens.
                        deviceF.Tag = "update"
                        device.DeviceNr = valI(Mid(SelectedKey, 6))
                        device.DeviceTyp.Value = Get_DeviceTyp(device.DeviceNr, bDbError)
                        If bDbError Then Exit Sub
                        device.LineNr = Get_LineNr(device.DeviceNr, bDbError)
                        If bDbError Then Exit Sub
                        deviceF.ShowDialog()
                        pause(100)
                End Select

            Case 3
            Case 5
                ' Deletion also needs Check_Access, with 8 as the second argument, before the
                ' selected lv2 entries are removed.
                If Not Check_Access(2, 8) Then Exit Sub
                Delete_Devices_lv2(tv1, lv1, lv2)
            Case 6

            Case 7
                ' On the modem folder node itself, the modem key comes from the selected list
                ' item, and a missing selection only beeps. On any other node, it comes from the
                ' tree node name.
                If tv1.SelectedNode.Name = "tvlv-geraet_MX" Then
                    If lv1.SelectedItem Is Nothing Then
                        BeepZ()
                        Exit Sub
                    End If
                    KeyStr = tvlv_SplitX(lv1.SelectedItem.Name, 3)
                Else
                    KeyStr = tvlv_SplitX(tv1.SelectedNode.Name, 3)
                End If
                Connect_Modem(valI(KeyStr))

            Case 9
                ' Device numbers from the selection are passed on. The last argument is True only
                ' when the selection mixes type groups, because Unload1 reports that all selected
                ' devices share one group.
                DeviceTyp = Build_DeviceNrX(lv2, Unload1, SelectedDevices)
                Execute_ShowCardsX(DeviceTyp, mandant.MandantSel, mandant.MandantNr, Not Unload1)

            Case 10 'PROGDEV
                If lv2.SelectedItem Is Nothing Then
                    BeepZ()
                    Exit Sub
                End If
                ItemKey = lv2.SelectedItem.Name
                ' The type code is characters 3 to 4 of the item name and the device number is
                ' from character 6 on. The item text, in angle brackets, goes along as a label.
                DeviceTyp = Mid(ItemKey, 3, 2)
                Key1 = Mid(ItemKey, 6)
                KeyStr = "<" & lv2.SelectedItem.Text & ">"
                ' Programming and event reading both stop here for an inactive device or a failed
                ' status lookup.
                If Display_DeviceInactive(Key1, DeviceTyp) Then Exit Sub
                Execute_Progdev(Key1, DeviceTyp, KeyStr)

            Case 11
                If lv2.SelectedItem Is Nothing Then
                    BeepZ()
                    Exit Sub
                End If
                ItemKey = lv2.SelectedItem.Name
                DeviceTyp = Mid(ItemKey, 3, 2)
                Key1 = Mid(ItemKey, 6)
                If Display_DeviceInactive(Key1, DeviceTyp) Then Exit Sub
                Read_Events(Key1)

            Case 13

                ' Direct connect needs a selected list item and ELSLINE_ONLINE2. Both operands of
                ' Or are evaluated, which is harmless here because neither has side effects.
                If lv2.SelectedItem Is Nothing Or Not ELSLINE_ONLINE2 Then
                    BeepZ()
                    Exit Sub
                End If

                ItemKey = lv2.SelectedItem.Name
                Key1 = Mid(ItemKey, 6)
                ' The device number travels to directconnectF through its Tag. The main window is
                ' hidden and the form is shown modelessly, so this Sub returns at once.
                directconnectF.Tag = Key1
                els4F.Visible = False
                directconnectF.Show()

        End Select
    End Sub

    ''' <summary>
    ''' Returns True whenever the action must not go ahead. True is set first, so a database error
    ''' on any lookup also blocks the action, without a message. False comes only from a successful
    ''' status read with a non-zero status.
    ''' </summary>
    Public Function Display_DeviceInactive(ByVal DeviceNrX As String, ByVal DeviceTypX As String) As Boolean
        Dim DbError As Boolean
        Dim ResultMsg As String
        Dim ValueInt As Integer
        Dim DeviceTypDesc As String
        Dim DeviceSNr As String
        Dim Status As Integer

        Display_DeviceInactive = True

        ValueInt = valI(DeviceNrX)
        Status = Get_Device_Status(ValueInt, DbError)
        If DbError Then Exit Function

        ' Status 0 is treated as inactive. The message is LG(269), a blank line, the type
        ' description and device description joined by Format2, then " -> " and LG(248).
        If Status = 0 Then
            ResultMsg = LG(269) & vbCrLf & vbCrLf
            DeviceTypDesc = Get_DeviceTypDesc(DeviceTypX, DbError)
            If DbError Then Exit Function
            DeviceSNr = Get_DeviceDesc(DeviceNrX, DbError)
            If DbError Then Exit Function
            ResultMsg = ResultMsg & Format2(DeviceTypDesc, DeviceSNr)
            ResultMsg = ResultMsg & vbCrLf & " -> "
            ResultMsg = ResultMsg & LG(248)
            'Objekt inaktiv
            MsgBox1(ResultMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "")
        Else
            Display_DeviceInactive = False
        End If

    End Function
    ''' <summary>
    ''' Joins the device numbers of the selected lv2 items into a comma-separated string, such as
    ''' "12,40" for two items, and sets one bit in Mask1 per transfer group seen.
    ''' </summary>
    Public Function Build_DeviceNrX(ByVal lv2 As ctrl_lv, ByRef EqualTrspForAllDevices As Boolean, ByRef SelectedDevices As Integer) As String
        Dim Result1 As String
        Dim DeviceTyp As String
        Dim Mask1 As Integer
        Dim i As Integer
        Dim LI As System.Windows.Forms.ListViewItem

        Result1 = ""
        SelectedDevices = 0

        ' SelectedDevices counts every selected item, including those of unknown type that are
        ' deselected below and left out of the result.
        For i = 0 To lv2.SelectCount - 1
            LI = lv2.SelectedItems(i)

            DeviceTyp = Mid(LI.Name, 3, 2)

            incrI(SelectedDevices, 1)

            Select Case DeviceTyp

                Case "11", "12", "13"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 1

                Case "14", "15"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 2

                Case "16"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 4

                Case "18", "3C"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 8

                ' Codes "20" to "22" share bit 128 with the '4x' and '49' group, so mixing them
                ' still counts as one group.
                Case "20", "21", "22"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 128

                Case "32"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 16

                Case "34"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 32

                Case "36", "3E", "3F"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 64

                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    If Result1 = "" Then
                        Result1 = Mid(LI.Name, 6)
                    Else
                        Result1 = Result1 & "," & Mid(LI.Name, 6)
                    End If
                    Mask1 = Mask1 Or 128

                ' Items of other types are deselected and contribute neither a number nor a mask
                ' bit.
                Case Else
                    LI.Selected = False

            End Select
        Next

        'Only equal device types
        EqualTrspForAllDevices = (Mask1 = 1 Or Mask1 = 2 Or Mask1 = 4 Or Mask1 = 8 Or Mask1 = 16 Or Mask1 = 32 Or Mask1 = 64 Or Mask1 = 128)

        Build_DeviceNrX = Result1

    End Function
    ''' <summary>
    ''' Opens deviceF in update mode for one device number, doing the same loading as the Edit
    ''' action but without its access check. Either failed lookup returns before the dialog is
    ''' shown.
    ''' </summary>
    Public Sub Edit_Device(ByVal DeviceNr As Integer)

        deviceF.Tag = "update"
        device.DeviceNr = DeviceNr
        Dim bDbError As Boolean
        device.DeviceTyp.Value = Get_DeviceTyp(DeviceNr, bDbError)
        If bDbError Then Exit Sub
        device.LineNr = Get_LineNr(DeviceNr, bDbError)
        If bDbError Then Exit Sub
        Dim SaveMP As Integer = ScreenMousePointer
        If SaveMP = 0 Then ScreenMousePointer = 11
        ScreenMousePointer = SaveMP
        ' The dialog is modal. DoEvents runs after it closes so that pending window messages are
        ' handled before the caller continues.
        deviceF.ShowDialog()
        DoEvents(False)

    End Sub
End Module
