' Converts between local dates and times and several other forms: a 32-bit packed value, database
' text "yyyy-mm-dd HH:mm:ss", German-style "dd.mm.yyyy", and digit-run numbers such as yyyymmdd or
' yyyymmddHHmm. Several current-clock helpers read VB.DateString and VB.TimeString and cut them at
' fixed character positions, so they depend on those fixed layouts. The yyyymmdd-style numbers put
' the most significant field first. This lets DateTimeDBIsFutureDate compare two moments as plain
' numbers. Bad or too-short input mostly gives zero or the unchanged text rather than an
' exception. DateCheck and TimeCheck check user entries and turn them into padded text.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Module DATE_CHK

    ''' <summary>
    ''' Packs a date-time into 32 bits in this order: day (5 bits), month (4), year minus 2000 (6),
    ''' hour (5), minute (6) and second (6), with day in the highest bits. Month and hour are split
    ''' across byte boundaries. The year offset is masked to six bits, so only years 2000 through
    ''' 2063 survive the round trip. Example: 2004-12-22 10:30:45 gives the bytes 182, 8, 167, 173.
    ''' </summary>
    Public Function DateTimeToInteger(ByVal dt As Date) As Integer

        Dim IntBytes(3) As Byte
        Dim strDate4 As String
        Dim b0 As Integer

        ' Date_Time:
        '
        '6 bits for Year
        '4 bits for Month
        '5 bits for Day
        '5 bits for Hour
        '6 bits for Minute
        '6 bits for Second

        b0 = (dt.Day * 8) Or ((dt.Month \ 2))
        IntBytes(0) = b0 And 255

        ' The low month bit goes to bit 7, the year offset to bits 1–6 and the top hour bit to bit
        ' 0. For the example this is 0 + 4*2 + 10\16 = 8.
        b0 = (((dt.Month And 1) * 128)) Or (((dt.Year - 2000) And 63) * 2) Or (dt.Hour \ 16)
        IntBytes(1) = b0 And 255

        b0 = ((dt.Hour And 15) * 16) Or (dt.Minute \ 4)
        IntBytes(2) = b0 And 255

        b0 = ((dt.Minute And 3) * 64) Or (dt.Second)
        IntBytes(3) = b0 And 255

        ' The four bytes are joined in order as two-character hex0 pieces and read back with
        ' valHexStrI, so byte 0 becomes the most significant part of the result.
        strDate4 = (hex0(IntBytes(0), 2) + hex0(IntBytes(1), 2) + hex0(IntBytes(2), 2) + hex0(IntBytes(3), 2))
        b0 = valHexStrI(strDate4)
        DateTimeToInteger = b0

    End Function

    ''' <summary>
    ''' Reverses DateTimeToInteger: it splits the value into four bytes and rebuilds each field from
    ''' its masked bits. The two layouts must stay identical, or stored values decode wrongly. The
    ''' Date constructor throws when the decoded fields are out of range, for example for 0, which
    ''' gives day 0 and month 0.
    ''' </summary>
    Public Function IntegerToDateTime(ByVal i As Integer) As Date

        Dim IntBytes(3) As Byte
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim hour As Integer
        Dim min As Integer
        Dim sec As Integer
        Dim strDate4 As String

        strDate4 = hex0(i, 8)

        IntBytes(0) = valHexStrB(Mid(strDate4, 1, 2))
        IntBytes(1) = valHexStrB(Mid(strDate4, 3, 2))
        IntBytes(2) = valHexStrB(Mid(strDate4, 5, 2))
        IntBytes(3) = valHexStrB(Mid(strDate4, 7, 2))

        ' Date_Time:
        '
        '6 bits for Year
        '4 bits for Month
        '5 bits for Day
        '5 bits for Hour
        '6 bits for Minute
        '6 bits for Second

        day = ((IntBytes(0) And 248) \ 8)
        ' Month takes its top three bits from byte 0 and its lowest bit from bit 7 of byte 1. For
        ' byte 0 = 182 and byte 1 = 8 that is 6*2 + 0 = 12.
        month = ((IntBytes(0) And 7) * 2) + ((IntBytes(1) And 128) \ 128)
        year = ((IntBytes(1) And &H7E) \ 2) + 2000
        hour = ((IntBytes(1) And 1) * 16) + ((IntBytes(2) And 240) \ 16)
        min = ((IntBytes(2) And 15) * 4) + ((IntBytes(3) And 192) \ 64)
        sec = IntBytes(3) And 63

        IntegerToDateTime = New Date(year, month, day, hour, min, sec)

    End Function

    ''' <summary>
    ''' Builds the current moment as a yyyymmddHHmm number from DateToInteger and the four-character
    ''' TimeToInteger, then compares it with the same form of dtDB. Seconds are ignored on both
    ''' sides, and the same minute counts as not future. Text shorter than 16 characters converts to
    ''' 0, so it is never in the future.
    ''' </summary>
    Function DateTimeDBIsFutureDate(ByVal dtDB As String) As Boolean
        Dim d1 As Double
        Dim d2 As Double

        'Unser Datum
        d1 = Val(DateToInteger() & str0(TimeToInteger(), 4))

        'Vergleich
        d2 = DateTimeDbToDouble(dtDB)
        If d2 > d1 Then Return True

    End Function

    Function DateIsToday(ByVal dt As Date) As Boolean
        Dim dtNow As Date

        ' Only year, month and day are compared with the local clock, so any time on the same
        ' calendar day counts as today.
        dtNow = VB.Now()

        If dt.Year <> dtNow.Year Then Exit Function
        If dt.Month <> dtNow.Month Then Exit Function
        If dt.Day <> dtNow.Day Then Exit Function

        Return True

    End Function

    ''' <summary>
    ''' Formats as "yyyy-mm-dd HH:mm:ss", with each part after the year put through str0 at width 2.
    ''' For example, 2004-12-22 9:05:07 gives "2004-12-22 09:05:07".
    ''' </summary>
    Public Function DateToDateTimeDB(ByVal dt As Date) As String

        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim hour As Integer
        Dim min As Integer
        Dim sec As Integer

        year = dt.Year
        month = dt.Month
        day = dt.Day
        hour = dt.Hour
        min = dt.Minute
        sec = dt.Second

        DateToDateTimeDB = year & "-" & str0(month, 2) & "-" & str0(day, 2) & " " & str0(hour, 2) & ":" & str0(min, 2) & ":" & str0(sec, 2)

    End Function

    ''' <summary>
    ''' VB.DateString returns "mm-dd-yyyy". The fixed-length copy holds exactly ten characters, and
    ''' the slices reorder them, so "12-22-2004" becomes 20041222.
    ''' </summary>
    Public Function DateToInteger() As Integer
        ' Date-Format: 12.22.2004 oder 2004.12.22
        Dim datum As VB6.FixedLengthString
        Dim sELS4 As String

        datum = New VB6.FixedLengthString(10) 'mm/dd/yyyy
        datum.Value = VB.DateString

        sELS4 = Mid(datum.Value, 7, 4) & Mid(datum.Value, 1, 2) & Mid(datum.Value, 4, 2)
        DateToInteger = valI(sELS4)

    End Function

    ''' <summary>
    ''' Same slicing as DateToInteger but keeps the dashes, giving for example "2004-12-22".
    ''' </summary>
    Public Function DateToDB() As String
        Dim dat0 As String
        dat0 = VB.DateString

        DateToDB = Mid(dat0, 7, 4) & "-" & Mid(dat0, 1, 2) & "-" & Mid(dat0, 4, 2)
    End Function

    ''' <summary>
    ''' Appends VB.TimeString, which is 24-hour "HH:mm:ss", giving for example "2004-12-22
    ''' 10:30:45".
    ''' </summary>
    Public Function DateTimeToDB() As String
        Dim dat0 As String
        Dim zei As String
        dat0 = VB.DateString

        zei = VB.TimeString

        DateTimeToDB = Mid(dat0, 7, 4) & "-" & Mid(dat0, 1, 2) & "-" & Mid(dat0, 4, 2) & " " & zei
    End Function

    ''' <summary>
    ''' Expects exactly ten characters as "dd.mm.yyyy" and reorders them by position, so
    ''' "22.12.2004" gives 20041222; the separators are not checked. Any other length is logged
    ''' through DebugInfo, and the function returns 0.
    ''' </summary>
    Public Function Date10ToInteger(ByVal d10 As String) As Integer
        Dim d08 As String
        If Len(d10) <> 10 Then
            DebugInfo(using1S("Falsches Datum: '#' in Date10ToInteger", d10))
            Exit Function
        End If
        d08 = Mid(d10, 7, 4) & Mid(d10, 4, 2) & Mid(d10, 1, 2)
        Date10ToInteger = valI(d08)
    End Function

    ''' <summary>
    ''' Removes at most the first two dashes, then requires exactly eight numeric characters, so
    ''' "2004-12-22" gives 20041222. Anything else beeps and returns 0.
    ''' </summary>
    Public Function DateDbToInteger(ByVal d10r As String) As Integer
        Dim d08 As String

        d08 = Replace(d10r, "-", "", 1, 2)
        If Len(d08) <> 8 Then
            BeepX()
            Exit Function
        End If
        If Not IsNumeric(d08) Then
            BeepX()
            Exit Function
        End If

        DateDbToInteger = valI(d08)
    End Function

    ''' <summary>
    ''' The implicit conversion to text relies on Option Strict Off. An eight-digit yyyymmdd value
    ''' such as 20041222 becomes "22.12.2004". Any other length, including 0, comes back as its
    ''' digits unchanged.
    ''' </summary>
    Public Function DateIntegerToGr(ByVal dl As Integer) As String
        Dim d08 As String

        d08 = dl

        If Len(d08) <> 8 Then
            DateIntegerToGr = d08
            Exit Function
        End If

        DateIntegerToGr = Mid(d08, 7, 2) & "." & Mid(d08, 5, 2) & "." & Mid(d08, 1, 4)

    End Function

    ''' <summary>
    ''' Reads "dd.mm.yyyy HH:mm" by position into a yyyymmddHHmm number, so "22.12.2004 10:30" gives
    ''' 200412221030. The result is a Double because twelve digits exceed the Integer range. Text
    ''' shorter than 16 characters returns 0.
    ''' </summary>
    Public Function Date16ToDouble(ByVal d16 As String) As Double
        Dim d08 As String
        Dim t04 As String
        If Len(d16) < 16 Then ' Datum und Zeit
            Exit Function
        End If
        d08 = Mid(d16, 7, 4) & Mid(d16, 4, 2) & Mid(d16, 1, 2)
        t04 = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        Date16ToDouble = valD(d08 & t04)
    End Function

    ''' <summary>
    ''' Works like Date16ToDouble but reads database text, so "2004-12-22 10:30:45" gives
    ''' 200412221030 and the seconds are dropped.
    ''' </summary>
    Function DateTimeDbToDouble(ByVal d16 As String) As Double
        Dim d08 As String
        Dim t04 As String

        If Len(d16) < 16 Then ' Datum und Zeit
            Exit Function
        End If

        d08 = Mid(d16, 1, 4) & Mid(d16, 6, 2) & Mid(d16, 9, 2)
        t04 = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        DateTimeDbToDouble = valD(d08 & t04)

    End Function

    ''' <summary>
    ''' Produces a ten-digit ddmmyyHHmm number, so "2004-12-22 10:30" gives 2212041030; a day below
    ''' 10 loses its leading zero in the Double. When the first two characters read below 20, the
    ''' fixed digits "0101000000" are used instead, and ShortDateTimeDblToDb turns them into
    ''' "2000-01-01 00:00:00".
    ''' </summary>
    Function ShortDateTimeDbToDouble(ByVal d16 As String) As Double
        Dim d08 As String
        Dim t04 As String
        Dim iJahr As Integer

        If Len(d16) < 16 Then ' Datum und Zeit
            Exit Function
        End If

        iJahr = valI(Mid(d16, 1, 2))
        If iJahr < 20 Then
            d08 = ("010100")
            t04 = ("0000")
        Else
            d08 = (Mid(d16, 9, 2) + Mid(d16, 6, 2) + Mid(d16, 3, 2))
            t04 = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        End If
        ShortDateTimeDbToDouble = valD(d08 & t04)

    End Function

    ''' <summary>
    ''' Reverses ShortDateTimeDbToDouble. The number is left-padded with zeros from StringS and cut
    ''' to ten characters, which restores a lost leading zero; it is then read as ddmmyyHHmm. For
    ''' example, 2212041030 gives "2004-12-22 10:30:00". The century is always 20 and the seconds
    ''' are always 00.
    ''' </summary>
    Function ShortDateTimeDblToDb(ByVal xDbl As Double) As String

        Dim yymmdd08 As String
        Dim yyyy As String
        Dim MM As String
        Dim dd As String
        Dim HH As String
        Dim mm_ As String
        Dim ss As String

        yymmdd08 = Right(StringS("0", 9) & CStr(xDbl), 10)
        yyyy = "20" & Mid(yymmdd08, 5, 2) & "-"
        MM = Mid(yymmdd08, 3, 2) & "-"
        dd = Mid(yymmdd08, 1, 2) & " "
        HH = Mid(yymmdd08, 7, 2) & ":"
        mm_ = Mid(yymmdd08, 9, 2) & ":"
        ss = "00"

        ShortDateTimeDblToDb = yyyy & MM & dd & HH & mm_ & ss

    End Function

    ''' <summary>
    ''' Reorders "dd.mm.yyyy" by position into "yyyy-mm-dd"; text of any other length is returned as
    ''' given.
    ''' </summary>
    Public Function Date10ToDb(ByVal d10 As String) As String
        If Len(d10) <> 10 Then
            Date10ToDb = d10
            Exit Function
        End If
        Date10ToDb = Mid(d10, 7, 4) & "-" & Mid(d10, 4, 2) & "-" & Mid(d10, 1, 2)
    End Function

    'DATE_CHECK.INC DateCheck
    Public Function DateCheck(ByVal datum1 As String,
                              ByRef datum10 As String) As Boolean
        ' Checks a "d.m.y" entry. On success it writes "dd.mm.yyyy" to datum10 and returns True;
        ' on failure datum10 gets the input back and the result is False. Day and month take one
        ' or two characters. The year takes two characters (read as 20yy) or four, and a year
        ' above 2099 is rejected. For example, "1.2.04" becomes "01.02.2004".
        Dim pos1 As Integer, pos2 As Integer
        Dim ts As String, ml As Integer
        Dim tm As String, ml1 As Integer, ml2 As Integer
        Dim tt As String
        Dim bDatCheck As Boolean
        Dim Datum As Integer
        Dim mon As Integer
        Dim Tag As Integer
        Dim iYear As Integer
        Dim LoC_Date(31) As Integer

        pos1 = InStr(1, datum1, ".")
        If pos1 > 0 Then
            tt = Mid(datum1, 1, pos1 - 1)
        Else
            GoTo DateWrong
        End If
        ml2 = Len(tt)
        If ml2 = 0 Or ml2 > 2 Then GoTo DateWrong

        Datum = valI(tt)
        pos2 = pos1 + 1
        pos1 = InStr(pos2, datum1, ".")
        If pos1 > 0 Then
            tm = Mid(datum1, pos2, pos1 - pos2)
        Else
            GoTo DateWrong
        End If
        ml1 = Len(tm)
        If ml1 = 0 Or ml1 > 2 Then GoTo DateWrong
        mon = valI(tm)

        pos2 = pos1 + 1
        ts = Mid(datum1, pos2)
        ml = Len(ts)
        If ml = 0 Or ml > 4 Then GoTo DateWrong

        Tag = valI(ts)
        ' Only two- or four-character years pass; one or three characters fall to Case Else.
        Select Case ml
            Case 2
                iYear = Tag + 2000
            Case 4
                iYear = Tag
            Case Else
                GoTo DateWrong
        End Select

        If iYear > 2099 Then GoTo DateWrong

        ' Every fourth year counts as a leap year, which matches the calendar for 2000 through
        ' 2099.
        bDatCheck = ((iYear Mod 4) = 0)

        ' LoC_Date marks each valid day with True, stored as -1. Index 0 is never set, so a day of
        ' 0 reads 0 and is rejected.
        For pos1 = 1 To 28
            LoC_Date(pos1) = True
        Next
        If mon < 1 Or mon > 12 Then GoTo DateWrong
        Select Case mon
            Case 2 : If bDatCheck Then LoC_Date(29) = True
            Case 4, 6, 9, 11
                For pos1 = 29 To 30
                    LoC_Date(pos1) = True
                Next
            Case 1, 3, 5, 7, 8, 10, 12
                For pos1 = 29 To 31
                    LoC_Date(pos1) = True
                Next
        End Select
        pos1 = 0
        ' A day outside 0 to 31 raises an index error here. Resuming past it and reading
        ' Err.Number turns that into a rejection instead of an exception.
        On Error Resume Next
        pos1 = LoC_Date(Datum)
        pos2 = Err.Number
        On Error GoTo 0
        If (pos1 = 0) Or Not (pos2 = 0) Then GoTo DateWrong

        ' A single-digit day or month gets a leading zero here.
        If ml2 = 1 Then tt = "0" & tt
        If ml1 = 1 Then tm = "0" & tm

        ts = VB6.Format(iYear, "####")
        datum10 = tt & "." & tm & "." & ts
        Return True
