Option Strict Off
Option Explicit On
Partial Module STAMM1

    Public Function Prepare_DeviceTransponder(ByVal IsPdaProg As Boolean, ByVal ArrayIndex As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByRef found As Integer) As Boolean
        Dim err As Boolean
        Dim nTrsMax As Integer
        Dim TransponderTyp As Boolean
        Dim err2 As Boolean
        Dim n0 As Integer
        Dim xDeviceDesc As String = ""
        Dim yDeviceNrDesc As String
        Dim DeviceTyp As String = ""
        Dim t0 As Double
        Dim t1 As Double
        Dim sHex As String
        Dim i As Integer
        Dim ss As String
        Dim nFields As Integer
        Dim dvrCount1 As Integer
        Dim maxCount As Integer
        Dim DataG(,) As String
        Dim iCount As Integer
        Dim sFields As String
        Dim sOrder As String
        Dim Ss1 As String
        Dim Ss2 As String
        Dim bZzNr As Byte
        Dim nSNr As Integer
        Dim bTTyp As Byte
        Dim iSBytes As Integer
        Dim iStI1 As Integer
        Dim bS1 As Byte

        found = 0
        sFields = "count(*)"
        Ss1 = WhereDeviceNr(DeviceNr)
        If StammNr <> 0 Then
            dvrCount1 = 1
            Ss1 = Ss1 + " and StammNr=" + CStr(StammNr)
        Else
            dvrCount1 = Get_Result("quadalin.Device_Rechte", sFields, Ss1, err)
            If err Then
                GoTo ExitFunction
            End If
            dvrCount1 = MaxI(dvrCount1, 1)
        End If
        DeviceTyp = Get_DeviceTyp(CStr(DeviceNr), err)
        If err Then
            GoTo ExitFunction
        End If
        maxCount = -1
        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            Select Case DeviceTyp
                Case "20", "40", "42"
                Case "21", "22", "36", "3F", "41", "49", "4B", "4D", "4F"
                    Ss1 = Ss1 + " and (ST_S2 is null)"
                    dvrCount1 = Get_Result("quadalin.VDevice_Rechte", sFields, Ss1, err)
                    If err Then GoTo ExitFunction
                    dvrCount1 = MaxI(dvrCount1, 1)
                    If DeviceTyp = "3F" Then
                        maxCount = MAX_CARDREAD_ITEMS
                    Else
                        maxCount = 300
                    End If
            End Select
        End If
        If maxCount = -1 Then
            maxCount = Get_MaxTransponder_Device(DeviceNr, nTrsMax, err)
            If err Then GoTo ExitFunction
        End If
        If dvrCount1 > maxCount Then
            xDeviceDesc = Get_DeviceDesc(CStr(DeviceNr), err)
            If err Then GoTo ExitFunction
            yDeviceNrDesc = Format2(CStr(DeviceNr), xDeviceDesc)
            ss = using1S(LG(577), yDeviceNrDesc) + vbCrLf & vbCrLf
            ss = ss + using1I(LG(392), maxCount) + vbCrLf
            ss = ss + using1I(LG(393), dvrCount1) + vbCrLf & vbCrLf
            ss = ss + LG(389) + vbCrLf
            ss = ss + LG(390) + vbCrLf & vbCrLf
            ss = ss + using1I(LG(1016), maxCount)
            MsgBoxDbg(ss, MsgBoxStyle.Exclamation, "")
            dvrCount1 = MaxI(maxCount, 1)
        End If
        If dvrCount1 > MAX_PERSON Then
            Ss2 = LG(14) + vbCrLf
            Ss2 = Ss2 + using2S(LG(578), dvrCount1, Get_LeserName20(DeviceNr)) + vbCrLf
            Ss2 = Ss2 + using1I(LG(16), MAX_PERSON)
            MsgBoxDbg(Ss2, MsgBoxStyle.Exclamation, "")
        End If
        Ss1 = Ss1 + " and gesperrt=0"
        Select Case DeviceTyp
            Case "15"
                Ss2 = AddHk("00")
                Ss2 = AddByComma1(Ss2, AddHk("01"))
                Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
            Case "20", "21", "22"
                Ss2 = AddHk("00")
                Ss2 = AddByComma1(Ss2, AddHk("01"))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_HITAG_S))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_1))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_2))
                Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
            Case "32"
                Ss2 = AddHk("00")
                Ss2 = AddByComma1(Ss2, AddHk("01"))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_HITAG_S))
                Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
            Case "34"
                Ss2 = AddHk("00")
                Ss2 = AddByComma1(Ss2, AddHk("01"))
                Ss2 = AddByComma1(Ss2, AddHk("02"))
                Ss2 = AddByComma1(Ss2, AddHk("03"))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_HITAG_S))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_1))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_2))
                Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
            Case "36", "3E", "3F"
                Ss2 = AddHk("00")
                Ss2 = AddByComma1(Ss2, AddHk("01"))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_HITAG_S))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_1))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_2))
                Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                Ss2 = AddHk("00")
                Ss2 = AddByComma1(Ss2, AddHk("01"))
                If XXX_PRO_DEISTER Then
                    Ss2 = AddByComma1(Ss2, AddHk("02"))
                    Ss2 = AddByComma1(Ss2, AddHk("03"))
                End If
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_HITAG_S))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_1))
                Ss2 = AddByComma1(Ss2, AddHk(TTYP_EM_2))
                Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
            Case Else
                If DeviceTyp = "16" Then
                    Ss1 = Ss1 + using1S(" and TransponderTyp in ('#')", TTYP_BUTLER)
                ElseIf DeviceTyp = "18" Or DeviceTyp = "3C" Then
                    Ss1 = Ss1 + using2S(" and TransponderTyp in ('#','#')", "02", "03")
                    Ss1 = Ss1 + using1S(" and left(TransponderSNr,4) = '#'", PTG_CUSTOM_DATA)
                ElseIf DeviceTyp = "14" Then
                    Ss2 = AddHk("00")
                    Ss2 = AddByComma1(Ss2, AddHk("01"))
                    Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
                Else
                    Ss2 = AddHk("00")
                    Ss2 = AddByComma1(Ss2, AddHk("01"))
                    Ss2 = AddByComma1(Ss2, AddHk("02"))
                    Ss2 = AddByComma1(Ss2, AddHk("03"))
                    Ss1 = Ss1 + using1S(" and TransponderTyp in (#)", Ss2)
                End If
                Ss1 = Ss1 + " and Gueltig_von < now(*)"
                Ss1 = Ss1 + " and Gueltig_bis > now(*)"
        End Select
        Select Case DeviceTyp
            Case "15", "16"
                TransponderTyp = True
            Case "20", "21", "22"
                TransponderTyp = True
            Case "32", "34", "36", "3E", "3F"
                TransponderTyp = True
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                TransponderTyp = True
        End Select
        If IsPdaProg Or TransponderTyp Then
            sFields = "Transpondertyp,TransponderSNr,ZeitzonenNr,ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
            nFields = 8
        Else
            sFields = "Transpondertyp,TransponderSNr,ZeitzonenNr"
            nFields = 3
        End If
        sOrder = "order by TransponderTyp, TransponderSNr"
        ReDim DataG(dvrCount1, nFields)
        If Not ReadXRowsXFields("quadalin.VDevice_Rechte", sFields, Ss1, sOrder, nFields, dvrCount1, DataG, 100, n0, err2, 0, 0) Then
            Erase DataG
            GoTo ExitFunction
        End If
        If n0 > 0 Then
            DC.dalbevio.Set_DevKeyCntBuf(ArrayIndex, n0)
            For i = 1 To n0
                bZzNr = valB(DataG(i, 3))
                If DeviceTyp = "14" Then
                    If bZzNr = 32 Then
                        bZzNr = 128
                    End If
                ElseIf IsPdaProg Or TransponderTyp Then
                    t0 = ShortDateTimeDbToDouble(DataG(i, 5))
                    t1 = ShortDateTimeDbToDouble(DataG(i, 6))
                    If DeviceTyp = "15" Then
                        Select Case DataG(i, 1)
                            Case "00"
                                Select Case DataG(i, 4)
                                    Case "0"
                                    Case CStr(N_TTYP_UNDEFINIERT)
                                    Case Else
                                        DataG(i, 4) = CStr(N_TTYP_UNDEFINIERT)
                                End Select
                            Case "01"
                                If DataG(i, 4) <> CStr(N_TTYP_UNDEFINIERT) Then
                                    DataG(i, 4) = CStr(N_TTYP_UNDEFINIERT)
                                End If
                        End Select
                    End If
                    Select Case DeviceTyp
                        Case "32", "34", "36", "3E", "3F"
                            DataG(i, 7) = "0"
                    End Select

                    If USE_FBSQL Then
                        sHex = hex0(valI(DataG(i, 8)), 8)
                        If Left(sHex, 2) = "81" Then
                            Mid(sHex, 2, 1) = "0"
                            DataG(i, 8) = valHexStrI(sHex)
                        End If
                    End If
                    Select Case DataG(i, 4)
                        Case "0"
                            bS1 = 0
                        Case "1"
                            bS1 = 1
                        Case Else
                            bS1 = N_TTYP_UNDEFINIERT
                    End Select
                    iSBytes = valHexStrI(DataG(i, 7))
                    iStI1 = valI(DataG(i, 8))
                    DC.dalbevio.Set_KeyBuf_OEM(ArrayIndex, i, bS1, t0, t1, iSBytes, iStI1)
                End If
                bTTyp = valHexStrB(DataG(i, 1))
                nSNr = valHexStrI(DataG(i, 2))
                DC.dalbevio.Set_KeyBuf(ArrayIndex, i, bTTyp, nSNr, bZzNr)
            Next i
        End If
        Erase DataG
        If IsPdaProg Then
            iCount = 20
        Else
            Select Case DeviceTyp
                Case "15"
                    iCount = 5
                Case "16"
                    iCount = N_TTYP_BUTLER
                Case "18"
                    iCount = N_TTYP_BUTLER
                Case "20", "21", "22"
                    iCount = 5
                Case "32", "34", "36", "3E", "3F"
                    iCount = 5
                Case "3C"
                    iCount = 20
                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    iCount = 5
                Case Else
                    iCount = N_TTYP_BUTLER
            End Select
        End If
        found = n0 \ iCount + Math.Abs(CInt(CBool(n0 Mod iCount <> 0)))         'Integerdivision aufgerundet
        Prepare_DeviceTransponder = True
