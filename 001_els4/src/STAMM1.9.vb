' Builds the transponder description buffer for a handheld from master records in
' quadalin.VStamms. When StammNr is 0, Prepare_TrspndrDesc first calls Temp_StammNrTable to
' collect the distinct StammNr values of the handheld's devices into a temporary table, then reads
' every master record listed there. Otherwise it reads the single record with that StammNr. The
' temporary table is filled inside an open transaction that Prepare_TrspndrDesc ends after the
' read. Each row becomes either a 16-character short description or, for device type 08 or 09, a
' 20-byte block of encoded validity data, which is passed to dalbevio.Set_DescBuf; the StammNr
' values are also collected in SelectedHhXxx.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.VisualBasic.Compatibility

Partial Module STAMM1

    'Transpondertypen

    Private Function Temp_StammNrTable(ByVal xfield As String, ByVal xwhere As String, ByRef recfound As Integer) As Boolean

        ' Fills a temporary StammNr table from the rights view and returns True only if every step
        ' succeeds; any jump to ErrExit or RET3 leaves the result False. On MSSQL or Firebird the
        ' shared table quadalin.TEMP_StammNr is emptied and reused; on other servers a local
        ' temporary table is declared. recfound returns the number of rows read, and is 0 on an
        ' early failure.
        Const xtable As String = "TEMP_StammNr"
        Dim db2 As Integer
        Dim ret As Boolean
        Dim IsERR As Boolean
        Dim CountErr As Boolean
        Dim found As Boolean
        Dim lastInx As Integer
        Dim InxFld As Integer
        Dim Var(,) As String
        Dim sqlstmt As String
        Dim sqltable As String
        Dim rechtetable As String

        recfound = 0

        'Vorbereiten der temporären Tabelle quadalin.TEMP_StammNr für MSSQL

        If (USE_MSSQL Or USE_FBSQL) Then

            ' Any pending work is committed first, so the delete and the following inserts start
            ' in a fresh transaction that the caller later rolls back or commits.
            COMMIT()

            sqltable = "quadalin.TEMP_StammNr"

            sqlstmt = "delete from " & sqltable

            ' An empty shared table is needed, so rows left from an earlier run cannot leak into
            ' the StammNr subquery.
            If SQL_ExecDeleteStatement(sqltable, "", "", sqlstmt, 100, IsERR, "", -1, False) = False Then
                GoTo ErrExit
            End If

        Else

            sqltable = xtable

            'Strukturdefinition temporärer Tabelle

            sqlstmt = using1S("declare local temporary table # (", xtable)

            sqlstmt = sqlstmt & "StammNr INT,"
            sqlstmt = sqlstmt & "PRIMARY KEY( StammNr ))"

            ' When IsERR is set but the call does not fail, the code commits and carries on with
            ' the table as it is.
            If SQL_ExecSqlStatement(sqlstmt, -110, IsERR, False) = False Then
                GoTo RET3
            End If

            If IsERR = True Then
                If COMMIT() = False Then
                    GoTo RET3
                End If
            End If

        End If

        'Beschaffen Maximalwert Stammsätze (Tabelle Stamm)

        db2 = Get_Count("quadalin.Stamms", "", 1, CountErr)

        ' The row count of quadalin.Stamms sets the upper limit of rows read below, so Var has
        ' room for that many rows.
        If CountErr = True Then
            GoTo RET3
        End If

        InxFld = 1

        ' The array has rows 0..db2 and columns 0..1; only column 1 is used, because a single
        ' field is requested.
        ReDim Var(0 To db2, 0 To InxFld)

        If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
            rechtetable = "quadalin.VDevice_Rechte"    'Sucht Rechte aus MT_ und FT_Tabellen
        Else
            rechtetable = "quadalin.Device_Rechte"     'Sucht Rechte aus DT_Tabellen
        End If

        ' xfield and xwhere come from the caller, for example "distinct StammNr" and a DeviceNr
        ' filter, so Var(i, 1) holds one StammNr per row.
        ret = ReadXRowsXFields(rechtetable, xfield, xwhere, "", InxFld, db2, Var, 100, recfound, found, 0, 0)

        If ret = False Then

            GoTo ErrExit

        End If

        'Gefundene Stammsätze in temporäre Tabelle einfügen

        sqlstmt = using1S("insert into # values (", sqltable)

        For lastInx = 1 To recfound

            ' Each value is inserted as an unquoted number, producing one statement per row.
            ' xfield is reused here only to hold the statement text.
            xfield = sqlstmt & Var(lastInx, 1) & ")"

            If SQL_ExecSqlStatement(xfield, 0, IsERR, False) = False Then
                GoTo ErrExit
            End If

        Next

        ' On success, control falls through ErrExit so Var is still erased; RET3 skips the erase
        ' on paths that never allocated it.
        Temp_StammNrTable = True

