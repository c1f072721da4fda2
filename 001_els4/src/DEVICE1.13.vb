' Builds per-device description buffers for download to handhelds or devices, and also summarises,
' journals and maintains the devices involved. Prepare_DeviceDesc reads up to ten VDevices columns
' per device into a 1-based array. For each row it builds a 20-character text, a 20-character
' extra text, a 20-byte binary block and a 10-byte mask, then passes them to dalbevio.Set_DescBuf;
' it also collects the device numbers in the shared SelectedHhXxx. Build_xxDev, Get_Ok_Devices and
' Journalize_Ok_Devices scan the shared xdevice array from 1 to TaggedDevices and act only on
' entries whose DeviceTypDesc is "ok". The remaining functions show a delete-choice dialog and
' query or update the Devices table.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module DEVICE1

    '----------------------------------------------------------------------------------------------
    ' Wählt die Devices eines Handheld und bereitet für jedes die Dev_Desc Daten auf
    '----------------------------------------------------------------------------------------------
    Public Function Prepare_DeviceDesc(ByVal xDeviceNr As String, ByVal IsHandheld As Boolean, ByVal EmptyDevDscProg As Boolean, ByVal DestIsPDA As Boolean, ByRef found As Integer) As Boolean
        Dim vDevice() As String
        Dim Serial As Integer
        Dim xStr As String
        Dim MaxRow As Integer
        Dim DevTyp As String
        Dim myTrsp As Integer
        Dim MyGroupID As Integer
        Dim GroupBits As String
        Dim TreeMode As String
        Dim MyDeviceNr As Integer
        Dim xx As String
        Dim MaskStr As String
        Dim MaxCols As Integer, wrk1D As String, wrk2D As String
        Dim DeviceArr(,) As String
        Dim DeviceDesc As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(20)
        Dim wrkByte As Integer
        Dim i As Integer
        Dim Row As Integer
        Dim wrk As Integer
        Dim wrkStr2 As String
        Dim DevReaderEin As String
        Dim handle As String
        Dim prot As Boolean
        Dim ReadErr As Boolean
        Dim DevFlag As Boolean
        Dim ReadMax As Integer
        Dim myHdl As String
        Dim myWhere2 As String
        Dim myFields2 As String
        Dim myWhere As String
        Dim myTable As String
        Dim myFields As String
        Dim myOrder As String

        ' The result stays False until the very end, so every jump to Build_Desc_Err returns False
        ' with found still 0.
        Prepare_DeviceDesc = False

        DevReaderEin = ""
        found = 0

        ' For a handheld the row bound is the count of all rows in quadalin.Devices, which is
        ' enough for any subset assigned to it. Otherwise the bound is the number of
        ' comma-separated entries, e.g. "12,15,20" gives UBound 2 and so 3 rows. MaxI keeps the
        ' bound at least 1.
        If IsHandheld Then
            myTable = "quadalin.Devices"
            MaxRow = Get_Count(myTable, "", 1, prot)
            If prot Then GoTo Build_Desc_Err
        Else
            vDevice = Split(xDeviceNr, ",", -1, CompareMethod.Text)
            MaxRow = MaxI(UBound(vDevice) + 1, 1)
        End If

        MaxCols = 11 - 1 '!Ältere VDevices Versionen haben tlw Felder nicht

        ' The array is dimensioned from 0, but rows and columns are used from 1, matching the
        ' order of myFields below.
        ReDim DeviceArr(MaxRow, MaxCols)

        myTable = "quadalin.VDevices"
        ' Columns: 1 DeviceTyp, 2 serial number, 3 description, 5 DeviceNr, 6 Max_Transponder, 7
        ' DX_C1, 8 DX_S4, 9 DX_I4, 10 DX_S3; column 4 is read but not used below.
        myFields = "DeviceTyp,DeviceSerienNr,Beschreibung,DT_Beschreibung,DeviceNr,Max_Transponder,DX_C1,DX_S4,DX_I4,DX_S3"
        If IsHandheld Then
            ' In the handheld case xDeviceNr is a handheld number and a subquery picks its
            ' devices; otherwise xDeviceNr is placed directly into the IN list.
            myHdl = using1S("select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=#", xDeviceNr)
            myWhere = "where DeviceNr in (" & myHdl & ")"
        Else
            myWhere = using1S("where DeviceNr in (#)", xDeviceNr)
        End If
        myOrder = "order by DeviceTyp, DeviceSerienNr"
        CheckMandant = True
        If Not ReadXRowsXFields(myTable, myFields, myWhere, myOrder, MaxCols, MaxRow, DeviceArr, 100, ReadMax, ReadErr, 0, 0) Then GoTo Build_Desc_Err

        ' Cleared here so that afterwards it lists only the DeviceNr values handled in this call.
        SelectedHhXxx = ""
        If ReadMax > 0 Then
            ' These defaults are what rows get when DestIsPDA is False: 20 spaces, 20 NUL bytes
            ' and ten Chr(255) mask bytes.
            wrk1D = Space(20)
            DeviceDesc.Value = StringC(Chr(0), 20)
            wrk2D = DeviceDesc.Value
            MaskStr = StringC(Chr(255), 10)
            ' The count is set before any Set_DescBuf call for rows 1 to ReadMax.
            dalbevio.DescCount = ReadMax
            For Row = 1 To ReadMax
                If DestIsPDA Then
                    ' The fixed-length string pads or cuts to 20 characters. For a 30-character
                    ' description, characters 1-20 become DevTyp, and characters 21-30 plus ten
                    ' spaces become wrk1D.
                    DeviceDesc.Value = Mid(DeviceArr(Row, 3), 1, 20)
                    DevTyp = DeviceDesc.Value
                    DeviceDesc.Value = Mid(DeviceArr(Row, 3), 21)
                    wrk1D = DeviceDesc.Value
                    ' The binary block and the mask are reset for each row, so bytes that a type
                    ' branch does not write stay NUL, or Chr(255) for the mask.
                    wrk2D = StringC(Chr(0), 20)
                    MyDeviceNr = valI(DeviceArr(Row, 5))
                    handle = DeviceArr(Row, 1)
                    MaskStr = StringC(Chr(255), 10)
                    myTrsp = valI(DeviceArr(Row, 6))
                    ' The binary block is laid out according to the device type code read from
                    ' column 1.
                    Select Case handle
                        Case "15"
                            ' A DX_C1 of exactly 20 hex characters is decoded pair by pair into
                            ' bytes 1-10, e.g. "0A1B…" gives &H0A, &H1B. Any other length instead
                            ' sets only bytes 1 and 2.
                            If Len(DeviceArr(Row, 7)) = 20 Then
                                wrk = 1
                                For i = 1 To 10
                                    wrkByte = valHexStrB(Mid(DeviceArr(Row, 7), wrk, 2))
                                    Mid(wrk2D, i, 1) = Chr(wrkByte)
                                    incrI(wrk, 2)
                                Next
                            Else
                                ' The test is strictly greater, so a Max_Transponder of exactly
                                ' 1000 takes the ETX branch.
                                If myTrsp > 1000 Then
                                    Mid(wrk2D, 1, 1) = "?"  '3f = lange Wiederholung
                                Else
                                    Mid(wrk2D, 1, 1) = Chr(&H3S) 'ETX
                                End If
                                Mid(wrk2D, 2, 1) = Chr(&H1S) 'Version 1
                            End If
                        Case "16"
                            Mid(wrk2D, 1, 1) = "?"  '3f = lange Wiederholung
                        Case "32", "34"
                            If myTrsp > 1000 Then
                                Mid(wrk2D, 1, 1) = Chr(&HFS) 'SI Langer Reader
                            Else
                                Mid(wrk2D, 1, 1) = Chr(&H3S) 'ETX
                            End If
                            xStr = ""
                            ' Up to three additional readers are fetched. The loop stops at the
                            ' first one whose string is not 10 characters long, so readers after a
                            ' gap are never used.
                            For i = 1 To 3
                                If Not Get_AdditionalReader(DeviceArr(Row, 1), MyDeviceNr, i, DevReaderEin) Then GoTo Build_Desc_Err
                                If Len(DevReaderEin) <> 10 Then Exit For
                                xStr = xStr & DevReaderEin
                            Next
                            If xStr = "" Then
                                Mid(wrk2D, 2, 1) = Chr(&H0S)
                            Else
                                ' Byte 2 holds the reader count, and each reader's 10 hex
                                ' characters become 5 bytes from byte 3 on. For example, two
                                ' readers give a 20-character xStr, a count of 2 and bytes 3-12;
                                ' three readers fill bytes 3-17.
                                Serial = (Len(xStr) \ 10)
                                Mid(wrk2D, 2, 1) = Chr(Serial)
                                wrk = 1
                                For i = 1 To (Serial * 5)
                                    wrkByte = valHexStrB(Mid(xStr, wrk, 2))
                                    Mid(wrk2D, i + 2, 1) = Chr(wrkByte)
                                    incrI(wrk, 2)
                                Next
                            End If
                        Case "36"
                            ' This is a template of 30 "F" characters; each found reader
                            ' overwrites its own 10-character slot, so missing readers decode to
                            ' &HFF bytes within bytes 1-15.
                            xStr = StringS(UCase("f"), 30)
                            For i = 1 To 3
                                If Not Get_AdditionalReader(DeviceArr(Row, 1), MyDeviceNr, i, DevReaderEin) Then GoTo Build_Desc_Err
                                If Len(DevReaderEin) <> 10 Then Exit For
                                Mid(xStr, (i - 1) * 10 + 1, 10) = DevReaderEin
                            Next
                            wrk = 1
                            For i = 1 To 15
                                wrkByte = valHexStrB(Mid(xStr, wrk, 2))
                                Mid(wrk2D, i, 1) = Chr(wrkByte)
                                incrI(wrk, 2)
                            Next
                            If PRO_TRSMODE_INTELLIGENT Then
                                ' The six characters from str0 are read as three hex pairs into
                                ' bytes 16-18, so each two decimal digits become one byte, e.g.
                                ' "12" becomes &H12.
                                wrkStr2 = str0(MyDeviceNr, 6)
                                wrk = 1
                                For i = 16 To 18
                                    wrkByte = valHexStrB(Mid(wrkStr2, wrk, 2))
                                    Mid(wrk2D, i, 1) = Chr(wrkByte)
                                    incrI(wrk, 2)
                                Next
                                MyGroupID = PRO_GetGroupID(MyDeviceNr, prot)
                                If prot Then GoTo Build_Desc_Err
                                ' The group ID minus one is written as four hex digits into bytes
                                ' 19-20, so group 1 is stored as 0.
                                GroupBits = hex0(MyGroupID - 1, 4)
                                wrk = 1
                                For i = 19 To 20
                                    wrkByte = valHexStrB(Mid(GroupBits, wrk, 2))
                                    Mid(wrk2D, i, 1) = Chr(wrkByte)
                                    incrI(wrk, 2)
                                Next
                            Else
                                For i = 16 To 20
                                    Mid(wrk2D, i, 1) = Chr(&HFF) 'FF -> unused
                                Next
                            End If
                        Case "3C", "3E", "3F"

                            ' These types are only logged. Their binary block stays all NUL, and
                            ' the row is still passed to Set_DescBuf below.
                            xx = using1S("Invalid device type: # in Prepare_DeviceDesc()", handle)
                            DebugInfo(xx)

                        Case "20", "21", "22", "40", "41", "42", "49", "4B", "4D", "4F" 'RTM Stand alone devices, RTM-E

                            ' Types 20, 40 and 42 always take the last branch below, whatever the
                            ' transfer mode.
                            Select Case handle
                                Case "20", "40", "42"
                                    DevFlag = False
                                Case Else
                                    DevFlag = True
                            End Select
                            ' In every branch wrkStr2 is 16 hex characters, giving exactly bytes
                            ' 2-9. Indexed mode uses 6 system digits plus 10 F; intelligent mode
                            ' uses 6 system digits, 6 device digits and 4 group digits. myHdl,
                            ' myFields2 and myWhere2 are reused from here on as hex work strings,
                            ' not SQL parts.
                            If PRO_TRSMODE_INDIZIERT And DevFlag Then
                                wrkStr2 = str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 10)
                                myHdl = hex0(OBJECT_PWD, 8)
                                TreeMode = "01"
                            ElseIf PRO_TRSMODE_INTELLIGENT And DevFlag Then
                                MyGroupID = PRO_GetGroupID(MyDeviceNr, prot)
                                If prot Then GoTo Build_Desc_Err
                                GroupBits = hex0(MyGroupID - 1, 4)
                                wrkStr2 = str0(ANLAGEN_NR, 6) & str0(MyDeviceNr, 6) & GroupBits
                                myHdl = hex0(OBJECT_PWD, 8)
                                TreeMode = "02"
                            Else
                                wrkStr2 = StringS(UCase("f"), 16)
                                myHdl = hex0(-1, 8)
                                TreeMode = "00"
                            End If
                            ' An empty DX_S4 defaults to "0500", which gives bytes 10-11 of &H05
                            ' and &H00.
                            If DeviceArr(Row, 8) = "" Then
                                myFields2 = "0500"
                            Else
                                myFields2 = hex0(valI(DeviceArr(Row, 8)), 4)
                            End If
                            ' DX_I4 as eight hex digits is split: the first pair goes to byte 12,
                            ' and the other three pairs go to bytes 17-19.
                            myWhere2 = hex0(valI(DeviceArr(Row, 9)), 8)

                            ' Resulting layout: byte 1 TreeMode, bytes 2-9 wrkStr2, bytes 10-11
                            ' myFields2, byte 12 the first byte of myWhere2, bytes 13-16 myHdl,
                            ' bytes 17-19 the rest of myWhere2, and byte 20 always &HFF.
                            wrkByte = valHexStrB(TreeMode)
                            Mid(wrk2D, 1, 1) = Chr(wrkByte)
                            wrk = 1
                            For i = 2 To 9
                                wrkByte = valHexStrB(Mid(wrkStr2, wrk, 2))
                                Mid(wrk2D, i, 1) = Chr(wrkByte)
                                incrI(wrk, 2)
                            Next
                            wrk = 1
                            For i = 10 To 11
                                wrkByte = valHexStrB(Mid(myFields2, wrk, 2))
                                Mid(wrk2D, i, 1) = Chr(wrkByte)
                                incrI(wrk, 2)
                            Next
                            i = 12
                            wrkByte = valHexStrB(Mid(myWhere2, 1, 2))
                            Mid(wrk2D, i, 1) = Chr(wrkByte)
                            wrk = 1
                            For i = 13 To 16
                                wrkByte = valHexStrB(Mid(myHdl, wrk, 2))
                                Mid(wrk2D, i, 1) = Chr(wrkByte)
                                incrI(wrk, 2)
                            Next
                            wrk = 3
                            For i = 17 To 19
                                wrkByte = valHexStrB(Mid(myWhere2, wrk, 2))
                                Mid(wrk2D, i, 1) = Chr(wrkByte)
                                incrI(wrk, 2)
                            Next
                            i = 20
                            wrkByte = &HFFS
                            Mid(wrk2D, i, 1) = Chr(wrkByte)

                        Case Else
                            ' Other types set only byte 1; bytes 2-20 stay NUL.
                            If myTrsp > 1000 Then
                                Mid(wrk2D, 1, 1) = "2" 'lange Wiederholung
                            Else
                                Mid(wrk2D, 1, 1) = Chr(&H8S) 'BS
                            End If
                    End Select
                    ' The decimal digits of DX_S3 are reread as hex, e.g. a stored 12 becomes &H12
                    ' = 18, for mask byte 1.
                    wrk = valI(DeviceArr(Row, 10))
                    i = 1
                    wrkByte = valB("&H" & wrk)
                    Mid(MaskStr, i, 1) = Chr(wrkByte)
                    wrkStr2 = ""
                    ' Mask bytes 2 and 3 come from other device data, with defaults "0" and "32".
                    ' They are read without the &H prefix, and mask bytes 4-10 keep Chr(255).
                    If Not Get_DeviceOtherData(MyDeviceNr, 200, "DXOD_S1", wrkStr2, "0") Then GoTo Build_Desc_Err
                    i = 2
                    wrkByte = valB(wrkStr2)
                    Mid(MaskStr, i, 1) = Chr(wrkByte)
                    wrkStr2 = ""
                    If Not Get_DeviceOtherData(MyDeviceNr, 200, "DXOD_S2", wrkStr2, "32") Then GoTo Build_Desc_Err
                    i = 3
                    wrkByte = valB(wrkStr2)
                    Mid(MaskStr, i, 1) = Chr(wrkByte)
                Else
                    ' For non-PDA targets only the text is rebuilt, then forced to 20 characters;
                    ' wrk1D, wrk2D and MaskStr keep the defaults set before the loop.
                    DevTyp = Rebuild_Desc(DeviceArr(Row, 3), 16)
                    DeviceDesc.Value = DevTyp
                    DevTyp = DeviceDesc.Value
                End If

                ' The text is replaced with LG(719) even for PDA rows. The listed type families
                ' pass it through CheckSql and also blank wrk1D, while other types use
                ' Rebuild_Desc and keep their wrk1D.
                If EmptyDevDscProg Then
                    Select Case DeviceArr(Row, 1)
                        Case "20", "21", "22"
                            DeviceDesc.Value = DATABASE.CheckSql(LG(719), True)
                            wrk1D = Space(20)
                        Case "15", "16", "32", "34", "36"
                            DeviceDesc.Value = DATABASE.CheckSql(LG(719), True)
                            wrk1D = Space(20)
                        Case "40", "41", "42", "49", "4B", "4D", "4F"
                            DeviceDesc.Value = DATABASE.CheckSql(LG(719), True)
                            wrk1D = Space(20)
                        Case Else
                            DeviceDesc.Value = Rebuild_Desc(LG(719), 16)
                    End Select
                    DevTyp = DeviceDesc.Value
                End If
                ' The type code is converted from hex to a byte and the serial number from hex to
                ' an integer before the buffer for this row is stored.
                dalbevio.Set_DescBuf(Row, valHexStrB(DeviceArr(Row, 1)), valHexStrI(DeviceArr(Row, 2)), DevTyp, wrk1D, wrk2D, MaskStr)
                SelectedHhXxx = AddByComma1(SelectedHhXxx, DeviceArr(Row, 5))
            Next
        End If
        DeviceArr = Nothing
        ' found reports the rows actually read, which may be fewer than MaxRow.
        found = ReadMax
        Prepare_DeviceDesc = True
        Exit Function