ExitFunction:
    End Function

    Public Function Read_TransponderDesc() As Boolean
        Dim a_err As Boolean
        Dim i As Integer
        Dim nFields As Integer
        Dim iCount As Integer
        Dim b_err As Boolean
        Dim N1 As Integer
        Dim n0 As Integer
        Dim Daten(,) As String
        Dim Ss3 As String
        Dim Ss4 As String
        Dim Ss1 As String
        Dim Ss2 As String

        Ss1 = "quadalin.Transponder_Typen"
        Ss2 = ""
        iCount = Get_Count(Ss1, Ss2, 0, a_err)
        If a_err Then GoTo ExitFunction
        If iCount = 0 Then
            MsgBoxDbg(LG(794), MsgBoxStyle.Critical, "")
            GoTo ExitFunction
        End If

        Ss3 = "TransponderTyp,Beschreibung"
        Ss4 = "order by TransponderTyp"
        nFields = 2
        ReDim Daten(iCount, nFields)
        If Not ReadXRowsXFields(Ss1, Ss3, Ss2, Ss4, nFields, iCount, Daten, 100, n0, b_err, 0, 0) Then
            Erase Daten
            GoTo ExitFunction
        End If
        Array.Clear(xTransponderDesc, 0, xTransponderDesc.Length)
        For i = 1 To n0
            N1 = valHexStrI(Daten(i, 1)) + 1
            Select Case N1
                Case 1 To 4
                    xTransponderDesc(N1) = Daten(i, 2)
                Case 11
                    xTransponderDesc(5) = Daten(i, 2)
                Case 13
                    xTransponderDesc(6) = Daten(i, 2)
                Case N_TTYP_EM_2
                    xTransponderDesc(7) = Daten(i, 2)
                Case 44
                    xTransponderDesc(8) = Daten(i, 2)
                Case 256
                    xTransponderDesc(9) = Daten(i, 2)
                Case Else
                    MsgBoxDbg(using2S(LG(795), Daten(i, 1), Daten(i, 2)), MsgBoxStyle.Exclamation, "")
            End Select
        Next i
        Erase Daten
        Read_TransponderDesc = True