ErrExit:

        Erase Var

RET3:

    End Function

    Public Function Prepare_TrspndrDesc(ByVal HandheldNr As Integer, _
                                        ByVal HhDesc As String, _
                                        ByVal DeviceList As String, _
                                        ByVal StammNr As Integer, _
                                        ByVal EmptyTrsDscProg As Boolean, _
                                        ByRef found As Integer _
                                        ) As Boolean

        Dim db1 As Double
        Dim ret As Boolean
        Dim err As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Wert As String
        Dim ist_Butler As Boolean
        Dim Desc As String
        Dim ScNr As String
        Dim TsVoll As String
        Dim TsDesc As String
        Dim Vorname As String
        Dim sqlorder As String = ""

        Dim Mld As String

        Dim eof As Boolean
        Dim Var(,) As String
        Dim sqlstmt As String
        Dim sqlsub As String
        Dim sqltable As String

        Dim MaxTDevice As Integer
        Dim j0 As Integer

        Dim Ver As Integer
        Dim S1Wert As Byte
        Dim DateWert As Double
        Dim tmpHK() As Byte

        Dim Where1 As String
        Dim StNrLast As Integer    'Max. Transpondercodier-Anzahl sowie Anzahl Stammsätze

        Dim FixStr As New VB6.FixedLengthString(20)

        Dim StNrTablInx As Integer
        Dim Error1 As Boolean

        Prepare_TrspndrDesc = False

        Wert = ""

        'Transponderbeschreibung vorbereiten

        found = 0

        ' StammNr 0 means the whole device list of the handheld; any other value means a single
        ' transponder, and in that case no temporary table is built and MaxTDevice stays 0.
        If StammNr = 0 Then

            MaxTDevice = Get_MaxTransponder_Device(HandheldNr, j0, err)

            If err = True Then
                GoTo ErrExit
            End If

            'Evt Stammbeschreibung in temporärer Tabelle vorbereiten

            If DeviceList <> "" Then
                sqlstmt = DeviceList
            Else
                sqlstmt = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
            End If

            ' DeviceList, when given, is used verbatim as the subquery that yields DeviceNr
            ' values.
            where1 = "where DeviceNr in (" & sqlstmt & ")"


            ' The base filter is kept in sqltable, without the DeviceTyp restriction, so the error
            ' message below can rebuild its own filter from it.
            sqltable = where1

            If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
                where1 = where1 & using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'" & "21" & "','" & "22" & "','" & "36" & "','" & "3F" & "','" & "41" & "','" & "49" & "','" & "4B" & "','" & "4D" & "','" & "4F" & "'")
            End If

            sqlstmt = "distinct StammNr"

            ret = Temp_StammNrTable(sqlstmt, where1, StNrLast)

            If ret = False Then
                ' On failure, the transaction opened by Temp_StammNrTable is ended here: rolled
                ' back on MSSQL or Firebird, committed otherwise.
                If (USE_MSSQL Or USE_FBSQL) Then
                    Rollback()
                Else
                    COMMIT()
                End If
                GoTo ErrExit
            End If

            ' The number of distinct master records exceeds the handheld's maximum. For example,
            ' 120 records against a maximum of 100 ends the transaction, lists the affected
            ' devices in a message box and returns False with found at 0.
            If StNrLast > MaxTDevice Then

                If (USE_MSSQL Or USE_FBSQL) Then
                    Rollback()
                Else
                    COMMIT()
                End If

                Desc = Format2(HandheldNr, HhDesc)
                Mld = using1S(LG(577), Desc) & vbCrLf & vbCrLf

                Mld = Mld & using1I(LG(392), MaxTDevice) & vbCrLf

                Mld = Mld & using1I(LG(1013), StNrLast) & vbCrLf

                Error1 = True

                'Geräte 
                where1 = sqltable
                If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
                    where1 = where1 & using1S(" and not DeviceTyp in (#)", "'21','22','36','3F','41','49','4B','4D','4F'")
                End If

                If (USE_MSSQL Or USE_FBSQL) Then
                    Desc = Get_FieldList("quadalin.Devices", "Beschreibung", where1, err, Error1)
                Else
                    ' Non-MSSQL servers build the device list in SQL through LIST(STRING(...)),
                    ' giving "DeviceNr (Beschreibung)" entries; MSSQL and Firebird use
                    ' Get_FieldList on Beschreibung only.
                    Desc = Get_Field("quadalin.Devices", "LIST(STRING(DeviceNr,' (',Beschreibung,')  '))", where1, err, Error1)
                End If

                If err = True Then GoTo ErrExit

                Mld = Mld & using1S(LG(1014), Desc) & vbCrLf & vbCrLf

                Mld = Mld & LG(390)

                If USE_AREA_ZUO = True Then
                    Mld = Mld & vbCrLf & "(" & LG(1015) & ")"
                End If

                MsgBoxDbg(Mld, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "")
                GoTo ErrExit

            End If

        End If

        'Wenn Handheld Butler: Neue Codierung der Zeitgrenzen

        Desc = Get_DeviceTyp(HandheldNr, err)

        If err = True Then
            ret = False
            GoTo ReadDone
        End If

        ist_Butler = Desc = "08" Or Desc = "09"


        'Wenn Beschreibung für Einzeltransponder:

        'Beschaffen Stamm anhand Stammnummer und aktuelle Datumswerte

        'StNr wird verwendet, wenn Download Einzeltransponder, dann wird Tabelle nicht erstellt,
        'sondern nur Stammnummer übergeben.

        'Inxfeld:   Max. Transpondercodier-Anzahl sowie Anzahl Stammsätze

        sqltable = "quadalin.VStamms"

        StNrTablInx = N_TTYP_BUTLER

        ' Sets the row limit for the read. With a single StammNr, MaxTDevice is 0, so one row is
        ' allowed; in list mode the handheld maximum caps the rows.
        StNrLast = MaxI(MaxTDevice, 1)

        ReDim Var(0 To StNrLast, 0 To StNrTablInx)

        ' Column order in Var: 1 type, 2 serial, 3 Name, 4 Vorname, 5 description, 6 StammNr, 7
        ' valid-from, 8 valid-until, 9 ST_S1, 10 ST_I1.
        sqlstmt = "TransponderTyp,TransponderSNr,Name,Vorname,ST_Beschreibung,StammNr,Gueltig_von,Gueltig_bis,ST_S1,ST_I1"

        If StammNr = 0 Then

            If (USE_MSSQL Or USE_FBSQL) Then
                sqlsub = "select StammNr from quadalin.TEMP_StammNr"
            Else
                sqlsub = "select StammNr from TEMP_StammNr"
            End If

            where1 = "where StammNr in (" & sqlsub & ")"

            sqlorder = "order by TransponderTyp, TransponderSNr"

        Else

            where1 = "where StammNr=" & StammNr

        End If


        If ist_Butler = True Then

            Ver = GetDxVersion(HandheldNr, err)

            TsVoll = AddHk("00")
            TsVoll = AddByComma1(TsVoll, AddHk("01"))
            TsVoll = AddByComma1(TsVoll, AddHk(TTYP_BUTLER))

            ' The version widens the allowed transponder types. Below 21 only 00, 01 and
            ' TTYP_BUTLER are allowed; 21 adds 02, 03 and TTYP_HITAG_S; 22 and above also add both
            ' EM types.
            If Ver >= 21 Then
                TsVoll = AddByComma1(TsVoll, AddHk("02"))
                TsVoll = AddByComma1(TsVoll, AddHk("03"))
                TsVoll = AddByComma1(TsVoll, AddHk(TTYP_HITAG_S))
                If Ver >= 22 Then
                    TsVoll = AddByComma1(TsVoll, AddHk(TTYP_EM_1))
                    TsVoll = AddByComma1(TsVoll, AddHk(TTYP_EM_2))
                End If
            End If

            where1 = where1 & " and TransponderTyp in (" & TsVoll & ")"

        End If

        ' CheckMandant is True for a single StammNr and False for list mode.
        CheckMandant = CBool(StammNr)

        'Alle: Lesen Stamm

        ret = ReadXRowsXFields(sqltable, sqlstmt, where1, sqlorder, StNrTablInx, StNrLast, Var, 100, j, eof, 0, 0)