' On this path found is 0, but DescCount and the buffers and SelectedHhXxx entries of rows handled
' before the failure remain set.
Build_Desc_Err:
        'FEHLER IN DER FUNKTION: Prepare_DeviceDesc!
    End Function
    '-------------------------------------------------------------------------------------------------------------------
    'Baut das Gerätestring: "<X-BPA, X-BFR, Z-BPR, LSG, ...>" im Infofenster auf.
    '-------------------------------------------------------------------------------------------------------------------
    Public Function Build_xxDev(ByVal TaggedDevices As Integer) As String
        ' Joins the DeviceDesc values of the first three "ok" devices and appends ", ..." at the
        ' fourth before stopping. Five ok devices A to E give "<A, B, C, ...>" plus CRLF, and none
        ' gives "<>".
        Dim i As Integer
        Dim wrkStr As String
        Dim Counter As Integer

        wrkStr = ""
        For i = 1 To TaggedDevices
            If (xdevice(i).DeviceTypDesc = "ok") Then
                Counter = Counter + 1
                If Counter = 4 Then
                    wrkStr = wrkStr & ", ..."
                    Exit For
                Else
                    If wrkStr <> "" Then wrkStr = wrkStr & ", "
                    wrkStr = wrkStr & xdevice(i).DeviceDesc
                End If
            End If
        Next
        Build_xxDev = "<" & wrkStr & ">" & vbCrLf
    End Function
    '-------------------------------------------------------------------------------------------------------------------
    'Wieviele Devices haben den TestModus bestanden ?
    '-------------------------------------------------------------------------------------------------------------------
    Public Function Get_Ok_Devices(ByVal TaggedDevices As Integer) As Integer
        ' Counts xdevice entries 1 to TaggedDevices marked "ok"; the result is 0 when
        ' TaggedDevices is below 1.
        Dim Counter As Integer
        Dim i As Integer

        For i = 1 To TaggedDevices
            If (xdevice(i).DeviceTypDesc = "ok") Then
                Counter = Counter + 1
            End If
        Next
        Get_Ok_Devices = Counter
    End Function
    '-------------------------------------------------------------------------------------------------------------------
    'Alle Devices die den Test bestanden haben protolieren
    '-------------------------------------------------------------------------------------------------------------------
    Public Function Journalize_Ok_Devices(ByVal IsHandheld As Boolean, ByVal TaggedDevices As Integer, ByVal xblock As Integer, ByRef DbError As Boolean) As Boolean
        ' With xblock 0 nothing is written and the result is False.
        Dim i As Integer
        Dim MyBez As String
        Dim TmpStr As String
        Dim wrkOk As Boolean

        ' For each ok device a journal line is written (reset text for handhelds, rescue text
        ' otherwise), then its program flag is cleared.
        If Not (xblock = 0) Then
            For i = 1 To TaggedDevices
                If (xdevice(i).DeviceTypDesc = "ok") Then
                    TmpStr = lesername20(xdevice(i).DeviceNr, xdevice(i).LeserNr, xdevice(i).DeviceDesc, xdevice(i).DeviceTyp.Value)
                    If (IsHandheld = True) Then
                        MyBez = TmpStr & " : " & LG(939) 'Reset ok
                    Else
                        MyBez = TmpStr & " : " & LG(938) 'Retten ok
                    End If
                    Write_Journal("O", TBL_LESER, "", MyBez, bediener, xdevice(i).DeviceMndt, 0)
                    ' If clearing fails, DbError is set and the function returns False, but
                    ' journal lines for this and earlier devices are already written. DbError is
                    ' never reset here, so the caller must initialise it.
                    If Not Clear_ProgFlag(xdevice(i).DeviceNr, 0) Then
                        DbError = True
                        Exit Function
                    End If
                    wrkOk = True
                End If
            Next
            ' True only if at least one ok device was journaled and cleared.
            Journalize_Ok_Devices = wrkOk
        End If
    End Function
    '----------------------------------------------------------------------------------------------
    '                                   CHOOSEDELETEHHDATA
    '----------------------------------------------------------------------------------------------
    Public Function ChooseDeleteHhData(ByVal dTyp2 As String, ByRef dx() As Boolean) As Boolean
        ' dx(1)-dx(3) report the checked entries. dx must have an upper bound of at least 3, and
        ' Cancel leaves all three False and returns False.
        Dim fresult As System.Windows.Forms.DialogResult
        Dim myControl As Integer
        Dim i As Integer
        Dim DeviceOK As Boolean
        Dim wrk As Integer
        Dim Title As String
        Dim LISTSELF1 As listselF

        For i = 1 To 3
            dx(i) = False
        Next

        LISTSELF1 = New listselF

        myControl = 100
        Title = LG(243) & " ..."

        With LISTSELF1
            .Icon = IconOfBitmap(CType(deviceF.pic.Image, System.Drawing.Bitmap))
            .Text = Title
            .lblCount.Visible = False
            .frmSelect.Text = LG(530)
            .cmdUnSetAll.Visible = False
            .cmdSetAll.Visible = False
            ' The form, frame and button positions are all moved up by the same 100 units, and the
            ' list shrinks by 80.
            .frmSelect.Height = .frmSelect.Height - myControl
            .lstSelect.Height = (.lstSelect.Height - myControl) + 20
            .cmdOk.Top = .cmdOk.Top - myControl
            .cmdEsc.Top = .cmdEsc.Top - myControl
            .Height = .Height - myControl
            .BackColor = System.Drawing.ColorTranslator.FromOle(&HC0C0FF)
        End With

        ' For types 06 and 07 the first entry is left out and the second entry uses another text,
        ' so the list has two items instead of three.
        DeviceOK = Not (dTyp2 = "06" Or dTyp2 = "07")

        ' i counts list positions from 0 exactly as items are added. The read-back below repeats
        ' the same sequence, so dx(3) always maps to the last item, which starts checked.
        i = -1
        With LISTSELF1.lstSelect
            If DeviceOK Then
                incrI(i, 1)
                .Items.Add(LG(1008))
            End If
            incrI(i, 1)
            If DeviceOK Then
                .Items.Add(LG(67))
            Else
                .Items.Add(LG(380)) 'Alarm zurücksetzen
            End If

            incrI(i, 1)
            .Items.Add(LG(93))
            .SetItemChecked(i, True)
            .SelectedIndex = -1
        End With

        LISTSELF1.HelpContextID = deviceF.HelpContextID
        fresult = LISTSELF1.ShowDialog
        DoEvents(False)

        If fresult <> Windows.Forms.DialogResult.OK Then
            LISTSELF1.Unload()
            LISTSELF1 = Nothing
            Exit Function
        End If

        i = -1
        wrk = 0
        With LISTSELF1.lstSelect
            If DeviceOK Then
                incrI(i, 1)
                If .GetItemChecked(i) Then
                    dx(1) = True
                    incrI(wrk, 1)
                End If
            End If

            incrI(i, 1)
            If .GetItemChecked(i) Then
                dx(2) = True
                incrI(wrk, 1)
            End If

            incrI(i, 1)
            If .GetItemChecked(i) Then
                dx(3) = True
                incrI(wrk, 1)
            End If
        End With

        LISTSELF1.Unload()
        LISTSELF1 = Nothing

        ' True when at least one entry was checked.
        ChooseDeleteHhData = wrk > 0
    End Function
    '----------------------------------------------------------------------------------------------
    'Check ob wenigstens 1 device geladen werden kann
    '----------------------------------------------------------------------------------------------
    Public Function DeviceTypExists(ByVal devTyp As String, ByRef DbError As Boolean) As Boolean
        ' devTyp goes inside an IN list, so a comma-separated list of types is accepted. On a
        ' database error the result is False and DbError is set.
        Dim i As Integer
        Dim myWhere As String

        myWhere = using1S("where DeviceTyp in (#)", devTyp)
        i = Get_Count("quadalin.Devices", myWhere, 0, DbError)
        If DbError Then Exit Function
        DeviceTypExists = i > 0
    End Function
    '---------------------------------------------------------------------------------------------------------------------
    'Überprüft die Tabelle Devices ob der Inhalt von Max_Transponder mit MaxTransponder übereinstimmt.
    'Wenn nicht, wird das Device angepasst. In diesem Fall hat eine Veränderung stattgefunden.
    '---------------------------------------------------------------------------------------------------------------------
    Public Function CheckAndUpdateMaxTrsp(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal MaxTransponder As Integer, ByVal DoCommit As Boolean, ByRef MaxTrspChanged As Boolean) As Boolean
        ' The stored value is compared as text with CStr(MaxTransponder). If they are equal the
        ' result is True and MaxTrspChanged is left untouched.
        Dim myField As String
        Dim myWhere As String
        Dim DbError As Boolean
        Dim old_value As String
        Dim bez As String

        myField = "Max_Transponder"
        myWhere = "where DeviceNr=" & DeviceNr
        old_value = Get_Field("quadalin.Devices", myField, myWhere, DbError, False)
        If DbError Then Exit Function
        If (old_value = CStr(MaxTransponder)) Then
            CheckAndUpdateMaxTrsp = True
            Exit Function
        End If
        ' The field is updated with a journal text built from LG(188), then a device change is
        ' recorded. If either step fails the result is False, and MaxTrspChanged is set only after
        ' both succeed.
        bez = using1I(LG(188), MaxTransponder)
        If Not Update_DeviceFeldX(DeviceTyp, DeviceNr, myField, CStr(MaxTransponder), bez, bediener, DoCommit) Then Exit Function
        If Not Update_DeviceAenderung(DeviceTyp, CStr(DeviceNr), "", bediener, -1, DoCommit) Then Exit Function
        MaxTrspChanged = True
        CheckAndUpdateMaxTrsp = True
    End Function
End Module
