' Records a device assignment and adjusts the dependent data, and provides device-number
' allocation, reader-number length lookup, and loading of a device list into the shared xdevice
' array. Insert_Device_Zuordnung chains several database writes: the assignment row, an optional
' LineNr reset, dealer/mandant rows, group rights and a program flag. It commits or rolls back
' only when DoCommit is set. Get_TaggedDevices reads VDevices rows into a string matrix and
' converts them into xdevice entries, using String1ToArray to unpack the 0/1 flag strings.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic


Partial Module DEVICE1

    'Zuordnen der Geraete
    Public Function Insert_Device_Zuordnung(ZuoDeviceNr As Integer, DeviceNr As Integer, uid As String, MandantNr As Integer, DoCommit As Boolean, ByRef zrInsertCnt As Integer, ByRef zrUpdateCnt As Integer) As Boolean ': M19
        Dim DeviceTyp As String
        Dim lok_cmd As String
        Dim DbWhere As String
        Dim DbWhatN As String
        Dim DbError As Boolean
        Dim MandantNr1 As Integer
        Dim DbInserted As Boolean
        Dim LineNr As Integer
        Dim OldLineNr As Integer
        Dim ZuoMandantNr As Integer
        Dim DbUpdated As Boolean
        Const DbTblN As String = "quadalin.Device_Zuordnung"
        ' Every failure sets DbError and reaches PassThrough. That is the only place that commits
        ' or rolls back, so the steps that follow can share one transaction.
        Insert_Device_Zuordnung = False
        DeviceTyp = Get_DeviceTyp(ZuoDeviceNr, DbError)
        If DbError Then GoTo PassThrough

        ' The debug-only guard rejects assigning to a ZuoDeviceNr whose type is one of the types
        ' Get_TaggedDevices treats as handheld.
        If DO_DEBUGMODE AndAlso USE_AREA_ZUO Then
            Select Case DeviceTyp
                Case "04", "05", "06", "07", "08", "09" '4 5 6 7 8 9
                    MsgBox1(using2I("Zuordnungsfehler: # -> #", DeviceNr, ZuoDeviceNr), MsgBoxStyle.Exclamation, "")
                    GoTo Insert_Device_Zuordnung_Error
            End Select
        End If

        DbWhatN = CStr(ZuoDeviceNr) & ", "
        DbWhatN = DbWhatN & CStr(DeviceNr) & ", "
        ' Single quotes in uid are doubled so the value stays a valid SQL literal. For example,
        ' O'Neil becomes 'O''Neil'.
        DbWhatN = DbWhatN & "now(*), '" & Replace(uid, "'", "''") & "'"
        lok_cmd = using2S("insert into # values(#)", DbTblN, DbWhatN)
        DbWhere = using2S("# --> #", Get_LeserName20(DeviceNr), Get_LeserName20(ZuoDeviceNr))
        If Not SQL_ExecInsertStatement(TBL_GERAETEZUORDNUNG, "", DbWhere, lok_cmd, 0, DbInserted, bediener, MandantNr, False) Then
            GoTo Insert_Device_Zuordnung_Error
        End If
        LineNr = Get_LineNr(DeviceNr, DbError)
        If DbError Then GoTo PassThrough
        ' The device's LineNr is reset to 0 when ZuoDeviceNr has a type from 04 to 09, 0A or 0B.
        ' For any other type, OldLineNr equals LineNr and no update runs. Example: LineNr 3 with
        ' type "05" gives LineNr=0.
        Select Case DeviceTyp
            Case "04", "05", "06", "07", "08", "09" '4 5 6 7 8 9
                OldLineNr = 0
            Case "0A", "0B" '10 11
                OldLineNr = 0
            Case Else
                OldLineNr = LineNr
        End Select
        If LineNr <> OldLineNr Then
            DbWhatN = using2I("LineNr=# where DeviceNr=#", OldLineNr, DeviceNr)
            lok_cmd = using2S("update # set #", "quadalin.Devices", DbWhatN)
            ' The trailing False leaves committing to the PassThrough block.
            If Not SQL_ExecUpdateStatement(TBL_LESER, "", "", lok_cmd, 0, DbUpdated, "", -1, False) Then
                GoTo Insert_Device_Zuordnung_Error
            End If
        End If

        Send_OnlineCmd("DN", DeviceNr, 0, "null", False, 0, False)

        ' Mandant rows are created only when ZuoDeviceNr has no mandant yet. If DeviceNr also has
        ' none, a new dealer entry covering both devices is created; otherwise ZuoDeviceNr joins
        ' DeviceNr's mandant.
        If HAENDLER_VERSION Then
            If ZuoDeviceNr > 0 Then
                ZuoMandantNr = Get_Device_Mandant(ZuoDeviceNr, DbError)
                If DbError Then GoTo PassThrough
                If ZuoMandantNr = 0 Then
                    MandantNr1 = Get_Device_Mandant(DeviceNr, DbError)
                    If DbError Then GoTo PassThrough
                    If MandantNr1 = 0 Then
                        'ZuoDevice und DeviceNr bisher keinem Haendler zugeordnet
                        'neuen Haendler anlegen
                        If Not Insert_MandantenHandheld0(ZuoDeviceNr, DeviceNr, False) Then
                            GoTo Insert_Device_Zuordnung_Error
                        End If
                    Else
                        'ZuoDevice Haendler ist Eintrag, Neuzuordnung Leser auf MandantNr1
                        If Not Insert_MandantenDevice(ZuoDeviceNr, MandantNr1, False, DbInserted) Then
                            GoTo Insert_Device_Zuordnung_Error
                        End If
                    End If
                Else
                    'Austausch der Haendler-Lese-Einheit nicht zugelassen
                    'Das ist Zuordnen eines Handhelds zu einem nicht existierenden Leser
                    'und nicht Zuordnen einer Lese-Einheit zu einem existierenden Haender-Handheld.
                End If
            End If
        End If 'HAENDLER_VERSION
        If Not CheckAndInsertGroupRights(DeviceTyp, ZuoDeviceNr, DeviceNr, zrInsertCnt, zrUpdateCnt, False) Then
            GoTo Insert_Device_Zuordnung_Error
        End If

        ' For type "FF", the program flag of DeviceNr is cleared only when DeviceNr's own type is
        ' in the listed set.
        If PRO_TRSMODE_INTELLIGENT And DeviceTyp = "FF" Then
            Dim unibyte As String = Get_DeviceTyp(DeviceNr, DbError)
            If DbError Then GoTo PassThrough

            Select Case unibyte
                Case "21", "22", "36", "3F", "41", "49", "4B", "4D", "4F"
                    If Not Write_ProgFlag(0, DeviceNr, False) Then GoTo Insert_Device_Zuordnung_Error
                Case Else
            End Select
        End If