ReadDone:
        ' The temporary table is not needed after the read, so the open transaction is ended here,
        ' also when the device type or the read failed.
        If StammNr = 0 Then
            If (USE_MSSQL Or USE_FBSQL) Then
                Rollback()
            Else
                COMMIT()
            End If
        End If

        If ret = False Then
            Erase Var
            GoTo ErrExit

        End If


        SelectedHhXxx = ""

        If j > 0 Then

            dalbevio.DescCount = j

            Vorname = Space(20)       '20 Stellen leer
            TsVoll = New String(vbNullChar, 20)
            ' ScNr is the same for every row: N_TTYP_BUTLER characters, each
            ' Chr(N_TTYP_UNDEFINIERT).
            ScNr = New String(Chr(N_TTYP_UNDEFINIERT), N_TTYP_BUTLER)

            For k = 1 To j

                If ist_Butler = True Then

                    TsDesc = Var(k, 3)
                    Vorname = Var(k, 4)

                    DateWert = ShortDateTimeDbToDouble(Var(k, 7))

                    db1 = ShortDateTimeDbToDouble(Var(k, 8))

                    FixStr.Value = New String(vbNullChar, 20)

                    ' j0 is the write position in the 20-byte block. It runs 1..5 for the start
                    ' date and 6..10 for the end date, and is reset for each row.
                    j0 = 1

                    ' The date number is left-padded to 10 digits. For example, 12345 becomes
                    ' "0000012345", and the loop below stores the pairs 00,00,01,23,45 as the
                    ' bytes 0,0,1,23,45.
                    Wert = VB.Right(StringS("0", 9) & DateWert, 10)

                    DateWert = ValD(Wert)

                    ' From version 30 on, the digit string is replaced by the five bytes from
                    ' PRO_Insert_Gueltig, each formatted by Str0, and these are read back in pairs
                    ' by the same loop. True marks the start date and False the end date.
                    If Ver >= 30 Then

                        ReDim tmpHK(4)

                        dalbevio.PRO_Insert_Gueltig(DateWert, True, 0, tmpHK)

                        Wert = Str0(tmpHK(0), 2)

                        For i = 1 To 4
                            Wert = Wert & Str0(tmpHK(i), 2)
                        Next
                    End If

                    For i = 1 To 9 Step 2
                        ' Replaces one character at position j0 while keeping the length at 20:
                        ' j0-1 characters on the left, the new character, and 20-j0 on the right.
                        FixStr.Value = VB.Left(FixStr.Value, j0 - 1) & Chr(ValB(VB.Mid(Wert, i, 2))) & VB.Right(FixStr.Value, 20 - j0)
                        incrI(j0, 1)
                    Next

                    Wert = VB.Right(StringS("0", 9) & db1, 10)

                    db1 = ValD(Wert)

                    If Ver >= 30 Then

                        ReDim tmpHK(4)

                        dalbevio.PRO_Insert_Gueltig(db1, False, 0, tmpHK)

                        Wert = Str0(tmpHK(0), 2)


                        For i = 1 To 4
                            Wert = Wert & Str0(tmpHK(i), 2)
                        Next

                    End If

                    For i = 1 To 9 Step 2
                        FixStr.Value = VB.Left(FixStr.Value, j0 - 1) & Chr(ValB(VB.Mid(Wert, i, 2))) & VB.Right(FixStr.Value, 20 - j0)
                        incrI(j0, 1)
                    Next

                    ' Only the first two hex digits of the 8-digit value of column N_TTYP_BUTLER
                    ' are used, and they go into byte 11.
                    Wert = Hex0(ValI(Var(k, N_TTYP_BUTLER)), 8)

                    If USE_FBSQL Then
                        ' Under Firebird, a leading "81" is changed to "80" before conversion. For
                        ' example, "81AB0000" becomes "80AB0000", which stores byte 0x80.
                        If VB.Left(Wert, 2) = "81" Then       'es darf kein x'81..' gebildet werden
                            Mid(Wert, 2, 1) = "0"
                        End If
                    End If

                    FixStr.Value = VB.Left(FixStr.Value, 10) & Chr(ValHexStrB(VB.Mid(Wert, 1, 2))) & VB.Right(FixStr.Value, 20 - 11)

                    ' ST_S1 "0" or "1" is stored as that byte; any other text, including an empty
                    ' value, stores N_TTYP_UNDEFINIERT at position N_TTYP_HITAG_S.
                    Select Case Var(k, 9)
                        Case "0"
                            S1Wert = 0
                        Case "1"
                            S1Wert = 1
                        Case Else
                            S1Wert = N_TTYP_UNDEFINIERT
                    End Select

                    FixStr.Value = VB.Left(FixStr.Value, N_TTYP_HITAG_S - 1) & Chr(S1Wert) & VB.Right(FixStr.Value, 20 - N_TTYP_HITAG_S)

                    TsVoll = FixStr.Value


                Else

                    ' Name and Vorname are shortened to 16 characters. Passing them through the
                    ' 20-character FixStr pads the result with spaces to exactly 20; in this
                    ' branch Vorname stays 20 spaces and TsVoll 20 NULs.
                    TsDesc = Rebuild_Desc(Var(k, 3) & " " & Var(k, 4), 16)   'Kurzbeschreibung

                    FixStr.Value = TsDesc
                    TsDesc = FixStr.Value

                End If

                ' With EmptyTrsDscProg, every description is replaced by the text LG(719), and for
                ' type 08/09 devices Vorname is also blanked.
                If EmptyTrsDscProg = True Then

                    If ist_Butler = True Then

                        FixStr.Value = CheckSql(LG(719), True)
                        Vorname = Space(20)

                    Else

                        FixStr.Value = Rebuild_Desc(LG(719), 16)

                    End If

                    TsDesc = FixStr.Value

                End If

                ' Buffer entry k receives the type and serial, converted from their hex text.
                dalbevio.Set_DescBuf(k, ValHexStrB(Var(k, 1)), ValHexStrI(Var(k, 2)), TsDesc, Vorname, TsVoll, ScNr)

                SelectedHhXxx = AddByComma1(SelectedHhXxx, CStr(Var(k, 6)))

            Next

        End If

        Erase Var

        ' found and dalbevio.DescCount both equal the number of rows read, so a read returning no
        ' rows still succeeds, with found at 0.
        found = j

        'NormExit

        Prepare_TrspndrDesc = True

ErrExit:

    End Function


End Module
