' Manages SPS configuration records kept in three table families, MFS, OEM and ACM, which are
' chosen from a device type code. Get_FirstFree_ConfigNr picks a configuration number and returns
' the string "null" on failure. The three Insert functions use that number to insert a row built
' from the module-level insSPS array. When the insert call sets DbInsert, they ask the user and
' then update the existing row whose Beschreibung matches insSPS(1); the OEM and ACM versions also
' write HexData. The other functions read configurations for a device, for a checkbox label or for
' a combo box, and SqlStr and SqlNum build SQL literals for the update statements.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module SPS1

#Region "Declarations SPS1"
#End Region

#Region "Code SPS1"
	
    ''' <summary>
    ''' Returns the chosen number as text. It returns "null" on a database error or when no number
    ''' is free, and "" for an unsupported type, so callers that only test for "null" go on with an
    ''' empty number. MFS numbers come from the first gap in SPS_Config. OEM and ACM numbers share
    ''' one range, 1 to MAX_SPS_OEM_ACM, across both OEM and ACM tables.
    ''' </summary>
    Private Function Get_FirstFree_ConfigNr(ByVal DeviceTyp As String) As String
		
		Dim OEM As Boolean
		Dim MFS As Boolean
		Dim ACM As Boolean
        Dim Count_Error, ReadLoopError As Boolean
        Dim i, iSpsAcm, iSpsOem, Count, ConfigNr_SAVE, NumOfFields, NumOfRows As Integer
        Dim SpsTable, SpsField, SqlExpr, SPS_o1, SpsTable_ACM, SpsField_ACM, SqlExpr_ACM As String
        Dim FIELDS(,) As String
		
        ' Only "12" counts as MFS here; Get_SPS_IO_Desc also accepts "14".
        MFS = (DeviceTyp = "12")
		OEM = (DeviceTyp = "15")
		Select Case DeviceTyp
			Case "32", "34", "36", "3C", "3E", "3F"
				ACM = True
		End Select
		If Not (OEM Or ACM Or MFS) Then
            BeepX()
			Return ""
		End If
		
		If MFS Then
            SpsTable = "quadalin.SPS_Config"
			SpsField = "SPS_ConfigNr"
            SPS_o1 = ""
            SqlExpr = "order by SPS_ConfigNr"

            ' The row count sizes the read buffer; if counting fails, nothing is read.
            Count = Get_Count(SpsTable, "", 1, Count_Error)
            If Count_Error Then
                Get_FirstFree_ConfigNr = "null"
                Exit Function
            End If
            NumOfFields = 1
            ' Rows are read into 1-based indices, column 1 holding SPS_ConfigNr in ascending order
            ' because of the order-by clause.
            ReDim FIELDS(Count, NumOfFields)
            NumOfRows = 0
            ReadLoopError = False
            If Not ReadXRowsXFields(SpsTable, SpsField, SPS_o1, SqlExpr, NumOfFields, Count, FIELDS, 100, NumOfRows, ReadLoopError, 0, 0) Then
                Erase FIELDS
                Get_FirstFree_ConfigNr = "null"
            Else
                ' With no rows the first number is "1".
                Select Case NumOfRows
                    Case 0
                        Erase FIELDS
                        Get_FirstFree_ConfigNr = "1"
                    Case Else
                        ' ConfigNr_SAVE starts at 0 and advances by one per row, so it equals i.
                        ' The first row whose number exceeds its position marks a gap: for numbers
                        ' 1, 2, 4 the third row holds 4, which is greater than 3, so "3" is
                        ' returned.
                        For i = 1 To NumOfRows
                            incrI(ConfigNr_SAVE, 1)
                            If valI(FIELDS(i, 1)) > ConfigNr_SAVE Then
                                Get_FirstFree_ConfigNr = CStr(ConfigNr_SAVE)
                                Exit Function
                            End If
                        Next i
                        ' No gap was found, so the result is one past the highest number: for 1,
                        ' 2, 3 it is "4".
                        Get_FirstFree_ConfigNr = CStr(valI(FIELDS(NumOfRows, 1)) + 1)
                        Erase FIELDS
                End Select
            End If

        Else
            SpsTable = "quadalin.SPS_Config_OEM"
            SpsField = "SPS_ConfigNr_OEM"
            SqlExpr = "where SPS_ConfigNr_OEM=#"
            SqlExpr_ACM = "where SPS_ConfigNr_ACM=#"
            SpsTable_ACM = "quadalin.SPS_Config_ACM"
            SpsField_ACM = "SPS_ConfigNr_ACM"
            ' Each candidate is looked up in both the OEM and the ACM table, so OEM and ACM
            ' configurations never receive the same number from this search.
            For i = 1 To MAX_SPS_OEM_ACM
                SPS_o1 = using1I(SqlExpr, i)
                iSpsOem = Get_Result(SpsTable, SpsField, SPS_o1, Count_Error)
                If Count_Error Then
                    Get_FirstFree_ConfigNr = "null"
                    Exit Function
                End If
                SPS_o1 = using1I(SqlExpr_ACM, i)
                iSpsAcm = Get_Result(SpsTable_ACM, SpsField_ACM, SPS_o1, Count_Error)
                If Count_Error Then
                    Get_FirstFree_ConfigNr = "null"
                    Exit Function
                End If
                ' A number is free only when the lookup returns 0 in both tables; the loop then
                ' leaves with i at that number.
                If iSpsOem = 0 And iSpsAcm = 0 Then
                    Exit For
                End If
            Next i
            ' If the loop ran to the end, i is MAX_SPS_OEM_ACM + 1, which means every number is
            ' taken; the user sees a warning and the caller gets "null".
            If i > MAX_SPS_OEM_ACM Then
                SqlExpr = LG(212) & " > " & CStr(MAX_SPS_OEM_ACM) & vbCrLf
                SqlExpr = SqlExpr & LG(1262)
                MsgBox1(SqlExpr, MsgBoxStyle.Exclamation, "")
                Get_FirstFree_ConfigNr = "null"
            Else
                Get_FirstFree_ConfigNr = CStr(i)
            End If

        End If

    End Function

    ''' <summary>
    ''' Picks the assignment table for the device family and returns the configuration number stored
    ''' for DeviceNr in it.
    ''' </summary>
    Function Get_SPS_ConfigNr(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        '-------------------------------------------------------------
        '   holt SPS_ConfigNr aus Konfiguration
        '
        '   IN  : DeviceTyp & DeviceNr
        '   OUT : DbError
        '
        '   Returnwert : SPS_ConfigNr
        '-------------------------------------------------------------
        Dim MFS, OEM, ACM As Boolean
        Dim SpsTable, SpsField, SqlExpr As String

        MFS = (DeviceTyp = "12")
        OEM = (DeviceTyp = "15")
        Select Case DeviceTyp
            Case "32", "34", "36", "3C", "3E", "3F"
                ACM = True
        End Select
        ' For an unsupported type the function returns 0 and leaves DbError as the caller passed
        ' it.
        If Not (OEM Or ACM Or MFS) Then
            BeepX()
            Exit Function
        End If
        If OEM Then
            SpsTable = "quadalin.OEM_SPS_Zuordnung"
            SpsField = "SPS_ConfigNr_OEM"
        ElseIf ACM Then
            SpsTable = "quadalin.ACM_SPS_Zuordnung"
            SpsField = "SPS_ConfigNr_ACM"
        Else
            SpsTable = "quadalin.MFS_SPS_Zuordnung"
            SpsField = "SPS_ConfigNr"
        End If
        SqlExpr = "where DeviceNr=" & CStr(DeviceNr)

        Get_SPS_ConfigNr = Get_Result(SpsTable, SpsField, SqlExpr, DbError)

    End Function

    ''' <summary>
    ''' Builds a checkbox label for one input or output of a configuration. idx counts inputs first
    ''' and then outputs, and status picks one half of a text written as "x/y". If there is no
    ''' stored text, the fallback is E/A or I/O plus the number; a returned "" means an unsupported
    ''' type, an idx out of range or a database error.
    ''' </summary>
    Function Get_SPS_IO_Desc(ByVal DeviceTyp As String, ByVal SPS_ConfigNr As Integer, ByVal idx As Integer, ByVal status As Integer) As String
        '-------------------------------------------------------------
        '   holt SPS-IO_Desc aus Konfiguration für CheckBox
        '   <DeviceTyp> : ges.
        '   <ParmEntry> : <SPS_ConfigNr> & <idx> : 1=E1, 2=E2 ..
        '-------------------------------------------------------------
        Dim MFS, OEM, ACM As Boolean
        Dim i As Integer
        Dim TSPS, REC, TAB As String
        Dim FLD, SqlExpr, Beschreibung, Ergebnis As String
        Dim DbError As Boolean

        Get_SPS_IO_Desc = ""

        ' This function treats "14" as MFS as well as "12".
        MFS = DeviceTyp = "12" Or DeviceTyp = "14"
        OEM = (DeviceTyp = "15")
        Select Case DeviceTyp
            Case "32", "34", "36", "3C", "3E", "3F"
                ACM = True
        End Select
        If Not (OEM Or ACM Or MFS) Then
            BeepX()
            Exit Function
        End If

        '--- Element
        If OEM Then
            Select Case idx
                Case 1, 2
                    REC = "E" & CStr(idx)
                    TAB = "E_Beschreibung"
                    If xLG_DB = 1 Then
                        Ergebnis = REC
                    Else
                        Ergebnis = "I" & CStr(idx)
                    End If
                Case 3, 4
                    ' Outputs are renumbered from 1, so for OEM idx 3 becomes A1. The renumbered
                    ' idx also selects the slot in the description column below.
                    idx = idx - 2
                    REC = "A" & CStr(idx)
                    TAB = "A_Beschreibung"
                    If xLG_DB = 1 Then
                        Ergebnis = REC
                    Else
                        Ergebnis = "O" & CStr(idx)
                    End If
                Case Else
                    Exit Function
            End Select
            TSPS = "quadalin.SPS_Config_OEM"
            SqlExpr = "where SPS_ConfigNr_OEM=" & CStr(SPS_ConfigNr)
        ElseIf ACM Then
            'idx   1   2   3
            'Eing. 1   2
            'Ausg.         3
            Select Case idx
                Case 1, 2
                    REC = "E" & CStr(idx)
                    TAB = "E_Beschreibung"
                    If xLG_DB = 1 Then
                        Ergebnis = REC
                    Else
                        Ergebnis = "I" & CStr(idx)
                    End If
                Case 3
                    idx = idx - 2
                    REC = "A" & CStr(idx)
                    TAB = "A_Beschreibung"
                    If xLG_DB = 1 Then
                        Ergebnis = REC
                    Else
                        Ergebnis = "O" & CStr(idx)
                    End If
                Case Else
                    Exit Function
            End Select
            TSPS = "quadalin.SPS_Config_ACM"
            SqlExpr = "where SPS_ConfigNr_ACM=" & CStr(SPS_ConfigNr)
        Else
            'idx   1   2   3   4   5   6   7   8
            'Eing. 1   2   3   4
            'Ausg.                 5   6   7   8
            Select Case idx
                Case 1, 2, 3, 4
                    REC = "E" & CStr(idx)
                    ' MFS keeps one column per signal, such as E3_Beschreibung; OEM and ACM keep
                    ' all inputs in E_Beschreibung and all outputs in A_Beschreibung.
                    TAB = REC & "_Beschreibung"
                    If xLG_DB = 1 Then
                        Ergebnis = REC
                    Else
                        Ergebnis = "I" & CStr(idx)
                    End If
                Case 5, 6, 7, 8
                    idx = idx - 4
                    REC = "A" & CStr(idx)
                    TAB = REC & "_Beschreibung"
                    If xLG_DB = 1 Then
                        Ergebnis = REC
                    Else
                        Ergebnis = "O" & CStr(idx)
                    End If
                Case Else
                    Exit Function
            End Select
            TSPS = "quadalin.SPS_Config"
            SqlExpr = "where SPS_ConfigNr=" & CStr(SPS_ConfigNr)
        End If

        ' Configuration number 0 skips the query, so the fallback label is used.
        If SPS_ConfigNr = 0 Then
            Beschreibung = ""
        Else
            Beschreibung = Get_Field(TSPS, TAB, SqlExpr, DbError, False)
            ' A database error returns the empty result set at the start.
            If DbError Then
                Exit Function
            End If
        End If
        If Beschreibung = "" Then
            Beschreibung = Ergebnis
        Else
            '-20111227 OEM: liegen die Beschreibungen in der SPS_Config zeilenweise vor
            '          zeilenweise heraussuchen
            If OEM Or ACM Then
                ' OEM and ACM columns hold fixed-width slots of DESCLEN characters. For OEM idx 4
                ' (A2) the text is read from position DESCLEN+1, trailing blanks are dropped, and
                ' an empty slot falls back to the default label.
                FLD = RTrim(Mid(Beschreibung, (idx - 1) * DESCLEN + 1, DESCLEN))
                If FLD = "" Then
                    Beschreibung = Ergebnis
                Else
                    Beschreibung = FLD
                End If
            End If
            'state switch
            i = InStr(Beschreibung, "/")
            If i > 0 Then
                If status Then
                    ' When the slash is the first character, status is nonzero and the text falls
                    ' through, so the whole text gets the suffix.
                    If i > 1 Then
                        Get_SPS_IO_Desc = Mid(Beschreibung, 1, i - 1)
                        Exit Function
                    End If
                Else
                    If i < Len(Beschreibung) Then
                        Get_SPS_IO_Desc = Mid(Beschreibung, i + 1)
                        Exit Function
                    End If
                    ' A trailing slash with status 0 keeps the part before it, so "Auf/" gives
                    ' "Auf -> 0".
                    Beschreibung = Mid(Beschreibung, 1, i - 1)
                End If
            End If
        End If
        ' The suffix is added to fallback labels and to texts without a usable split: for example
        ' "E1 -> 1".
        Get_SPS_IO_Desc = Beschreibung & " -> " & CStr(status)

    End Function

    ''' <summary>
    ''' Fills cb with the configurations of the device's family, each shown as its number padded to
    ''' width 4 plus its description, with the number kept as ItemData. The entry equal to
    ''' xSPS_ConfigNr is selected, and xSPS_ConfigNr is written back as the selected number or 0. It
    ''' returns False for an unsupported type, on an error or when there are no rows.
    ''' </summary>
    Function Get_SPS_Config_cb(ByVal DeviceTyp As String, ByRef xSPS_ConfigNr As Integer, ByVal cb As Windows.Forms.ComboBox) As Boolean
        Dim DbE, MFS, OEM, SPS_S0, SPS_S2, SPS_S3 As Boolean
        Dim i, idxOK As Integer
        Dim SpsTable, SpsField, SpsField2 As String
        Dim Fields(,) As String
        Dim NumOfFields, m, NumOfRows As Integer
        Dim ReadLoopError, Found As Boolean
        Dim SqlExpr As String

        '--- Initialisierung
        Get_SPS_Config_cb = False

        MFS = (DeviceTyp = "12")
        OEM = (DeviceTyp = "15")
        SPS_S0 = (DeviceTyp = "32")
        SPS_S2 = (DeviceTyp = "34")
        ' ACM types are split by their SPS_S1 value: "32" lists rows with 0, "34" rows with 2, and
        ' the other four types rows with 3.
        Select Case DeviceTyp
            Case "36", "3C", "3E", "3F"
                SPS_S3 = True
        End Select
        If Not (MFS Or OEM Or SPS_S0 Or SPS_S2 Or SPS_S3) Then
            BeepX()
            Exit Function
        End If

        ' Clearing the items also clears the selection, so the check after the loop sees -1 unless
        ' a matching entry was found.
        If cb.Items.Count > 0 Then cb.Items.Clear()
        If OEM Then
            SpsTable = "quadalin.SPS_Config_OEM"
            SpsField = "SPS_ConfigNr_OEM,Beschreibung"
            SpsField2 = ""
            SqlExpr = "order by SPS_ConfigNr_OEM"
        ElseIf SPS_S0 Then
            SpsTable = "quadalin.SPS_Config_ACM"
            SpsField = "SPS_ConfigNr_ACM,Beschreibung"
            SpsField2 = "where SPS_S1=0"
            SqlExpr = "order by SPS_ConfigNr_ACM"
        ElseIf SPS_S2 Then
            SpsTable = "quadalin.SPS_Config_ACM"
            SpsField = "SPS_ConfigNr_ACM,Beschreibung"
            SpsField2 = "where SPS_S1=2"
            SqlExpr = "order by SPS_ConfigNr_ACM"
        ElseIf SPS_S3 Then
            SpsTable = "quadalin.SPS_Config_ACM"
            SpsField = "SPS_ConfigNr_ACM,Beschreibung"
            SpsField2 = "where SPS_S1=3"
            SqlExpr = "order by SPS_ConfigNr_ACM"
        Else
            SpsTable = "quadalin.SPS_Config"
            SpsField = "SPS_ConfigNr,Beschreibung"
            SpsField2 = ""
            SqlExpr = "order by SPS_ConfigNr"
        End If
        NumOfFields = 2
        ' The count uses the same SPS_S1 filter as the read; when there are no rows the function
        ' returns False with cb already cleared and xSPS_ConfigNr unchanged.
        m = Get_Count(SpsTable, SpsField2, 0, DbE)
        If DbE Or m = 0 Then Exit Function

        ReDim Fields(m, NumOfFields)

        NumOfRows = 0
        ReadLoopError = False
        If Not ReadXRowsXFields(SpsTable, SpsField, SpsField2, SqlExpr, NumOfFields, m, Fields, 100, NumOfRows, ReadLoopError, 0, 0) Then
            Erase Fields
            Exit Function
        End If
        For i = 1 To NumOfRows
            ' m is reused here, so from this point it holds the configuration number of the
            ' current row rather than the row count.
            m = valI(Fields(i, 1))
            idxOK = cb.Items.Add(Format2(strSpace(m, 4), Fields(i, 2)))
            VB6.SetItemData(cb, idxOK, m)
            ' If several rows carry the same number, the last one stays selected.
            If m = xSPS_ConfigNr Then
                cb.SelectedIndex = idxOK
                Found = True
            End If
        Next i
        Erase Fields

        '--- Index ermitteln
        If cb.SelectedIndex >= 0 Then
            xSPS_ConfigNr = VB6.GetItemData(cb, cb.SelectedIndex)
        Else
            xSPS_ConfigNr = 0
        End If
        Get_SPS_Config_cb = True

    End Function

    ''' <summary>
    ''' Inserts insSPS into SPS_Config_ACM under the next free shared number. If the insert sets
    ''' DbInsert, the row with the same description is found instead; the function stops if its
    ''' SPS_S1 type differs, otherwise it asks for confirmation and overwrites that row. HexData is
    ''' then written to the row in use, and SPS_ConfigNr receives its number.
    ''' </summary>
    Public Function Insert_SPS_Config_ACM(ByVal DeviceTyp As String, ByRef SPS_ConfigNr As Integer, ByVal EepData As String) As Boolean
        '-------------------------------------------------------------
        '   fügt neuen Eintrag in Tabelle SPS_Config_ACM ein
        '-------------------------------------------------------------
        Dim i As Integer
        Dim DbUpdate, DbInsert, DbError As Boolean
        Dim TSPS, tInsert, tUpdate, SqlExpr, SqlStmt, SpsDesc, ConfigNr, SpsZZ1 As String

        Insert_SPS_Config_ACM = False

        'erster freier Eintrag
        ConfigNr = Get_FirstFree_ConfigNr(DeviceTyp)
        If ConfigNr = "null" Then Exit Function

        TSPS = "quadalin.SPS_Config_ACM"

        '--- Table SPS_Config -> ACM
        tInsert = ConfigNr & ","         '  1.SPS_ConfigNr_ACM
        ' The values are positional, so insSPS(1..22) must follow the column order of the table,
        ' between the number and the two trailing change columns. Empty entries become null.
        For i = 1 To 22
            If insSPS(i) = "" Then
                tInsert = tInsert & "null,"
            Else
                tInsert = tInsert & AddHk(insSPS(i)) & ","
            End If
        Next i
        tInsert = tInsert _
                & "now(*)," _
                & AddHk(bediener)
        SqlStmt = using2S("insert into # values(#)", TSPS, tInsert)     'Befehle: inserte in..
        SpsDesc = insSPS(1)
        ' If the insert call fails, the function returns False and HexData is not written.
        If Not SQL_ExecInsertStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, -196, DbInsert, bediener, device.DeviceMndt, True) Then
            Exit Function
        End If

        If DbInsert Then
            '--- ggf Update
            SqlExpr = "where Beschreibung='" & SqlStr(insSPS(1)) & "'"
            ' From here on ConfigNr names the existing row found by description, so the update,
            ' the HexData write and the returned number all refer to that row and not to the free
            ' number.
            ConfigNr = Get_Field(TSPS, "SPS_ConfigNr_ACM", SqlExpr, DbError, False)
            If DbError Then Exit Function
            SqlExpr = "where SPS_ConfigNr_ACM=" & ConfigNr
            SpsZZ1 = Get_Field(TSPS, "SPS_S1", SqlExpr, DbError, False)
            If DbError Then Exit Function
            ' The SPS_S1 value of the existing row must match the new one. If it does not, the
            ' message names the existing device type through xDeviceTypen and the function returns
            ' False without changing anything.
            If SpsZZ1 <> insSPS(SPS_ZZ_OFS_ACM) Then
                tInsert = using1S(LG(347), insSPS(1)) & vbCrLf
                Select Case SpsZZ1
                    Case "0"
                        tInsert = tInsert & " -> " & xDeviceTypen(50)
                    Case "2"
                        tInsert = tInsert & " -> " & xDeviceTypen(52)
                    Case "3"
                        tInsert = tInsert & " -> " & xDeviceTypen(54)
                    Case Else
                        tInsert = tInsert & " -> <!><!><!>"
                End Select
                MsgBox1(tInsert, MsgBoxStyle.Exclamation, "")
                Exit Function
            End If
            tInsert = using1S(LG(347), insSPS(1)) & vbCrLf
            tInsert = tInsert & LG(348)
            ' DefaultButton2 makes No the default choice; any answer other than Yes returns False
            ' and leaves the existing row as it was.
            If MsgBox1(tInsert, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                Exit Function
            End If
            tUpdate = "set Beschreibung='" & SqlStr(insSPS(1))
            tUpdate = tUpdate & "',E_Beschreibung='" & SqlStr(insSPS(2))
            tUpdate = tUpdate & "',A_Beschreibung='" & SqlStr(insSPS(3))
            tUpdate = tUpdate & "',Z66='" & SqlStr(insSPS(4))
            tUpdate = tUpdate & "',Z1_Edit='" & SqlStr(insSPS(6))
            tUpdate = tUpdate & "',Z2_Edit='" & SqlStr(insSPS(7))
            tUpdate = tUpdate & "',Z3_Edit='" & SqlStr(insSPS(8))
            tUpdate = tUpdate & "',Z4_Edit='" & SqlStr(insSPS(9))
            tUpdate = tUpdate & "',Z1_Beschreibung='" & SqlStr(insSPS(10))
            tUpdate = tUpdate & "',Z2_Beschreibung='" & SqlStr(insSPS(11))
            tUpdate = tUpdate & "',Z3_Beschreibung='" & SqlStr(insSPS(12))
            tUpdate = tUpdate & "',Z4_Beschreibung='" & SqlStr(insSPS(13))
            ' Numeric columns go through SqlNum, so empty entries become null and text that does
            ' not parse as a number is written as a quoted string.
            tUpdate = tUpdate & "',ExternalReaders=" & SqlNum(insSPS(14))
            tUpdate = tUpdate & ",SPS_S1=" & SqlNum(insSPS(SPS_ZZ_OFS_ACM))
            tUpdate = tUpdate & ",SPS_S2=" & SqlNum(insSPS(16))
            tUpdate = tUpdate & ",SPS_I1=" & SqlNum(insSPS(SPS_ZZ_OFS_MFS))
            tUpdate = tUpdate & ",SPS_I2=" & SqlNum(insSPS(18))
            tUpdate = tUpdate & ",SPS_C1=" & EncloseOrNull(insSPS(19))
            tUpdate = tUpdate & ",SPS_C2=" & EncloseOrNull(insSPS(20))
            tUpdate = tUpdate & ",SPS_C3=" & EncloseOrNull(insSPS(21))
            tUpdate = tUpdate & ",SPS_C4=" & EncloseOrNull(insSPS(22))
            tUpdate = tUpdate _
                    & ",LetzteAenderung_am=now(*)" _
                    & ",LetzteAenderung_von='" & SqlStr(bediener) & "'"
            SqlExpr = "where SPS_ConfigNr_ACM=" & ConfigNr
            SqlStmt = "update " _
                    & TSPS & " " _
                    & tUpdate & " " _
                    & SqlExpr
            If Not SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, 0, DbUpdate, bediener, device.DeviceMndt, True) Then
                Exit Function
            End If
        End If

        '--- Update EEP
        tUpdate = "set HexData='" & SqlStr(EepData) & "'"
        ' The HexData update runs both for a freshly inserted row and for a row that was just
        ' overwritten.
        SqlExpr = "where SPS_ConfigNr_ACM=" & ConfigNr
        SqlStmt = "update " _
                & TSPS & " " _
                & tUpdate & " " _
                & SqlExpr
        If Not SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, 0, DbUpdate, bediener, device.DeviceMndt, True) Then
            Exit Function
        End If

        ' SPS_ConfigNr is set only on full success; on every earlier exit the caller's value stays
        ' unchanged.
        SPS_ConfigNr = valI(ConfigNr)
        Insert_SPS_Config_ACM = True

    End Function

    ''' <summary>
    ''' Works like the ACM insert but without the SPS_S1 type check. Every value is quoted, so empty
    ''' entries are stored as empty strings rather than null. Confirmation is asked before the
    ''' existing row is looked up.
    ''' </summary>
    Public Function Insert_SPS_Config_OEM(ByRef SPS_ConfigNr As Integer, ByVal EepData As String) As Boolean
        '-------------------------------------------------------------
        '   fügt neuen Eintrag in Tabelle SPS_Config_OEM ein
        '-------------------------------------------------------------
        Dim i As Integer
        Dim DbUpdate, DbInsert, DbError As Boolean
        Dim TSPS, SqlExpr, tInsert, tUpdate, SqlStmt, SpsDesc, ConfigNr As String

        Insert_SPS_Config_OEM = False

        'OEM: erster freier Eintrag
        ConfigNr = Get_FirstFree_ConfigNr("15")
        If ConfigNr = "null" Then Exit Function

        tInsert = ConfigNr & ","         '  1.SPS_ConfigNr_OEM
        ' Only insSPS(1..21) are used for OEM rows.
        For i = 1 To 21
            tInsert = tInsert & "'" & SqlStr(insSPS(i)) & "',"
        Next i
        '--- Table SPS_Config OEM
        tInsert = tInsert _
                & "now(*)," _
                & AddHk(bediener)
        TSPS = "quadalin.SPS_Config_OEM"
        SqlStmt = using2S("insert into # values(#)", TSPS, tInsert)     'Befehle: inserte in..
        SpsDesc = insSPS(1)
        If Not SQL_ExecInsertStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, -196, DbInsert, bediener, device.DeviceMndt, True) Then
            Exit Function
        End If

        ' Declining the prompt returns False before the lookup, so ConfigNr still holds the free
        ' number but nothing further is written.
        If DbInsert Then
            tInsert = using1S(LG(347), insSPS(1)) & vbCrLf
            tInsert = tInsert & LG(348)
            If MsgBox1(tInsert, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                Exit Function
            End If
            SqlExpr = "where Beschreibung='" & SqlStr(insSPS(1)) & "'"
            ConfigNr = Get_Field(TSPS, "SPS_ConfigNr_OEM", SqlExpr, DbError, False)
            If DbError Then Exit Function
            tUpdate = "set Beschreibung='" & SqlStr(insSPS(1))
            tUpdate = tUpdate & "',E_Beschreibung='" & SqlStr(insSPS(2))
            tUpdate = tUpdate & "',A_Beschreibung='" & SqlStr(insSPS(3))
            tUpdate = tUpdate & "',ZeitzonenNr='" & SqlStr(insSPS(4))
            tUpdate = tUpdate & "',Z1='" & SqlStr(insSPS(5))
            tUpdate = tUpdate & "',Z2='" & SqlStr(insSPS(6))
            tUpdate = tUpdate & "',Z3='" & SqlStr(insSPS(7))
            tUpdate = tUpdate & "',Z4='" & SqlStr(insSPS(8))
            tUpdate = tUpdate & "',Z1_Edit_Ok='" & SqlStr(insSPS(10))
            tUpdate = tUpdate & "',Z2_Edit_Ok='" & SqlStr(insSPS(11))
            tUpdate = tUpdate & "',Z3_Edit_Ok='" & SqlStr(insSPS(12))
            tUpdate = tUpdate & "',Z4_Edit_Ok='" & SqlStr(insSPS(13))
            tUpdate = tUpdate & "',Z1_Beschreibung='" & SqlStr(insSPS(14))
            tUpdate = tUpdate & "',Z2_Beschreibung='" & SqlStr(insSPS(SPS_ZZ_OFS_ACM))
            tUpdate = tUpdate & "',Z3_Beschreibung='" & SqlStr(insSPS(16))
            tUpdate = tUpdate & "',Z4_Beschreibung='" & SqlStr(insSPS(SPS_ZZ_OFS_MFS))
            tUpdate = tUpdate & "',ZM_Eingaenge='" & SqlStr(insSPS(18))
            tUpdate = tUpdate & "',ZM_Ausgaenge='" & SqlStr(insSPS(19))
            tUpdate = tUpdate & "',SPS_I1='" & SqlStr(insSPS(20))
            tUpdate = tUpdate & "',SPS_I2='" & SqlStr(insSPS(21))
            tUpdate = tUpdate _
                    & "',LetzteAenderung_am=now(*)" _
                    & ",LetzteAenderung_von='" & SqlStr(bediener) & "'"
            SqlExpr = "where SPS_ConfigNr_OEM=" & ConfigNr
            SqlStmt = "update " _
                    & TSPS & " " _
                    & tUpdate & " " _
                    & SqlExpr
            If Not SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, 0, DbUpdate, bediener, device.DeviceMndt, True) Then
                Exit Function
            End If
        End If

        '--- Update SPS_Data
        tUpdate = "set HexData='" & SqlStr(EepData) & "'"
        ' HexData goes to whichever row ConfigNr names at this point: the new row or the existing
        ' one that was confirmed.
        SqlExpr = "where SPS_ConfigNr_OEM=" & ConfigNr
        SqlStmt = "update " _
                & TSPS & " " _
                & tUpdate & " " _
                & SqlExpr
        If Not SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, 0, DbUpdate, bediener, device.DeviceMndt, True) Then
            Exit Function
        End If

        SPS_ConfigNr = valI(ConfigNr)
        Insert_SPS_Config_OEM = True

    End Function

    ''' <summary>
    ''' Inserts insSPS(1..22) into SPS_Config under the first free MFS number. On DbInsert it
    ''' confirms and then overwrites the row with the same description. No HexData is written for
    ''' MFS.
    ''' </summary>
    Public Function Insert_SPS_Config_MFS(ByRef SPS_ConfigNr As Integer) As Boolean
        '-------------------------------------------------------------
        '   fügt neuen Eintrag in Tabelle SPS_Config_MFS ein
        '-------------------------------------------------------------
        Dim i As Integer
        Dim DbUpdate, DbInsert, DbError As Boolean
        Dim TSPS, tInsert, tUpdate, SqlStmt, SqlExpr, SpsDesc, ConfigNr As String

        Insert_SPS_Config_MFS = False

        'MFS: erster freier Eintrag
        ConfigNr = Get_FirstFree_ConfigNr("12")
        If ConfigNr = "null" Then Exit Function

        tInsert = ConfigNr & ","         '  1.SPS_ConfigNr
        For i = 1 To 22
            tInsert = tInsert & "'" & SqlStr(insSPS(i)) & "',"
        Next i
        '--- Table SPS_Config -> MFS
        tInsert = tInsert _
                & "now(*)," _
                & AddHk(bediener)
        TSPS = "quadalin.SPS_Config"
        SqlStmt = using2S("insert into # values(#)", TSPS, tInsert)     'Befehle: inserte in..
        SpsDesc = insSPS(1)
        If Not SQL_ExecInsertStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, -196, DbInsert, bediener, device.DeviceMndt, True) Then
            Exit Function
        End If

        ' When DbInsert is not set, the confirmation and update are skipped and the freshly chosen
        ' number is returned.
        If Not DbInsert Then GoTo Insert_MFS_Config2
        tInsert = using1S(LG(347), insSPS(1)) & vbCrLf
        tInsert = tInsert & LG(348)
        If MsgBox1(tInsert, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
            Exit Function
        End If

        SqlExpr = "where Beschreibung='" & SqlStr(insSPS(1)) & "'"
        ' ConfigNr switches to the existing row's number, which is what the caller receives.
        ConfigNr = Get_Field(TSPS, "SPS_ConfigNr", SqlExpr, DbError, False)
        If DbError Then Exit Function
        tUpdate = "set Beschreibung='" & SqlStr(insSPS(1))
        tUpdate = tUpdate & "',E1_Beschreibung='" & SqlStr(insSPS(2))
        tUpdate = tUpdate & "',E2_Beschreibung='" & SqlStr(insSPS(3))
        tUpdate = tUpdate & "',E3_Beschreibung='" & SqlStr(insSPS(4))
        tUpdate = tUpdate & "',E4_Beschreibung='" & SqlStr(insSPS(5))
        tUpdate = tUpdate & "',A1_Beschreibung='" & SqlStr(insSPS(6))
        tUpdate = tUpdate & "',A2_Beschreibung='" & SqlStr(insSPS(7))
        tUpdate = tUpdate & "',A3_Beschreibung='" & SqlStr(insSPS(8))
        tUpdate = tUpdate & "',A4_Beschreibung='" & SqlStr(insSPS(9))
        tUpdate = tUpdate & "',TAB_VZ='" & SqlStr(insSPS(10))
        tUpdate = tUpdate & "',TAB_UND='" & SqlStr(insSPS(11))
        tUpdate = tUpdate & "',TAB_UNDINV='" & SqlStr(insSPS(12))
        tUpdate = tUpdate & "',TAB_ODER='" & SqlStr(insSPS(13))
        tUpdate = tUpdate & "',TAB_ODERINV='" & SqlStr(insSPS(14))
        tUpdate = tUpdate & "',Z1_Edit_Ok='" & SqlStr(insSPS(SPS_ZZ_OFS_ACM))
        tUpdate = tUpdate & "',Z2_Edit_Ok='" & SqlStr(insSPS(16))
        tUpdate = tUpdate & "',Z3_Edit_Ok='" & SqlStr(insSPS(SPS_ZZ_OFS_MFS))
        tUpdate = tUpdate & "',Z4_Edit_Ok='" & SqlStr(insSPS(18))
        tUpdate = tUpdate & "',Z1_Beschreibung='" & SqlStr(insSPS(19))
        tUpdate = tUpdate & "',Z2_Beschreibung='" & SqlStr(insSPS(20))
        tUpdate = tUpdate & "',Z3_Beschreibung='" & SqlStr(insSPS(21))
        tUpdate = tUpdate & "',Z4_Beschreibung='" & SqlStr(insSPS(22))

        tUpdate = tUpdate _
                & "',LetzteAenderung_am=now(*)" _
                & ",LetzteAenderung_von='" & SqlStr(bediener) & "'"

        SqlExpr = "where SPS_ConfigNr=" & ConfigNr
        SqlStmt = "update " _
                & TSPS & " " _
                & tUpdate & " " _
                & SqlExpr
        If Not SQL_ExecUpdateStatement(TBL_SPSCONFIG, "", SpsDesc, SqlStmt, 0, DbUpdate, bediener, device.DeviceMndt, True) Then
            Exit Function
        End If

' Both the plain insert path and the confirmed update path end here with success.
Insert_MFS_Config2:

        SPS_ConfigNr = valI(ConfigNr)
        Insert_SPS_Config_MFS = True

    End Function

    ''' <summary>
    ''' Doubling single quotes keeps a value inside its SQL string literal: O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlStr(ByVal Value As String) As String
        '--- Hochkomma für SQL-Literal verdoppeln
        SqlStr = Replace(Value, "'", "''")
    End Function

    ''' <summary>
    ''' Returns a bare integer when the text parses as one, "null" for empty text and a quoted
    ''' string otherwise.
    ''' </summary>
    Private Function SqlNum(ByVal Value As String) As String
        '--- numerisches SQL-Literal; sonstige Werte als Zeichenkette
        Dim n As Long
        ' In VB, Nothing compares equal to "", so a Nothing value also yields "null".
        If Value = "" Then Return "null"
        ' Invariant culture with integer style accepts a sign and surrounding blanks: " -7 " gives
        ' -7, while "4x" or "1.5" end up quoted as strings.
        If Long.TryParse(Value.Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, n) Then
            Return n.ToString(Globalization.CultureInfo.InvariantCulture)
        End If
        Return "'" & SqlStr(Value) & "'"
    End Function

#End Region

End Module
