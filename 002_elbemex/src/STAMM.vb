''' <summary>
''' Keeps person records (Stamms) and their device rights in the database in step with the
''' access-control devices. The scheduled Check_Stamm... routines look for validity periods and
''' temporary rights that have started or ended. They change the matching rows and queue per-device
''' work through Insert_OnlineCmd and Write_HandheldCmd, all with DoCommit False, so a single Commit
''' at the end of a run covers every row. Insert_Stamm, Delete_Stamm, Blacklist_Stamm and the
''' ..._All variants work through the shared dalbevio buffers: they set DeviceCount and KeyCount,
''' fill one key buffer per device index, call progdev once, then log every device left in
''' ProgFailed through Insert_OnlineCmdFailed. The other functions are lookups and inserts on
''' Stamms, Device_Rechte, Stamm_History and Aufenthalt; Insert_Device_Rechte and Insert_Aufenthalt
''' switch from an insert to an update when the insert call leaves its transaction flag True.
''' </summary>
Module STAMM
    ''' <summary>
    ''' Transponder type code "00". It appears in the device compatibility lists and the
    ''' TransponderTyp filters, and it is also the default StammTyp that Get_StammInfo returns.
    ''' </summary>
    Public Const STAMMTYP_00 As String = "00"


    ''' <summary>
    ''' Decides whether a device type can hold a key of transponder type tTyp; Delete_Stamm only
    ''' considers devices that pass this test. A device type that is not listed, or a transponder
    ''' type missing from a nested Select Case, leaves the function without a Return and so gives
    ''' the Boolean default False. Example: device "15" with "0C" gives False, device "22" with "0C"
    ''' gives True. For the same device types, the lists match the TransponderTyp filters built in
    ''' Prepare_DeviceTransponder.
    ''' </summary>
    Private Function Check_DeviceTrspTypOk(ByVal DeviceTyp As String, ByVal tTyp As String) As Boolean
        Select Case DeviceTyp
            Case "11", "12", "13"
                Return (tTyp = STAMMTYP_00 Or tTyp = "01" Or tTyp = "02" Or tTyp = "03")
            Case "15"
                Return (tTyp = STAMMTYP_00 Or tTyp = "01")
            Case "16"
                Return (tTyp = "0A")
            Case "18", "3C"
                '03.11.04: 4.0.36
                Return (tTyp = "02" Or tTyp = "03")
            Case "22"
                '04.11.04: 4.0.36
                Select Case tTyp
                    Case STAMMTYP_00, "01", "0C", "2A", "2B"
                        Return True
                End Select
            Case "32"
                Return (tTyp = STAMMTYP_00 Or tTyp = "01" Or tTyp = "0C")
            Case "34"
                '04.11.04: 4.0.36
                Select Case tTyp
                    Case STAMMTYP_00, "01", "02", "03", "0C", "2A", "2B"
                        Return True
                End Select
            Case "36", "3E", "3F"
                '03.11.04: 4.0.36
                '20.01.2010: "40" oder "30" (neu: ITT-Extension!) -> "3E"
                '21.02.2013: "3F"
                Select Case tTyp
                    Case STAMMTYP_00, "01", "0C", "2A", "2B"
                        Return True
                End Select
            Case "4B", "4F"
                '03.11.04: 4.0.36
                '20.01.2010
                '21.02.2013: "4F"
                Select Case tTyp
                    Case STAMMTYP_00, "01", "0C", "2A", "2B"
                        Return True
                    Case "02", "03"
                        ' For these device types, transponder types 02 and 03 are accepted only
                        ' while XXX_PRO_DEISTER is set; Prepare_DeviceTransponder adds 02 and 03
                        ' to its filter under the same condition.
                        Return XXX_PRO_DEISTER
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Builds the current minute as a database date-time text, with seconds fixed at 00;
    ''' Insert_Stamm_Dummy uses it as the start of a new record's validity. DateString has the form
    ''' MM-dd-yyyy and TimeString HH:mm:ss, and the Mid$ calls cut out month, day, the two century
    ''' digits, the two-digit year, hour and minute. These are joined as ddMMyyHHmm into one number
    ''' for dalbevio.PRO_Insert_Gueltig, and the five bytes it writes into dbuf are read back in the
    ''' order 2, 1, 0, 3, 4.
    ''' </summary>
    Public Function GU_VON() As String
        Dim dbuf(4) As Byte
        Dim dsec As Double
        Dim db_date, db_time As String
        Dim t_jh As String
        Dim t_tag As String
        Dim t_mon As String
        Dim t_year As String
        Dim t_hour As String
        Dim t_min As String

        db_date = DateString
        db_time = TimeString
        ' Characters 7-8 of the MM-dd-yyyy text are the century digits. They are put in front of
        ' the result directly because only the two-digit year passes through dbuf.
        t_jh = Mid$(db_date, 7, 2)
        t_year = Mid$(db_date, 9, 2)
        t_mon = Mid$(db_date, 1, 2)
        t_tag = Mid$(db_date, 4, 2)
        t_hour = Mid$(db_time, 1, 2)
        t_min = Mid$(db_time, 4, 2)
        ' Example: day 05, month 03, year 24 at 14:07 gives the text "0503241407"; converted to a
        ' Double, the leading zero disappears and the value is 503241407.
        dsec = valD(t_tag & t_mon & t_year & t_hour & t_min)
        dalbevio.PRO_Insert_Gueltig(dsec, False, 0, dbuf)

        ' The result is laid out as century, dbuf(2), "-", dbuf(1), "-", dbuf(0), " ", dbuf(3),
        ' ":", dbuf(4), ":00", each byte formatted by str0 with width 2. Insert_Stamm_Dummy
        ' converts it with WSQLLINE.Convert_DateTime.
        GU_VON = t_jh & str0(dbuf(2), 2) & "-"
        GU_VON = GU_VON & str0(dbuf(1), 2) & "-"
        GU_VON = GU_VON & str0(dbuf(0), 2) & " "
        GU_VON = GU_VON & str0(dbuf(3), 2) & ":"
        GU_VON = GU_VON & str0(dbuf(4), 2) & ":00"
    End Function

    ''' <summary>
    ''' End of validity for new records: December 31 at 23:50:59, 25 years after the current year,
    ''' capped at 2099. Example: a current year of 2050 gives 2075-12-31 23:50:59; 2080 would give
    ''' 2105, which the cap turns into 2099.
    ''' </summary>
    Private Function GU_BIS() As String
        Dim lg_jahr As Integer

        ' Characters 7 to 10 of the MM-dd-yyyy DateString are the four-digit year.
        lg_jahr = valI(Mid$(DateString, 7, 4)) + 25
        If lg_jahr > 2099 Then
            lg_jahr = 2099
        End If
        GU_BIS = lg_jahr & "-12-31 23:50:59"
    End Function

    ''' <summary>
    ''' True only when the gesperrt column reads exactly "1". Any other text, including what
    ''' Get_Field returns when no row matches, counts as not locked, so callers check DbError to
    ''' tell a failed read apart from an unlocked record.
    ''' </summary>
    Public Function Check_Stamm_Gesperrt(ByVal StammNr As Integer, _
                                         ByRef DbError As Boolean) As Boolean
        Return (Get_Field("quadalin.Stamms", "gesperrt", "where StammNr=" & StammNr, DbError) = "1")
    End Function

    ''' <summary>
    ''' A record counts as valid only if it is unlocked and the current time lies strictly between
    ''' gueltig_von and gueltig_bis. Insert_Stamm uses the result to choose between sending each
    ''' device's stored zone and the locked/invalid handling. Check_StammTempRechteBis uses it to
    ''' leave temporary rights of invalid records untouched.
    ''' </summary>
    Public Function Check_Stamm_Gueltig(ByVal StammNr As Integer, _
                                        ByRef DbError As Boolean) As Boolean
        Dim Field As String

        Field = "StammNr"

        ' gesperrt=0 is part of the filter, so a locked record is never valid, whatever its dates.
        Dim Where As String = "where StammNr=" & StammNr & " and gesperrt=0"
        Where &= " and gueltig_von < now(*)"
        Where &= " and gueltig_bis > now(*)"

        ' The query selects StammNr itself, and the result must equal it as text; no matching row
        ' therefore yields False without a separate count.
        Return (Get_Field("quadalin.Stamms", Field, Where, DbError) = CStr(StammNr))
    End Function

    ''' <summary>
    ''' Sets DX_S2=1 on every device with Status=0 and DeviceTyp 11, 12 or 13 on which the record
    ''' holds a right in VDevice_Rechte, using a nested select inside one update. Returns True only
    ''' when SQL_ExecUpdateStatement succeeds; otherwise the function ends without Return and gives
    ''' False. Check_StammGueltigVon and Check_StammGueltigBis call it with DoCommit False and
    ''' commit once at the end of their loops.
    ''' </summary>
    Private Function Write_ProgFlag_ELS1(ByVal StammNr As Integer, _
                                         ByVal DoCommit As Boolean) As Boolean
        Dim LeserSelect, SQL_Statement As String
        Dim ElsTransaction As Boolean

        'Nur "Leser" berücksichtigen, nicht den Kartenleser!!!
        LeserSelect = using2S("select DeviceNr from # where StammNr=#", _
                              "quadalin.VDevice_Rechte", StammNr)
        ' The device type filter sits inside the inner select, so only the listed types are
        ' touched; devices of other types keep their DX_S2 value even when the record has rights
        ' on them.
        LeserSelect &= using1S(" and DeviceTyp in (#)", "'11','12','13'")
        SQL_Statement = using1S("update # set DX_S2=1 ", _
                                "quadalin.Devices")
        SQL_Statement &= using1S("where DeviceNr in (#) and Status=0", LeserSelect)
        If SQL_ExecUpdateStatement(TBL_LESER, "", SQL_Statement, 100, _
                                   ElsTransaction, "", -1, DoCommit) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Activates records whose validity has started: rows flagged gu_von_aktivieren=1, unlocked and
    ''' past gueltig_von. Rows whose gueltig_bis is also still in the future are read and processed
    ''' one by one: the flag is cleared, the change stamp is set, and an online 'GU' command,
    ''' handheld 'ZU' commands and the reader flag are written. A second count without the end-date
    ''' test only decides whether the closing update is still needed for flagged rows that have
    ''' already expired. Any failed step leaves the sub before Commit.
    ''' </summary>
    Public Sub Check_StammGueltigVon()
        ' The run is skipped when MultiServerOk and ValidCheckDisabled are both set; each
        ' scheduled check in this module starts with the same guard.
        If MultiServerOk AndAlso ValidCheckDisabled Then
            Exit Sub
        End If

        Dim Done, DbError, StammTransaction As Boolean
        Dim i, j, LastMndt As Integer
        Dim Tabelle, SQL_Statement As String
        Dim Field, Where, Where2, WhereStamm, OrderBy As String
        Dim ssx As String
        Dim maxZF, CntZF As Integer
        Dim ZF(,) As String
        Dim TimeOut As Boolean
        Dim StammNr As Integer
        Dim ValidRecCnt As Integer
        Dim StammValidRecCnt As Boolean

        Tabelle = "quadalin.Stamms"
        Field = "Count(*)"
        ' gu_von_aktivieren marks records waiting for their start. Check_StammGueltigX sets it
        ' when it installs a new validity period, which ties that check to this one.
        Where = "where (gu_von_aktivieren=1) and (gesperrt=0) and (gueltig_von < now(*))"
        Where2 = " and (gueltig_bis > now(*))"

        ' Counts rows that have started and not yet ended. The count also sizes ZF; rows and
        ' columns are read from index 1, so index 0 stays unused.
        maxZF = Get_Result(Tabelle, Field, Where & Where2, DbError)
        If DbError Then
            Exit Sub
        End If

        ' With no active rows, the count without the end-date test finds flagged rows whose whole
        ' period has already ended. If there are none, the run ends; otherwise control drops to
        ' the closing update, which only clears their flag and sends nothing to any device.
        If maxZF = 0 Then
            maxZF = Get_Result(Tabelle, Field, Where, DbError)
            If DbError Then
                Exit Sub
            End If
            If maxZF = 0 Then
                Exit Sub
            End If
        Else
            CntZF = 3
            ReDim ZF(maxZF, CntZF)

            Field = "StammNr,MandantNr,LetzteAenderung_von"
            OrderBy = "order by StammNr"
            If Not ReadXRowsXFields(Tabelle, Field, Where & Where2, OrderBy, _
                                    CntZF, maxZF, ZF, 100, StammTransaction, _
                                    ValidRecCnt, TimeOut, 0) Then
                ZF = Nothing
                Exit Sub
            End If
            ' ValidRecCnt is the number of rows actually read and is the loop bound; maxZF only
            ' sized the array and may be larger.
            If ValidRecCnt = 0 Then
                ZF = Nothing
                Exit Sub
            End If

            ' Clearing the flag keeps the row out of the next run; VALID_CHECK is recorded as the
            ' author of the change.
            Field = "gu_von_aktivieren=0,LetzteAenderung_am=now(*)," & _
                    "LetzteAenderung_von=" & AddHk(VALID_CHECK) & " "

            ' Each failure inside the loop exits before Commit, so earlier rows of this run stay
            ' uncommitted; ZF is released on every exit path.
            For i = 1 To ValidRecCnt
                StammNr = valI(ZF(i, 1))
                LastMndt = valI(ZF(i, 2))

                WhereStamm = "where StammNr=" & ZF(i, 1)
                SQL_Statement = "update " & Tabelle & " set " & Field & WhereStamm

                ' The journal text is the card name followed by lg(65); LastMndt passes the
                ' record's MandantNr with the change.
                Done = SQL_ExecUpdateStatement(TBL_STAMMSATZ, _
                                               Get_KartenName20(StammNr) & " :  " & lg(65), _
                                               SQL_Statement, 0, StammTransaction, _
                                               VALID_CHECK, LastMndt, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                ' When the last change came from VALID_LESER, the command parameter is "GU";
                ' otherwise it is "G+". Insert_Stamm handles "GU", "G+" and "G-" as special values
                ' of its zzone argument: "G+" and "G-" set ActionBlacklist and "GU" sets ActionGU.
                If ZF(i, 3) = VALID_LESER Then
                    ssx = "GU"
                Else
                    ssx = "G+"
                End If
                ' Line -1 and device 0 address the record as a whole; Check_StammGueltigBis and
                ' Check_StammGueltigX queue their record-wide commands the same way.
                Done = Insert_OnlineCmd("GU", -1, 0, StammNr, ssx, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                ' Every handheld in hDevice(1..HandheldCount) gets a 'ZU' command for device 0
                ' with parameter "0"; Check_StammGueltigBis sends the same command with "1" when a
                ' record expires.
                For j = 1 To HandheldCount
                    Done = Write_HandheldCmd("ZU", hDevice(j), 0, StammNr, "0", False)
                    If Not Done Then
                        ZF = Nothing
                        Exit Sub
                    End If
                Next

                ' Marks the record's devices of type 11 to 13 through DX_S2, see
                ' Write_ProgFlag_ELS1.
                Done = Write_ProgFlag_ELS1(StammNr, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If
            Next
            ZF = Nothing

            StammValidRecCnt = True
        End If

        ' The closing update clears gu_von_aktivieren on every row matching the started-period
        ' filter without the end-date test. Flagged rows whose whole period lies in the past are
        ' cleared here as well, and no device command is ever sent for them.
        Field = "gu_von_aktivieren=0 "
        SQL_Statement = "update " & Tabelle & " set " & Field & Where
        Done = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", SQL_Statement, 100100, _
                                       StammTransaction, "", -1, False)
        If Not Done Then
            Exit Sub
        End If

        ' Commit runs if rows were processed. If none were, it runs only when the closing update
        ' left StammTransaction False.
        If Not StammValidRecCnt Then
            StammValidRecCnt = Not StammTransaction
        End If

        If StammValidRecCnt Then
            Commit()
        End If
    End Sub

    ''' <summary>
    ''' Locks every unlocked record whose gueltig_bis has passed. Each record gets gesperrt=1 with a
    ''' change stamp, an online 'GU' command with parameter "G-", a 'ZU' handheld command with "1",
    ''' and the reader flag. With no expired rows the run returns at once. Commit is reached only
    ''' when every row succeeded; an early exit leaves the changes uncommitted.
    ''' </summary>
    Public Sub Check_StammGueltigBis()
        If MultiServerOk AndAlso ValidCheckDisabled Then
            Exit Sub
        End If

        Dim Done, DbError, StammTransaction As Boolean
        Dim i, j, ir As Integer
        Dim Tabelle, SQL_Statement As String
        Dim Field, Where, OrderBy As String
        Dim maxZF, CntZF As Integer
        Dim ZF(,) As String
        Dim TimeOut As Boolean
        Dim StammNr As Integer
        Dim ValidRecCnt As Integer

        Tabelle = "quadalin.Stamms"
        Field = "Count(*)"
        ' Locked records are excluded, so setting gesperrt=1 below is what keeps a record out of
        ' later runs.
        Where = "where (gesperrt=0) and (gueltig_bis < now(*))"

        ' A count error and a zero count both end the run.
        maxZF = Get_Result(Tabelle, Field, Where, DbError)
        If DbError Or maxZF = 0 Then
            Exit Sub
        End If

        CntZF = 2
        ReDim ZF(maxZF, CntZF)

        Field = "StammNr,MandantNr"
        OrderBy = "order by StammNr"
        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, maxZF, ZF, 100, StammTransaction, _
                                ValidRecCnt, TimeOut, 0) Then
            ZF = Nothing
            Exit Sub
        End If
        If ValidRecCnt = 0 Then
            ZF = Nothing
            Exit Sub
        End If

        Field = "gesperrt=1, LetzteAenderung_am=now(*), " & _
                "LetzteAenderung_von=" & AddHk(VALID_CHECK) & " "

        For i = 1 To ValidRecCnt
            StammNr = valI(ZF(i, 1))
            ' ir carries the record's MandantNr to the journal call below; the journal text uses
            ' lg(66) with the value 1.
            ir = valI(ZF(i, 2))

            Where = "where StammNr=" & ZF(i, 1)
            SQL_Statement = "update " & Tabelle & " set " & Field & Where

            Done = SQL_ExecUpdateStatement(TBL_STAMMSATZ, _
                                           Get_KartenName20(StammNr) & " :  " & using1I(lg(66), 1), _
                                           SQL_Statement, 0, StammTransaction, _
                                           VALID_CHECK, ir, False)
            If Not Done Then
                ZF = Nothing
                Exit Sub
            End If

            ' "G-" is the zzone code that Insert_Stamm turns into a blacklist action with zone
            ' "0".
            Done = Insert_OnlineCmd("GU", -1, 0, StammNr, "G-", False)
            If Not Done Then
                ZF = Nothing
                Exit Sub
            End If

            ' Handheld parameter "1" here, against "0" in Check_StammGueltigVon.
            For j = 1 To HandheldCount
                Done = Write_HandheldCmd("ZU", hDevice(j), 0, StammNr, "1", False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If
            Next

            ' Reader flag for device types 11 to 13, as in Check_StammGueltigVon.
            Done = Write_ProgFlag_ELS1(StammNr, False)
            If Not Done Then
                ZF = Nothing
                Exit Sub
            End If
        Next

        ZF = Nothing

        ' Unlike the start check, this Commit does not depend on StammTransaction; it runs once
        ' every row succeeded.
        Commit()
    End Sub

    ''' <summary>
    ''' Reactivates locked records whose main validity has ended but which still have an open extra
    ''' period in VStamms_GueltigX; transponder type FF is excluded. Only the earliest such period
    ''' of each record is used: the record is unlocked, its gueltig_von and gueltig_bis are replaced
    ''' by that period, and gu_von_aktivieren is set, so Check_StammGueltigVon sends the device
    ''' commands once the new start has passed. Expired rows of Stamm_GueltigX are then deleted.
    ''' Unlike the other checks, failures here call Rollback before leaving.
    ''' </summary>
    Public Sub Check_StammGueltigX()
        If MultiServerOk AndAlso ValidCheckDisabled Then
            Exit Sub
        End If
        ' The check runs only when FENVOLIO_VERSION is set.
        If Not FENVOLIO_VERSION Then
            Exit Sub
        End If

        Dim GueltigXVonDate As Date
        Dim LastMndt As Integer
        Dim Done, Done_X, DbError, StammTransaction As Boolean
        Dim StammValidRecCnt, TimeOut As Boolean
        Dim i, j As Integer
        Dim Tabelle, SQL_Statement As String
        Dim Field As String
        Dim Where, OrderBy As String
        Dim maxZF, maxZF_X As Integer
        Dim ZF(,) As String
        Dim ValidRecCnt As Integer
        Dim StammNr As Integer
        Dim ZF_StammNr() As Integer
        Dim StammNr_Used As Boolean
        Dim StammIdx As Integer
        Dim GV_Von, GV_Bis, StNotiz As String

        Tabelle = "quadalin.VStamms_GueltigX"
        Field = "count(StammNr)"
        ' Only locked records qualify, such as those Check_StammGueltigBis locked after
        ' gueltig_bis passed; the update below unlocks them.
        Where = "where gesperrt=1 and StammGueltigBis < now(*) and " & _
                 "GueltigXBis > now(*) and not (TransponderTyp='FF')"
        ' count(StammNr) counts period rows, so a record with several open periods is counted more
        ' than once; the loop below drops the repeats.
        maxZF = Get_Result(Tabelle, Field, Where, DbError)
        If DbError Then
            Exit Sub
        End If

        ' With nothing to reactivate, maxZF is reused to count expired extra periods. The run goes
        ' on to the delete only if there are any.
        If maxZF = 0 Then
            Tabelle = "quadalin.Stamm_GueltigX"
            Where = "where Gueltig_bis < now(*)"
            maxZF = Get_Result(Tabelle, Field, Where, DbError)
            If DbError Or maxZF = 0 Then
                Exit Sub
            End If
        Else
            maxZF_X = 4
            ReDim ZF(maxZF, maxZF_X)

            Field = "StammNr,GueltigXVon,GueltigXBis,MandantNr"
            ' Ordering by StammNr and then GueltigXVon puts all periods of one record next to each
            ' other, earliest first; the duplicate check in the loop relies on this order.
            OrderBy = "order by StammNr,GueltigXVon"
            If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                    maxZF_X, maxZF, ZF, 100, StammTransaction, _
                                    ValidRecCnt, TimeOut, 0) Then
                ZF = Nothing
                Exit Sub
            End If
            If ValidRecCnt = 0 Then
                ZF = Nothing
                Exit Sub
            End If

            ' ZF_StammNr(i) holds the StammNr of row i once that row is taken as its record's
            ' first row; StammIdx is the index of the last such row.
            ReDim ZF_StammNr(ValidRecCnt)
            StammIdx = 1

            Tabelle = "quadalin.Stamms"
            ' Field contains two quoted '#' placeholders for the new start and end; using2S fills
            ' them per record.
            Field = "gesperrt=0, Gueltig_von='#', Gueltig_bis='#'," & _
                    "gu_von_aktivieren=1,"
            Field &= "LetzteAenderung_am=now(*), LetzteAenderung_von='" & VALID_CHECK & "' "

            For i = 1 To ValidRecCnt
                StammNr = valI(ZF(i, 1))

                StammNr_Used = False
                ' Rows of one record are adjacent, so the scan can start at StammIdx. Example:
                ' rows 1 to 3 for record 7 and row 4 for record 9. Row 1 is taken
                ' (ZF_StammNr(1)=7, StammIdx=1), rows 2 and 3 find 7 at index 1 and are skipped,
                ' and row 4 finds no 9 and is taken.
                If i > 1 Then
                    For j = StammIdx To ValidRecCnt
                        If ZF_StammNr(j) = StammNr Then
                            StammNr_Used = True
                            Exit For
                        End If
                    Next
                End If
                If StammNr_Used Then
                    Continue For
                End If

                ' The record is marked before the date test, so its later periods are skipped even
                ' when this earliest one is too far ahead to be used now.
                ZF_StammNr(i) = StammNr
                StammIdx = i
                ' Only the first 10 characters, the date part, are converted, so the time of day
                ' plays no part in the month test.
                GueltigXVonDate = CDate(Left(ZF(i, 2), 10))

                ' DateDiff in months counts calendar-month boundaries and ignores days. Example:
                ' now in January with a start in March gives 2, and the record waits for a later
                ' run; a start anywhere in February gives 1 and the period is installed now.
                ' Because gu_von_aktivieren is set, Check_StammGueltigVon acts on it only after
                ' gueltig_von has passed.
                If DateDiff(DateInterval.Month, Now, GueltigXVonDate) >= 2L Then
                    Continue For
                End If

                ' Left 19 keeps the yyyy-MM-dd HH:mm:ss part of the database text.
                GV_Von = Left(ZF(i, 2), 19)
                GV_Bis = Left(ZF(i, 3), 19)
                LastMndt = valI(ZF(i, 4))

                Where = "where StammNr=" & ZF(i, 1)
                ' The new period goes in through the placeholders of Field, keyed by the record's
                ' StammNr.
                SQL_Statement = "update " & Tabelle & _
                                " set " & using2S(Field, GV_Von, GV_Bis) & Where

                StNotiz = Get_KartenName20(StammNr) & " :  " & using1I(lg(66), 0)
                ' The journal note lists the card name, lg(66) with the value 0, and the new start
                ' and end as converted by DateTimeDbToGr.
                StNotiz = AddByComma(StNotiz, using1S(lg(275), DateTimeDbToGr(GV_Von, False)))
                StNotiz = AddByComma(StNotiz, using1S(lg(276), DateTimeDbToGr(GV_Bis, False)))
                Done_X = SQL_ExecUpdateStatement(TBL_STAMMSATZ, StNotiz, _
                                                 SQL_Statement, 0, StammTransaction, _
                                                 VALID_CHECK, LastMndt, False)
                If Not Done_X Then
                    ZF = Nothing
                    ZF_StammNr = Nothing
                    ' Rollback discards the uncommitted changes of this run, including those of
                    ' records handled earlier in the loop.
                    Rollback()
                    Exit Sub
                End If

                Done = Insert_OnlineCmd("GU", -1, 0, StammNr, "GU", False)
                If Not Done Then
                    ZF = Nothing
                    ZF_StammNr = Nothing
                    Rollback()
                    Exit Sub
                End If
            Next

            ZF = Nothing
            ZF_StammNr = Nothing

            ' Setting this flag makes Commit run regardless of what the delete does to
            ' StammTransaction.
            StammValidRecCnt = True
        End If

        ' Expired extra periods are deleted whether or not any record was reactivated above.
        Tabelle = "quadalin.Stamm_GueltigX"
        Where = " where Gueltig_bis < now(*)"
        SQL_Statement = "delete from " & Tabelle & Where
        Done = SQL_ExecDeleteStatement(TBL_STAMMSATZ, "", SQL_Statement, 100100, _
                                       StammTransaction, "", -1, False)
        If Not Done Then
            Rollback()
            Exit Sub
        End If

        ' With no reactivation, Commit depends on the delete leaving StammTransaction False.
        If Not StammValidRecCnt Then
            StammValidRecCnt = Not StammTransaction
        End If

        If StammValidRecCnt Then
            Commit()
        End If
    End Sub

    ''' <summary>
    ''' Applies temporary device rights whose period has started. It takes rows of
    ''' VDevice_TempRechte flagged for activation, with the record unlocked and currently valid and
    ''' the temporary period begun and not yet ended. Each row becomes a Device_Rechte entry with
    ''' its zone through Insert_Device_Rechte; its own flag is then cleared by LfdNr, the record is
    ''' stamped, and online and handheld 'ZU' commands carry line, device and zone. The two counts
    ''' and the closing update work as in Check_StammGueltigVon, here clearing temporary rights that
    ''' ended before they were applied.
    ''' </summary>
    Public Sub Check_StammTempRechteVon()
        If MultiServerOk AndAlso ValidCheckDisabled Then
            Exit Sub
        End If

        Dim Done, DbError, StammTransaction As Boolean
        Dim i, j As Integer
        Dim Tabelle, SQL_Statement As String
        Dim Field, Where, Where2, OrderBy As String
        Dim ssx As String
        Dim maxZF, CntZF As Integer
        Dim ZF(,) As String
        Dim TimeOut As Boolean
        Dim StammValidRecCnt As Boolean
        Dim LfdNr, StammNr, LineNr, DeviceNr, ZeitzonenNr As Integer
        Dim ValidRecCnt, DeviceMandantNr As Integer

        Tabelle = "quadalin.VDevice_TempRechte"
        Field = "Count(*)"
        Where = "where (TempGuVonAktivieren=1) and (gesperrt=0)"
        Where &= " and (StammGueltigVon < now(*)) and (StammGueltigBis > now(*))"
        Where &= " and (TempGueltigVon < now(*))"
        Where2 = " and (TempGueltigBis > now(*))"

        ' The first count includes the TempGueltigBis test. If it finds nothing, the count without
        ' that test decides whether the closing flag reset is needed.
        maxZF = Get_Result(Tabelle, Field, Where & Where2, DbError)
        If DbError Then
            Exit Sub
        End If

        If maxZF = 0 Then
            maxZF = Get_Result(Tabelle, Field, Where, DbError)
            If DbError Then
                Exit Sub
            End If
            If maxZF = 0 Then
                Exit Sub
            End If
        Else
            CntZF = 6
            ReDim ZF(maxZF, CntZF)

            Field = "LfdNr,StammNr,LineNr,DeviceNr,ZeitzonenNr,DeviceMandantNr"
            ' Rows arrive ordered by record and device; each is handled on its own, so the order
            ' only fixes the sequence of commands.
            OrderBy = "order by StammNr,DeviceNr"
            ssx = Where & Where2
            If Not ReadXRowsXFields(Tabelle, Field, ssx, OrderBy, _
                                    CntZF, maxZF, ZF, 100, StammTransaction, _
                                    ValidRecCnt, TimeOut, 0) Then
                ZF = Nothing
                Exit Sub
            End If
            If ValidRecCnt = 0 Then
                ZF = Nothing
                Exit Sub
            End If

            ' The updates go to the table behind the view, keyed by LfdNr.
            Tabelle = "quadalin.Device_TempRechte"
            Field = "gu_von_aktivieren=0," & _
                    "LetzteAenderung_am=now(*)," & _
                    "LetzteAenderung_von=" & AddHk(VALID_CHECK) & " "

            For i = 1 To ValidRecCnt
                LfdNr = valI(ZF(i, 1))
                StammNr = valI(ZF(i, 2))
                LineNr = valI(ZF(i, 3))
                DeviceNr = valI(ZF(i, 4))
                ZeitzonenNr = valI(ZF(i, 5))
                DeviceMandantNr = valI(ZF(i, 6))

                ' Insert_Device_Rechte creates the right or overwrites the zone of an existing
                ' one. The zone to restore later is read by Check_StammTempRechteBis from
                ' ZeitzonenNrZuvor, which this module never writes.
                Done = Insert_Device_Rechte(StammNr, DeviceNr, ZeitzonenNr, VALID_CHECK, DeviceMandantNr, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                ' The flag reset names no journal table and no description, unlike the
                ' record-level updates.
                Where = "where LfdNr=" & LfdNr
                SQL_Statement = "update " & Tabelle & " set " & Field & Where

                Done = SQL_ExecUpdateStatement("", "", SQL_Statement, 0, _
                                               StammTransaction, "", -1, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                ' The record gets a change stamp because one of its device rights changed.
                Done = Update_StammAenderung(StammNr, VALID_CHECK, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                ' The command is for this one line and device, with the new zone, unlike the
                ' record-wide commands of the validity checks.
                Done = Insert_OnlineCmd("ZU", LineNr, DeviceNr, StammNr, ZeitzonenNr, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                For j = 1 To HandheldCount
                    Done = Write_HandheldCmd("ZU", hDevice(j), DeviceNr, StammNr, ZeitzonenNr, False)
                    If Not Done Then
                        ZF = Nothing
                        Exit Sub
                    End If
                Next
            Next
            ZF = Nothing

            StammValidRecCnt = True
        End If

        Tabelle = "quadalin.Device_TempRechte"
        Field = "gu_von_aktivieren=0 "
        ' Temporary rights that ended while still flagged are cleared without ever being applied,
        ' so the fallback count stops finding them on later runs.
        Where = "where (gu_von_aktivieren=1) and (Gueltig_bis < now(*))"
        SQL_Statement = "update " & Tabelle & " set " & Field & Where
        Done = SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, "", SQL_Statement, _
                                       100100, StammTransaction, "", -1, False)
        If Not Done Then
            ZF = Nothing
            Exit Sub
        End If

        If Not StammValidRecCnt Then
            StammValidRecCnt = Not StammTransaction
        End If

        If StammValidRecCnt Then
            Commit()
        End If
    End Sub

    ''' <summary>
    ''' Ends temporary rights by restoring the zone stored in ZeitzonenNrZuvor, for rows flagged
    ''' TempGuBisDeaktivieren whose period has ended. If the record is valid and still has a right
    ''' on the device, a previous zone of 0 deletes the right and any other value rewrites it; the
    ''' row's flag is then set to 0, the record is stamped, and 'ZU' commands go online and to the
    ''' handhelds. If the record is invalid or has no right there, ZR_Ist is -1, the flag is set to
    ''' 2 and no command is sent. Commit follows only when all rows succeed.
    ''' </summary>
    Public Sub Check_StammTempRechteBis()
        If MultiServerOk AndAlso ValidCheckDisabled Then
            Exit Sub
        End If

        Dim Done, StammTransaction, DbError, StammGueltig As Boolean
        Dim i, j As Integer
        Dim Tabelle, SQL_Statement As String
        Dim Field, Where, OrderBy As String
        Dim ssx As String
        Dim maxZF, CntZF As Integer
        Dim ZF(,) As String
        Dim TimeOut As Boolean
        Dim LfdNr, StammNr, LineNr, DeviceNr, ZeitzonenNr As Integer
        Dim ValidRecCnt, ZR_Ist, DeviceMandantNr As Integer

        Tabelle = "quadalin.VDevice_TempRechte"
        Field = "Count(*)"
        Where = "where (TempGuBisDeaktivieren=1) and (gesperrt=0) and " & _
                  "(TempGueltigBis < now(*))"

        ' A count error or zero rows ends the run without any update.
        maxZF = Get_Result(Tabelle, Field, Where, DbError)
        If DbError Or maxZF = 0 Then
            Exit Sub
        End If

        CntZF = 6
        ReDim ZF(maxZF, CntZF)

        ' ZeitzonenNrZuvor is read into column 5 and used as ZeitzonenNr below, so devices receive
        ' the zone held before the temporary right.
        Field = "LfdNr,StammNr,LineNr,DeviceNr,ZeitzonenNrZuvor,DeviceMandantNr"
        OrderBy = "order by StammNr,DeviceNr"
        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, maxZF, ZF, 100, StammTransaction, _
                                ValidRecCnt, TimeOut, 0) Then
            ZF = Nothing
            Exit Sub
        End If
        If ValidRecCnt = 0 Then
            ZF = Nothing
            Exit Sub
        End If

        Tabelle = "quadalin.Device_TempRechte"
        Field = "gu_bis_deaktivieren=0, LetzteAenderung_am=now(*), " & _
                "LetzteAenderung_von=" & AddHk(VALID_CHECK) & " "
        ssx = "gu_bis_deaktivieren=2 "

        For i = 1 To ValidRecCnt
            LfdNr = valI(ZF(i, 1))
            StammNr = valI(ZF(i, 2))
            LineNr = valI(ZF(i, 3))
            DeviceNr = valI(ZF(i, 4))
            ZeitzonenNr = valI(ZF(i, 5))
            DeviceMandantNr = valI(ZF(i, 6))

            ' A read error aborts the run without Commit; an invalid record is not an error and
            ' takes the ZR_Ist = -1 path.
            StammGueltig = Check_Stamm_Gueltig(StammNr, DbError)
            If DbError Then
                ZF = Nothing
                Exit Sub
            End If
            If StammGueltig Then
                ' Get_Device_Rechte sets ZR_Ist to -1 when the record has no right row on this
                ' device.
                If Not Get_Device_Rechte(StammNr, DeviceNr, ZR_Ist) Then
                    ZF = Nothing
                    Exit Sub
                End If

                If ZR_Ist = -1 Then
                    If DebugOn Then
                        ZeitzonenNr = 0
                    End If
                Else
                    ' A previous zone of 0 removes the right instead of storing zone 0; the device
                    ' commands below still carry 0.
                    If ZeitzonenNr = 0 Then
                        If Not Delete_Device_Rechte(StammNr, DeviceNr, VALID_CHECK, _
                                                    DeviceMandantNr, False) Then
                            ZF = Nothing
                            Exit Sub
                        End If
                    Else
                        If Not Insert_Device_Rechte(StammNr, DeviceNr, ZeitzonenNr, _
                                                    VALID_CHECK, DeviceMandantNr, False) Then
                            ZF = Nothing
                            Exit Sub
                        End If
                    End If
                End If
            Else
                ZR_Ist = -1
            End If

            Where = "where LfdNr=" & LfdNr
            ' Value 2 marks rows closed without touching rights or devices; the other branch
            ' resets the flag to 0 and writes the change stamp.
            If ZR_Ist = -1 Then
                SQL_Statement = "update " & Tabelle & " set " & ssx & Where
            Else
                SQL_Statement = "update " & Tabelle & " set " & Field & Where
            End If

            Done = SQL_ExecUpdateStatement("", "", SQL_Statement, 0, _
                                           StammTransaction, "", -1, False)
            If Not Done Then
                ZF = Nothing
                Exit Sub
            End If

            ' Only rows whose right was changed produce a record stamp and device commands.
            If ZR_Ist <> -1 Then
                Done = Update_StammAenderung(StammNr, VALID_CHECK, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                Done = Insert_OnlineCmd("ZU", LineNr, DeviceNr, StammNr, ZeitzonenNr, False)
                If Not Done Then
                    ZF = Nothing
                    Exit Sub
                End If

                For j = 1 To HandheldCount
                    Done = Write_HandheldCmd("ZU", hDevice(j), DeviceNr, StammNr, ZeitzonenNr, False)
                    If Not Done Then
                        ZF = Nothing
                        Exit Sub
                    End If
                Next
            End If
        Next
        ZF = Nothing

        Commit()
    End Sub

    ''' <summary>
    ''' Removes a record's right on one device, or with StammNr -1 every right on that device, and
    ''' then the record's group assignments for the groups linked through the same filter. Group
    ''' numbers come from VStamms_BE_GpZuordnung or VStamms_GpZuordnung, depending on USE_AREA_ZUO,
    ''' and are collected as a comma list from Gruppen_Zuordnung. Returns True only when the deletes
    ''' and the lookup succeed; an empty group list counts as success.
    ''' </summary>
    Public Function Delete_Device_Rechte(ByVal StammNr As Integer, _
                                         ByVal DeviceNr As Integer, _
                                         ByVal uid As String, _
                                         ByVal MandantNr As Integer, _
                                         ByVal DoCommit As Boolean) As Boolean
        Dim DbError, StammTransaction As Boolean
        Dim SQLCmd, Tabelle, ADName As String
        Dim Field, Where, description As String
        Dim Select_GruppeNr As String

        Tabelle = "quadalin.Device_Rechte"
        ' With StammNr -1 the filter names only the device, and the journal text names the device
        ' with lg(67) instead of a record.
        If StammNr = -1 Then
            Where = using1I("where DeviceNr=#", DeviceNr)
            description = Get_LeserName20(DeviceNr) & " " & lg(67)
        Else
            Where = using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)
            description = Get_KartenName20(StammNr) & " - " & Get_LeserName20(DeviceNr)
        End If

        SQLCmd = using2S("DELETE FROM # #", Tabelle, Where)
        ' The group part runs only after the rights delete has succeeded.
        If Not SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, description, SQLCmd, 100, _
                                       StammTransaction, uid, MandantNr, DoCommit) Then
            Exit Function
        End If

        If USE_AREA_ZUO Then
            Tabelle = "quadalin.VStamms_BE_GpZuordnung"
        Else
            Tabelle = "quadalin.VStamms_GpZuordnung"
        End If
        ' Where still holds the rights filter at this point; it is wrapped into a subquery before
        ' being replaced by the group filter.
        Select_GruppeNr = "select GruppenNr from " & Tabelle & " " & Where
        Where = "where GruppenNr in (" & Select_GruppeNr & ")"
        Tabelle = "quadalin.Gruppen_Zuordnung"

        ' With USE_MSSQL or USE_FBSQL, WSQLLINE.Get_FieldList joins the distinct numbers;
        ' otherwise list(distinct ...) builds the list in SQL. In both cases ADName is a
        ' comma-separated list placed directly into an IN clause.
        If USE_MSSQL Or USE_FBSQL Then
            Field = "distinct GruppenNr"
            ADName = WSQLLINE.Get_FieldList(Tabelle, Field, Where, DbError, False)
        Else
            Field = "list(distinct GruppenNr)"
            ADName = Get_Field(Tabelle, Field, Where, DbError)
        End If
        If DbError Then
            Exit Function
        End If

        ' An empty list means there is no group assignment to remove.
        If ADName <> "" Then
            ' Example: StammNr 12 with ADName "3,8" gives "where StammNr=12 and GruppenNr in
            ' (3,8)".
            Where = "where StammNr=" & StammNr & " and GruppenNr in (" & ADName & ")"
            description = Get_KartenName20(StammNr) & " - " & lg(265) & ": " & ADName
            SQLCmd = using2S("DELETE FROM # #", Tabelle, Where)
            If Not SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, description, SQLCmd, _
                                           100, StammTransaction, uid, MandantNr, DoCommit) Then
                Exit Function
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sends a single transponder key to device types 22, 36, 4B and 4F, and only in
    ''' PRO_TRSMODE_INTELLIGENT mode. cmdpara carries two type characters, eight serial characters
    ''' and an optional tail. StammNr1 = 0 selects the insert path (text " [+]  ", progdev "V°");
    ''' any other value selects the other path (" [--]  ", "U°"). The key is placed into each
    ''' reachable device's buffer, progdev runs once, and devices that were offline or failed are
    ''' logged with the original cmd and cmdpara.
    ''' </summary>
    Public Sub Blacklist_Stamm(ByVal cmd As String, ByVal DeviceNr As Integer, _
                               ByVal StammNr1 As Integer, ByVal cmdpara As String)
        Dim ActionInsert, ProgDevice As Boolean
        Dim msg1, msg2, msg3 As String
        Dim Dev As Integer
        Dim DbError As Boolean
        Dim StammNr As Integer
        Dim trsTyp2, trsSNr8, trsText, trsPara As String
        Dim sStamm_Tabelle, sStamm_Feld, sStamm_Where As String

        If Not PRO_TRSMODE_INTELLIGENT Then
            Exit Sub
        End If

        ' Only StammNr1 decides the action; the StammNr looked up below is used just for the
        ' displayed name.
        ActionInsert = (StammNr1 = 0)

        ' Example: cmdpara "0C1234ABCD XY" gives trsTyp2 "0C", trsSNr8 "1234ABCD" and trsPara "
        ' XY"; the display text is "0C.1234ABCD" followed by the tail passed through AddHdLR.
        trsTyp2 = Mid(cmdpara, 1, 2)
        trsSNr8 = Mid(cmdpara, 3, 8)
        trsPara = Mid(cmdpara, 11) 'ext.parameter...

        trsText = trsTyp2
        trsText &= "." & trsSNr8
        If trsPara <> "" Then
            trsText &= " " & AddHdLR(trsPara)
        End If

        sStamm_Tabelle = "quadalin.Stamms"
        sStamm_Feld = "StammNr"
        sStamm_Where = "where TransponderTyp=" & AddHk(trsTyp2) & _
                        " and TransponderSNr=" & AddHk(trsSNr8)
        ' A result of 0 or less shows lg(312) with the raw transponder text instead of a card
        ' name.
        StammNr = Get_Result(sStamm_Tabelle, sStamm_Feld, sStamm_Where, DbError)
        If DbError Then
            Exit Sub
        End If

        If StammNr > 0 Then
            msg3 = Get_KartenName20(StammNr)
        Else
            msg3 = lg(312) & ": " & trsText
        End If

        ' DeviceCount and KeyCount size the shared buffers before any Set_KeyBuf call. At least
        ' one device slot is kept even with no active devices, and one key per device is enough
        ' for a single transponder.
        dalbevio.DeviceCount = MaxI(ActiveDevices, 1)
        dalbevio.KeyCount = 1

        If DeviceNr = 0 Then
            If ActionInsert Then
                msg1 = " [+]  "
            Else
                msg1 = " [--]  "
            End If
            msg1 = msg3 & " - " & lg(313) & msg1 & AddHdLR(lg(314))
            onlineF.AddToText(msg1, 9, False, False)

            ' Other device types are skipped silently; they get neither a key nor a failure entry.
            For Dev = 1 To ActiveDevices
                Select Case xDevice(Dev).DeviceTyp.Value
                    Case "22", "36", "4B", "4F"
                        'ok
                    Case Else
                        Continue For
                End Select

                ' SetOnlineProgDev decides from type and OnlineStatus whether the device can be
                ' programmed now. Only then is its buffer filled and ProgDevice set; otherwise a
                ' failure entry is written when Display_NotOnline returns True.
                If SetOnlineProgDev(xDevice(Dev).DeviceTyp.Value, _
                                    xDevice(Dev).OnlineStatus) Then
                    ProgDevice = True
                    dalbevio.Set_DevKeyCntBuf(Dev, 1)
                    ' Type and serial are parsed from hex text, for example "0C" becomes 12; the
                    ' last argument is 0.
                    dalbevio.Set_KeyBuf(Dev, 1, valHexStrB(trsTyp2), _
                                      valHexStrI(trsSNr8), 0)
                Else
                    msg1 = LeserNameX(xDevice(Dev))
                    If Display_NotOnline(xDevice(Dev).DeviceTyp.Value, msg1) Then
                        Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, StammNr1, _
                                               cmdpara)
                    End If
                End If
            Next
        Else
            ' Get_DeviceIndex returns 0 for a device outside the active list. Such a device cannot
            ' be reached, so its failure entry uses index 0 with the given DeviceNr.
            Dev = Get_DeviceIndex(DeviceNr)
            If Dev = 0 Then
                msg1 = Get_LeserName20(DeviceNr)
                If ActionInsert Then
                    msg2 = " [+]  "
                Else
                    msg2 = " [--]  "
                End If
                msg1 = msg3 & " - " & msg1 & " - " & lg(313) & msg2 & AddHdLR(lg(315))
                onlineF.AddToText(msg1, 9, False, False)

                msg1 = Get_LeserName(DeviceNr)
                sStamm_Feld = Get_DeviceTyp(DeviceNr, DbError)
                If Display_NotOnline(sStamm_Feld, msg1) Then
                    Insert_OnlineCmdFailed(0, cmd, DeviceNr, StammNr1, cmdpara)
                End If
            Else
                msg1 = LeserNameX20(xDevice(Dev))
                If ActionInsert Then
                    msg2 = " [+]  "
                Else
                    msg2 = " [--]  "
                End If
                msg1 = msg3 & " - " & msg1 & " - " & lg(313) & msg2 & AddHdLR(lg(315))
                onlineF.AddToText(msg1, 9, False, False)

                ' In the single-device path an unsupported type ends the sub; no buffer has been
                ' filled yet, so progdev is not called.
                Select Case xDevice(Dev).DeviceTyp.Value
                    Case "22", "36", "4B", "4F"
                        'ok
                    Case Else
                        Exit Sub
                End Select

                If SetOnlineProgDev(xDevice(Dev).DeviceTyp.Value, _
                                    xDevice(Dev).OnlineStatus) Then
                    ProgDevice = True
                    dalbevio.Set_DevKeyCntBuf(Dev, 1)
                    dalbevio.Set_KeyBuf(Dev, 1, valHexStrB(trsTyp2), _
                                      valHexStrI(trsSNr8), 0)
                Else
                    msg1 = LeserNameX(xDevice(Dev))
                    If Display_NotOnline(xDevice(Dev).DeviceTyp.Value, msg1) Then
                        Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, StammNr1, _
                                               cmdpara)
                    End If
                End If
            End If
        End If

        ' progdev runs once for every filled buffer; ProgFailed then marks the devices that did
        ' not take the key, and the loop stops at the first failed log write.
        If ProgDevice Then
            If ActionInsert Then
                progdev(1, "V°", -1)
            Else
                progdev(1, "U°", -1)
            End If

            For Dev = 1 To ActiveDevices
                If ProgFailed(Dev) Then
                    If Not Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, StammNr1, cmdpara) Then
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handles deletion of a 0C transponder on device types 22, 36, 3F, 4B and 4F. A key with type
    ''' &amp;HFF and the record's index is sent directly to the device, and only in
    ''' PRO_TRSMODE_INDIZIERT mode. The index is StammNr - 1 while that is below 32000; otherwise it
    ''' is the stored ST_S2 value, which can be read only while the record exists (StammAvailable).
    ''' Each early exit returns False, so Delete_Stamm buffers the plain type and serial for its
    ''' group run; a failed direct send returns True after logging.
    ''' </summary>
    Private Function Delete_Stamm_TrsMode(ByVal cmd As String, ByVal dIdx As Integer, _
                                          ByVal StammAvailable As Boolean, _
                                          ByVal trsTyp2 As String, _
                                          ByVal StammNr As Integer, _
                                          ByVal cmdpara As String, _
                                          ByRef DbError As Boolean) As Boolean
        Dim ST_S2 As Integer
        Dim ReturnCode As Integer
        Dim Err As String
        Dim DevTyp As String
        Dim S_IX As String
        Dim sStamm_Tabelle, sStamm_Feld, sStamm_Where As String
        Dim func As Boolean

        If Not (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) Then
            Exit Function
        End If
        If trsTyp2 <> "0C" Then
            Exit Function
        End If

        DevTyp = xDevice(dIdx).DeviceTyp.Value
        Select Case DevTyp
            Case "22", "36", "3F", "4B", "4F"
                'ok
            Case Else
                Exit Function
        End Select

        ' In intelligent mode the function ends here with False once the type checks have passed.
        If PRO_TRSMODE_INTELLIGENT Then
            Exit Function
        End If

        ' Example: StammNr 1 gives index 0 and StammNr 500 gives 499, while StammNr 0 gives -1 and
        ' ends the function. From StammNr 32001 on, the derived value reaches 32000 and the stored
        ' ST_S2 column is used; Get_NextFreeStammIndexNr keeps the same bound.
        ST_S2 = StammNr - 1
        If ST_S2 < 0 Then
            Exit Function
        End If

        If ST_S2 >= 32000 Then
            If Not StammAvailable Then
                Exit Function
            End If

            sStamm_Tabelle = "quadalin.Stamms"
            sStamm_Feld = "ST_S2"
            sStamm_Where = "where StammNr=" & StammNr
            S_IX = Get_Field(sStamm_Tabelle, sStamm_Feld, sStamm_Where, DbError)
            If S_IX = "" Or DbError Then
                Exit Function
            End If

            ST_S2 = valI(S_IX)
            If ST_S2 < 0 Then
                Exit Function
            End If
        End If

        ' OnlineStatus is -1 while the direct send runs, goes back to 1 on failure and becomes -3
        ' after a success; the value stays on the shared xDevice entry and is passed to
        ' SetOnlineProgDev later.
        xDevice(dIdx).OnlineStatus = -1

        dalbevio.Set_DevKeyCntBuf(dIdx, 1)
        ' The key has type byte &HFF with the index in the serial position; KeyDevice is set to
        ' this device index before the send.
        dalbevio.Set_KeyBuf(dIdx, 1, &HFF, ST_S2, 0)
        dalbevio.KeyDevice = dIdx

        Err = ""
        ReturnCode = 1
        ' Command "Z" goes to this one device at once, outside the progdev group run that
        ' Delete_Stamm uses for plain keys.
        func = Send_DalbeVio(xDevice(dIdx), "Z", ReturnCode, 2, Err, False)
        If Not func Then
            xDevice(dIdx).OnlineStatus = 1
            Insert_OnlineCmdFailed(dIdx, cmd, _
                                    xDevice(dIdx).DeviceNr, _
                                    StammNr, cmdpara)
            Return True
        End If

        xDevice(dIdx).OnlineStatus = -3

    End Function

    ''' <summary>
    ''' Removes one transponder from all suitable devices (DeviceNr 0) or from one device. With
    ''' cmdpara1 empty the transponder is read from the record (ActionUpdate True); otherwise
    ''' cmdpara1 carries type, serial and an optional tail. Devices must accept the transponder type
    ''' (Check_DeviceTrspTypOk) and be programmable. Delete_Stamm_TrsMode may handle indexed 0C keys
    ''' directly; other keys are buffered, and one progdev "G" run follows, after which failed
    ''' devices are logged.
    ''' </summary>
    Public Sub Delete_Stamm(ByVal cmd As String, ByVal DeviceNr As Integer, _
                            ByVal StammNr As Integer, ByVal cmdpara1 As String)
        Dim ActionUpdate, ActionOK, Insert_Online As Boolean
        Dim trsText, trsPara As String
        Dim Dev As Integer
        Dim DbError As Boolean
        Dim trsTyp2, trsSNr8 As String
        Dim ElsTransaction As Boolean
        Dim msg1, msg3, msgH, MsgX, DevTyp, cmdpara As String
        Dim sStamm_Tabelle, sStamm_Feld, sStamm_Where As String

        ' cmdpara, not cmdpara1, goes to the failure log, so an empty parameter is logged as "0".
        If cmdpara1 = "" Then
            cmdpara = "0"
        Else
            cmdpara = cmdpara1
        End If

        trsText = cmdpara1
        If trsText = "" Then
            sStamm_Tabelle = "quadalin.Stamms"
            sStamm_Where = "where StammNr=" & StammNr
            ' Both branches return one text: two type characters and eight serial characters
            ' followed by the name. string(...) joins them in SQL, and WSQLLINE.Get_Fields does it
            ' with USE_MSSQL or USE_FBSQL.
            If USE_MSSQL Or USE_FBSQL Then
                trsText = WSQLLINE.Get_Fields(sStamm_Tabelle, "TransponderTyp", _
                                              "TransponderSNr", "Name", _
                                              sStamm_Where, DbError)
            Else
                sStamm_Feld = "string(TransponderTyp,TransponderSNr,Name)"
                trsText = Get_Field(sStamm_Tabelle, sStamm_Feld, _
                                    sStamm_Where, DbError)
            End If
            If DbError Then
                Exit Sub
            End If

            ' The text is cut to 30 characters; the first 10 are parsed as type and serial, and
            ' the rest becomes trsPara.
            trsText = StringMaxChars(trsText, 30)

            ' An empty text leaves no transponder to remove; lg(68) and lg(69) are shown and
            ' nothing is sent.
            If trsText = "" Then
                msg1 = Get_LeserName(DeviceNr)
                onlineF.AddToText(using2S(lg(68), StammNr, msg1), 9, False, False)
                msgH = using1I(lg(69), StammNr)
                onlineF.AddToText(msgH, 4, False, False)
                Exit Sub
            End If
            ActionUpdate = True
        End If

        trsTyp2 = Mid$(trsText, 1, 2)
        trsSNr8 = Mid$(trsText, 3, 8)
        trsPara = Mid$(trsText, 11) 'ext.parameter...

        ' Filters on the PTG settings for types 02 and 03. With XXX_PTG_DEVICES, only those types
        ' with a serial starting with PTG_CUSTOM_DATA continue. With PTG_AVAILABLE, every type
        ' continues except 02/03 without that prefix. Otherwise all continue. Example under
        ' PTG_AVAILABLE: 0C continues, while 02 continues only when its serial begins with
        ' PTG_CUSTOM_DATA. Insert_Stamm applies the same filter.
        If XXX_PTG_DEVICES Then
            Insert_Online = False
            If trsTyp2 = "02" Or trsTyp2 = "03" Then
                If Mid(trsSNr8, 1, 4) = PTG_CUSTOM_DATA Then
                    Insert_Online = True
                End If
            End If
        ElseIf PTG_AVAILABLE Then
            Insert_Online = True
            If trsTyp2 = "02" Or trsTyp2 = "03" Then
                If Mid(trsSNr8, 1, 4) <> PTG_CUSTOM_DATA Then
                    Insert_Online = False
                End If
            End If
        Else
            Insert_Online = True
        End If
        If Not Insert_Online Then
            Exit Sub
        End If

        ' One key slot per device, with at least one device slot, as in Blacklist_Stamm.
        dalbevio.DeviceCount = MaxI(ActiveDevices, 1)
        dalbevio.KeyCount = 1

        If DeviceNr = 0 Then
            msg3 = trsTyp2 & "." & trsSNr8
            If ActionUpdate Then
                MsgX = Get_KartenName20(StammNr)
                msgH = using1S(lg(70), MsgX)
            Else
                If trsPara = "" Then
                    msg3 = trsTyp2 & "." & trsSNr8
                    msgH = using1S(lg(71), msg3)
                Else
                    msg3 &= " " & AddHdLR(trsPara)
                    msgH = using1S(lg(71), msg3)
                End If
            End If
            onlineF.AddToText(msgH, 9, False, False)

            For Dev = 1 To ActiveDevices
                ' Devices whose type rejects this transponder type are neither programmed nor
                ' logged.
                If Check_DeviceTrspTypOk(xDevice(Dev).DeviceTyp.Value, trsTyp2) Then
                    If SetOnlineProgDev(xDevice(Dev).DeviceTyp.Value, _
                                    xDevice(Dev).OnlineStatus) Then

                        ' On the indexed path this may send directly; when it returns False, the
                        ' plain key is buffered for the "G" run.
                        ActionOK = Delete_Stamm_TrsMode(cmd, Dev, _
                                                        ActionUpdate, trsTyp2, _
                                                        StammNr, cmdpara, DbError)
                        ' A database error from the ST_S2 lookup ends the sub without progdev,
                        ' even if other devices already have keys buffered.
                        If DbError Then
                            Exit Sub
                        End If
                        If Not ActionOK Then
                            ElsTransaction = True

                            dalbevio.Set_DevKeyCntBuf(Dev, 1)
                            dalbevio.Set_KeyBuf(Dev, 1, valHexStrB(trsTyp2), _
                                          valHexStrI(trsSNr8), 0)
                        End If
                    Else
                        msg1 = LeserNameX(xDevice(Dev))
                        If Display_NotOnline(xDevice(Dev).DeviceTyp.Value, msg1) Then
                            Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, _
                                                   StammNr, cmdpara)
                        End If
                    End If
                End If
            Next
        Else
            ' A device outside the active list only gets the message and a failure entry with
            ' index 0.
            Dev = Get_DeviceIndex(DeviceNr)
            If Dev = 0 Then
                msg1 = Get_LeserName20(DeviceNr)
                If ActionUpdate Then
                    MsgX = Get_KartenName20(StammNr)
                    msgH = using2S(lg(72), MsgX, msg1)

                Else
                    msg3 = trsTyp2 & "." & trsSNr8
                    If trsPara <> "" Then
                        msg3 &= " " & AddHdLR(trsPara)
                    End If
                    msgH = using2S(lg(73), msg3, msg1)
                End If
                onlineF.AddToText(msgH, 9, False, False)

                msg1 = Get_LeserName(DeviceNr)
                DevTyp = Get_DeviceTyp(DeviceNr, DbError)
                If Display_NotOnline(DevTyp, msg1) Then
                    Insert_OnlineCmdFailed(0, cmd, DeviceNr, StammNr, cmdpara)
                End If
            Else
                msg1 = LeserNameX20(xDevice(Dev))

                If ActionUpdate Then
                    MsgX = Get_KartenName20(StammNr)
                    msgH = using2S(lg(72), MsgX, msg1)

                Else
                    msg3 = trsTyp2 & "." & trsSNr8
                    If trsPara <> "" Then
                        msg3 &= " " & AddHdLR(trsPara)
                    End If
                    msgH = using2S(lg(73), msg3, msg1)
                End If
                onlineF.AddToText(msgH, 9, False, False)

                If Check_DeviceTrspTypOk(xDevice(Dev).DeviceTyp.Value, trsTyp2) Then
                    If SetOnlineProgDev(xDevice(Dev).DeviceTyp.Value, _
                                        xDevice(Dev).OnlineStatus) Then
                        ActionOK = Delete_Stamm_TrsMode(cmd, Dev, ActionUpdate, _
                                                        trsTyp2, StammNr, cmdpara, DbError)
                        If DbError Then
                            Exit Sub
                        End If
                        If Not ActionOK Then
                            ElsTransaction = True

                            dalbevio.Set_DevKeyCntBuf(Dev, 1)
                            dalbevio.Set_KeyBuf(Dev, 1, valHexStrB(trsTyp2), _
                                              valHexStrI(trsSNr8), 0)
                        End If
                    Else
                        msg1 = LeserNameX(xDevice(Dev))
                        If Display_NotOnline(xDevice(Dev).DeviceTyp.Value, msg1) Then
                            Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, _
                                                   StammNr, cmdpara)
                        End If
                    End If

                End If
            End If
        End If

        ' ElsTransaction records that at least one buffer was filled; progdev "G" sends them
        ' together and ProgFailed marks the devices to log.
        If ElsTransaction Then
            progdev(1, "G", -1)

            For Dev = 1 To ActiveDevices
                If ProgFailed(Dev) Then
                    If Not Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, _
                                                  StammNr, cmdpara) Then
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prepares a group run with code "H" for one device, for all active devices (DeviceNr 0) or,
    ''' with -1, for the devices marked in ProgDeviceX. No key buffer is filled here; a reachable
    ''' device only sets ProgDevice, and progdev runs once if any device was reachable.
    ''' </summary>
    Public Sub Delete_Stamm_All(ByVal DeviceNr As Integer)
        Dim DbError, ProgDevice As Boolean
        Dim ArrayIdx As Integer
        Dim SNr8, TTyp2 As String

        If CancelProgram Then
            Exit Sub
        End If

        ' Only the -1 case marks unreachable devices in ProgFailed, and only while
        ' LocalProgIsActive and when Display_NotOnline returns True; the other cases just show the
        ' state.
        Select Case DeviceNr
            Case -1
                For ArrayIdx = 1 To ActiveDevices
                    If ProgDeviceX(ArrayIdx) Then
                        SNr8 = LeserNameX20(xDevice(ArrayIdx))
                        onlineF.AddToText(using1S(lg(74), SNr8), 9, False, False)

                        If SetOnlineProgDev(xDevice(ArrayIdx).DeviceTyp.Value, _
                                            xDevice(ArrayIdx).OnlineStatus) Then
                            ProgDevice = True
                        Else
                            SNr8 = LeserNameX(xDevice(ArrayIdx))
                            If Display_NotOnline(xDevice(ArrayIdx).DeviceTyp.Value, SNr8) Then
                                If LocalProgIsActive Then
                                    ProgFailed(ArrayIdx) = True
                                End If
                            End If
                        End If
                    End If
                Next
            Case 0
                onlineF.AddToText(lg(75), 9, False, False)
                For ArrayIdx = 1 To ActiveDevices
                    If SetOnlineProgDev(xDevice(ArrayIdx).DeviceTyp.Value, _
                                        xDevice(ArrayIdx).OnlineStatus) Then
                        ProgDevice = True
                    Else
                        SNr8 = LeserNameX(xDevice(ArrayIdx))
                        Display_NotOnline(xDevice(ArrayIdx).DeviceTyp.Value, SNr8)
                    End If
                Next
            Case Else
                ArrayIdx = Get_DeviceIndex(DeviceNr)
                If ArrayIdx > 0 Then
                    SNr8 = LeserNameX20(xDevice(ArrayIdx))
                    onlineF.AddToText(using1S(lg(74), SNr8), 9, False, False)

                    If SetOnlineProgDev(xDevice(ArrayIdx).DeviceTyp.Value, _
                                        xDevice(ArrayIdx).OnlineStatus) Then
                        ProgDevice = True
                    Else
                        SNr8 = LeserNameX(xDevice(ArrayIdx))
                        Display_NotOnline(xDevice(ArrayIdx).DeviceTyp.Value, SNr8)
                    End If
                Else
                    SNr8 = Get_LeserName20(DeviceNr)
                    onlineF.AddToText(using1S(lg(74), SNr8), 9, False, False)

                    SNr8 = Get_LeserName(DeviceNr)
                    TTyp2 = Get_DeviceTyp(DeviceNr, DbError)
                    Display_NotOnline(TTyp2, SNr8)
                End If
        End Select

        ' Nothing is logged after this progdev run, unlike Insert_Stamm and Delete_Stamm.
        If ProgDevice Then
            progdev(1, "H", -1)
        End If
    End Sub

    ''' <summary>
    ''' Covers 0C transponders on device types 22, 36, 3F, 4B and 4F in intelligent or indexed mode;
    ''' True tells the caller not to buffer the key itself. The record's ST_S2 must be readable,
    ''' else the function returns False. In intelligent mode no key buffer is used: only a 3F device
    ''' with an IP address gets a direct "0³" send of type, serial and a two-digit hex zone, and
    ''' True is returned in every case. In indexed mode a negative ST_S2 returns True; otherwise the
    ''' key with type &amp;HFF, the index and the zone is sent at once with "M°".
    ''' </summary>
    Private Function Insert_Stamm_TrsMode(ByVal cmd As String, ByVal dIdx As Integer, ByVal InfoMsg As String, _
                                          ByVal trsTyp2 As String, ByVal trsSNr8 As String, _
                                          ByVal StammNr As Integer, ByVal ZeitzonenNr As Integer, _
                                          ByRef DbError As Boolean) As Boolean
        Dim res As String
        Dim ST_S2 As Integer
        Dim ReturnCode As Integer
        Dim Err As String
        Dim DevTyp As String
        Dim S_IX As String
        Dim sStamm_Tabelle, sStamm_Feld, sStamm_Where As String
        Dim rvon, rbis As Double
        Dim ZkModus As Integer
        Dim ValStrukLen, ValStrukBytes As Integer
        Dim DeviceNr As Integer
        Dim Btc As Integer
        Dim func As Boolean
        Dim msg2 As String

        If Not (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) Then
            Exit Function
        End If
        If trsTyp2 <> "0C" Then
            Exit Function
        End If

        DevTyp = xDevice(dIdx).DeviceTyp.Value
        Select Case DevTyp
            Case "22", "36", "3F", "4B", "4F"
                'ok
            Case Else
                Exit Function
        End Select

        sStamm_Tabelle = "quadalin.Stamms"
        sStamm_Feld = "ST_S2"
        sStamm_Where = "where StammNr=" & StammNr
        S_IX = Get_Field(sStamm_Tabelle, sStamm_Feld, sStamm_Where, DbError)
        ' An empty value or a read error returns False, so the caller takes its normal key path.
        If S_IX = "" Or DbError Then
            Exit Function
        End If

        ST_S2 = valI(S_IX)
        ' Intelligent mode always ends with True, so the caller never buffers a plain key for
        ' these devices.
        If PRO_TRSMODE_INTELLIGENT Then
            If DebugOn Then
                onlineF.AddToText(InfoMsg, 2, True, False)
                res = vbTab & "INFO: Keine Aktion erforderlich, da intelligenter Transponder"
                onlineF.AddToText(res, 2, True, False)
            End If
            ' Only type 3F with a non-empty IP_Adresse gets the direct send; other
            ' intelligent-mode devices get no command at all.
            If xDevice(dIdx).DeviceTyp.Value = "3F" Then
                If xDevice(dIdx).IP_Adresse <> "" Then
                    If DebugOn Then
                        res = "Berechtigungsänderung intelligenter Transponder -> ITT"
                        onlineF.AddToText(res, 2, True, False)
                    End If
                    If Not SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, _
                                        xDevice(dIdx).OnlineStatus) Then
                        msg2 = LeserNameX(xDevice(dIdx))
                        If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, msg2) Then
                            Insert_OnlineCmdFailed(dIdx, cmd, xDevice(dIdx).DeviceNr, _
                                                   StammNr, ZeitzonenNr)
                        End If
                        Return True
                    End If

                    xDevice(dIdx).OnlineStatus = -1

                    dalbevio.Set_EpromAddr(6, -1)
                    ' Example: type "0C", serial "1234ABCD" and zone 5 give the hex text
                    ' "0C1234ABCD05", with hex0 padding the zone to two digits; it is written from
                    ' address 6.
                    dalbevio.Set_EpromHexBuf(trsTyp2 & trsSNr8 & hex0(ZeitzonenNr, 2))

                    Err = ""
                    func = Send_DalbeVio(xDevice(dIdx), "0³", _
                                -1, 2, Err, False)
                    If Not func Then
                        xDevice(dIdx).OnlineStatus = 1
                        Insert_OnlineCmdFailed(dIdx, cmd, _
                                               xDevice(dIdx).DeviceNr, _
                                               StammNr, ZeitzonenNr)
                    End If
                End If
            End If
            Return True
        End If

        ' A negative ST_S2 stands for a transponder not yet written; True keeps the caller from
        ' sending the plain key.
        If ST_S2 < 0 Then
            If DebugOn Then
                onlineF.AddToText(InfoMsg, 2, True, False)
                res = vbTab & "INFO: Keine Aktion möglich, da Transponder noch nicht beschrieben/programmiert"
                onlineF.AddToText(res, 2, True, False)
            End If
            Return True
        End If

        ' The caller's info text is shown before the device is contacted.
        onlineF.AddToText(InfoMsg, 1, False, False)

        If Not SetOnlineProgDev(xDevice(dIdx).DeviceTyp.Value, _
                                xDevice(dIdx).OnlineStatus) Then
            msg2 = LeserNameX(xDevice(dIdx))
            If Display_NotOnline(xDevice(dIdx).DeviceTyp.Value, msg2) Then
                Insert_OnlineCmdFailed(dIdx, cmd, xDevice(dIdx).DeviceNr, _
                                       StammNr, ZeitzonenNr)
            End If
            Return True
        End If

        xDevice(dIdx).OnlineStatus = -1

        DeviceNr = xDevice(dIdx).DeviceNr
        ' A missing OEM row sets DbError, which makes Insert_Stamm stop.
        If Not Get_Device_Rechte_OEM(StammNr, DeviceNr, _
                                     ZkModus, rvon, rbis, _
                                     ValStrukLen, ValStrukBytes) Then
            DbError = True
            Exit Function
        End If

        dalbevio.Set_DevKeyCntBuf(dIdx, 1)
        ' Only the low byte of the zone is sent; zone 300 becomes 300 And &HFF = 44, while zone 5
        ' stays 5.
        Btc = (ZeitzonenNr And &HFF)
        dalbevio.Set_KeyBuf(dIdx, 1, &HFF, ST_S2, Btc)
        ' The extended data carries mode &HFF and zero dates, but the two sByte values come from
        ' Get_Device_Rechte_OEM.
        dalbevio.Set_KeyBuf_OEM(dIdx, 1, &HFF, _
                              0, 0, ValStrukLen, ValStrukBytes)
        dalbevio.KeyDevice = dIdx

        res = ""
        ReturnCode = 1
        func = Send_DalbeVio(xDevice(dIdx), "M°", _
                                ReturnCode, 2, res, False)
        ' On failure OnlineStatus goes back to 1, the command is logged with the zone as
        ' parameter, and the function returns False.
        If Not func Then
            xDevice(dIdx).OnlineStatus = 1
            Insert_OnlineCmdFailed(dIdx, cmd, _
                                DeviceNr, _
                                StammNr, ZeitzonenNr)
            Exit Function
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sends one record's transponder key with its zone to all devices (DeviceNr 0) or to one
    ''' device. Types 15, 16, 22, 32, 34, 36, 3E, 3F, 4B and 4F, called OEM types below, also get
    ''' mode and validity dates through Set_KeyBuf_OEM. For 0C transponders, Insert_Stamm_TrsMode
    ''' may handle the device first. One progdev "F" run sends all filled buffers, and
    ''' sDevTrans_BlackList keeps each device's zone for the failure log. zzone is ByRef, so the
    ''' caller sees the value left here.
    ''' </summary>
    Public Sub Insert_Stamm(ByVal cmd As String, ByVal DeviceNr As Integer, _
                            ByVal StammNr As Integer, ByRef zzone As String)
        Dim TransponderNr, StammText, MsgDevStamm, MsgStammInfo As String
        Dim TTyp2 As String
        Dim TSNr8 As String
        Dim ActionOK As Boolean
        Dim ActionNone As Boolean
        Dim ActionBlacklist As Boolean
        Dim ActionGU As Boolean
        Dim Insert_Online As Boolean
        Dim Dev As Integer
        Dim DbError, ProgDevice, InfoTxt As Boolean
        Dim StammValid, StammGesperrt As Boolean
        Dim ZeitzonenNr, ZkModus, ValStrukLen, ValStrukBytes As Integer
        Dim rvon, rbis As Double
        Dim sStamm_Tabelle, sStamm_Feld, sStamm_Where As String
        Dim sDevTrans_BlackList() As Integer
        Dim TraceMsg1, DevTyp As String
        Dim TransponderTypSNr8 As String
        Dim S_Name_Vorname As String

        If DeviceNr = 0 Then
            ' These codes set action flags only; on this path the zzone values set here are
            ' overwritten by the validity check further down.
            Select Case zzone
                Case "G+"
                    onlineF.AddToText(using2S("StammNr: # - Aktion: #", CStr(StammNr), zzone), 2, True, False)
                    ActionBlacklist = True
                    zzone = ""
                Case "G-"
                    onlineF.AddToText(using2S("StammNr: # - Aktion: #", CStr(StammNr), zzone), 2, True, False)
                    ActionBlacklist = True
                    zzone = "0"
                Case "GU"
                    onlineF.AddToText(using2S("StammNr: # - Aktion: #", CStr(StammNr), zzone), 2, True, False)
                    ActionGU = True
                    zzone = "0"
                Case Else
                    TraceMsg1 = using2S("StammNr: # - Aktion: #", CStr(StammNr), Format2(cmd, zzone))
                    onlineF.AddToText(TraceMsg1, 2, True, False)
            End Select
        End If

        sStamm_Tabelle = "quadalin.Stamms"
        sStamm_Feld = "TransponderTyp"
        sStamm_Where = "where StammNr=" & StammNr

        ' Type and serial arrive joined, for example "0C1234ABCD"; an empty result ends the sub
        ' after lg(76) and lg(77).
        TransponderTypSNr8 = WSQLLINE.Get_Fields(sStamm_Tabelle, sStamm_Feld, _
                                                 "TransponderSNr", "", _
                                                 sStamm_Where, DbError)
        If DbError Then
            Exit Sub
        End If

        If TransponderTypSNr8 = "" Then
            TransponderNr = DeviceNr & "/ " & zzone
            onlineF.AddToText(using2S(lg(76), CStr(StammNr), TransponderNr), 9, False, False)
            TraceMsg1 = using1I(lg(77), StammNr)
            onlineF.AddToText(TraceMsg1, 4, False, False)
            Exit Sub
        End If

        TTyp2 = Mid$(TransponderTypSNr8, 1, 2)
        TSNr8 = Mid$(TransponderTypSNr8, 3, 8)

        S_Name_Vorname = Get_KartenName20(StammNr)

        ' From here on, TransponderTypSNr8 only holds display text.
        TransponderTypSNr8 = Format2(CStr(StammNr), TTyp2 & "." & TSNr8)

        ' Same PTG filter as in Delete_Stamm.
        If XXX_PTG_DEVICES Then
            Insert_Online = False
            If TTyp2 = "02" Or TTyp2 = "03" Then
                If Mid(TSNr8, 1, 4) = PTG_CUSTOM_DATA Then
                    Insert_Online = True
                End If
            End If
        ElseIf PTG_AVAILABLE Then
            Insert_Online = True
            If TTyp2 = "02" Or TTyp2 = "03" Then
                If Mid(TSNr8, 1, 4) <> PTG_CUSTOM_DATA Then
                    Insert_Online = False
                End If
            End If
        Else
            Insert_Online = True
        End If
        If Not Insert_Online Then
            Exit Sub
        End If

        ' One zone slot per device index, starting at 0; a device that never gets a key logs 0.
        ReDim sDevTrans_BlackList(MaxI(ActiveDevices, 1))

        dalbevio.DeviceCount = MaxI(ActiveDevices, 1)
        dalbevio.KeyCount = 1

        ' All-devices path: the record's validity decides the zone source for every device.
        If DeviceNr = 0 Then 'Write to all devices in DB
            StammValid = Check_Stamm_Gueltig(StammNr, DbError)
            If DbError Then
                Exit Sub
            End If
            ' StammText marks the record state: " [+]  " valid, " [--]  " locked, " [-+]  "
            ' unlocked but outside its validity period.
            If StammValid Then
                zzone = ""
                StammText = " [+]  "
            Else
                StammGesperrt = Check_Stamm_Gesperrt(StammNr, DbError)
                If DbError Then
                    Exit Sub
                End If
                If StammGesperrt Then
                    StammText = " [--]  "
                Else
                    StammText = " [-+]  "
                End If

                ' zzone "0" still reads each device's stored right, but a locked record gets zone
                ' 0 where a right exists; devices without a right are skipped either way.
                zzone = "0"
            End If

            TransponderNr = StammText & lg(78)
            MsgStammInfo = using2S(lg(79), S_Name_Vorname, TransponderNr)
            If DebugOn Then
                onlineF.AddToText(MsgStammInfo, 9, False, False)
                InfoTxt = True
            End If

            For Dev = 1 To ActiveDevices
                Select Case xDevice(Dev).DeviceTyp.Value
                    ' Types 0A, 0B and 17 never receive keys here.
                    Case "0A", "0B", "17"
                        Continue For 'KeyPad, Kartenleser
                End Select

                MsgDevStamm = LeserNameX20(xDevice(Dev))

                If zzone = "" Then
                    If Not Get_Device_Rechte(StammNr, xDevice(Dev).DeviceNr, ZeitzonenNr) Then
                        Exit Sub
                    End If
                ElseIf zzone = "0" Then
                    If Not Get_Device_Rechte(StammNr, xDevice(Dev).DeviceNr, ZeitzonenNr) Then
                        Exit Sub
                    End If
                    If ZeitzonenNr <> -1 Then
                        If StammGesperrt Then
                            ZeitzonenNr = 0
                        End If
                    End If
                Else
                    ZeitzonenNr = valI(zzone)
                End If

                ' No stored right on this device: nothing is sent and no failure is logged.
                If ZeitzonenNr = -1 Then
                    If DebugOn Then
                        onlineF.AddToText(using2S(lg(80), S_Name_Vorname, MsgDevStamm), _
                                          2, True, False)
                    End If
                Else
                    Select Case xDevice(Dev).DeviceTyp.Value
                        ' The OEM types; the same list selects the eight-column read in
                        ' Prepare_DeviceTransponder.
                        Case "15", "16", "22", "32", "34", "36", "3E", "3F", "4B", "4F" '02.09.2009, 20.01.2010, 21.02.2013
                            ' ActionNone skips the device. A blacklist code skips every OEM type,
                            ' except that in indexed mode types 22, 36, 4B and 4F skip on "GU"
                            ' instead. Example: "G+" in indexed mode skips type 34 but processes
                            ' type 36; "GU" skips type 36 and processes type 34.
                            ActionNone = ActionBlacklist

                            If PRO_TRSMODE_INDIZIERT Then
                                Select Case xDevice(Dev).DeviceTyp.Value
                                    Case "22", "36", "4B", "4F" '02.09.2009, 04.06.2010
                                        ActionNone = ActionGU
                                End Select
                            End If

                            If ActionNone Then
                                If DebugOn Then
                                    onlineF.AddToText(using2S("# - # - Keine Aktion erforderlich.", S_Name_Vorname, MsgDevStamm), _
                                                      2, True, False)
                                End If
                                Continue For
                            End If

                            ' The record line is shown once, before the first device that actually
                            ' gets a key.
                            If Not InfoTxt Then
                                onlineF.AddToText(MsgStammInfo, 9, False, False)
                                InfoTxt = True
                            End If

                            TransponderNr = MsgDevStamm & " - " & using1I(lg(82), ZeitzonenNr)
                            StammText = using2S(lg(79), S_Name_Vorname, TransponderNr)
                            ActionOK = Insert_Stamm_TrsMode(cmd, Dev, StammText, _
                                                            TTyp2, TSNr8, _
                                                            StammNr, ZeitzonenNr, DbError)
                            If DbError Then
                                Exit Sub
                            End If

                            ' Insert_Stamm_TrsMode left the key to this path; a missing OEM row
                            ' ends the whole sub, including devices not yet handled.
                            If Not ActionOK Then
                                If Not Get_Device_Rechte_OEM(StammNr, xDevice(Dev).DeviceNr, _
                                                             ZkModus, rvon, rbis, _
                                                             ValStrukLen, ValStrukBytes) Then
                                    Exit Sub
                                End If
                                Select Case xDevice(Dev).DeviceTyp.Value
                                    ' For these types the structure length is set to 0 before
                                    ' buffering, the same rule Prepare_DeviceTransponder applies
                                    ' to column 7.
                                    Case "32", "34", "36", "3E", "3F" '20.01.2010, 21.02.2013
                                        ValStrukLen = 0
                                End Select

                                TraceMsg1 = Format2(StammText, _
                                                    DoubleDateTimeToGr(rvon) & " - " & _
                                                    DoubleDateTimeToGr(rbis))
                                onlineF.AddToText(TraceMsg1, 1, False, False)

                                If SetOnlineProgDev(xDevice(Dev).DeviceTyp.Value, _
                                                    xDevice(Dev).OnlineStatus) Then
                                    ProgDevice = True

                                    dalbevio.Set_DevKeyCntBuf(Dev, 1)
                                    dalbevio.Set_KeyBuf(Dev, 1, valHexStrB(TTyp2), _
                                                      valHexStrI(TSNr8), _
                                                      valB(CStr(ZeitzonenNr)))
                                    ' The zone is remembered per device index for the failure log
                                    ' after progdev.
                                    sDevTrans_BlackList(Dev) = ZeitzonenNr

                                    dalbevio.Set_KeyBuf_OEM(Dev, 1, valB(CStr(ZkModus)), _
                                                          rvon, rbis, _
                                                          ValStrukLen, ValStrukBytes)
                                Else
                                    MsgDevStamm = LeserNameX(xDevice(Dev))
                                    If Display_NotOnline(xDevice(Dev).DeviceTyp.Value, MsgDevStamm) Then
                                        Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, _
                                                               StammNr, ZeitzonenNr)
                                    End If
                                End If
                            End If

                        Case Else
                            ' "GU" never sends to non-OEM types.
                            If ActionGU Then
                                If DebugOn Then
                                    onlineF.AddToText(using2S("# - # - Keine Aktion erforderlich.", S_Name_Vorname, MsgDevStamm), _
                                                      2, True, False)
                                End If
                            Else
                                If Not InfoTxt Then
                                    onlineF.AddToText(MsgStammInfo, 9, False, False)
                                    InfoTxt = True
                                End If

                                ' Non-OEM devices of an invalid record always get zone 0, locked
                                ' or not, while OEM devices of an unlocked invalid record keep
                                ' their stored zone together with the dates.
                                If zzone = "0" Then
                                    ZeitzonenNr = 0
                                End If

                                TransponderNr = MsgDevStamm & " - " & using1I(lg(82), ZeitzonenNr)
                                StammText = using2S(lg(79), S_Name_Vorname, TransponderNr)
                                onlineF.AddToText(StammText, 1, False, False)

                                If SetOnlineProgDev(xDevice(Dev).DeviceTyp.Value, _
                                                    xDevice(Dev).OnlineStatus) Then
                                    ProgDevice = True

                                    dalbevio.Set_DevKeyCntBuf(Dev, 1)
                                    dalbevio.Set_KeyBuf(Dev, 1, valHexStrB(TTyp2), _
                                                      valHexStrI(TSNr8), _
                                                      valB(CStr(ZeitzonenNr)))
                                    sDevTrans_BlackList(Dev) = ZeitzonenNr
                                Else
                                    MsgDevStamm = LeserNameX(xDevice(Dev))
                                    If Display_NotOnline(xDevice(Dev).DeviceTyp.Value, MsgDevStamm) Then
                                        Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, _
                                                               StammNr, ZeitzonenNr)
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next Dev
        Else 'Write to the specified device only
            ' Single device: zzone "" reads the stored right and stops with lg(80) if there is
            ' none; any other zzone is the zone number, for example "4" gives 4.
            If zzone = "" Then
                If Not Get_Device_Rechte(StammNr, DeviceNr, ZeitzonenNr) Then
                    Exit Sub
                End If
                If ZeitzonenNr = -1 Then
                    MsgDevStamm = Get_LeserName(DeviceNr)
                    onlineF.AddToText(using2S(lg(80), S_Name_Vorname, MsgDevStamm), _
                                      2, False, False)
                    Exit Sub
                End If
            Else
                ZeitzonenNr = valI(zzone)
            End If

            ' Devices outside the active list are logged with index 0 and the given DeviceNr.
            Dev = Get_DeviceIndex(DeviceNr)
            If Dev = 0 Then
                MsgDevStamm = Get_LeserName20(DeviceNr)
                TransponderNr = MsgDevStamm & " - " & using1I(lg(82), ZeitzonenNr)
                StammText = using2S(lg(79), S_Name_Vorname, TransponderNr)
                onlineF.AddToText(StammText, 9, False, False)

                MsgDevStamm = Get_LeserName(DeviceNr)
                DevTyp = Get_DeviceTyp(DeviceNr, DbError)
                If Display_NotOnline(DevTyp, vbTab & MsgDevStamm) Then
                    Insert_OnlineCmdFailed(0, cmd, DeviceNr, StammNr, ZeitzonenNr)
                End If
            Else
                MsgDevStamm = LeserNameX20(xDevice(Dev))
                TransponderNr = MsgDevStamm & " - " & using1I(lg(82), ZeitzonenNr)
                StammText = using2S(lg(79), S_Name_Vorname, TransponderNr)

                ActionOK = Insert_Stamm_TrsMode(cmd, Dev, StammText, _
                                                TTyp2, TSNr8, _
                                                StammNr, ZeitzonenNr, DbError)
                ' True means Insert_Stamm_TrsMode has dealt with this device; a database error
                ' also stops.
                If ActionOK Or DbError Then
                    Exit Sub
                End If

                Select Case xDevice(Dev).DeviceTyp.Value
                    Case "15", "16", "22", "32", "34", "36", "3E", "3F", "4B", "4F" '02.09.2009, 20.01.2010, 21.02.2013
                        ' With an explicit zone but no stored right row, this lookup fails and the
                        ' sub ends without sending.
                        If Not Get_Device_Rechte_OEM(StammNr, DeviceNr, _
                                                     ZkModus, rvon, rbis, _
                                                     ValStrukLen, ValStrukBytes) Then
                            Exit Sub
                        End If
                        Select Case xDevice(Dev).DeviceTyp.Value
                            Case "32", "34", "36", "3E", "3F" '20.01.2010, 21.02.2013
                                ValStrukLen = 0
                        End Select
                        StammText = Format2(StammText, _
                                        DoubleDateTimeToGr(rvon) & " - " & _
                                        DoubleDateTimeToGr(rbis))
                        ' ActionOK now means that OEM data is to be buffered below.
                        ActionOK = True
                    Case Else
                        ActionOK = False
                End Select

                onlineF.AddToText(StammText, 1, False, False)

                If SetOnlineProgDev(xDevice(Dev).DeviceTyp.Value, _
                                    xDevice(Dev).OnlineStatus) Then
                    ProgDevice = True

                    dalbevio.Set_DevKeyCntBuf(Dev, 1)
                    dalbevio.Set_KeyBuf(Dev, 1, valHexStrB(TTyp2), _
                                      valHexStrI(TSNr8), _
                                      valB(CStr(ZeitzonenNr)))
                    sDevTrans_BlackList(Dev) = ZeitzonenNr

                    If ActionOK Then
                        dalbevio.Set_KeyBuf_OEM(Dev, 1, valB(CStr(ZkModus)), _
                                              rvon, rbis, _
                                              ValStrukLen, ValStrukBytes)
                    End If
                Else
                    MsgDevStamm = LeserNameX(xDevice(Dev))
                    If Display_NotOnline(xDevice(Dev).DeviceTyp.Value, MsgDevStamm) Then
                        Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, StammNr, ZeitzonenNr)
                    End If
                End If
            End If
        End If

        ' The failure log uses the zone stored per device in sDevTrans_BlackList rather than
        ' zzone.
        If ProgDevice Then
            progdev(1, "F", -1)

            For Dev = 1 To ActiveDevices
                If ProgFailed(Dev) Then
                    If Not Insert_OnlineCmdFailed(Dev, cmd, xDevice(Dev).DeviceNr, StammNr, _
                                                  sDevTrans_BlackList(Dev)) Then
                        Exit For
                    End If
                End If
            Next Dev
        End If

        Erase sDevTrans_BlackList
    End Sub

    ''' <summary>
    ''' Prepares a full key-list download with progdev "F" for one device, for all active devices,
    ''' or with -1 for those marked in ProgDeviceX. Prepare_DeviceTransponder fills each reachable
    ''' device's buffer and returns the number of send blocks it needs. progdev receives the largest
    ''' block count among the prepared devices.
    ''' </summary>
    Public Sub Insert_Stamm_All(ByVal DeviceNr As Integer)
        Dim DbError, ProgDevice As Boolean
        Dim ArrayIndex, ss1, ss2 As Integer
        Dim SNr8, TTyp2 As String

        If CancelProgram Then
            Exit Sub
        End If

        dalbevio.DeviceCount = ActiveDevices
        ' Each device's buffer is sized for the number of Stamms rows that Get_Count returns (with
        ' MAX_PERSON) plus 10.
        dalbevio.KeyCount = Get_Count("quadalin.Stamms", "", MAX_PERSON, DbError) + 10
        If DbError Then
            Exit Sub
        End If

        Select Case DeviceNr
            Case -1
                For ArrayIndex = 1 To ActiveDevices
                    If ProgDeviceX(ArrayIndex) Then
                        SNr8 = LeserNameX20(xDevice(ArrayIndex))
                        onlineF.AddToText(using1S(lg(83), SNr8), 9, False, False)

                        If SetOnlineProgDev(xDevice(ArrayIndex).DeviceTyp.Value, _
                                            xDevice(ArrayIndex).OnlineStatus) Then
                            ProgDevice = True
                            Prepare_DeviceTransponder(ArrayIndex, xDevice(ArrayIndex).DeviceNr, ss1)
                            ' ss2 keeps the maximum; devices needing 3, 7 and 2 blocks give 7.
                            If ss2 < ss1 Then
                                ss2 = ss1
                            End If
                        Else
                            SNr8 = LeserNameX(xDevice(ArrayIndex))
                            If Display_NotOnline(xDevice(ArrayIndex).DeviceTyp.Value, SNr8) Then
                                If LocalProgIsActive Then
                                    ProgFailed(ArrayIndex) = True
                                End If
                            End If
                        End If
                    End If
                Next
            Case 0
                onlineF.AddToText(lg(84), 9, False, False)
                For ArrayIndex = 1 To ActiveDevices
                    If SetOnlineProgDev(xDevice(ArrayIndex).DeviceTyp.Value, _
                                        xDevice(ArrayIndex).OnlineStatus) Then
                        ProgDevice = True
                        Prepare_DeviceTransponder(ArrayIndex, xDevice(ArrayIndex).DeviceNr, ss1)
                        If ss2 < ss1 Then
                            ss2 = ss1
                        End If
                    Else
                        SNr8 = LeserNameX(xDevice(ArrayIndex))
                        Display_NotOnline(xDevice(ArrayIndex).DeviceTyp.Value, SNr8)
                    End If
                Next
            Case Else
                ArrayIndex = Get_DeviceIndex(DeviceNr)
                If ArrayIndex > 0 Then
                    SNr8 = LeserNameX20(xDevice(ArrayIndex))
                    onlineF.AddToText(using1S(lg(83), SNr8), 9, False, False)

                    If SetOnlineProgDev(xDevice(ArrayIndex).DeviceTyp.Value, _
                                        xDevice(ArrayIndex).OnlineStatus) Then
                        ProgDevice = True
                        ' With a single device, its block count goes straight into ss2.
                        Prepare_DeviceTransponder(ArrayIndex, xDevice(ArrayIndex).DeviceNr, ss2)
                    Else
                        SNr8 = LeserNameX(xDevice(ArrayIndex))
                        Display_NotOnline(xDevice(ArrayIndex).DeviceTyp.Value, SNr8)
                    End If
                Else
                    SNr8 = Get_LeserName20(DeviceNr)
                    onlineF.AddToText(using1S(lg(83), SNr8), 9, False, False)

                    SNr8 = Get_LeserName(DeviceNr)
                    TTyp2 = Get_DeviceTyp(DeviceNr, DbError)
                    Display_NotOnline(TTyp2, SNr8)
                End If
        End Select

        If ProgDevice Then
            progdev(ss2, "F", -1)
        End If
    End Sub

    ''' <summary>
    ''' Stores the zone of a record on a device. It first tries an insert. When that call leaves
    ''' StammTransaction True, the row is written again by an update on the same StammNr and
    ''' DeviceNr, giving an existing right the new zone and change stamp; Check_StammTempRechteBis
    ''' relies on this to restore a zone on an existing right. Returns True only when every
    ''' statement run succeeds.
    ''' </summary>
    Public Function Insert_Device_Rechte(ByVal StammNr As Integer, _
                                         ByVal DeviceNr As Integer, _
                                         ByVal ZeitzonenNr As Integer, _
                                         ByVal uid As String, _
                                         ByVal DeviceMndt As Integer, _
                                         ByVal DoCommit As Boolean) As Boolean
        Dim StammTransaction As Boolean
        Dim SQL_Statement, Tabelle, SQLX_Tabelle, description As String
        Dim Ins_Field, Upd_Field, Where As String

        Ins_Field = StammNr & ","
        Ins_Field &= DeviceNr & ","
        Ins_Field &= ZeitzonenNr & ","
        Ins_Field &= "now(*)," & AddHk(uid)

        Tabelle = "quadalin.Device_Rechte"
        SQLX_Tabelle = "insert into # (StammNr,DeviceNr,ZeitzonenNr,LetzteAenderung_am,LetzteAenderung_von) " & _
                       "values(#)"
        SQL_Statement = using2S(SQLX_Tabelle, Tabelle, Ins_Field)

        description = Get_KartenName20(StammNr) & " - " & _
                        Get_LeserName20(DeviceNr) & " - " & _
                        lg(81) & ": " & ZeitzonenNr

        If Not SQL_ExecInsertStatement(TBL_ZUTRITTSRECHT, description, SQL_Statement, _
                                       -193, StammTransaction, _
                                       uid, DeviceMndt, DoCommit) Then
            Exit Function
        End If

        ' The update runs only when the insert call set StammTransaction; otherwise the insert
        ' alone stands.
        If StammTransaction Then
            Upd_Field = "ZeitzonenNr=" & ZeitzonenNr & ","
            Upd_Field &= "LetzteAenderung_am=now(*),"
            Upd_Field &= "LetzteAenderung_von=" & AddHk(uid)

            SQL_Statement = using2S("update # set # ", Tabelle, Upd_Field)
            Where = using2I("where StammNr=# and DeviceNr=#", _
                           StammNr, DeviceNr)
            SQL_Statement &= Where

            If Not SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, description, SQL_Statement, _
                                           0, StammTransaction, uid, DeviceMndt, _
                                           DoCommit) Then
                Exit Function
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Finds whether a serial belongs to transponder type 02 or 03. It checks current records first
    ''' and, if none match, Stamm_History at or before the event time erDatum, newest first. Returns
    ''' the two-character type, "0X" when no table matches, and "" with DbError True on a read
    ''' error.
    ''' </summary>
    Public Function Get_PtgTrspndrTyp(ByVal erDatum As String, ByVal tSNr8 As String, ByRef DbError As Boolean) As String
        Dim MaxZF, CntZF, j As Integer
        Dim ZF(,), Tabelle, erDatum_X, Field, Where, OrderBy As String
        Dim Found, TimeOut As Boolean

        CntZF = 1
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Field = "TransponderTyp"
        Tabelle = "quadalin.Stamms"

        ' LIKE '0[2,3]' matches type 02 or 03; the serial's single quotes are doubled so it stays
        ' inside the SQL literal.
        Where = "where TransponderSNr='" & Replace(tSNr8, "'", "''") & "' and TransponderTyp like '0[2,3]'"
        OrderBy = ""

        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, MaxZF, ZF, 100, Found, _
                                j, TimeOut, 0) Then
            ZF = Nothing
            DbError = True
            Return ""
        End If

        ' A current record wins over any history entry.
        If j > 0 Then
            Get_PtgTrspndrTyp = ZF(1, 1)
            ZF = Nothing
            Exit Function
        End If

        CntZF = 1
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Tabelle = "quadalin.Stamm_History"
        Field = "TransponderTypSNr"

        ' History keeps type and serial in one column, so the pattern is the type class followed
        ' by the serial, and the type is taken from the first two characters.
        Where = "where TransponderTypSNr like '0[2,3]" & Replace(tSNr8, "'", "''") & "'"
        ' The event time is cut to the minute and ":59" is appended, so entries from any second of
        ' that minute still count; "... 14:07:31" becomes "... 14:07:59".
        erDatum_X = WSQLLINE.Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
        Where &= " and LetzteAenderung_am <= " & erDatum_X

        OrderBy = "order by LetzteAenderung_am desc"

        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, MaxZF, ZF, 100, Found, _
                                j, TimeOut, 0) Then
            ZF = Nothing
            DbError = True
            Return ""
        End If

        If j > 0 Then
            Get_PtgTrspndrTyp = Mid(ZF(1, 1), 1, 2)
        Else
            Get_PtgTrspndrTyp = "0X" 'Nicht ermittelbar!
        End If

        ZF = Nothing
    End Function

    '23.09.2010: Exit Function bei Fehler: "False" (nicht "return" Notstatement)
    Public Function Get_StammInfo(ByVal erDatum As String, _
                                  ByVal tTyp2Hk As String, ByVal tSNr8Hk As String, _
                                  ByRef StammNr As Integer, ByRef StammTyp As String, _
                                  ByRef KartenNr As String, ByRef xName As String, _
                                  ByRef ZEBuc_Ok As Boolean, _
                                  ByRef StammMndt As Integer) As Boolean
        ' Resolves a transponder, passed as quoted type and serial texts, to its record data; the
        ' Mid$ calls skip the leading quote. With an event time it first takes the newest
        ' Stamm_History entry at or before that minute. If that record no longer exists, it
        ' returns False with StammNr 0 but with name and card number from history. Without a
        ' history hit, or without erDatum, it reads the current record; after a history miss the
        ' card number stays empty, ZEBuc_Ok is False and xName keeps the transponder text.
        Dim Found, EndOfLoop, DbError, checkRechte, NoHistory As Boolean
        Dim ssn, ssv, ssx, ssy, StammCheck As String
        Dim ssxf As String
        Dim Tabelle As String
        Dim maxZF, CntZF, ValidRecCnt As Integer
        Dim ZF(,) As String
        Dim TimeOut As Boolean

        StammNr = 0
        StammTyp = STAMMTYP_00
        KartenNr = ""
        ZEBuc_Ok = False
        StammMndt = 0

        ' "null" stands for no transponder; every output keeps its default and False is returned.
        If tTyp2Hk = "null" Then
            xName = lg(85)
        Else
            xName = Mid$(tTyp2Hk, 2, 2) & "." & Mid$(tSNr8Hk, 2, 8) & " "
            xName &= lg(86)

            If erDatum <> "" Then
                checkRechte = True
            End If
            CntZF = 7

            maxZF = 1

            ReDim ZF(maxZF, CntZF)

            ssxf = "StammNr,StammTyp,Name,Vorname,KartenNr,ZE_Buchung_Ok,MandantNr"

            While True

                If checkRechte Then
                    Tabelle = "quadalin.Stamm_History"
                    ' Example: "'0C'" and "'1234ABCD'" give "0C1234ABCD" for the joined history
                    ' column.
                    ssv = Mid$(tTyp2Hk, 2, 2) & Mid$(tSNr8Hk, 2, 8)
                    ssn = WSQLLINE.Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
                    ssx = using2S("where TransponderTypSNr='#' and LetzteAenderung_am <= #", _
                                      ssv, ssn)
                    ssy = "order by LetzteAenderung_am desc"
                Else
                    Tabelle = "quadalin.Stamms"
                    ssx = using2S("where TransponderTyp=# and TransponderSNr=#", _
                                      tTyp2Hk, tSNr8Hk)
                    ssy = ""
                End If

                If Not ReadXRowsXFields(Tabelle, ssxf, ssx, ssy, _
                                        CntZF, maxZF, ZF, 100, Found, _
                                        ValidRecCnt, TimeOut, 1) Then
                    ZF = Nothing
                    Exit Function
                End If

                ' Only the first row is used; history rows come newest first.
                If ValidRecCnt > 0 Then
                    StammNr = valI(ZF(1, 1))
                    If checkRechte Then
                        StammCheck = Get_Field("quadalin.Stamms", _
                                               "StammNr", _
                                               "where StammNr=" & StammNr, _
                                               DbError)
                        If DbError Then
                            StammNr = 0
                            ZF = Nothing
                            Exit Function
                        End If
                        ' An empty StammCheck means the record has been deleted; the history name
                        ' and card number are still returned.
                        If StammCheck = "" Then
                            StammNr = 0
                            xName = NameVorname(ZF(1, 3), ZF(1, 4))
                            KartenNr = ZF(1, 5)
                            ZF = Nothing
                            Exit Function
                        End If
                    End If

                    StammTyp = ZF(1, 2)
                    ' After a history miss, only StammTyp, StammNr and MandantNr come from the
                    ' current record.
                    If NoHistory Then
                        KartenNr = ""
                        ZEBuc_Ok = False
                    Else
                        xName = NameVorname(ZF(1, 3), ZF(1, 4))
                        KartenNr = ZF(1, 5)
                        ZEBuc_Ok = (ZF(1, 6) = "1")
                    End If
                    StammMndt = StringToInt(ZF(1, 7), 0, 0, 0)
                    EndOfLoop = True
                    Exit While
                ElseIf checkRechte Then
                    NoHistory = True
                    checkRechte = False
                    Continue While
                End If
                Exit While
            End While
            ZF = Nothing
        End If

        Get_StammInfo = EndOfLoop
    End Function

    ''' <summary>
    ''' Reads the zone a record has on a device. Returns False only when the read fails, leaving
    ''' ZeitzonenNr unchanged; a missing row counts as success with ZeitzonenNr -1, which callers
    ''' treat as no right on that device.
    ''' </summary>
    Public Function Get_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                                      ByRef ZeitzonenNr As Integer) As Boolean
        Dim MaxZF, CntZF, j As Integer
        Dim ZF(,), Tabelle, Field, Where, OrderBy As String
        Dim Found, TimeOut As Boolean

        CntZF = 1
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Field = "ZeitzonenNr"
        Tabelle = "quadalin.Device_Rechte"

        Where = using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)
        OrderBy = ""

        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, MaxZF, ZF, 100, Found, _
                                j, TimeOut, 0) Then
            ZF = Nothing
            Exit Function
        End If

        If j > 0 Then
            ZeitzonenNr = valI(ZF(1, 1))
            ZF = Nothing
        Else
            ZeitzonenNr = -1
            ZF = Nothing
        End If

        Get_Device_Rechte = True
    End Function

    ''' <summary>
    ''' Reads the extended data of a record's right on a device from VDevice_Rechte: mode from
    ''' ST_S1, validity start and end as Doubles, sBytes parsed from hex, and ST_I1. The outputs are
    ''' reset first, so a failed read or a missing row returns False with mode -1 and zeros.
    ''' Prepare_DeviceTransponder applies the same conversions inline to whole key lists.
    ''' </summary>
    Public Function Get_Device_Rechte_OEM(ByVal StammNr As Integer, _
                                          ByVal DeviceNr As Integer, _
                                          ByRef tMode As Integer, _
                                          ByRef guVon As Double, _
                                          ByRef guBis As Double, _
                                          ByRef sBytesDevice As Integer, _
                                          ByRef sBytesStamm As Integer) As Boolean
        Dim TimeOut, Found As Boolean
        Dim ValidRecCnt, MaxZF, CntZF As Integer
        Dim trsTyp, DevTyp As String
        Dim ZF(,) As String
        Dim ssxf, ssx, ssh, Tabelle As String

        tMode = -1
        guVon = 0
        guBis = 0
        sBytesDevice = 0
        sBytesStamm = 0

        CntZF = 7
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Tabelle = "quadalin.VDevice_Rechte"
        ssxf = "ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1,TransponderTyp,DeviceTyp"
        ssx = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
        ssh = ""
        If Not ReadXRowsXFields(Tabelle, ssxf, ssx, ssh, _
                                CntZF, MaxZF, ZF, 100, Found, _
                                ValidRecCnt, TimeOut, 0) Then
            ZF = Nothing
            Exit Function
        End If
        If ValidRecCnt = 0 Then
            ZF = Nothing
            Exit Function
        End If

        '20.01.2010 .. 21.02.2013
        trsTyp = ZF(1, 6)
        DevTyp = ZF(1, 7)
        ' Device type 15 adjusts the mode column: transponder type 00 keeps 0 or 255 and anything
        ' else becomes 255, and type 01 always becomes 255. Example: type 00 with ST_S1 "1" gives
        ' mode 255, not 1.
        If DevTyp = "15" Then
            Select Case trsTyp
                Case STAMMTYP_00
                    Select Case ZF(1, 1)
                        Case "0", "255"
                            'ok
                        Case Else
                            ZF(1, 1) = "255"
                    End Select
                Case "01"
                    If ZF(1, 1) <> "255" Then
                        ZF(1, 1) = "255"
                    End If
            End Select
        End If

        ' Only "0" and "1" map to themselves; any other text, including empty, gives 255.
        Select Case ZF(1, 1)
            Case "0"
                tMode = 0
            Case "1"
                tMode = 1
            Case Else
                tMode = 255
        End Select
        guVon = ShortDateTimeDbToDouble(ZF(1, 2))
        guBis = ShortDateTimeDbToDouble(ZF(1, 3))

        sBytesDevice = valHexStrI(ZF(1, 4))

        sBytesStamm = valI(ZF(1, 5))

        ' With USE_FBSQL, an ST_I1 whose 8-digit hex form starts with 81 has its second digit
        ' cleared, so 81000010 becomes 80000010; Prepare_DeviceTransponder does the same on column
        ' 8.
        If USE_FBSQL Then
            ssx = hex0(sBytesStamm, 8)
            If Left$(ssx, 2) = "81" Then
                Mid$(ssx, 2, 1) = "0"
                sBytesStamm = valHexStrI(ssx)
            End If
        End If

        ZF = Nothing
        Get_Device_Rechte_OEM = True
    End Function

    ''' <summary>
    ''' Hands out the next index number: one above the larger of the highest ST_S2 in use and the
    ''' counter in StammIndexNrX, stored back into the counter. Example: highest ST_S2 41 and
    ''' counter 45 give 46. Values of 32000 or more return -1 and leave the counter unchanged;
    ''' Delete_Stamm_TrsMode uses the same bound.
    ''' </summary>
    Public Function Get_NextFreeStammIndexNr(ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Integer
        Dim Done, StammTransaction As Boolean
        Dim idxst, st_e As Integer
        Dim iStammsatz As Integer
        Dim SQL_Statement, s_max As String

        s_max = Get_Field("quadalin.Stamms", "max(ST_S2)", "", DbError)
        If DbError Then
            Exit Function
        End If

        ' An empty max, meaning no ST_S2 set on any record, counts as -1, so with an empty counter
        ' table the first index depends only on the counter value.
        If s_max = "" Then
            st_e = -1
        Else
            st_e = valI(s_max)
        End If

        iStammsatz = Get_Result("quadalin.StammIndexNrX", "max(IndexNr)", "", DbError)
        If DbError Then
            Exit Function
        End If

        idxst = MaxI(st_e, iStammsatz) + 1

        ' Example: a maximum of 31999 gives 32000, which is refused.
        If idxst >= 32000 Then
            Return -1
        End If

        SQL_Statement = "update quadalin.StammIndexNrX set IndexNr=" & idxst
        Done = SQL_ExecUpdateStatement("StammIndexNrX", "", SQL_Statement, _
                                       0, StammTransaction, "", -1, DoCommit)
        If Not Done Then
            DbError = True
            Exit Function
        End If

        Get_NextFreeStammIndexNr = idxst
    End Function

    ''' <summary>
    ''' Same scheme for record numbers: one above the larger of max(StammNr) in Stamms and in
    ''' StammNrX, stored back into StammNrX. Any failure ends the function without Return and gives
    ''' 0, which Insert_Stamm_Dummy treats as failure.
    ''' </summary>
    Private Function Get_NextFreeStammNr(ByVal DoCommit As Boolean) As Integer
        Dim Done, DbError, StammTransaction As Boolean
        Dim iStammsatz, iStammNr, StammNr As Integer
        Dim SQL_Statement As String

        iStammsatz = Get_Result("quadalin.Stamms", "max(StammNr)", "", DbError)
        If DbError Then
            Exit Function
        End If

        iStammNr = Get_Result("quadalin.StammNrX", "max(StammNr)", "", DbError)
        If DbError Then
            Exit Function
        End If

        StammNr = MaxI(iStammsatz, iStammNr) + 1

        SQL_Statement = "update quadalin.StammNrX set StammNr=" & StammNr
        Done = SQL_ExecUpdateStatement("StammNrX", "", SQL_Statement, _
                                       0, StammTransaction, "", -1, DoCommit)
        If Not Done Then
            Exit Function
        End If

        Get_NextFreeStammNr = StammNr
    End Function

    ''' <summary>
    ''' Returns the name alone when Vorname is empty, otherwise NameVorname of both; a read failure
    ''' returns "" with DbError True.
    ''' </summary>
    Public Function Get_NameVorname(ByVal StammNr As Integer, _
                                    ByRef DbError As Boolean) As String
        Dim MaxZF, CntZF, j As Integer
        Dim ZF(,), Tabelle, Field, Where, OrderBy As String
        Dim Found, TimeOut As Boolean

        CntZF = 2
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Field = "Name,Vorname"
        Tabelle = "quadalin.Stamms"

        Where = "where StammNr=" & StammNr
        OrderBy = ""

        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, MaxZF, ZF, 100, Found, _
                                j, TimeOut, 0) Then
            ZF = Nothing
            DbError = True
            Return ""
        End If

        If ZF(1, 2) = "" Then
            Get_NameVorname = ZF(1, 1)
        Else
            Get_NameVorname = NameVorname(ZF(1, 1), ZF(1, 2))
        End If

        ZF = Nothing
    End Function

    ''' <summary>
    ''' Like Get_NameVorname, and also returns the card number through KartenNr.
    ''' </summary>
    Public Function Get_NameVornameKarte(ByVal StammNr As Integer, _
                                         ByRef KartenNr As String, _
                                         ByRef DbError As Boolean) As String
        Dim MaxZF, CntZF, j As Integer
        Dim ZF(,), Tabelle, Field, Where, OrderBy As String
        Dim Found, TimeOut As Boolean

        CntZF = 3
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Field = "Name,Vorname,KartenNr"
        Tabelle = "quadalin.Stamms"

        Where = "where StammNr=" & StammNr
        OrderBy = ""

        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, MaxZF, ZF, 100, Found, _
                                j, TimeOut, 0) Then
            ZF = Nothing
            DbError = True
            Return ""
        End If

        KartenNr = ZF(1, 3)

        If ZF(1, 2) = "" Then
            Get_NameVornameKarte = ZF(1, 1)
        Else
            Get_NameVornameKarte = NameVorname(ZF(1, 1), ZF(1, 2))
        End If

        ZF = Nothing
    End Function

    ''' <summary>
    ''' Each output goes through EncloseOrNull; Insert_Aufenthalt takes tTyp and tSNr in this form
    ''' and splices them without further quoting.
    ''' </summary>
    Public Sub Get_tTyp_tSNr_KartenNr(ByVal StammNr As Integer, _
                                      ByRef tTyp As String, ByRef tSNr As String, _
                                      ByRef KartenNr As String, _
                                      ByRef DbError As Boolean)
        Dim MaxZF, CntZF, j As Integer
        Dim ZF(,), Tabelle, Field, Where, OrderBy As String
        Dim Found, TimeOut As Boolean

        CntZF = 3
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Field = "TransponderTyp,TransponderSNr,KartenNr"
        Tabelle = "quadalin.Stamms"

        Where = "where StammNr=" & StammNr
        OrderBy = ""

        If Not ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                                CntZF, MaxZF, ZF, 100, Found, _
                                j, TimeOut, 0) Then
            ZF = Nothing
            DbError = True
            Exit Sub
        End If

        tTyp = EncloseOrNull(ZF(1, 1))
        tSNr = EncloseOrNull(ZF(1, 2))
        KartenNr = EncloseOrNull(ZF(1, 3))

        ZF = Nothing
    End Sub

    ''' <summary>
    ''' Example: StammNr 12 with no card number and description "desc" gives "&lt;desc&gt; [" &amp;
    ''' lg(87) &amp; ": 12]". With card number "4711" the bracket uses karte and 4711 instead, and
    ''' an empty description drops the "&lt;...&gt; " part.
    ''' </summary>
    Public Function KartenName(ByVal StammNr As Integer, _
                               ByVal KartenNr As String, _
                               ByVal StammDesc As String) As String
        Dim k As String

        If KartenNr = "" Then
            k = "[" & lg(87) & ": " & StammNr & "]" 'StammNr
        Else
            k = "[" & karte & ": " & KartenNr & "]"
        End If

        If StammDesc = "" Then
            KartenName = k
        Else
            KartenName = "<" & StammDesc & "> " & k
        End If
    End Function

    ''' <summary>
    ''' The description is cut to at most 20 characters before formatting; shorter ones pass at
    ''' their own length.
    ''' </summary>
    Public Function KartenName20(ByVal StammNr As Integer, ByVal KartenNr As String, _
                                 ByVal StammDesc As String) As String
        Dim s As String

        s = fmStrL(StammDesc, MinI(Len(StammDesc), 20))

        KartenName20 = KartenName(StammNr, KartenNr, s)
    End Function

    ''' <summary>
    ''' A failed read or a missing row returns just the StammNr as text, so callers always get
    ''' something to show.
    ''' </summary>
    Public Function Get_KartenName20(ByVal StammNr As Integer) As String
        Dim Tabelle, Field, Where, OrderBy As String
        Dim MaxZF, CntZF, j As Integer
        Dim ZF(,) As String
        Dim Found, TimeOut, OK As Boolean

        CntZF = 3
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Field = "KartenNr,Name,Vorname"
        Tabelle = "quadalin.Stamms"

        Where = "where StammNr=" & StammNr
        OrderBy = ""

        OK = ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                              CntZF, MaxZF, ZF, 100, Found, _
                              j, TimeOut, 0)
        If Not OK Or j = 0 Then
            ZF = Nothing
            Get_KartenName20 = CStr(StammNr)
        Else
            Get_KartenName20 = KartenName20(StammNr, ZF(1, 1), NameVorname(ZF(1, 2), ZF(1, 3)))
            ZF = Nothing
        End If
    End Function

    Public Function Get_KartenName(ByVal StammNr As Integer) As String
        Dim Tabelle, Field, Where, OrderBy As String
        Dim MaxZF, CntZF, j As Integer
        Dim ZF(,) As String
        Dim Found, TimeOut, OK As Boolean

        CntZF = 3
        MaxZF = 1
        ReDim ZF(MaxZF, CntZF)

        Field = "KartenNr,Name,Vorname"
        Tabelle = "quadalin.Stamms"

        Where = "where StammNr=" & StammNr
        OrderBy = ""

        OK = ReadXRowsXFields(Tabelle, Field, Where, OrderBy, _
                              CntZF, MaxZF, ZF, 100, Found, _
                              j, TimeOut, 0)
        If Not OK Or j = 0 Then
            ZF = Nothing
            Get_KartenName = CStr(StammNr)
        Else
            Get_KartenName = KartenName(StammNr, ZF(1, 1), NameVorname(ZF(1, 2), ZF(1, 3)))
            ZF = Nothing
        End If
    End Function

    ''' <summary>
    ''' True only when ST_S2 is present and not negative; a negative value is still written to
    ''' IndexNr before False is returned.
    ''' </summary>
    Public Function Get_StammIndexNr(ByVal StammNr As Integer, ByRef IndexNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim s As String

        s = Get_Field("quadalin.Stamms", "ST_S2", "where StammNr=" & StammNr, DbError)

        If s = "" Or DbError Then
            Exit Function
        End If

        IndexNr = valI(s)
        If IndexNr < 0 Then
            Return False
        End If

        Get_StammIndexNr = True

    End Function

    ''' <summary>
    ''' Records where a record was last seen. It inserts a row into Aufenthalt; when the insert call
    ''' leaves StammTransaction True, it updates the record's existing row instead, but only if the
    ''' stored Datum is not later than erDatum or lies in the future, so an older event cannot
    ''' overwrite a newer one. xName, tTyp and tSNr arrive in SQL form and are spliced as they are;
    ''' the device texts are quoted here.
    ''' </summary>
    Public Function Insert_Aufenthalt(ByVal StammNr As Integer, ByVal erDatum As String, _
                                      ByVal DeviceNr As Integer, _
                                      ByVal DeviceTyp As String, _
                                      ByVal DeviceSNr As String, _
                                      ByVal LeserNr As String, _
                                      ByVal DeviceDesc As String, _
                                      ByVal rzone As Integer, _
                                      ByVal rzdesc As String, _
                                      ByVal xName As String, _
                                      ByVal tTyp As String, _
                                      ByVal tSNr As String, _
                                      ByVal KartenNr As String, _
                                      ByVal DoCommit As Boolean) As Boolean
        Dim StammTransaction As Boolean
        Dim SQL_Statement, Insert_Feld, Update_Feld, Where As String
        Dim Tabelle, SQLX_Tabelle As String
        Dim Name_Vorname As String

        ' xName includes its quotes, so 62 characters means 60 of text. Longer names drop the
        ' leading quote, are cut to 60 characters and quoted again by AddHk.
        If Len(xName) > 62 Then
            Name_Vorname = AddHk(StringMaxChars(Mid(xName, 2), 60))
        Else
            Name_Vorname = xName
        End If

        DeviceTyp = Replace(DeviceTyp, "'", "''")
        DeviceSNr = Replace(DeviceSNr, "'", "''")
        DeviceDesc = Replace(DeviceDesc, "'", "''")
        rzdesc = Replace(rzdesc, "'", "''")

        Insert_Feld = StammNr & ","
        Insert_Feld &= WSQLLINE.Convert_DateTime(erDatum) & ","
        Insert_Feld &= DeviceNr & ",'"
        Insert_Feld &= DeviceTyp & "','"
        Insert_Feld &= DeviceSNr & "',"
        Insert_Feld &= WSQLLINE.EncloseOrNull(LeserNr) & ",'"
        Insert_Feld &= DeviceDesc & "',"
        Insert_Feld &= rzone & ",'"
        Insert_Feld &= rzdesc & "',"
        Insert_Feld &= Name_Vorname & ","
        Insert_Feld &= tTyp & ","
        Insert_Feld &= tSNr & ","
        Insert_Feld &= WSQLLINE.EncloseOrNull(KartenNr)

        Tabelle = "quadalin.Aufenthalt"
        ' The insert names no columns, so the value order must match the table's column order.
        SQLX_Tabelle = "insert into # values(#)"
        SQL_Statement = using2S(SQLX_Tabelle, Tabelle, Insert_Feld)

        If Not SQL_ExecInsertStatement(TBL_AUFENTHALT, "", SQL_Statement, -193, _
                                       StammTransaction, "", -1, DoCommit) Then
            Exit Function
        End If

        If StammTransaction Then
            Update_Feld = "Datum=" & WSQLLINE.Convert_DateTime(erDatum) & ","
            Update_Feld &= "DeviceNr=" & DeviceNr & ","
            Update_Feld &= "DeviceTyp='" & DeviceTyp & "',"
            Update_Feld &= "DeviceSerienNr='" & DeviceSNr & "',"
            Update_Feld &= "LeserNr=" & WSQLLINE.EncloseOrNull(LeserNr) & ","
            Update_Feld &= "DV_Beschreibung='" & DeviceDesc & "',"

            ' Room zone and its description are updated only for zones 1 and 2; other values leave
            ' the stored ones.
            Select Case rzone
                Case 1, 2
                    Update_Feld &= "RaumzonenNr=" & rzone & ","
                    Update_Feld &= "RZ_Beschreibung='" & rzdesc & "',"
            End Select

            Update_Feld &= "Name_Vorname=" & Name_Vorname & ","
            Update_Feld &= "TransponderTyp=" & tTyp & ","
            Update_Feld &= "TransponderSNr=" & tSNr & ","
            Update_Feld &= "KartenNr=" & WSQLLINE.EncloseOrNull(KartenNr)

            SQL_Statement = using2S("update # set # ", Tabelle, Update_Feld)

            ' Example: a stored Datum later than erDatum but not in the future stays; a stored
            ' Datum in the future is always replaced.
            Where = "where StammNr=" & StammNr & _
                    " and (Datum <= " & WSQLLINE.Convert_DateTime(erDatum) & _
                    " or Datum > now(*))"

            SQL_Statement &= Where

            If Not SQL_ExecUpdateStatement(TBL_AUFENTHALT, "", SQL_Statement, _
                                           100, StammTransaction, "", -1, _
                                           DoCommit) Then
                Exit Function
            End If
        End If

        Return True
    End Function


    ''' <summary>
    ''' Creates a placeholder record for a transponder, with the next free StammNr, validity from
    ''' GU_VON to GU_BIS, and lg(88) naming uid as info text. For 0C transponders in intelligent
    ''' mode it uses zone 1 and -1, in indexed mode zone 1 and the next free index; other
    ''' transponders get zone 255 and null. Returns True only when the insert succeeded.
    ''' </summary>
    Public Function Insert_Stamm_Dummy(ByVal sTyp As String, ByVal tTyp As String, _
                                       ByVal tSNr As String, ByVal uid As String, _
                                       ByVal DeviceMndt As Integer, _
                                       ByVal DoCommit As Boolean) As Boolean
        Dim DbError, StammTransaction As Boolean
        Dim SQL_Statement, X, description, Warning As String
        Dim Tabelle, SQLX_Tabelle, Info_Field As String
        Dim WarningWindow As Boolean
        Dim TypSNr, Info, DataHex As String
        Dim ZeitzonenNr, StammNr, StammIndexNr As Integer

        Info = using1S(lg(88), uid)

        TypSNr = Mid(tTyp, 2, 2) & "." & Mid(tSNr, 2, 8)

        StammNr = Get_NextFreeStammNr(DoCommit)
        ' Get_NextFreeStammNr returns 0 on failure, and the function then returns False.
        If StammNr <> 0 Then

            If PRO_TRSMODE_INTELLIGENT AndAlso _
               Mid(tTyp, 2, 2) = "0C" Then
                ZeitzonenNr = 1
                DataHex = "-1"
                WarningWindow = True
            ElseIf PRO_TRSMODE_INDIZIERT AndAlso _
               Mid(tTyp, 2, 2) = "0C" Then '08.08.2008
                ZeitzonenNr = 1
                StammIndexNr = Get_NextFreeStammIndexNr(DoCommit, DbError)
                If DbError Then
                    Exit Function
                End If

                ' With the index space used up, lg(321) with 32000 and lg(322) are shown and
                ' nothing is inserted, although StammNrX has already been advanced.
                If StammIndexNr = -1 Then
                    description = using1I(lg(321), 32000)

                    X = Format2(lg(322), description)
                    MsgBoxDbg(X, MsgBoxStyle.Exclamation)
                    Exit Function
                End If

                DataHex = CStr(StammIndexNr)
                WarningWindow = True
            Else
                ZeitzonenNr = 255
                DataHex = "null"
            End If

            ' The values are positional and must follow the column order of Stamms exactly, since
            ' the insert names no columns; the zone comes two 0 fields after the validity dates,
            ' and DataHex follows it.
            description = StammNr & ",'"
            description &= Replace(sTyp, "'", "''") & "',"
            description &= tTyp & ","
            description &= tSNr & ","
            description &= "null,'"
            description &= TypSNr & "',"
            description &= "'',"
            description &= "'',"
            description &= "'',"
            description &= "'',"
            description &= "null,"
            description &= "date(now(*)),"
            description &= "null,"
            description &= "null,"
            description &= "null,"
            description &= "null,"
            description &= "null,"
            description &= "null,"
            description &= "0,"
            description &= WSQLLINE.Convert_DateTime(GU_VON()) & ","
            description &= WSQLLINE.Convert_DateTime(GU_BIS()) & ","
            description &= "0,"
            description &= "0,"
            description &= ZeitzonenNr & ","
            description &= DataHex & ","
            description &= "0,"
            description &= "null,"
            description &= "null,null,null,null,"

            description = description & "null,null,'"
            description = description & Replace(Info, "'", "''") & "',"
            description = description & "now(*),'" & Replace(uid, "'", "''") & "',"
            description = description & DeviceMndt

            Tabelle = "quadalin.Stamms"
            SQLX_Tabelle = "insert into # values(#)"
            SQL_Statement = using2S(SQLX_Tabelle, Tabelle, description)

            Info_Field = Format2(StammNr, TypSNr)
            If Not SQL_ExecInsertStatement(TBL_STAMMSATZ, Info_Field, SQL_Statement, _
                                           -196, StammTransaction, uid, _
                                           DeviceMndt, DoCommit) Then
                Exit Function
            End If

            ' Journal warning and history entry are written only when the insert call leaves
            ' StammTransaction False.
            If Not StammTransaction Then
                If WarningWindow Then
                    Warning = lg(323)
                    If PRO_TRSMODE_INDIZIERT Then
                        ' The warning shows the index plus one, so index 45 appears as 46.
                        Warning = Format2(Warning, using1I(lg(324), StammIndexNr + 1))
                    End If

                    Write_Journal("U", TBL_STAMMSATZ, Warning, uid, _
                                  DeviceMndt, DoCommit)
                End If
                Write_StammHistory_X(StammNr, uid, DoCommit)
            End If

            Insert_Stamm_Dummy = True
        End If
    End Function

    ''' <summary>
    ''' Fills one device's key buffer with every right that device should hold and returns in Found
    ''' the number of send blocks. Rights come from VDevice_Rechte for that device and are limited
    ''' to unlocked records and to the transponder types the device type accepts. Non-OEM types also
    ''' require the record to be valid now, while OEM types receive the dates with each key. Returns
    ''' False on a database error before the buffer is filled.
    ''' </summary>
    Public Function Prepare_DeviceTransponder(ByVal ArrayIndex As Integer, _
                                              ByVal DeviceNr As Integer, _
                                              ByRef Found As Integer) As Boolean
        Dim DbError, TimeOut As Boolean
        Dim DevTyp, SqlInd, trsTyp As String
        Dim i, ValidRecCnt, MaxZF As Integer
        Dim FieldList, Tabelle, Where, OrderBy As String
        Dim ZF(,) As String
        Dim nr As Integer
        Dim trsByte, sstamm, tmode As Byte
        Dim sdevice, zone, sbytes As Integer
        Dim rvon, rbis As Double
        Dim ssy As String
        Dim regdev As Integer
        Dim Transp_Zi As Integer

        Found = 0

        ' The device type read here drives every filter and conversion below.
        DevTyp = Get_DeviceTyp(DeviceNr, DbError)
        If DbError Then
            Exit Function
        End If

        OrderBy = "order by TransponderTyp, TransponderSNr"

        Tabelle = "quadalin.VDevice_Rechte"
        Where = PROTECTOR.WhereDeviceNr(DeviceNr)

        ' In these modes, records that have an ST_S2 value are left out for the listed types.
        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            Select Case DevTyp
                Case "22", "36", "3F", "4B", "4F"
                    Where &= " and (ST_S2 is null)"
            End Select
        End If

        ' MaxZF is counted before the gesperrt and type filters are added, so it is an upper bound
        ' for the rows read; it sizes ZF.
        MaxZF = Get_Count(Tabelle, Where, MAX_PERSON, DbError)
        If DbError Then
            Exit Function
        End If

        Where &= " and gesperrt=0"

        Select Case DevTyp
            Case "15"
                ssy = AddHk(STAMMTYP_00)
                ssy = AddByComma1(ssy, AddHk("01"))
                Where &= using1S(" and TransponderTyp in (#)", ssy)
            Case "22"
                ssy = AddHk(STAMMTYP_00)
                ssy = AddByComma1(ssy, AddHk("01"))
                ssy = AddByComma1(ssy, AddHk("0C"))
                ssy = AddByComma1(ssy, AddHk("2A"))
                ssy = AddByComma1(ssy, AddHk("2B"))
                Where &= using1S(" and TransponderTyp in (#)", ssy)
            Case "32"
                ssy = AddHk(STAMMTYP_00)
                ssy = AddByComma1(ssy, AddHk("01"))
                ssy = AddByComma1(ssy, AddHk("0C"))
                Where &= using1S(" and TransponderTyp in (#)", ssy)
            Case "34"
                ssy = AddHk(STAMMTYP_00)
                ssy = AddByComma1(ssy, AddHk("01"))
                ssy = AddByComma1(ssy, AddHk("02"))
                ssy = AddByComma1(ssy, AddHk("03"))
                ssy = AddByComma1(ssy, AddHk("0C"))
                ssy = AddByComma1(ssy, AddHk("2A"))
                ssy = AddByComma1(ssy, AddHk("2B"))
                Where &= using1S(" and TransponderTyp in (#)", ssy)
            Case "36", "3E", "3F" '20.01.2010,    21.02.2013
                'Neue Trspndrtypen 2A,2B 2010, 20.01.2010
                ssy = AddHk(STAMMTYP_00)
                ssy = AddByComma1(ssy, AddHk("01"))
                ssy = AddByComma1(ssy, AddHk("0C"))
                ssy = AddByComma1(ssy, AddHk("2A"))
                ssy = AddByComma1(ssy, AddHk("2B"))
                Where &= using1S(" and TransponderTyp in (#)", ssy)
            Case "4B", "4F" '02.09.2009, 03.06.2010, 21.02.2013
                ssy = AddHk(STAMMTYP_00)
                ssy = AddByComma1(ssy, AddHk("01"))
                If XXX_PRO_DEISTER Then
                    ssy = AddByComma1(ssy, AddHk("02"))
                    ssy = AddByComma1(ssy, AddHk("03"))
                End If
                ssy = AddByComma1(ssy, AddHk("0C"))
                ssy = AddByComma1(ssy, AddHk("2A"))
                ssy = AddByComma1(ssy, AddHk("2B"))
                Where &= using1S(" and TransponderTyp in (#)", ssy)

            ' Remaining types: 16 takes 0A; 18 and 3C take 02/03 with the PTG_CUSTOM_DATA prefix;
            ' all others take 00 to 03. Only this branch filters on the validity period.
            Case Else
                If DevTyp = "16" Then
                    Where &= using1S(" and TransponderTyp in ('#')", "0A")
                ElseIf DevTyp = "18" Or DevTyp = "3C" Then
                    Where &= using2S(" and TransponderTyp in ('#','#')", "02", "03")
                    Where &= using1S(" and left(TransponderSNr,4) = '#'", PTG_CUSTOM_DATA)
                Else
                    ssy = AddHk(STAMMTYP_00)
                    ssy = AddByComma1(ssy, AddHk("01"))
                    ssy = AddByComma1(ssy, AddHk("02"))
                    ssy = AddByComma1(ssy, AddHk("03"))
                    Where &= using1S(" and TransponderTyp in (#)", ssy)
                End If
                Where &= " and Gueltig_von < now(*)"
                Where &= " and Gueltig_bis > now(*)"
        End Select

        Select Case DevTyp
            Case "15", "16", "22", "32", "34", "36", "3E", "3F", "4B", "4F"
                ' OEM types read eight columns; the others read only type, serial and zone.
                FieldList = "Transpondertyp,TransponderSNr,ZeitzonenNr,ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
                Transp_Zi = 8
            Case Else
                FieldList = "Transpondertyp,TransponderSNr,ZeitzonenNr"
                Transp_Zi = 3
        End Select

        ReDim ZF(MaxZF, Transp_Zi)

        If Not ReadXRowsXFields(Tabelle, FieldList, Where, OrderBy, _
                                Transp_Zi, MaxZF, ZF, 100, _
                                DbError, ValidRecCnt, TimeOut, 0) Then
            ZF = Nothing
            Exit Function
        End If

        If ValidRecCnt > 0 Then
            dalbevio.Set_DevKeyCntBuf(ArrayIndex, ValidRecCnt)

            For i = 1 To ValidRecCnt
                nr = valB(ZF(i, 3))
                Select Case DevTyp
                    Case "14"
                        ' Device type 14 gets zone 32 rewritten to 128; all other zones pass
                        ' unchanged.
                        If nr = 32 Then
                            nr = 128
                        End If
                    Case "15", "16", "22", "32", "34", "36", "3E", "3F", "4B", "4F"
                        '20.01.2010, 21.02.2013
                        rvon = ShortDateTimeDbToDouble(ZF(i, 5))
                        rbis = ShortDateTimeDbToDouble(ZF(i, 6))

                        If DevTyp = "15" Then
                            trsTyp = ZF(i, 1)
                            If trsTyp = STAMMTYP_00 Then
                                SqlInd = ZF(i, 4)
                                Select Case SqlInd
                                    Case "0", "255"
                                        'ok
                                    Case Else
                                        ZF(i, 4) = "255"
                                End Select
                            ElseIf trsTyp = "01" AndAlso ZF(i, 4) <> "255" Then
                                ZF(i, 4) = "255"
                            End If
                        End If

                        Select Case DevTyp
                            Case "32", "34", "36", "3E", "3F" '20.01.2010, 21.02.2013
                                ' Column 7 (sBytes) is zeroed for these types, matching
                                ' ValStrukLen = 0 in Insert_Stamm.
                                ZF(i, 7) = "0"
                        End Select

                        If USE_FBSQL Then
                            SqlInd = hex0(valI(ZF(i, 8)), 8)
                            If Left$(SqlInd, 2) = "81" Then
                                Mid$(SqlInd, 2, 1) = "0"
                                ZF(i, 8) = valHexStrI(SqlInd)
                            End If
                        End If

                        SqlInd = ZF(i, 4)
                        tmode = 255
                        Select Case SqlInd
                            Case "0"
                                tmode = 0
                            Case "1"
                                tmode = 1
                        End Select

                        ' zone holds the hex-parsed sBytes column and fills the argument that
                        ' takes ValStrukLen in Insert_Stamm; the real zone number goes through nr
                        ' into Set_KeyBuf.
                        zone = valHexStrI(ZF(i, 7))

                        sbytes = valI(ZF(i, 8))
                        dalbevio.Set_KeyBuf_OEM(ArrayIndex, i, tmode, rvon, rbis, _
                                              zone, sbytes)
                End Select
                trsByte = valHexStrB(ZF(i, 1))
                sdevice = valHexStrI(ZF(i, 2))
                ' sstamm is the zone byte built from nr, so the 128 from the type-14 rule arrives
                ' as 128.
                sstamm = valB(CStr(nr))
                dalbevio.Set_KeyBuf(ArrayIndex, i, trsByte, sdevice, sstamm)
            Next
        End If

        ZF = Nothing
        ' Keys per send block by device type: 5 for the OEM types except 16, 20 for 3C, and 10 for
        ' all others including 16.
        Select Case DevTyp
            Case "15", "32", "34"
                regdev = 5
            Case "36", "3E", "3F"
                regdev = 5
            Case "3C"
                regdev = 20
            Case "22", "4B", "4F" '29.08.2009, 04.06.2010
                regdev = 5
            Case Else
                regdev = 10
        End Select

        ' The block count is the keys divided by keys per block, rounded up. 23 keys at 5 per
        ' block give 23\5 = 4 plus Sign(3) = 1, so 5; 20 keys give 4; 0 keys give 0.
        Found = ValidRecCnt \ regdev + Math.Sign(ValidRecCnt Mod regdev)

        Prepare_DeviceTransponder = True
    End Function


    ''' <summary>
    ''' Sets only the change stamp of the record; the temporary-rights checks call it after changing
    ''' one of its device rights.
    ''' </summary>
    Public Function Update_StammAenderung( _
            ByVal StammNr As Integer, _
            ByVal uid As String, _
            ByVal DoCommit As Boolean) As Boolean
        Dim StammTransaction As Boolean
        Dim SQL_Statement, Update_Feld, Where As String
        Dim Tabelle As String

        Update_Feld = "LetzteAenderung_am=now(*),"
        Update_Feld &= "LetzteAenderung_von=" & AddHk(uid)

        Tabelle = "quadalin.Stamms"
        SQL_Statement = using2S("update # set # ", Tabelle, Update_Feld)

        Where = "where StammNr=" & StammNr
        SQL_Statement &= Where

        If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", SQL_Statement, _
                                0, StammTransaction, "", -1, DoCommit) Then
            Exit Function
        End If

        Update_StammAenderung = True
    End Function

End Module
