''' <summary>
''' Collects the devices assigned to one or more handheld numbers, keeps them in the shared xdevice
''' array and lets the user choose among them. Get_AreaDevices reads the assignment view for a comma
''' list of those numbers, filters rows by type codes chosen from the parent device hdev, and
''' refills xdevice(1..n) with every row marked "ok". SelectAreaDevices builds that list from the
''' tags a first dialog leaves in xdevice, reloads through Get_AreaDevices and returns the tags left
''' by a second dialog. Throughout, the value "ok" in DeviceTypDesc serves as the tag flag.
''' </summary>
Module AREA1

    ''' <summary>
    ''' Returns True only when the largest non-null DX_S2 among Status 0 devices assigned to
    ''' handheld DeviceNr equals 1; a maximum of 0 or 2 gives False, and a database error returns
    ''' False with DbError set.
    ''' </summary>
    Public Function Get_AreaProgFlag(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim ret As Boolean
        Dim retX As Integer

        Dim SqlFields As String = "max(DX_S2)"
        Dim SqlTables As String = _
            using2S("where DeviceNr in (select DeviceNr from # where HandheldNr=#)", _
                    "quadalin.Device_Zuordnung", CStr(DeviceNr))
        ' Appended after the closing parenthesis, so Status and DX_S2 filter the outer Devices
        ' rows; for DeviceNr 7 the subquery picks device numbers whose assignment row has
        ' HandheldNr=7.
        SqlTables = SqlTables & " and Status=0 and DX_S2 is not null"

        retX = Get_Result("quadalin.Devices", SqlFields, SqlTables, DbError)
        If DbError Then
            Exit Function
        End If

        ret = (retX = 1)

        Return ret
    End Function

    ''' <summary>
    ''' Writes each selected item's assigned-device description into its "area" column, taking the
    ''' device number from the third part of the item Name. Returns True only if every lookup
    ''' succeeds; the first DbError returns False and leaves earlier items already updated.
    ''' </summary>
    Public Function RefreshArea_lv1(ByVal lv1 As skctrl4.ctrl_lv) As Boolean
        Dim b1, b2 As Boolean
        Dim AreaDeviceNr As Integer
        Dim AreaDeviceDesc As String
        Dim AreaDevice As ListViewItem

        For i1 As Integer = 0 To lv1.SelectCount - 1
            AreaDevice = lv1.SelectedItems(i1)

            AreaDeviceNr = valI(tvlv_SplitX(AreaDevice.Name, 3))
            AreaDeviceDesc = Get_ZuoDevice_Desc(AreaDeviceNr, b1)
            If b1 Then
                Exit Function
            End If

            lv12_SetColumnText("area", AreaDeviceDesc, lv1, Nothing, AreaDevice, Nothing)
        Next

        b2 = True

        Return b2
    End Function

    ''' <summary>
    ''' Returns the number of devices tagged in the final dialog and puts their numbers into
    ''' SelAreaDevices as a comma list; cancel or a database error returns 0, and DbError tells the
    ''' two apart.
    ''' </summary>
    Public Function SelectAreaDevices(ByRef hdev As DeviceType, _
                                      ByVal c1x As String, _
                                      ByRef SelAreaDevices As String, _
                                      ByRef TaggedDevices As Integer, _
                                      ByRef DbError As Boolean) _
                                      As Integer
        Dim taglist As String
        Dim AreaDevicex, AreaDevice, cap1, mld1 As String
        Dim AreaCnt As Integer
        Dim SelCnt As Integer
        Dim retX As Integer
        Dim i1, i2 As Integer
        Dim rv As Integer

        ' Each pass resets the accumulators, so returning here after a cancelled second dialog
        ' starts cleanly.
        Do
            taglist = ""
            SelAreaDevices = ""
            DbError = False
            AreaCnt = 0

            ' The tag loop below reads xdevice(1 To TaggedDevices) as it stands after this call.
            Get_ZuodevDevicesOrAreas(True, hdev, 0, TaggedDevices, DbError)
            If DbError Then
                GoTo errex
            End If

            AreaDevicex = hdev.DeviceDesc
            AreaDevice = LG(1047)

            ' With ELSLINE_ONLINE2 set or MAX_LESER at most 1000 no first dialog is shown and the
            ' tags already in xdevice are used as they are; a zero return from the dialog means
            ' cancel.
            If ELSLINE_ONLINE2 Or MAX_LESER <= 1000 Then
            Else
                retX = ChooseDevices_lv(TaggedDevices, 6110, AreaDevicex, AreaDevice, 0, 1, True)
                If retX = 0 Then
                    GoTo errex
                End If
            End If

            'convert tag-vector to string-list
            For i1 = 1 To TaggedDevices
                ' Devices 3 and 8 tagged, for example, give taglist "3,8" and AreaCnt 2.
                If xdevice(i1).DeviceTypDesc = "ok" Then
                    If taglist = "" Then
                        taglist = CStr(xdevice(i1).DeviceNr)
                    Else
                        taglist = taglist & "," & CStr(xdevice(i1).DeviceNr)
                    End If
                    incrI(AreaCnt, 1)
                End If
            Next

            ' This overwrites xdevice with the assigned devices, all tagged "ok", and resets
            ' TaggedDevices; an empty taglist returns True with TaggedDevices 0.
            If Not Get_AreaDevices(hdev, taglist, TaggedDevices) Then
                DbError = True
                GoTo errex
            End If

            If ELSLINE_ONLINE2 Or MAX_LESER <= 1000 Then
                AreaDevice = LG(1025)
            Else
                ' A single area supplies its own description for the caption; several use
                ' LG(1044), and either is then inserted into LG(612).
                If AreaCnt = 1 Then
                    AreaDevice = DEVICE1.Get_DeviceDesc(taglist, DbError)
                    If DbError Then
                        GoTo errex
                    End If
                Else
                    AreaDevice = LG(1044) 'mehrere
                End If
                AreaDevice = using1S(LG(612), AreaDevice)
            End If
            AreaDevicex = Format2(AreaDevicex, c1x)

            i2 = 0
            retX = ChooseDevices_lv(TaggedDevices, 6110, AreaDevicex, AreaDevice, i2, 2, True)
            ' Cancel here goes back to the first dialog in full mode, but ends the function with 0
            ' in reduced mode.
            If retX = 0 Then
                If ELSLINE_ONLINE2 Or MAX_LESER <= 1000 Then
                    GoTo errex
                Else
                    Continue Do
                End If
            End If

            Exit Do
        Loop

        For i1 = 1 To TaggedDevices
            If xdevice(i1).DeviceTypDesc = "ok" Then
                If SelAreaDevices = "" Then
                    SelAreaDevices = CStr(xdevice(i1).DeviceNr)
                Else
                    SelAreaDevices = SelAreaDevices & "," & CStr(xdevice(i1).DeviceNr)
                End If
                incrI(SelCnt, 1)
            End If
        Next

        rv = SelCnt
errex:
        Return rv
    End Function

    ''' <summary>
    ''' Loads every device assigned to a handheld number in AreaList and matching the allowed type
    ''' codes into xdevice(1..n), copying hdev's IP address and port into each. Returns True on
    ''' success and for an empty AreaList; returns False for an unknown hdev type, a failed read or
    ''' a database error, and TaggedDevices stays 0 unless the load completes.
    ''' </summary>
    Public Function Get_AreaDevices(ByRef hdev As DeviceType, _
                                   ByVal AreaList As String, _
                                   ByRef TaggedDevices As Integer) _
                                   As Boolean
        Dim RetX, b2, DbError As Boolean
        Dim i1, i2 As Integer

        Dim IP_Adresse As String = hdev.IP_Adresse
        Dim IP_Port As String = hdev.IP_Port

        Dim SqlTable As String = "quadalin.VDevice_Zuordnung"
        Dim SqlFields As String
        Dim SqlConditionStr As String
        Dim SqlSort As String

        Dim y(,) As String
        Dim SqlFields1() As String
        Dim y_dim2, SqlCntFields, yCnt, AnzRec As Integer
        Dim dtypestr As String
        Dim SqlMndtCond As String

        TaggedDevices = 0

        If AreaList = "" Then
            Get_AreaDevices = True
            Exit Function
        End If

        SqlFields = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,SP_EreigLogs,SP_Ereignis,ZE_Buchung,MandantNr,LineNr,Max_Transponder,DX_S2,ZuoDeviceDesc,FTagKalenderNr"
        SqlConditionStr = using1S("where HandheldNr in (#)", AreaList)
        ' The parent type picks the allowed device type codes; pairs 04/05, 06/07 and 08/09 also
        ' require Status=0 and, with ELSLINE_ONLINE2, LineNr=0, while FF applies neither filter.
        If hdev.DeviceTyp.Value = "04" Or hdev.DeviceTyp.Value = "05" Then
            dtypestr = "'11','12','13'"

            SqlConditionStr = SqlConditionStr & " and Status=0"
            If ELSLINE_ONLINE2 Then
                SqlConditionStr = SqlConditionStr & " and LineNr=0"
            End If

        ElseIf hdev.DeviceTyp.Value = "06" Or hdev.DeviceTyp.Value = "07" Then
            dtypestr = "'14'"

            SqlConditionStr = SqlConditionStr & " and Status=0"
            If ELSLINE_ONLINE2 Then
                SqlConditionStr = SqlConditionStr & " and LineNr=0"
            End If

        ElseIf hdev.DeviceTyp.Value = "08" Or hdev.DeviceTyp.Value = "09" Then 'Handheld
            ' Thresholds are tested from the highest down, so the first match wins: ProgFlag 35
            ' takes the >=32 list, 21 its own list, and anything below 21 only '15','16'.
            If hdev.ProgFlag >= 41 Then
                dtypestr = "'15','20','21','22','32','34','36','40','41','42','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 40 Then
                dtypestr = "'15','32','34','36','40','41','42','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 32 Then
                dtypestr = "'11','12','13','15','16','32','34','36','40','41','42','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 30 Then
                dtypestr = "'11','12','13','15','16','32','34','40','41','42','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 22 Then
                dtypestr = "'11','12','13','15','16','32','34'"
            ElseIf hdev.ProgFlag = 21 Then
                dtypestr = "'11','12','13','15','16','32'"
            Else
                dtypestr = "'15','16'"
            End If

            SqlConditionStr = SqlConditionStr & " and Status=0"
            If ELSLINE_ONLINE2 Then
                SqlConditionStr = SqlConditionStr & " and LineNr=0"
            End If

        ElseIf hdev.DeviceTyp.Value = "FF" Then
            'alle
            dtypestr = "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'"

        Else
            BeepZ()
            Exit Function
        End If
        ' dtypestr already holds quoted codes, giving for example " and DeviceTyp in ('14')".
        SqlConditionStr = SqlConditionStr & using1S(" and DeviceTyp in (#)", dtypestr)
        SqlSort = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr"

        AnzRec = Get_Count(SqlTable, SqlConditionStr, 1, DbError)
        If DbError Then
            GoTo errex
        End If

        ' Columns 1 to 14 of y follow the order of SqlFields, so column 12 (DX_S2) becomes
        ' ProgFlag below; y_dim2 is taken as the number of rows actually read.
        SqlCntFields = 14
        ReDim y(AnzRec, SqlCntFields)

        CheckMandant = True
        RetX = _
            ReadXRowsXFields(SqlTable, SqlFields, SqlConditionStr, _
                             SqlSort, SqlCntFields, AnzRec, y, 100, y_dim2, b2, 0, 0)
        If Not RetX Then
            y = Nothing
        Else
            If y_dim2 > 0 Then
                ' ReDim without Preserve drops the previous xdevice contents, including earlier
                ' tags; when no rows come back, xdevice is left as is and TaggedDevices becomes 0.
                ReDim xdevice(y_dim2)
                For i1 = 1 To y_dim2
                    xdevice(i1).Initialize()

                    xdevice(i1).FTagKalenderNr = valI(y(i1, 14))

                    'zuoDeviceDesc entnehmen
                    xdevice(i1).ZuoDeviceDesc = y(i1, 13)

                    xdevice(i1).ProgFlag = valI(y(i1, 12))
                    xdevice(i1).LineNr = valI(y(i1, 10))

                    xdevice(i1).DeviceNr = valI(y(i1, 1))
                    xdevice(i1).DeviceTyp.Value = str0S(y(i1, 2), 2)
                    xdevice(i1).DeviceSNr.Value = str0S(y(i1, 3), 8)
                    xdevice(i1).LeserNr = y(i1, 4)

                    xdevice(i1).IP_Adresse = IP_Adresse
                    xdevice(i1).IP_Port = IP_Port

                    xdevice(i1).DeviceDesc = y(i1, 5)
                    String1ToArray(y(i1, 6), xdevice(i1).SP_EreigLogs, 15)
                    String1ToArray(y(i1, 7), xdevice(i1).SP_Ereignis, 255)
                    xdevice(i1).ZE_Buchung = valI(y(i1, 8))
                    xdevice(i1).MaxEventDateDb = 0.0
                    xdevice(i1).DeviceMndt = valI(y(i1, 9))

                    'Max_Transponder,da Device-Tabelle vertauscht werden kann.
                    'Dann ist das Feld nicht aktuell
                    Select Case xdevice(i1).DeviceTyp.Value
                        Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                            ' A DbError here returns False, leaving the rows filled so far in
                            ' xdevice while TaggedDevices is still 0.
                            xdevice(i1).SPS_ConfigNr = Get_SPS_ConfigNr(xdevice(i1).DeviceTyp.Value, xdevice(i1).DeviceNr, DbError)
                            If DbError Then
                                y = Nothing
                                GoTo errex
                            End If
                    End Select

                    Select Case hdev.DeviceTyp.Value
                        Case "04", "05", "06", "07", "08", "09"
                            ' For parent types 04 to 09 the parent's Max_Transponder replaces
                            ' column 11; for FF the stored value is used.
                            xdevice(i1).Max_Transponder = hdev.Max_Transponder
                        Case Else
                            xdevice(i1).Max_Transponder = valI(y(i1, 11))
                    End Select

                    xdevice(i1).DeviceTypDesc = "ok"
                Next
            End If
            y = Nothing
            TaggedDevices = y_dim2
            Get_AreaDevices = True
        End If
errex:
    End Function

End Module