DateWrong:
        datum10 = datum1

    End Function

    ''' <summary>
    ''' Turns a time entry of at most five characters into "HH:mm" in zeit5 and returns True; on
    ''' failure zeit5 is left unchanged and the result is False. Without a colon the number counts
    ''' as minutes, so "7" gives "00:07" and "45" gives "00:45", while 60 or more fails. With one
    ''' colon, "9:5" gives "09:05". A second colon, an hour of 24 or more, or minutes of 60 or more
    ''' fail.
    ''' </summary>
    Public Function TimeCheck(ByVal zeit1 As String,
                       ByRef zeit5 As String) As Boolean
        Dim ml As Integer, pos1 As Integer, pos2 As Integer
        Dim stu As Integer, min As Integer

        Dim stu2 As String
        Dim min2 As String

        ml = Len(zeit1)
        If ml > 5 Then GoTo WrongTime

        pos1 = InStr(1, zeit1, ":")

        If pos1 = 0 Then
            stu = valI(zeit1)
            If stu < 10 Then
                zeit5 = using1I("00:0#", stu)
                Return True
            ElseIf stu < 60 Then
                zeit5 = using1I("00:##", stu)
                Return True
            Else
                GoTo WrongTime
            End If
        Else
            pos2 = InStr(pos1 + 1, zeit1, ":")
            If pos2 > 0 Then GoTo WrongTime

            ' An empty hour or minute part leaves that value at 0, so ":30" gives "00:30".
            If pos1 > 1 Then stu = valI(Mid(zeit1, 1, pos1 - 1))
            If pos1 < ml Then min = valI(Mid(zeit1, pos1 + 1, ml - pos1))

            If stu < 10 Then
                stu2 = using1I("0#", stu)
            Else
                If stu >= 24 Then GoTo WrongTime
                stu2 = using1I("##", stu)
            End If
            If min < 10 Then
                min2 = using1I("0#", min)
            Else
                If min >= 60 Then GoTo WrongTime
                min2 = using1I("##", min)
            End If
            zeit5 = stu2 & ":" & min2
            Return True
        End If
WrongTime:

    End Function

    ''' <summary>
    ''' Reads VB.TimeString "HH:mm:ss" into an HHmmss number, so 10:30:45 gives 103045.
    ''' </summary>
    Public Function TimeToInteger6() As Integer
        Dim sELS4, tt As String
        Dim val0 As Integer

        tt = VB.TimeString
        sELS4 = Mid(tt, 1, 2) & Mid(tt, 4, 2) & Mid(tt, 7, 2)
        val0 = valI(sELS4)
        TimeToInteger6 = val0
    End Function

    ''' <summary>
    ''' Keeps only hours and minutes, so 10:30:45 gives 1030; DateTimeDBIsFutureDate pads this to
    ''' four digits.
    ''' </summary>
    Public Function TimeToInteger() As Integer
        Dim zei As String
        Dim val0 As Integer
        Dim strTime As String

        zei = VB.TimeString
        strTime = Mid(zei, 1, 5)
        val0 = valI(Mid(strTime, 1, 2) & Mid(strTime, 4, 2))
        TimeToInteger = val0
    End Function

    ''' <summary>
    ''' Reads "HH:mm" into an HHmm number, so "09:05" gives 905; a value above 2359 returns 0.
    ''' </summary>
    Function Time5ToInteger(ByVal zeit5 As String) As Integer
        Dim z04 As Integer
        z04 = valI(Mid(zeit5, 1, 2) & Mid(zeit5, 4, 2))
        If z04 > 2359 Then Exit Function
        Time5ToInteger = z04

    End Function

    ''' <summary>
    ''' Uses the Gregorian rule: a year divisible by 4 is a leap year, except a century year, which
    ''' must be divisible by 400. So 2024 and 2000 are leap years and 1900 is not.
    ''' </summary>
    Public Function IsSchaltjahr(ByVal jahr As Integer) As Boolean

        Dim bDatCheck As Boolean

        bDatCheck = ((jahr Mod 4) = 0)

        If ((bDatCheck) AndAlso ((jahr Mod 100) = 0)) Then
            bDatCheck = ((jahr Mod 400) = 0)
        End If

        IsSchaltjahr = bDatCheck
    End Function

End Module