ExitFunction:
    End Function

    Public Function ChooseCopy(ByVal xName As String, ByRef CopyData As Boolean, ByRef CopyGrZuo As Boolean, ByRef CopyZRechte As Boolean, ByRef CopyPicUser As Boolean) As Integer
        Dim N1 As Integer
        Dim yName As String
        Dim FF As DialogResult
        Dim idx1 As Integer, idx2 As Integer, idx3 As Integer
        Dim pp As New listselF
        Dim IDX_DEFAULT As Integer

        IDX_DEFAULT = 100
        yName = RemoveShortCut(els4F.mEdit_EditMode_Copy.Text) + " ..."
        With pp
            .Icon = stammF.Icon
            .Text = yName
            .lblCount.Visible = False
            .frmSelect.Text = xName
            .cmdUnSetAll.Visible = False
            .cmdSetAll.Visible = False
            .frmSelect.Height = .frmSelect.Height - IDX_DEFAULT
            .lstSelect.Height = .lstSelect.Height - IDX_DEFAULT + 20
            .cmdOk.Top = .cmdOk.Top - IDX_DEFAULT
            .cmdEsc.Top = .cmdEsc.Top - IDX_DEFAULT
            .Height = .Height - IDX_DEFAULT
            .BackColor = ColorTranslator.FromOle(&HC0FFFF)
        End With
        With pp.lstSelect
            .Items.Add(LG(85))
            .SetItemChecked(0, True)
            If XXX_GRUPPEN Then
                .Items.Add(LG(528))
                idx1 = 1
                idx2 = 2
                idx3 = 3
                .SetItemChecked(idx1, True)
            Else
                idx2 = 1
                idx3 = 2
            End If
            .Items.Add(LG(380))
            .SetItemChecked(idx2, True)
            If CopyPicUser Then
                .Items.Add(LG(723))
                .SetItemChecked(idx3, True)
            End If
            .SelectedIndex = -1
        End With
        pp.HelpContextID = stammF.HelpContextID
        FF = pp.ShowDialog
        ELS4_FCT.DoEvents(False)
        If FF = DialogResult.OK Then
            With pp.lstSelect
                If .GetItemChecked(0) Then
                    CopyData = True
                    N1 = N1 + 1
                End If
                If XXX_GRUPPEN Then
                    If .GetItemCheckState(idx1) = CheckState.Checked Then
                        CopyGrZuo = True
                        N1 = N1 + 1
                    End If
                End If
                If .GetItemChecked(idx2) Then
                    CopyZRechte = True
                    N1 = N1 + 1
                End If
                If CopyPicUser Then
                    If .GetItemChecked(idx3) Then
                        CopyPicUser = True
                        N1 = N1 + 1
                    Else
                        CopyPicUser = False
                    End If
                End If
            End With
            pp.Unload()
            pp = Nothing
            ChooseCopy = N1
        Else
            pp.Unload()
            pp = Nothing
        End If
    End Function

End Module
