Option Strict Off
Option Explicit On

' The STAMM1 members its callers use and no file held: writing one right (Device_Rechte) in the
' form of Delete_Device_Rechte, the OEM rights update and the import totals.
Partial Module STAMM1

    ' totals of one card import over all its blocks (STAMM1.7)
    Public AnzAddedSum As Integer
    Public AnzPersUSum As Integer
    Public AnzUpdatedSum As Integer
    Public NrOfBlocksAdded As Integer
    Public keyTrspAdded As Boolean

    ''' <summary>
    ''' Gives StammNr the right on DeviceNr with time zone ZeitzonenNr. A present right is
    ''' updated only with UpdateExisting. UpdateStamm marks the record changed, SendZUCmd (the person
    ''' is valid) sends the right to the line (and writes the programming flag). InsertDone / UpdateDone tell what was
    ''' written.
    ''' </summary>
    Public Function Insert_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal ZeitzonenNr As Integer, ByVal uid As String, ByVal DeviceMndt As Integer, ByVal UpdateStamm As Boolean, ByVal UpdateExisting As Boolean, ByVal SendZUCmd As Boolean, ByVal DoCommit As Boolean, ByRef InsertDone As Boolean, ByRef UpdateDone As Boolean) As Boolean
        Dim sTable, sql, sErgStr, sWhere As String
        Dim Exists, NotFound As Boolean

        InsertDone = False : UpdateDone = False
        sTable = "quadalin.Device_Rechte"
        sErgStr = Get_KartenName20(StammNr) & " - " & DEVICE1.Get_LeserName20(DeviceNr) & " - " & ZeitzonenNr
        sql = "insert into " & sTable & " (StammNr,DeviceNr,ZeitzonenNr,LetzteAenderung_am,LetzteAenderung_von) values("
        sql = sql & StammNr & "," & DeviceNr & "," & ZeitzonenNr & ",now(*)," & AddHk(uid) & ")"
        If Not SQL_ExecInsertStatement(TBL_ZUTRITTSRECHT, "", sErgStr, sql, -193, Exists, uid, DeviceMndt, False) Then GoTo Insert_Device_Rechte_Err
        If Exists Then
            If UpdateExisting Then
                sWhere = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr & " and ZeitzonenNr<>" & ZeitzonenNr
                sql = "update " & sTable & " set ZeitzonenNr=" & ZeitzonenNr & ",LetzteAenderung_am=now(*),LetzteAenderung_von=" & AddHk(uid) & " " & sWhere
                If Not SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, "", sErgStr, sql, 100, NotFound, uid, DeviceMndt, False) Then GoTo Insert_Device_Rechte_Err
                UpdateDone = Not NotFound
            End If
        Else
            InsertDone = True
        End If

        If InsertDone Or UpdateDone Then
            If UpdateStamm Then
                If Not Update_StammAenderung(StammNr, uid, False) Then GoTo Insert_Device_Rechte_Err
            End If
            If SendZUCmd Or ELSLINE_ONLINE2 Then
                ' a person not valid or blocked (SendZUCmd False) goes to the door with time zone 0
                ' ("00"), as the line's repeat of a failed ZU sends such a person
                Send_OnlineCmd("ZU", DeviceNr, StammNr, If(SendZUCmd, CStr(ZeitzonenNr), "00"), False, 0, False)
                If SendZUCmd Then
                    If Not Write_ProgFlag(StammNr, CStr(DeviceNr), False) Then GoTo Insert_Device_Rechte_Err
                End If
            End If
        End If

        If DoCommit Then
            If Not DATABASE.Commit() Then GoTo Insert_Device_Rechte_Err
        End If
        Return True

