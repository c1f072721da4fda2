''' <summary>
''' Compares configuration reported by a device with the values stored in the quadalin tables and
''' writes back only what differs. The CheckAndUpdate functions each read the stored fields, compare
''' them with the hex or digit substrings taken from the incoming strings, and on mismatch issue
''' inserts or updates through DEVICE1 or SQL_Exec helpers, logging each change and marking the
''' device as changed. They pass DoCommit through to every write, report success as their Boolean
''' result and signal real changes through a ByRef flag. The remaining functions count inputs and
''' outputs from configuration digit strings, look up add-on I/O descriptions with fallbacks, and
''' turn a status word into bracketed bit text.
''' </summary>
Module SB_ZM_RD

    Public Const SBIT_OK As String = "<+>"
    Public Const SBIT_NOTOK As String = "[+]"

    Public Const MAX_SBITS As Short = 24
    Public Const MAX_ZMCNT As Short = 4
    Public Const MAX_SBCNT As Short = 16

    ''' <summary>
    ''' Returns True without touching the database for unsupported reader counts or device types;
    ''' any failed read or write leaves through Exit Function, so the result is False.
    ''' </summary>
    Public Function CheckAndUpdateRDConf(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal DeviceMndt As Integer,
                                         ByVal LeserKenn As Integer, ByRef acmReader() As String, ByVal uid As String,
                                         ByVal DoCommit As Boolean, ByRef RDConfChanged As Boolean) As Boolean
        Const RdrDevTyp As String = "quadalin.Device_OtherData"
        Dim DevTyp As String
        Dim next_leserIdx As Integer
        Dim next_SerNr As String
        Dim devicerdsn(0 To MAX_ZMCNT - 1) As String
        Dim DbError As Boolean
        Dim next_Desc As String
        Dim ChangeLog As String
        Dim InsertLog As String
        Dim DscError As Boolean
        Dim StmtTable As String
        Dim StmtField As String

        ' Standard-Leser werden automatisch bei SB/ZM-Update aufgrund der Standard-Leserseriennummer angelegt,
        ' wenn sie nicht schon fest codiert sind.
        ' Die Leser müssen alle vorher fest codiert sein.
        If LeserKenn < 1 Or LeserKenn > MAX_ZMCNT - 1 Then Return True
        ' Maps the device type to the type code its readers are stored and reported under; an
        ' unknown type beeps and is treated as nothing to do.
        Select Case DeviceTyp
            Case "32" : DevTyp = "31"
            Case "34" : DevTyp = "33"
            Case "36" : DevTyp = "35"
            Case "3C" : DevTyp = "3B"
            Case "3E" : DevTyp = "3D"
            Case Else
                Call BeepX() : Return True
        End Select
        ' hole alle definierten Leser
        Dim StmtWhere As String = DEVICE2.WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(DevTyp)
        ' First pass loads the stored serial number of every reader index, so the second pass can
        ' decide per index between insert, update or no change.
        For next_leserIdx = 1 To LeserKenn
            Dim locwhere As String
            StmtTable = RdrDevTyp
            StmtField = "DeviceSerienNr"
            locwhere = StmtWhere & " and LeserIdx=" & next_leserIdx
            devicerdsn(next_leserIdx) = Get_Field(StmtTable, StmtField, locwhere, DbError, False)
            If DbError Then Exit Function
        Next next_leserIdx

        For next_leserIdx = 1 To LeserKenn
            Dim next_DevTyp As String
            ' Each acmReader entry carries the reader type in characters 1-2 and an
            ' eight-character serial number in characters 3-10.
            Dim next_NeueSerNr As String : next_NeueSerNr = Mid(acmReader(next_leserIdx), 3, 8)
            next_DevTyp = Mid(acmReader(next_leserIdx), 1, 2)
            next_Desc = LG(13) & " " & next_leserIdx
            ' nur gesetzte Leser verarbeiten
            If next_DevTyp = DevTyp AndAlso next_NeueSerNr <> StringS(UCase("f"), 8) AndAlso next_NeueSerNr <> StringS(UCase("0"), 8) Then
                If devicerdsn(next_leserIdx) = "" Then ' Leser ist noch ohne SerienNummer codiert
                    ' No stored serial means no row for this index yet, so a full row is inserted;
                    ' ZE_Buchung is set to 0 and the timestamp comes from the database's now(*).
                    StmtField = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,ZE_Buchung," _
                                & "LetzteAenderung_am,LetzteAenderung_von,MandantNr"
                    ' Value list follows the column order above, e.g. DeviceNr 7, reader 2, serial
                    ' 12AB34CD gives 7,'31'-style type,'12AB34CD' (each text passed through
                    ' AddHk),2,description,0,now(*),uid,mandant.
                    next_SerNr = DeviceNr & ","
                    next_SerNr = next_SerNr & AddHk(DevTyp) & ","
                    next_SerNr = next_SerNr & AddHk(next_NeueSerNr) & ","
                    next_SerNr = next_SerNr & next_leserIdx & ","
                    next_SerNr = next_SerNr & AddHk(next_Desc) & ","
                    next_SerNr = next_SerNr & "0" & ","
                    next_SerNr = next_SerNr & "now(*)" & ","
                    next_SerNr = next_SerNr & AddHk(uid) & ","
                    next_SerNr = next_SerNr & DeviceMndt
                    StmtTable = Format2(RdrDevTyp, StmtField)
                    InsertLog = using2S("insert into # values (#)", StmtTable, next_SerNr)
                    StmtTable = LG(494) & ": " & next_Desc
                    ChangeLog = DEVICE1.Get_LeserName20(DeviceNr) & " : "
                    ChangeLog = AddByComma(ChangeLog, StmtTable)
                    If Not SQL_ExecInsertStatement(TBL_LESER, DeviceTyp, ChangeLog, InsertLog, 0, DscError, uid, DeviceMndt, DoCommit) Then Exit Function
                    RDConfChanged = True
                ElseIf devicerdsn(next_leserIdx) <> next_NeueSerNr Then  ' Seriennummer hat sich geändert
                    next_SerNr = "Beschreibung" & "=" & AddHk(next_Desc)
                    StmtField = "DeviceSerienNr" & "=" & AddHk(next_NeueSerNr)
                    next_SerNr = AddByComma1(next_SerNr, StmtField)
                    StmtField = "LetzteAenderung_am" & "=" & "now(*)" & "," & "LetzteAenderung_von" & "=" & AddHk(uid)
                    next_SerNr = AddByComma1(next_SerNr, StmtField)
                    InsertLog = using2S("update # set # ", RdrDevTyp, next_SerNr)
                    InsertLog = InsertLog & StmtWhere & " and LeserIdx=" & next_leserIdx
                    StmtField = LG(494) & ": " & next_Desc
                    ChangeLog = DEVICE1.Get_LeserName20(DeviceNr) & " : "
                    ChangeLog = AddByComma(ChangeLog, StmtField)
                    If Not SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, ChangeLog, InsertLog, 0, DscError, uid, DeviceMndt, DoCommit) Then Exit Function
                    RDConfChanged = True
                End If
            End If
        Next next_leserIdx

        ' RDConfChanged is only ever set to True here, so a True passed in by the caller also
        ' leads to the device-change record being written.
        If RDConfChanged Then
            If Not DEVICE1.Update_DeviceAenderung(DeviceTyp, DeviceNr, "", uid, -1, DoCommit) Then Exit Function
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns True when stored DX_I4 and DX_C1 already equal zmconf and zmconf20, and False on any
    ''' database error.
    ''' </summary>
    Public Function CheckAndUpdateZMConf(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal zmconf As Integer,
                                         ByVal zmconf20 As String, ByVal uid As String, ByVal DoCommit As Boolean,
                                         ByRef ZMConfChanged As Boolean) As Boolean
        Dim DbError As Boolean
        Dim ChangeLog As String
        Const GeraeteTab As String = "quadalin.Devices"
        Dim StmtField As String
        Dim StmtWhere As String

        StmtField = "DX_I4"
        StmtWhere = "where DeviceNr=" & DeviceNr
        Dim zm_dbval As String = Get_Field(GeraeteTab, StmtField, StmtWhere, DbError, False)
        If DbError Then Return False
        StmtField = "DX_C1"
        Dim zm_dbval20 As String = Get_Field(GeraeteTab, StmtField, StmtWhere, DbError, False)
        If DbError Then Return False
        ' DX_I4 is compared as text with CStr(zmconf), so the stored value must read back as the
        ' same decimal digits.
        If zm_dbval = CStr(zmconf) AndAlso zm_dbval20 = zmconf20 Then Return True
        ' DX_C1 is only written when zmconf20 has exactly 20 characters; otherwise it stays as
        ' stored, while DX_I4 is still rewritten below and the change still recorded.
        If Len(zmconf20) = 20 Then
            StmtField = "DX_C1"
            If Not DEVICE1.UpdateX_DeviceFeldX(DeviceNr, StmtField, zmconf20, DoCommit) Then Return False
        End If
        ChangeLog = LG(1276)
        StmtField = "DX_I4"
        If Not DEVICE1.Update_DeviceFeldX(DeviceTyp, DeviceNr, StmtField, CStr(zmconf), ChangeLog, uid, DoCommit) Then Return False
        If Not DEVICE1.Update_DeviceAenderung(DeviceTyp, DeviceNr, "", uid, -1, DoCommit) Then Return False
        ZMConfChanged = True
        Return True
    End Function
    Public Function CheckAndUpdateProConf(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal DeviceMndt As Integer,
                                          ByVal devconf20 As String, ByVal devconf10 As String, ByVal uid As String,
                                          ByVal DoCommit As Boolean, ByRef ProConfChanged As Boolean) As Boolean
        'ZE:    Aenderung ZE-Spannungsverlauf, Prioritäts-Bytes in Relation zur ZM 

        Dim Log As String
        Dim ChangeLog As String
        Const GeraeteTab As String = "quadalin.Devices"
        Dim StmtField As String
        Dim StmtWhere As String
        Dim SpsVar As Integer
        Dim DbError As Boolean

        'alle drei Prios
        Dim ze As String = Mid(devconf20, 19, 2)
        Dim loc As String = Mid(devconf20, 21, 2)
        Dim ext As String = Mid(devconf20, 23, 2)

        'neu fuer Option A
        Dim spare As String = Mid(devconf20, 33, 2)
        Dim volt As String = Mid(devconf20, 35, 2)
        Dim comp As String = Mid(devconf20, 37, 2)

        StmtField = "DX_I4" : StmtWhere = "where DeviceNr=" & DeviceNr
        SpsVar = Get_Result(GeraeteTab, StmtField, StmtWhere, DbError)
        If DbError Then Return False
        'fuer Option A
        Dim devconf12 As String = hex0(SpsVar, 8)

        Dim zm_ext As String = Mid(devconf12, 1, 2)
        Dim zm_spare As String = Mid(devconf12, 3, 2)
        Dim zm_volt As String = Mid(devconf12, 5, 2)
        Dim zm_comp As String = Mid(devconf12, 7, 2)

        'alle drei Prios
        StmtField = "DX_S4"
        SpsVar = Get_Result(GeraeteTab, StmtField, StmtWhere, DbError)
        If DbError Then Return False
        ' DX_S4 holds two bytes, ZE priority high and local priority low; a stored ZE byte of 00
        ' is compared as 05.
        Dim devconf10S4 As String = hex0(SpsVar, 4)
        Dim zm_ze As String = Mid(devconf10S4, 1, 2)
        If zm_ze = "00" Then zm_ze = "05"
        Dim zm_loc As String = Mid(devconf10S4, 3, 2)

        ' The version and extra bytes are checked only for a 20-character devconf10 whose leading
        ' two-digit version is at least 25 on "4"-types or at least 32 on any type.
        If devconf10.Length = 20 Then
            Dim VStr As String = Mid(devconf10, 1, 2)
            SpsVar = valI(VStr)
            If (Mid(DeviceTyp, 1, 1) = "4" AndAlso SpsVar >= 25) OrElse SpsVar >= 32 Then
                Dim bytesBB As String = Mid(devconf10, 3, 2)
                Dim bytesExt As String = Mid(devconf10, 5, 2)
                ' A reported extension byte of 00 is compared as hex 20, matching the "32" default
                ' used when DXOD_S2 is not stored.
                If bytesExt = "00" Then bytesExt = hex0(32, 2)
                StmtField = "DX_S3"
                SpsVar = Get_Result(GeraeteTab, StmtField, StmtWhere, DbError)
                If DbError Then Return False
                Dim zm_version As String = str0(SpsVar, 2)
                Dim bytesBB_dbval As String
                Dim bytesExt_dbval As String

                ChangeLog = ""
                If Not DEVICE1.Get_DeviceOtherData(DeviceNr, 200, "DXOD_S1", ChangeLog, "0") Then Return False
                SpsVar = valI(ChangeLog)
                ' Stored DXOD_S1 values 0-3 become two hex digits; anything else reads as "FF", so
                ' a stored 255 matches a reported FF.
                Select Case SpsVar
                    Case 0, 1, 2, 3 : bytesBB_dbval = hex0(SpsVar, 2)
                    Case Else : bytesBB_dbval = "FF"
                End Select
                ChangeLog = ""
                If Not DEVICE1.Get_DeviceOtherData(DeviceNr, 200, "DXOD_S2", ChangeLog, "32") Then Return False
                SpsVar = valI(ChangeLog)
                bytesExt_dbval = hex0(SpsVar, 2)
                Dim f_ok As Boolean = False
                ' These version and byte updates do not set ProConfChanged; only the priority
                ' updates further down do.
                If VStr = zm_version AndAlso
                    bytesBB = bytesBB_dbval AndAlso
                    bytesExt = bytesExt_dbval Then f_ok = True
                If Not f_ok Then
                    If VStr <> zm_version Then
                        SpsVar = valI(VStr)
                        Select Case SpsVar
                            ' Only a two-digit version 10-99 is stored in DX_S3; anything else is
                            ' just written to the debug log.
                            Case 10 To 99
                                If DEVICE1.UpdateX_DeviceFeldX(DeviceNr, "DX_S3", VStr, DoCommit) Then
                                Else
                                    Return False
                                End If
                            Case Else
                                ChangeLog = using2I("Geräte-ID: # - Falscher Versionswert: #", DeviceNr, SpsVar)
                                DebugInfo(ChangeLog)
                        End Select
                    End If

                    If bytesBB <> bytesBB_dbval Then
                        SpsVar = valHexStrI(bytesBB)
                        Select Case SpsVar
                            ' Accepted values are stored as decimal text; the logged value is 0
                            ' for 255 and value + 1 for 0-3, e.g. reported 02 is stored as "2" and
                            ' logged as 3.
                            Case 0, 1, 2, 3, 255
                                If Not DEVICE1.Write_DeviceOtherData(DeviceNr, 200, "DXOD_S1", CStr(SpsVar)) Then Return False
                                Dim NewOdVal As Integer
                                Dim AltOdDesc As String

                                If SpsVar > MAX_ZMCNT - 1 Then
                                    NewOdVal = 0 ' Neutraler Betrieb
                                Else
                                    NewOdVal = SpsVar + 1 ' Betrieb mit Depassivierung
                                End If
                                AltOdDesc = LG(1551) & "=" & CStr(NewOdVal)
                                ChangeLog = DEVICE1.Get_LeserName20(DeviceNr) & " : "
                                ChangeLog = ChangeLog & Format2(LG(494), AltOdDesc)
                                If Not DEVICE1.Update_DeviceAenderung(DeviceTyp, DeviceNr, ChangeLog, uid, DeviceMndt, DoCommit) Then Return False
                            Case Else
                                ChangeLog = using2I("Geräte-ID: # - Falscher Batterie-Depassivierungswert: #", DeviceNr, SpsVar)
                                DebugInfo(ChangeLog)
                        End Select
                    End If

                    If bytesExt <> bytesExt_dbval Then
                        SpsVar = valHexStrI(bytesExt)
                        Select Case SpsVar
                            ' Values 1 to 32 are stored in decimal, e.g. reported hex 20 is stored
                            ' as "32"; out-of-range values are only written to the debug log.
                            Case 1 To 32
                                If Not DEVICE1.Write_DeviceOtherData(DeviceNr, 200, "DXOD_S2", CStr(SpsVar)) Then Return False
                                Dim AltOdDesc As String
                                AltOdDesc = Format2(LG(1556), LG(119)) & "=" & CStr(SpsVar)
                                ChangeLog = DEVICE1.Get_LeserName20(DeviceNr) & " : "
                                ChangeLog = ChangeLog & Format2(LG(494), AltOdDesc)
                                If Not DEVICE1.Update_DeviceAenderung(DeviceTyp, DeviceNr, ChangeLog, uid, DeviceMndt, DoCommit) Then Return False
                            Case Else
                                ChangeLog = using2I("Geräte-ID: # - Falsche Office-Zeitzone: #", DeviceNr, SpsVar)
                                DebugInfo(ChangeLog)
                        End Select
                    End If
                End If
            End If
        End If

        'compare iprios with hexprios
        If (ze = zm_ze AndAlso
            loc = zm_loc AndAlso
            ext = zm_ext AndAlso
            spare = zm_spare AndAlso
            volt = zm_volt AndAlso
            comp = zm_comp) Then
            Return True
        End If

        'alle drei Prios
        If (ze <> zm_ze OrElse loc <> zm_loc) Then
            ChangeLog = ""

            If ze <> zm_ze Then
                ChangeLog = LG(1370) & "=" & CStr(valHexStrI(ze))
            End If

            If loc <> zm_loc Then
                ChangeLog = AddByComma(ChangeLog, LG(1284) & "=" & CStr(valHexStrI(loc)))
            End If

            Log = Format2(LG(494), ChangeLog)

            SpsVar = valHexStrI(ze & loc)
            If Not DEVICE1.Update_DeviceFeldX(DeviceTyp, DeviceNr, "DX_S4", CStr(SpsVar), Log, uid, DoCommit) Then Return False
        End If

        ' Any difference among the four DX_I4 bytes rewrites the whole field from the reported
        ' bytes in the same high-to-low order they were split in.
        If ext = zm_ext AndAlso
            spare = zm_spare AndAlso
            volt = zm_volt AndAlso
            comp = zm_comp Then
        Else
            'update ext-prios
            ChangeLog = ""

            If ext <> zm_ext Then
                ChangeLog = LG(1172) & "=" & CStr(valHexStrI(ext))
            End If

            If spare <> zm_spare Then
                ChangeLog = AddByComma(ChangeLog, LG(1450) & "=" & CStr(valHexStrI(spare)))
            End If

            If volt <> zm_volt Then
                ChangeLog = AddByComma(ChangeLog, LG(1451) & "=" & CStr(valHexStrI(volt)))
            End If

            If comp <> zm_comp Then
                ChangeLog = AddByComma(ChangeLog, LG(1449) & "=" & CStr(valHexStrI(comp)))
            End If

            Log = Format2(LG(494), ChangeLog)
            ' E.g. ext 01, spare 02, volt 03, comp 04 join to hex 01020304, stored as 16909060.
            SpsVar = valHexStrI(ext & spare & volt & comp)
            If Not DEVICE1.Update_DeviceFeldX(DeviceTyp, DeviceNr, "DX_I4", CStr(SpsVar), Log, uid, DoCommit) Then Return False
        End If

        ProConfChanged = True
        Return True
    End Function
    ''' <summary>
    ''' Reads the leading run of "3" and "1" characters as a number and ignores everything from the
    ''' first other character, e.g. "3130" gives 313.
    ''' </summary>
    Public Function ZMConf10ToLong(ByVal zmconf10 As String) As Integer
        Dim i As Integer
        Dim hexwert As String
        Dim p As String = ""
        Dim y As Integer
        For i = 1 To Len(zmconf10)
            hexwert = Mid(zmconf10, i, 1)
            Select Case hexwert
                Case "3" : p = p & hexwert
                Case "1" : p = p & hexwert
                Case Else : Exit For
            End Select
        Next i
        y = valI(p)
        Return y
    End Function
    ''' <summary>
    ''' Counts the devices of type 15 whose DX_I4 is not zero; MandantSelectX1 receives table name
    ''' and where text before the query for the given client number.
    ''' </summary>
    Public Function Get_AddModuleCnt(ByVal MandantNr As Integer, ByRef DbError As Boolean) As Integer
        'sql-where:  where devicetyp in ('15') and DX_I4 <> 0
        Dim erg As String
        Dim TableName As String
        Dim FieldName As String
        Dim ordby As String = " where DeviceTyp in ('15') and NOT (DX_I4 = 0)"
        TableName = "quadalin.Devices"
        FieldName = "count(DX_I4)"
        MandantSelectX1(MandantNr, TableName, ordby)
        erg = Get_Field(TableName, FieldName, ordby, DbError, False)
        Return valI(erg)
    End Function
    ''' <summary>
    ''' Falls back to LG(1264) plus " X" and the input number (e.g. " X3") when no description is
    ''' stored; a database error returns an empty string with DbError set.
    ''' </summary>
    Public Function Get_AddInputDesc(ByVal DeviceNr As Integer, ByVal AddOnInput As Integer,
                                     ByRef DbError As Boolean) As String
        Dim ret As String = ""
        Dim TableName As String
        Dim FieldName As String
        Dim StmtWhere As String
        FieldName = "Beschreibung"
        StmtWhere = "where DeviceNr=" & DeviceNr & " and Eingang=" & AddOnInput
        TableName = "quadalin.IO_Device_InputDesc"
        ret = Get_Field(TableName, FieldName, StmtWhere, DbError, False)
        If DbError Then Return ""
        If ret = "" Then ret = LG(1264) & " X" & AddOnInput
        Get_AddInputDesc = ret
    End Function
    ''' <summary>
    ''' Same lookup and fallback as for inputs, with " -&gt; 0" appended when status is 0.
    ''' </summary>
    Public Function Get_AddOutputDesc(ByVal DeviceNr As Integer, ByVal AddOnOutput As Integer,
                                      ByVal status As Integer, ByRef DbError As Boolean) As String
        Dim ret As String = ""
        Dim TableName As String
        Dim FieldName As String
        Dim StmtWhere As String
        FieldName = "Beschreibung"
        StmtWhere = "where DeviceNr=" & DeviceNr & " and Ausgang=" & AddOnOutput
        TableName = "quadalin.IO_Device_OutputDesc"
        ret = Get_Field(TableName, FieldName, StmtWhere, DbError, False)
        If DbError Then Return ""
        If ret = "" Then ret = LG(1265) & " X" & AddOnOutput
        If status = 0 Then ret = ret & " -> 0"
        Return ret
    End Function
    ''' <summary>
    ''' Hands the raw DX_I4 text back through zmconf, with empty turned into "0", and counts outputs
    ''' from its decimal digits, e.g. 31 gives 2 + 4 = 6; on a database error the Integer result is
    ''' 0.
    ''' </summary>
    Public Function Get_AddOutputCnt(ByVal DeviceNr As Integer, ByRef zmconf As String,
                                     ByRef DbError As Boolean) As Integer
        Dim FieldName As String
        Dim StmtWhere As String

        FieldName = "DX_I4"
        StmtWhere = "where DeviceNr=" & DeviceNr
        zmconf = Get_Field("quadalin.Devices", FieldName, StmtWhere, DbError, False)
        If DbError Then Return Nothing
        If zmconf = "" Then zmconf = "0"
        Get_AddOutputCnt = ZMConfOutputCnt(zmconf)
    End Function
    ''' <summary>
    ''' Each leading "3" adds 2 and each "1" adds 4 until the first other character, e.g. "3130"
    ''' gives 2 + 4 + 2 = 8.
    ''' </summary>
    Public Function ZMConfInputCnt(ByVal zmconf As String) As Integer
        Dim j As Integer
        Dim hexwert As String
        Dim InputCnt As Integer
        For j = 1 To Len(zmconf)
            hexwert = Mid(zmconf, j, 1)
            Select Case hexwert
                Case "3" : InputCnt = InputCnt + 2
                Case "1" : InputCnt = InputCnt + 4
                Case Else : Exit For
            End Select
        Next j
        ZMConfInputCnt = InputCnt
    End Function
    ''' <summary>
    ''' Same digit weighting as ZMConfInputCnt, so both counts come out equal for the same string.
    ''' </summary>
    Public Function ZMConfOutputCnt(ByVal zmconf As String) As Integer
        Dim j As Integer
        Dim hexwert As String
        Dim OutputCnt As Integer
        For j = 1 To Len(zmconf)
            hexwert = Mid(zmconf, j, 1)
            Select Case hexwert
                Case "3" : OutputCnt = OutputCnt + 2
                Case "1" : OutputCnt = OutputCnt + 4
                Case Else : Exit For
            End Select
        Next j
        ZMConfOutputCnt = OutputCnt
    End Function
    ''' <summary>
    ''' True only when the digit string provides at least as many inputs and as many outputs as the
    ''' SPS requires; both sides are evaluated since And does not short-circuit.
    ''' </summary>
    Public Function Check_OEMConfigOk(ByVal zmconf As String, ByVal spsInputCnt As Integer,
                                      ByVal spsOutputCnt As Integer) As Boolean
        Dim ZMInputCnt As Integer
        Dim ZMOutputCnt As Integer
        ZMInputCnt = ZMConfInputCnt(zmconf)
        ZMOutputCnt = ZMConfOutputCnt(zmconf)
        Return ZMInputCnt >= spsInputCnt And ZMOutputCnt >= spsOutputCnt
    End Function
    ''' <summary>
    ''' ORs the two status words and formats them as eight hex digits; the top byte picks a prefix
    ''' by its high nibble, the low 24 bits become bit text.
    ''' </summary>
    Public Function Build_SBytes(ByVal sBytesStamm As Integer, ByVal sBytesDevice As Integer,
                                 ByVal DefaultReturn As String, Optional ByVal UseAB As Boolean = False) As String
        Dim s As String
        Dim x As Byte
        s = hex0(sBytesDevice Or sBytesStamm, 8)
        x = valHexStrB(Left(s, 2))
        s = Split_SBytesDevice(Right(s, 6), "", UseAB)
        ' The high nibble selects the prefix; e.g. &H40000005 gives x = &H40, nibble 4, LG(1173)
        ' followed by "[1][3]", or "[A][3]" with UseAB.
        Select Case x \ 16
            Case 0
                ' Only a zero high nibble with no bits set returns DefaultReturn, because
                ' Split_SBytesDevice is called with an empty default.
                If s = "" Then
                    s = DefaultReturn
                Else
                    s = s
                End If
            Case 1
                s = RTrim("<Reserved-IS> " & s)
            Case 2
                s = RTrim("<Reserved-4A> " & s)
            Case 4
                s = RTrim(LG(1173) & " " & s)
            Case 8
                s = RTrim(LG(1174) & " " & s)
            Case Else
                ' High nibbles without their own text show the whole top byte in hex, e.g. x =
                ' &H30 gives "<0x30>".
                s = RTrim(using1S("<0x#>", hex0(x, 2)) & " " & s)
        End Select
        Build_SBytes = s
    End Function
    ''' <summary>
    ''' Lists the set bits from the lowest upward as 1-based numbers in brackets; with UseAB bits 1
    ''' and 2 print as "[A]" and "[B]" through Chr(zb1 + 64).
    ''' </summary>
    Private Function Split_SBytesDevice(ByVal hex6str As String, ByVal DefaultReturn As String,
                                        ByVal UseAB As Boolean) As String
        Dim val As Integer
        Dim zb1 As Integer
        Dim s As String
        s = ""
        val = valHexStrI(hex6str)
        ' The loop ends once no higher bits are set, so six hex digits take at most 24 rounds and
        ' zero yields DefaultReturn.
        While val > 0
            zb1 = zb1 + 1
            If (val And 1) = 1 Then
                If UseAB And zb1 < 3 Then
                    s = s & "[" & Chr(zb1 + 64) & "]"
                Else
                    s = s & "[" & zb1 & "]"
                End If
            End If
            val = val \ 2
        End While
        If s = "" Then s = DefaultReturn
        Split_SBytesDevice = s
    End Function
End Module