PassThrough:
        ' A failed Commit is rolled back and reported as False, so callers never see True for
        ' uncommitted work when DoCommit is set.
        If DbError Then
            If DoCommit Then Rollback()
            Insert_Device_Zuordnung = False
        Else
            If DoCommit Then
                If Not Commit() Then
                    Rollback()
                    Insert_Device_Zuordnung = False
                    Exit Function
                End If
            End If
            Insert_Device_Zuordnung = True
        End If
        Exit Function
' This is the common error exit. It marks the failure and reuses the rollback path in PassThrough.
Insert_Device_Zuordnung_Error:
        DbError = True
        GoTo PassThrough
    End Function


    ''' <summary>
    ''' Returns 0 on any database error, because the function value is never assigned on those
    ''' paths.
    ''' </summary>
    Public Function Get_NextFreeDeviceNr(DoCommit As Boolean) As Integer ': M19
        Dim DeviceNrD As Integer
        Dim DeviceNrX As Integer
        Dim DeviceNrN As Integer
        Dim DbError As Boolean
        Dim lok_cmd As String
        Dim DbUpdated As Boolean

        DeviceNrD = Get_Result("quadalin.Devices", "max(DeviceNr)", "", DbError)
        If DbError Then Exit Function
        DeviceNrX = Get_Result("quadalin.DeviceNrX", "max(DeviceNr)", "", DbError)
        If DbError Then Exit Function
        ' The next number lies above both the highest existing device and the last number handed
        ' out. Example: Devices max 120 and DeviceNrX max 125 give 126.
        DeviceNrN = MaxI(DeviceNrD, DeviceNrX) + 1
        ' The update has no where clause, so every row of DeviceNrX receives the new number.
        lok_cmd = "update quadalin.DeviceNrX set DeviceNr=" & DeviceNrN
        If Not SQL_ExecUpdateStatement("DeviceNrX", "", "", lok_cmd, 0, DbUpdated, "", -1, DoCommit) Then
            Exit Function
        Else
            Get_NextFreeDeviceNr = DeviceNrN
        End If
    End Function


    ''' <summary>
    ''' Fills a(0) through a(x) inclusive, so a needs at least x+1 elements. Positions past the end
    ''' of s become 0. Example: s="101", x=3 gives 1,0,1,0.
    ''' </summary>
    Public Sub String1ToArray(s As String, ByRef a() As Byte, x As Integer)
        Dim i As Integer
        For i = 0 To x
            If VB.Mid(s, i + 1, 1) = "1" Then
                a(i) = 1
            Else
                a(i) = 0
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns the longest LeserNr length. Only the SQL length function changes with the database
    ''' in use.
    ''' </summary>
    Public Function Get_LeserLen(ByRef DbError As Boolean) As Integer 'AM316: Get_MaxLeserNr viel zu lang
        Dim MaxLen As Integer
        If USE_MSSQL Then
            MaxLen = Get_Result("quadalin.Devices", "max(len(LeserNr))", "where LeserNr is not null", DbError)
        ElseIf USE_FBSQL Then
            MaxLen = Get_Result("quadalin.Devices", "max(strlen(LeserNr))", "where LeserNr is not null", DbError)
        Else
            MaxLen = Get_Result("quadalin.Devices", "max(length(LeserNr))", "where LeserNr is not null", DbError)
        End If
        Get_LeserLen = MaxLen
    End Function


    ''' <summary>
    ''' On input, TaggedDevices is the row capacity for the read; 0 means all devices are counted
    ''' first. On output, it holds the number of rows loaded. An empty DeviceList returns False
    ''' without setting DbError.
    ''' </summary>
    Public Function Get_TaggedDevices(DeviceList As String, ByRef TaggedDevices As Integer, ByRef IsHandheld As Boolean, ByRef IsModem As Boolean, ByRef DbError As Boolean, Optional TypSNrOrder As Boolean = False) As Boolean ': M19
        Dim i4 As Integer
        Dim DbColCnt As Integer
        Dim DbRowCnt As Integer
        Dim lok_err As Integer
        Dim lok_ok As Boolean
        Dim CheckMandant1 As Boolean
        Dim cv(,) As String
        Dim bestell As String
        Dim DbTbl2 As String
        Dim DbRows2b As String
        Dim DbWhere2 As String
        Dim has_there As Boolean

        lok_err = TaggedDevices
        TaggedDevices = 0
        IsHandheld = False
        IsModem = False
        DbError = False
        If DeviceList = "" Then
            GoTo PassThrough_Get_TaggedDevices
        End If

        ' The global CheckMandant filter is switched off for the count and turned back on before
        ' the row read, or on a count error.
        If CheckMandant Then
            CheckMandant1 = True
            CheckMandant = False
        End If
        If lok_err = 0 Then lok_err = Get_Count("quadalin.Devices", "", 1, DbError)
        If DbError AndAlso CheckMandant1 Then CheckMandant = True
        If DbError Then Exit Function

        DbTbl2 = "quadalin.VDevices"
        DbRows2b = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,SP_EreigLogs,SP_Ereignis,Max_Transponder,ZE_Buchung,MandantNr,LineNr,DX_S2,FTagKalenderNr"
        DbWhere2 = using1S("where DeviceNr in (#)", DeviceList)
        If TypSNrOrder Then
            bestell = "order by DeviceTyp,DeviceSerienNr"
        Else
            bestell = "order by DeviceTyp,Beschreibung,LeserNr"
        End If
        DbColCnt = 15
        ' The matrix is sized from the row capacity and 15 columns. Rows and columns are read from
        ' index 1, as the loop below uses them.
        ReDim cv(lok_err, DbColCnt)

        If CheckMandant1 Then CheckMandant = True
        lok_ok = ReadXRowsXFields(DbTbl2, DbRows2b, DbWhere2, bestell, DbColCnt, lok_err, cv, 100, DbRowCnt, has_there, 0, 0)
        If Not lok_ok Then
            Erase cv
            DbError = True
            Exit Function
        End If
        If DbRowCnt > 0 Then
            ReDim xdevice(DbRowCnt)
            For i4 = 1 To DbRowCnt
                xdevice(i4).Initialize()
                xdevice(i4).FTagKalenderNr = valI(cv(i4, 15))
                ' Column 14 is the DX_S2 field in the select list, stored here as ProgFlag.
                xdevice(i4).ProgFlag = valI(cv(i4, 14))
                xdevice(i4).LineNr = valI(cv(i4, 13))
                xdevice(i4).DeviceNr = valI(cv(i4, 1))
                xdevice(i4).DeviceTyp.Value = str0S(cv(i4, 2), 2)
                xdevice(i4).DeviceSNr.Value = str0S(cv(i4, 3), 8)
                xdevice(i4).LeserNr = cv(i4, 4)
                xdevice(i4).IP_Adresse = cv(i4, 5)
                xdevice(i4).IP_Port = cv(i4, 6)
                xdevice(i4).DeviceDesc = cv(i4, 7)
                ' The SP_EreigLogs flags fill indices 0 to 15 and the SP_Ereignis flags fill 0 to
                ' 255, one per character of the stored 0/1 string.
                String1ToArray(cv(i4, 8), xdevice(i4).SP_EreigLogs, 15)
                String1ToArray(cv(i4, 9), xdevice(i4).SP_Ereignis, 255)
                xdevice(i4).Max_Transponder = valI(cv(i4, 10))
                xdevice(i4).ZE_Buchung = valI(cv(i4, 11))
                xdevice(i4).MaxEventDateDb = 0
                xdevice(i4).DeviceMndt = valI(cv(i4, 12))
                Select Case xdevice(i4).DeviceTyp.Value
                    Case "04", "05", "06", "07", "08", "09" '4 5 6 7 8 9
                        ' IsHandheld and IsModem become True only when exactly one device was
                        ' loaded. With more rows, they reflect whichever row was checked last.
                        IsHandheld = (DbRowCnt = 1)
                    Case "0E", "31", "33", "35" '14 49 51 53
                        IsHandheld = (DbRowCnt = 1)
                    Case "0A", "0B" '10 11
                        IsModem = (DbRowCnt = 1)
                    Case "12", "15", "32", "34", "36", "3C", "3E", "3F" '18, 21 50 52 54 60 62 63
                        ' On an SPS lookup error, the function returns False with DbError set, and
                        ' the xdevice entries loaded so far stay in place.
                        xdevice(i4).SPS_ConfigNr = Get_SPS_ConfigNr(xdevice(i4).DeviceTyp.Value, xdevice(i4).DeviceNr, DbError)
                        If DbError Then
                            Erase cv
                            Exit Function
                        End If
                End Select
                xdevice(i4).DeviceTypDesc = "ok"
            Next i4
        End If
        Erase cv
        TaggedDevices = DbRowCnt
        Get_TaggedDevices = True

PassThrough_Get_TaggedDevices:
    End Function


End Module