Insert_Device_Rechte_Err:
        If DoCommit Then DATABASE.Rollback()
        Return False
    End Function

    ''' <summary>
    ''' The OEM rights of StammNr on DeviceNr, as Get_Device_Rechte_OEM reads them: with
    ''' UpdateStamm the record's ST_S1, Gueltig_von, Gueltig_bis and ST_I1 (new values), with
    ''' UpdateRights the device right's sBytes (hex). The Db values are the ones read before.
    ''' </summary>
    Public Function Update_Device_Rechte_OEM(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal tModeDb As Integer, ByVal guVonDb As Double, ByVal guBisDb As Double, ByVal sBytesStammDb As Integer, ByVal tMode As Integer, ByVal guVon As Double, ByVal guBis As Double, ByVal sBytesDevice As Integer, ByVal sBytesStamm As Integer, ByVal uid As String, ByVal DeviceMndt As Integer, ByVal UpdateStamm As Boolean, ByVal UpdateRights As Boolean, ByVal DoCommit As Boolean) As Boolean
        Dim sql, sErgStr As String
        Dim NotFound As Boolean

        sErgStr = Get_KartenName20(StammNr) & " - " & DEVICE1.Get_LeserName20(DeviceNr)
        If UpdateStamm Then
            sql = "update quadalin.Stamms set ST_S1=" & tMode
            sql = sql & ",Gueltig_von=" & DbDateOrNull(guVon)
            sql = sql & ",Gueltig_bis=" & DbDateOrNull(guBis)
            sql = sql & ",ST_I1=" & sBytesStamm
            sql = sql & " where StammNr=" & StammNr
            If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sErgStr, sql, 100, NotFound, uid, DeviceMndt, False) Then GoTo Update_Device_Rechte_OEM_Err
        End If
        If UpdateRights Then
            sql = "update quadalin.Device_Rechte set sBytes=" & AddHk(hex0(sBytesDevice, 2))
            sql = sql & ",LetzteAenderung_am=now(*),LetzteAenderung_von=" & AddHk(uid)
            sql = sql & " where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
            If Not SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, "", sErgStr, sql, 100, NotFound, uid, DeviceMndt, False) Then GoTo Update_Device_Rechte_OEM_Err
        End If
        If DoCommit Then
            If Not DATABASE.Commit() Then GoTo Update_Device_Rechte_OEM_Err
        End If
        Return True

Update_Device_Rechte_OEM_Err:
        If DoCommit Then DATABASE.Rollback()
        Return False
    End Function

    Private Function DbDateOrNull(ByVal d As Double) As String
        If d <= 0 Then Return DB_NULL
        Return Convert_DateTime(ShortDateTimeDblToDb(d))
    End Function

    ''' <summary>
    ''' Loads the master-data types 0..4 from Stamm_Typen: xFeld(typ, 1..3) the captions of Feld1..3,
    ''' xFeld(typ, 0) and xFeld(typ, 4) the type name (propertiesF takes an empty xFeld(typ, 0) for a
    ''' free slot: a row without description), also shown by els4F.mStamm_Typen, where only the defined types are visible. TypesFound tells whether any type is defined.
    ''' </summary>
    Public Function Get_Stamm_Typen(ByRef TypesFound As Boolean) As Boolean
        Dim rec(,) As String
        Dim i, n, typ As Integer
        Dim more As Boolean

        TypesFound = False
        ReDim rec(MAX_STAMMTYP + 1, 5)
        If Not ReadXRowsXFields("quadalin.Stamm_Typen", "StammTyp,Beschreibung,Feld1,Feld2,Feld3", "", "order by StammTyp", 5, MAX_STAMMTYP + 1, rec, 100, n, more, 0, 0) Then Exit Function
        For typ = 0 To MAX_STAMMTYP
            For i = 0 To 4
                xFeld(typ, i) = ""
            Next
            If els4F.mStamm_Typen(typ) IsNot Nothing Then els4F(els4F.mStamm_Typen(typ)) = False
        Next
        For i = 1 To n
            typ = valI(rec(i, 1))
            If typ < 0 Or typ > MAX_STAMMTYP Or rec(i, 2) = "" Then Continue For
            xFeld(typ, 0) = rec(i, 2)
            xFeld(typ, 4) = rec(i, 2)
            xFeld(typ, 1) = rec(i, 3)
            xFeld(typ, 2) = rec(i, 4)
            xFeld(typ, 3) = rec(i, 5)
            If els4F.mStamm_Typen(typ) IsNot Nothing Then els4F.mStamm_Typen(typ).Text = rec(i, 2) : els4F(els4F.mStamm_Typen(typ)) = True
            TypesFound = True
        Next
        Get_Stamm_Typen = True
    End Function

End Module
