' Manages holiday calendars, their holidays, vacation ranges and a single summer-time record, and
' pushes their dates to devices. The listing functions read from the database in two passes, first
' count(*) to size a 1-based array and then the rows, and fill the main form's list views and
' combo box, keying rows so the Handle_* dispatchers and the delete code can later recover the
' numbers with Mid(key, 6). The Prepare_* functions fill dalbevio's date buffer, setting FTagCount
' first and then writing entries from 1 upward, so they must run before a transfer such as the
' progdev call in Config_Ferien. BeweglicheFeiertage works out the movable feast days of a year
' arithmetically and checks each result's weekday.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports skwsock4
Imports skctrl4
Imports DATABASE
Imports DATE_CHK
Imports TVLV_FCT

Module FEIERTAG1

	''' <summary>
	''' Sends the vacation ranges of the device's calendar to one device. Device types not listed in
	''' the Select exit at once without touching the device; the listed ones only decide the flag n
	''' that is passed to progdev.
	''' </summary>
	Public Sub Config_Ferien(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar)
		Dim h2 As Integer
		Dim n As Boolean
		Dim FText As String
		Dim nn As String

		Select Case xdevice(dIdx).DeviceTyp.Value
			Case "08", "09"
				n = True
			Case "15", "16"
				n = False
			Case "20", "21", "22"
				n = False
			Case "32", "34", "36", "3C", "3E", "3F"
				n = False
			Case "40", "41", "42", "49", "4B", "4D", "4F"
                n = False
			Case Else
				Exit Sub
		End Select

		' Pairs with the wait loop at the end, which pumps events until xTimer2(0, 2) reports
		' True.
		xTimer2(800, 1)

		' The device's calendar number is what Prepare_Ferien uses to choose which vacation ranges
		' to load.
		h2 = xdevice(dIdx).FTagKalenderNr

        If Not lblProgdevInfo Is Nothing Then
            FText = LeserName(xdevice(dIdx).DeviceNr, xdevice(dIdx).LeserNr, xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbCrLf
            nn = LG(1230) & " .........."
            '************************************************************************************ 
            'Lokienen Deviceinfo anzeigen
            '************************************************************************************
            lblProgdevInfo.Text = FText & nn
            pause(50)
        End If

		' Fills dalbevio's date buffer before the transfer starts.
		Prepare_Ferien(h2)
        ' Maximum is 1, so the bar shows one step for the whole transfer.
        pbProgdev.Value = 0
        pbProgdev.Maximum = 1

        pause(50)

		' OnlineStatus is set to -3 as a marker before the transfer. If it reads 0 afterwards, the
		' transfer is taken as failed and the device type description becomes "error".
		xdevice(dIdx).OnlineStatus = -3
		progdev(1, "P8", TaggedDevices, n, pbProgdev, -1)

		If xdevice(dIdx).OnlineStatus = 0 Then
			xdevice(dIdx).DeviceTypDesc = "error"
			Exit Sub
		End If
		' Resets the status to 0 after a successful transfer, so the next run starts again from
		' the -3 marker.
		xdevice(dIdx).OnlineStatus = 0
		Do While Not xTimer2(0, 2)
			DoEvents(True)
		Loop
	End Sub

	''' <summary>
	''' Turns day t of year jahr into "dd.mm.yyyy". z(k) holds the day of the year on which month k
	''' ends. Math.Abs(CInt(True)) is 1, because CInt(True) is -1 in VB, so February gets 29 days in
	''' leap years. Days below 1 or past the year's end give "".
	''' </summary>
	Private Function DayOfYearToDate(ByVal t As Integer, ByVal jahr As Integer) As String
		Dim z(12) As Integer
		Dim m As Integer

        z(1) = 31
        z(2) = z(1) + 28 + Math.Abs(CInt(IsSchaltjahr(jahr)))
        z(3) = z(2) + 31
        z(4) = z(3) + 30
        z(5) = z(4) + 31
        z(6) = z(5) + 30
        z(7) = z(6) + 31
        z(8) = z(7) + 31
        z(9) = z(8) + 30
        z(10) = z(9) + 31
        z(11) = z(10) + 30
        z(12) = z(11) + 31

		If t < 1 Or t > z(12) Then Return ""
		' Checks from December down. The first month end that t exceeds gives the month, and
		' subtracting it leaves the day. Example in a leap year: t = 91 is not above z(3) = 91 but
		' is above z(2) = 60, so t becomes 31 and m becomes 3, giving 31.03.
		If t > z(11) Then
			t -= z(11)
			m = 12
		ElseIf t > z(10) Then
			t -= z(10)
			m = 11
		ElseIf t > z(9) Then
			t -= z(9)
			m = 10
		ElseIf t > z(8) Then
			t -= z(8)
			m = 9
		ElseIf t > z(7) Then
			t -= z(7)
			m = 8
		ElseIf t > z(6) Then
			t -= z(6)
			m = 7
		ElseIf t > z(5) Then
			t -= z(5)
			m = 6
		ElseIf t > z(4) Then
			t -= z(4)
			m = 5
		ElseIf t > z(3) Then
			t -= z(3)
			m = 4
		ElseIf t > z(2) Then
			t -= z(2)
			m = 3
		ElseIf t > z(1) Then
			t -= z(1)
			m = 2
		Else
			m = 1
		End If
		Return str0(t, 2) & "." & str0(m, 2) & "." & str0(jahr, 4)
	End Function

	''' <summary>
	''' Fills the ByRef strings with this year's dates, in the form dd.mm.yyyy, for Good Friday,
	''' Easter Monday, Ascension, Whit Monday, Corpus Christi and the Wednesday before 23 November.
	''' Easter is found by arithmetic: p1 is the year's place in the 19-year cycle, p2 is the
	''' century, and p3 and WJahr are the century corrections.
	''' </summary>
	Public Sub BeweglicheFeiertage(ByVal jahr As String, ByRef Karfreitag As String, ByRef Ostermontag As String, ByRef ChHimmelfahrt As String, ByRef Pfingstmontag As String, ByRef Fronleichnam As String, ByRef Bettag As String)
		Dim TagimJahr, Monat, Tageszahl As Integer
		Dim datum2 As Date
		Dim wTag As Integer
		Dim WJahr As Integer
		Dim p1, p2, p3 As Integer
		Dim ja As Integer

		ja = valI(jahr)
		' Trace for 2024: p1 = 2024 Mod 19 + 1 = 11, p2 = 21, p3 = 15 - 12 = 3, WJahr = 6 - 5 = 1,
		' Tageszahl = 2530 - 3 - 10 = 2517.
		p1 = ja Mod 19 + 1
		p2 = Fix(ja / 100) + 1
		p3 = Fix(3 * p2 / 4) - 12
		WJahr = Fix((8 * p2 + 5) / 25) - 5
		Tageszahl = Fix(5 * ja / 4) - p3 - 10
		' Osterdatum im Märzen
		TagimJahr = (11 * p1 + 20 + WJahr - p3) Mod 30
		If TagimJahr = 25 And p1 > 11 Or TagimJahr = 24 Then
			TagimJahr += 1
		End If
		' Osterdatum im Aprilen 
		TagimJahr = 44 - TagimJahr
		If TagimJahr < 21 Then
			TagimJahr += 30
		End If
		'Welcher Tag ist es?
		TagimJahr += 7
		TagimJahr -= (Tageszahl + TagimJahr) Mod 7
		' Ostersonntag im Jahr = TagimJahr
		Monat = 59 + Math.Abs(CInt(IsSchaltjahr(CShort(jahr)))) + TagimJahr
		Karfreitag = DayOfYearToDate(Monat - 1 - 1, CShort(jahr))
		Ostermontag = DayOfYearToDate(Monat + 1, CShort(jahr))
		ChHimmelfahrt = DayOfYearToDate(Monat + 39, CShort(jahr))
		Pfingstmontag = DayOfYearToDate(Monat + 50, CShort(jahr))
		Fronleichnam = DayOfYearToDate(Monat + 60, CShort(jahr))

		'Errechnen des Busstag-Datums
		wTag = Weekday(CDate(jahr & "-12-25"), FirstDayOfWeek.Monday)
		datum2 = DateSerial(CInt(jahr), 12, 25 - (32 + wTag))
		WJahr = Year(datum2)
		Monat = Month(datum2)
		TagimJahr = DateAndTime.Day(datum2)
		Bettag = str0(TagimJahr, 2) & "." & str0(Monat, 2) & "." & str0(WJahr, 4)

		' Expected weekdays use Monday = 1: Friday 5, Monday 1, Thursday 4 and Wednesday 3. A
		' mismatch only raises a debug message and does not change the dates.
		Check_Wochentag(Karfreitag, 5)
		Check_Wochentag(Ostermontag, 1)
		Check_Wochentag(ChHimmelfahrt, 4)
		Check_Wochentag(Pfingstmontag, 1)
		Check_Wochentag(Fronleichnam, 4)
		Check_Wochentag(Bettag, 3)
	End Sub

	''' <summary>
	''' Reads d as dd.mm.yyyy by fixed character positions, so it needs the zero-padded form that
	''' DayOfYearToDate and the Bettag code produce.
	''' </summary>
	Private Sub Check_Wochentag(ByVal d As String, ByVal wTagX As Integer)
		Dim day, mon, year As String
		Dim wTag As Integer


		day = Mid(d, 1, 2)
		mon = Mid(d, 4, 2)
		year = Mid(d, 7, 4)

		wTag = Weekday(CDate(year & "-" & mon & "-" & day), FirstDayOfWeek.Monday)
		If wTag <> wTagX Then
			MsgBoxDbg("Error in weekday on date: " & d, MsgBoxStyle.Exclamation, "ELS4 <Internal error>")
		End If

	End Sub


	''' <summary>
	''' Returns the calendar to use for a new device of this type. The listed types get 0, and every
	''' other type gets calendar 1, the calendar that Delete_FTagKalender refuses to delete.
	''' </summary>
	Public Function Get_Default_FTagKalenderNr(ByVal DeviceTyp As String) As Integer
		'********************************************************************************************************************
		'Alle Devices,die in die Zeitzonen eingreifen kÃks lÃ¶uft das intelligente feiertaggesteuerrungssystem 
		'-> erstmal aussperren!
		'********************************************************************************************************************


        Select Case DeviceTyp
            Case "0A", "0B", "0E", "31", "33", "35", "3D", "FF"
                Get_Default_FTagKalenderNr = 0
            Case Else
                Get_Default_FTagKalenderNr = 1
        End Select
    End Function


	''' <summary>
	''' Fills a combo box with every calendar, number 0 included, ordered by number. Each entry
	''' shows the number padded to 4 and the description in parentheses, and carries the calendar
	''' number as its item data. Returns False on a count or read error and leaves the box empty.
	''' </summary>
	Public Function Get_FTagKalender_cb(ByVal cb As ComboBox) As Boolean
		Dim Found As Boolean
		Dim xFTagKalenderNr As Integer
		Dim Item As Integer
		Dim Retrieved As Boolean
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim rData(,) As String
		Dim SelectString, NodeString, WhereString, OrderString As String

		If cb.Items.Count > 0 Then
			cb.Items.Clear()
		End If

		SelectString = "quadalin.FTagKalender"
		ReadMode = 2
		' Get_Count's fourth argument is an error flag, so Found = True means the count failed and
		' not that rows were found.
		Count = Get_Count(SelectString, "", 1, Found)
		If Found Then Exit Function

		ReDim rData(Count, ReadMode)

		NodeString = "FTagKalenderNr,Beschreibung"
		WhereString = ""
		OrderString = "order by FTagKalenderNr"
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		For Item = 1 To MaxRecords
			xFTagKalenderNr = valI(rData(Item, 1))
			' Calendar 0 has its description replaced by the text of LG(1193) in angle brackets.
			If xFTagKalenderNr = 0 Then
				rData(Item, 2) = "<" & LG(1193) & ">"
			End If
			' Count is reused here to hold the new item's index, so SetItemData attaches the
			' number to the right entry.
			Count = cb.Items.Add(using2S("# (#)", strSpaceS(rData(Item, 1), 4), rData(Item, 2)))
			SetItemData(cb, Count, xFTagKalenderNr)
		Next Item
		rData = Nothing
		Get_FTagKalender_cb = True

	End Function

	''' <summary>
	''' Lists the descriptions of calendars numbered above 0 in lv1, keyed
	''' "tvlv-ftagkl_&lt;number&gt;". It returns True with an empty list when there are none and
	''' False when a read fails.
	''' </summary>
	Public Function Get_FTagKalenderShort_lv1(ByVal lv1 As ctrl_lv) As Boolean
		Dim ListItem As ListViewItem
		Dim xkey As String
		Dim Item As Integer
		Dim Retrieved As Boolean
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim rData(,) As String
		Dim SelectString, NodeString, WhereString, OrderString As String


		With My.Forms.els4F.lvCol
			.Clear(True)
			.Width = lv1.Width

			.ColumnHeaders.Add(LG(1190) & "/" & LG(120), CPixelsX(2100))
			.SetColumnTag("desc")
			.FitColumnWidth1(1, 2100)
		End With

		CopyColumnHeaders(My.Forms.els4F.lvCol, lv1)

		SelectString = "quadalin.FTagKalender"
		NodeString = "count(*)"
		WhereString = "where FTagKalenderNr >0"
		OrderString = ""


		' First pass: count(*) returns one row with one column, which gives the size for the
		' second read.
		ReadMode = 1
		Count = 1
		ReDim rData(Count, 1)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			Exit Function
		End If

		Count = valI(rData(1, 1))
		If Count = 0 Then
			rData = Nothing
			Get_FTagKalenderShort_lv1 = True
			Exit Function
		End If
		NodeString = "Beschreibung,FTagKalenderNr"
		OrderString = "order by FTagKalenderNr"

		ReadMode = 2
		ReDim rData(Count, ReadMode)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If

		For Item = 1 To MaxRecords
			xkey = "tvlv-ftagkl_" & rData(Item, 2)
			ListItem = lv1.ListItems.Add(xkey, rData(Item, 1), 42)
		Next

		rData = Nothing
		Get_FTagKalenderShort_lv1 = True

	End Function
	''' <summary>
	''' Shows the calendar table in lv2 with number, change date and changed-by columns, keyed
	''' "FTKL-" plus the number padded to 3 digits. For example, 7 becomes "FTKL-007", and Mid(key,
	''' 6) turns it back into 7. The row matching xFTagKalenderNr is scrolled into view and
	''' selected.
	''' </summary>
	Public Function Get_FTagKalender_lv2(ByVal xFTagKalenderNr As Integer, ByVal lv2 As ctrl_lv, ByVal IsRefresh As Boolean) As Boolean
		Dim FoundListItem, ListItem As ListViewItem


		Dim Item As Integer
		Dim xkey As String
		Dim rData(,) As String
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim FoundFTagKalenderNr, Found As Boolean
		Dim SelectString, NodeString, WhereString, OrderString As String
		Dim Col(3) As Integer
		Dim ctrlIdx As Integer
		'********************************************************************************************************************
		' Feldtags initialisieren
		'********************************************************************************************************************
		FoundListItem = Nothing
		My.Forms.els4F.lv2_ClearTitle(True)
		' Delete_FTagKalender_lv checks this tag to decide whether the selection comes from lv2 or
		' from the tree.
		lv2.Tag = "Key_FTagKalender"
		My.Forms.els4F.lblTitle.Text = using1S(LG(545), LG(1191))
		Last_EditTitle = My.Forms.els4F.lblTitle.Text
		Last_Edit = UCase(LG(1191))
		My.Forms.els4F.sb2.Items(0).Text = Last_Edit
		My.Forms.els4F.HelpContextID = 4410
		'********************************************************************************************************************
		' Spaltenheader
		'********************************************************************************************************************
		With My.Forms.els4F.lvCol
			.Clear(True)
			.Width = lv2.Width
			.ColumnHeaders.Add(LG(1190) & "/" & LG(120), CPixelsX(2100))
			.SetColumnTag("desc")

			.ColumnHeaders.Add(LG(436), CPixelsX(800), HorizontalAlignment.Center)
			.SetColumnTag("g_id")

			.ColumnHeaders.Add(LG(150), CPixelsX(1545))
			.SetColumnTag("g_am")

			.ColumnHeaders.Add(LG(151), CPixelsX(1685))
			.SetColumnTag("gvon")

			.FitColumnWidth1(1, 2100)
		End With

		CopyColumnHeaders(My.Forms.els4F.lvCol, lv2)

		SelectString = "quadalin.FTagKalender"
		NodeString = "count(*)"
		WhereString = "where FTagKalenderNr >0"
		OrderString = ""


		ReadMode = 1
		Count = 1
		ReDim rData(Count, 1)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, FoundFTagKalenderNr, 0, 0) Then
			Exit Function
		End If
		Count = valI(rData(1, 1))
		If Count = 0 Then
			rData = Nothing
			Get_FTagKalender_lv2 = True
			Exit Function
		End If
		NodeString = "FTagKalenderNr,Beschreibung,LetzteAenderung_am,LetzteAenderung_von"
		OrderString = "order by FTagKalenderNr"

		ReadMode = 4
		ReDim rData(Count, ReadMode)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, FoundFTagKalenderNr, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		For Item = 1 To MaxRecords
			xkey = "FTKL-" & str0S(rData(Item, 1), 3)
			ListItem = lv2.ListItems.Add(xkey, rData(Item, 2), 42)

			' Column positions are looked up only on the first row and kept in Col. A subitem is
			' added only when its tagged column exists, so a column without a tag leaves its data
			' out.
			If Item = 1 AndAlso lv2.GetColumnTagIndex("g_id", ctrlIdx) Then Col(1) = ctrlIdx
			If Col(1) > 0 Then ListItem.SubItems.Add(rData(Item, 1))

			If Item = 1 AndAlso lv2.GetColumnTagIndex("g_am", ctrlIdx) Then Col(2) = ctrlIdx
			If Col(2) > 0 Then ListItem.SubItems.Add(DateTimeDbToSort(rData(Item, 3)))

			If Item = 1 AndAlso lv2.GetColumnTagIndex("gvon", ctrlIdx) Then Col(3) = ctrlIdx
			If Col(3) > 0 Then ListItem.SubItems.Add(rData(Item, 4))


			' Only the first match is taken. The number is compared as text, so it must equal the
			' database string exactly.
			If Not Found AndAlso CStr(xFTagKalenderNr) = rData(Item, 1) Then
				FoundListItem = ListItem
				Found = True
			End If
		Next
		If Found Then
			FoundListItem.EnsureVisible()
			FoundListItem.Selected = True
			My.Forms.els4F.lv2_RefreshTitle()
		End If
		rData = Nothing
		Get_FTagKalender_lv2 = True


	End Function

	''' <summary>
	''' After a Yes/No confirmation that defaults to No, deletes every row of the summer-time table,
	''' with journal as the journal text, and then sends the "SZ" online command. Returns True only
	''' when the delete ran.
	''' </summary>
	Private Function Delete_Sommerzeit(ByVal journal As String) As Boolean
		Dim SqlString As String
		Dim LfdNr As Boolean

		SqlString = LG(464)

		If MsgBox1(SqlString, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
			Exit Function
		End If
		Dim SelectString As String
		Dim SqlCmd As String
		'*************
		'SQL-Statement
		'*************
		SelectString = "quadalin.Sommerzeit"
		SqlCmd = "DELETE FROM " & SelectString
		If Not SQL_ExecDeleteStatement(TBL_SOMMERZEIT, "", journal, SqlCmd, 100, LfdNr, bediener, 0, True) Then
			Exit Function
		End If
		Call Send_OnlineCmd("SZ", 0, 0, "null", True, 0, False)
		Delete_Sommerzeit = True
	End Function

	''' <summary>
	''' Deletes one calendar given its list key, where the number starts at character 6. It refuses
	''' when the calendar does not exist, when it is number 1, and when devices still refer to it.
	''' abfragen asks for confirmation first, and DoCommit is passed to the delete so a multi-delete
	''' can commit once at the end.
	''' </summary>
	Private Function Delete_FTagKalender(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean) As Boolean
		Dim rData(,) As String
		Dim Found, Retrieved, SqlOK As Boolean
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim xFTagKalenderNr, xMandantNr As Integer
        Dim xDesc, FeldDesc As String
		Dim SqlDELETE As String
		Dim SelectString, NodeString, WhereString As String
		'****************************************
		' Key überprüfen und FTagKalenderNr setzen
		'****************************************

		xFTagKalenderNr = valI(Mid(xKey, 6))

		'*******************************************************
		' Anlagen bearbeitung
		'*******************************************************
		SelectString = "quadalin.FTagKalender"
		NodeString = "Beschreibung,MandantNr"
		WhereString = using1I("where FTagKalenderNr=#", xFTagKalenderNr)

		ReadMode = 2
		Count = 1
		ReDim rData(Count, ReadMode)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, "", ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			rData = Nothing
			Exit Function
		End If


		If MaxRecords = 0 Then
			MsgBoxDbg(using1S(LG(136), WhereString), MsgBoxStyle.Exclamation)
			rData = Nothing
			Exit Function
		End If

		xDesc = rData(1, 1)
		xMandantNr = valI(rData(1, 2))
		rData = Nothing
		'*******************************************************
		' Teilkey/Feldtag anzeigen bei User-feedback 
		'*******************************************************
		FeldDesc = Format2(CStr(xFTagKalenderNr), xDesc)
		'*******************************************************
		'feedback, wenn FTagKalenderNr=1
		'*******************************************************
		If xFTagKalenderNr = 1 Then
			MsgBox1(using1S(LG(1201), FeldDesc), MsgBoxStyle.Exclamation)
			Exit Function
		End If
		'*******************************************************
		'  auf vorhandenen Devices checken
		'*******************************************************
		Count = Get_Count("quadalin.Devices", WhereString, 0, Found)
		If Found Then Exit Function

		If Count > 0 Then
			MsgBox1(using2S(LG(1202), FeldDesc, CStr(Count)), MsgBoxStyle.Exclamation)
			Exit Function
		End If
		If abfragen Then
			FeldDesc = using1S(LG(1199), xDesc)

			If MsgBox1(FeldDesc, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
				Exit Function
			End If
		End If
		'********************************************************************************************************************
		' Kein Abbruch ---> Übernahme prüfen
		'********************************************************************************************************************
		SelectString = "quadalin.FTagKalender"
		SqlDELETE = using2S("DELETE FROM # #", SelectString, WhereString)
		If Not SQL_ExecDeleteStatement(TBL_FTAGKALENDER, "", xDesc, SqlDELETE, 0, SqlOK, bediener, xMandantNr, DoCommit) Then
			Exit Function
		End If
		Delete_FTagKalender = True
	End Function


	''' <summary>
	''' Deletes the selected calendars. The selection comes from lv2 when it shows the calendar
	''' table and from the tree node otherwise. Afterwards the tree, lv1 and lv2 are updated and the
	''' "FE" online command is sent, but only if at least one delete succeeded.
	''' </summary>
	Private Sub Delete_FTagKalender_lv(ByVal tv1 As skctrl4.ctrl_tv, ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
		Dim nodeIdx, i As Integer
        Dim xS As String
		Dim SelCount As Integer
		Dim xlvKey, xtvKey As String
		Dim IsLastRow As Boolean
		Dim ftagNr As Integer
		Dim xTreeNode As TreeNode

		xlvKey = ""
		xtvKey = ""

		If CStr(lv2.Tag) = "Key_FTagKalender" Then
			SelCount = lv2.SelectCount
			' A key is taken only for a single selection. With several rows selected, ftagNr stays
			' 0.
			If SelCount = 1 Then
				xlvKey = lv2.SelectedItem.Name
				xtvKey = tvlvFTagKlKey(xlvKey)
				ftagNr = CShort(tvlv_SplitX(xtvKey, 1))
			End If
		Else
			SelCount = 1
			xtvKey = tv1.SelectedNode.Name
			ftagNr = CShort(tvlv_SplitX(xtvKey, 1))
			xlvKey = "FTKL-" & str0(ftagNr, 3)
		End If

		Select Case SelCount
			Case 0
				BeepZ()
				Exit Select
			Case 1
				' A single delete asks for confirmation and commits at once. The row is removed
				' from lv1 and the tree together when lv1 holds it; otherwise only the tree node
				' is removed from its parent.
				If Delete_FTagKalender(xlvKey, True, True) Then
					If lv1.ItemExists(xtvKey) Then
						My.Forms.els4F.Remove_lv1tv1(xtvKey)
					Else
						xTreeNode = tv1.FindNode(xtvKey)
						If Not xTreeNode Is Nothing Then
							'Index des Nextnodes ermitteln
							If Not xTreeNode.Parent Is Nothing Then
								' nodeIdx is borrowed to save and restore the mouse pointer around
								' the node removal.
								nodeIdx = My.Forms.els4F.MousePointer
								My.Forms.els4F.MousePointer = 13
								xTreeNode.Parent.Nodes.RemoveAt(xTreeNode.Index)
								My.Forms.els4F.MousePointer = nodeIdx
							End If
							xTreeNode = Nothing
						End If
					End If

					'lv2-Daten entfernen
					If lv2.ItemExists(xlvKey) Then
						lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
					End If
					IsLastRow = True
				End If
			Case Else
				xS = using1S(LG(1200), My.Forms.els4F.lblTitle.Text)


				If MsgBox1(xS, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then Exit Sub
				With lv2
					i = -1
					' Walks the list by index. i is decremented after each removal because the
					' following rows shift down one place.
					Do
						i += 1
						' Liste enthält lvItems
						If i >= .ListItems.Count Then Exit Do

						If Not .ListItems(i).Selected Then Continue Do
						xlvKey = .ListItems(i).Name
						xtvKey = tvlvFTagKlKey(xlvKey)
						' Each delete runs without a commit, so all of them are committed together
						' below. If the commit fails, everything is rolled back and both lists are
						' reloaded from the database to show the rows that were removed from view.
						If Delete_FTagKalender(xlvKey, False, False) Then
							My.Forms.els4F.Remove_lv1tv1(xtvKey)

							.ListItems.RemoveAt(.ListItems(i).Index)
							i -= 1        'Ansonsten überspringt er einenoraus in der Liste.
							IsLastRow = True
						End If
					Loop

					If IsLastRow Then
						If Not Commit() Then
							Rollback()
							Get_FTagKalenderShort_lv1(lv1)
							Get_FTagKalender_lv2(ftagNr, lv2, False)
						End If
					End If

				End With
		End Select

		If Not IsLastRow Then Exit Sub

		My.Forms.els4F.lblTitle.Text = using1S(LG(545), LG(1191))

		Last_Edit = UCase(LG(1191))
		Last_EditTitle = My.Forms.els4F.lblTitle.Text
		My.Forms.els4F.Refresh_tv1(False, False, True)

		' Clears the selection key so the Handle_* dispatchers beep instead of acting on a deleted
		' key.
		SelectedKey = ""


		Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)

	End Sub
	''' <summary>
	''' Returns the lowest calendar number above 0 that is free. Example: existing numbers 1, 2 and
	''' 4 give 3, because row 3 holds 4, which is above the expected 3. Numbers 1, 2 and 3 give 4,
	''' and an empty table gives 1. A count error sets DbError, and a count or read failure returns
	''' 0.
	''' </summary>
	Public Function Get_FirstFree_FTagKalenderNr(ByRef DbError As Boolean) As Integer
		Dim r As Integer 'Pointer für Record
		Dim Retrieved As Boolean
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim rData(,) As String
		Dim SelectString, NodeString, WhereString, OrderString As String
		Dim FoundFTagKalenderNr As Integer
		Dim ExpectedFTagKalenderNr As Integer

		'********************************************************************************************************************
		' Die erste freie Anlagennummer suchen
		'********************************************************************************************************************
		SelectString = "quadalin.FTagKalender"
		WhereString = "where FTagKalenderNr >0"

		ReadMode = 1
		Count = Get_Count(SelectString, WhereString, 1, DbError)
		If DbError Then Exit Function

		ReDim rData(Count, 1)

		NodeString = "FTagKalenderNr"
		OrderString = "order by FTagKalenderNr"
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		If MaxRecords = 0 Then
			rData = Nothing
			Get_FirstFree_FTagKalenderNr = 1
			Exit Function
		End If
		'**************************************************************************************************
		'EINE LÃkKE von gleich 1
		'**************************************************************************************************
		For r = 1 To MaxRecords
			' ExpectedFTagKalenderNr starts at 0, so the first comparison expects 1. This relies
			' on the ascending order from the query.
			incrI(ExpectedFTagKalenderNr, 1)
			FoundFTagKalenderNr = valI(rData(r, 1))
			If FoundFTagKalenderNr > ExpectedFTagKalenderNr Then
				Get_FirstFree_FTagKalenderNr = ExpectedFTagKalenderNr
				Exit Function
			End If
		Next r
		'**************************************************************************************************
		'NO LÃkKE FOUND ---> MAXNR + 1
		'**************************************************************************************************
		Get_FirstFree_FTagKalenderNr = valI(rData(MaxRecords, 1)) + 1
		rData = Nothing
	End Function

	''' <summary>
	''' Opens the holiday dialog in insert mode for the calendar selected in the tree. The shared
	''' feiertag record is reset, with FeiertagNr -1 marking a new entry. A node whose number is
	''' below 1 only beeps.
	''' </summary>
	Private Sub Insert_Feiertag(ByVal tv1 As TreeView)
		Dim SqlString As String

		With My.Forms.els4F
			.lv12_Unselect(False)
			SqlString = LG(465)
			SqlString = LG(469)

		End With

		feiertag.FeiertagNr = -1
		feiertag.FeiertagDesc = ""
		feiertag.FeiertagDatum = ""

		feiertag.FTagKalenderNr = valI(tvlv_SplitX(tv1.SelectedNode.Name, 1))

		If feiertag.FTagKalenderNr < 1 Then
			BeepZ()
			Exit Sub
		End If
		My.Forms.feiertagF.Tag = "insert"

		My.Forms.feiertagF.ShowDialog()
		DoEvents(False)

	End Sub

	''' <summary>
	''' Lists the holidays of the calendar whose number is in NodeKey, ordered by date. Each row
	''' shows the formatted date and the description and is keyed NodeKey &amp; "_" &amp; holiday
	''' number. A number of 0 beeps and returns False.
	''' </summary>
	Public Function Get_FtageShort_lv1(ByVal lv1 As skctrl4.ctrl_lv, ByVal NodeKey As String) As Boolean
		Dim FTagKalenderNr As Integer
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim rData(,) As String
		Dim SelectString, NodeString, WhereString, OrderString As String
		Dim Retrieved As Boolean
		Dim xkey As String
		Dim ListItem As ListViewItem
		Dim Item As Integer

		FTagKalenderNr = CShort(TVLV_FCT.tvlv_SplitX(NodeKey, 1))
		If FTagKalenderNr = 0 Then
			BeepZ()
			Exit Function
		End If

		With My.Forms.els4F.lvCol
			.Clear(True)
			.Width = lv1.Width

			.ColumnHeaders.Add(LG(452), CPixelsX(1500))
			.ColumnHeaders.Add(LG(120), CPixelsX(2100))
			.FitColumnWidth1(2, 2100)
		End With

		CopyColumnHeaders(My.Forms.els4F.lvCol, lv1)

		SelectString = "quadalin.Feiertage"
		NodeString = "count(*)"
		WhereString = "where FTagKalenderNr=" & FTagKalenderNr
		OrderString = ""


		ReadMode = 1
		Count = 1
		ReDim rData(Count, 1)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		Count = valI(rData(1, 1))
		If Count = 0 Then
			rData = Nothing
			Get_FtageShort_lv1 = True
			Exit Function
		End If

		SelectString = "quadalin.Feiertage"
		NodeString = "FeiertagsNr,Beschreibung,Datum"
		WhereString = "where FTagKalenderNr=" & FTagKalenderNr
		OrderString = "order by Datum"


		ReadMode = 3
		ReDim rData(Count, ReadMode)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		For Item = 1 To MaxRecords
			xkey = NodeKey & "_" & rData(Item, 1)
			ListItem = lv1.ListItems.Add(xkey, XDateGR(rData(Item, 3)), 12)
			ListItem.SubItems.Add(rData(Item, 2))
		Next
		rData = Nothing
		Get_FtageShort_lv1 = True

	End Function
	''' <summary>
	''' Shows one calendar's holidays in lv2 with date, weekday, description and change columns,
	''' keyed "FTAG-" plus the holiday number padded to 3. The row for xFeiertagNr is selected and
	''' clicked, so the form reacts as if the user had picked it. IsRefresh True keeps the current
	''' title state.
	''' </summary>
	Public Function Get_Ftage_lv2(ByVal FTagKalenderNr As Integer, ByVal lv2 As skctrl4.ctrl_lv, ByVal xFeiertagNr As Integer, ByVal IsRefresh As Boolean) As Boolean
		Dim FoundListItem, ListItem As ListViewItem
		Dim Item As Integer
		Dim xkey As String
		Dim rData(,) As String
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim FoundFeiertage, Retrieved, Found As Boolean
		Dim SelectString, NodeString, WhereString, OrderString As String
		Dim DayOfWeek As Integer
		Dim xText As String

		FoundListItem = Nothing
		'********************************************************************************************************************
		' Feldtags initialisieren
		'********************************************************************************************************************
		If Not IsRefresh Then My.Forms.els4F.lv2_ClearTitle(True)
		lv2.Tag = "Key_Feiertage"
		My.Forms.els4F.lblTitle.Text = LG(467)
		Last_EditTitle = My.Forms.els4F.lblTitle.Text
		Last_Edit = LG(468)
		My.Forms.els4F.sb2.Items(0).Text = Last_Edit
		My.Forms.els4F.HelpContextID = 4410
		'********************************************************************************************************************
		' Spaltenheader
		'********************************************************************************************************************
		With My.Forms.els4F.lvCol
			.Clear(True)
			.Width = lv2.Width
			.ColumnHeaders.Add(LG(452), CPixelsX(1500))
			.ColumnHeaders.Add(LG(1204), CPixelsX(1200))
			.ColumnHeaders.Add(LG(120), CPixelsX(2100))
			.ColumnHeaders.Add(LG(150), CPixelsX(1545))
			.ColumnHeaders.Add(LG(151), CPixelsX(1685))
			.FitColumnWidth1(3, 2100)
		End With

		'keine Custom Columns
		CopyColumnHeaders(My.Forms.els4F.lvCol, lv2)

		SelectString = "quadalin.Feiertage"
		NodeString = "count(*)"
		WhereString = "where FTagKalenderNr=" & FTagKalenderNr
		OrderString = ""

		ReadMode = 1
		Count = 1
		ReDim rData(Count, 1)
		Retrieved = ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, FoundFeiertage, 0, 0)
		'kein Fehler
		If Not Retrieved Then
			Exit Function
		End If
        Count = valI(rData(1, 1))
        If Count = 0 Then
            rData = Nothing
            Get_Ftage_lv2 = True
            Exit Function
        End If
        NodeString = "FeiertagsNr,Beschreibung,Datum,LetzteAenderung_am,LetzteAenderung_von"
        OrderString = "order by Datum"

        ReadMode = 5
        ReDim rData(Count, ReadMode)
        Retrieved = ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, FoundFeiertage, 0, 0)
		If Not Retrieved Then
			Exit Function
		End If

		For Item = 1 To MaxRecords
			xkey = "FTAG-" & str0S(rData(Item, 1), 3)
			xText = XDateGR(rData(Item, 3))
			ListItem = lv2.ListItems.Add(xkey, xText, 12)

			' Weekday counts from Monday = 1, while wtagFull is indexed from 0. For example, a
			' Wednesday gives 3, which reads wtagFull(2).
			DayOfWeek = Weekday(CDate(rData(Item, 3)), FirstDayOfWeek.Monday)

			xText = wtagFull(DayOfWeek - 1)

			ListItem.SubItems.Add(xText)
			ListItem.SubItems.Add(rData(Item, 2))
			ListItem.SubItems.Add(DateTimeDbToSort(rData(Item, 4)))
			ListItem.SubItems.Add(rData(Item, 5))
			If Not Found AndAlso CStr(xFeiertagNr) = rData(Item, 1) Then
				FoundListItem = ListItem
				Found = True
			End If
		Next
		rData = Nothing
		If Found Then
			My.Forms.els4F.lv2.SelectKeyItem(FoundListItem.Name, False, False, True)
			My.Forms.els4F.lv2.DoClick(True)
		End If
		Get_Ftage_lv2 = True

	End Function


	''' <summary>
	''' Shows the summer-time start and end in lv1 as a single row keyed "tvlv-szeit_1". When the
	''' table is empty, a placeholder row made of the LG(993) and LG(994) texts takes its place, so
	''' the row still exists.
	''' </summary>
	Public Function Get_SZeitShort_lv1(ByVal lv1 As ctrl_lv) As Boolean
		Dim ListItem As ListViewItem
		Dim Retrieved As Boolean
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim rData(,) As String
		Dim xkey As String
		Dim SelectString, NodeString, WhereString, OrderString As String
		'********************************************************************************************************************
		' Spaltenheader für lv1 setzen
		'********************************************************************************************************************
		With My.Forms.els4F.lvCol
			.Clear(True)
			.Width = lv1.Width
			' Each column takes half of the list width in twips, less 360, converted back to
			' pixels.
			.ColumnHeaders.Add(LG(460), CPixelsX((CTwipsX(lv1.Width) - 360) \ 2))
			.ColumnHeaders.Add(LG(461), CPixelsX((CTwipsX(lv1.Width) - 360) \ 2))
		End With
		CopyColumnHeaders(My.Forms.els4F.lvCol, lv1)
		'Haupttabelle Sommerzeit lesen
		SelectString = "quadalin.Sommerzeit"
		NodeString = "count(*)"
		WhereString = ""
		OrderString = ""


		ReadMode = 1
		Count = 1
		ReDim rData(Count, 1)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			Exit Function
		End If
		'kein Fehler
		Count = valI(rData(1, 1))
		If Count = 0 Then
			xkey = "tvlv-szeit_1"
			ListItem = lv1.ListItems.Add(xkey, "( " & LG(993) & " )", 13)
			ListItem.SubItems.Add("( " & LG(994) & " )")
			rData = Nothing
			Get_SZeitShort_lv1 = True
			Exit Function
		End If


		SelectString = "quadalin.Sommerzeit"
		NodeString = "EinDatum,AusDatum"
		WhereString = ""
		OrderString = ""


		ReadMode = 2
		ReDim rData(Count, ReadMode)
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		xkey = "tvlv-szeit_1"
		' Only the first row of the table is shown, even if more exist.
		ListItem = lv1.ListItems.Add(xkey, XDateGR(rData(1, 1)), 13)
		ListItem.SubItems.Add(XDateGR(rData(1, 2)))
		rData = Nothing
		Get_SZeitShort_lv1 = True

	End Function

	''' <summary>
	''' Shows the single summer-time record in lv2 under the key "S-001". When there is none,
	''' DisplayInfo decides whether an information box is shown, and the result is still True.
	''' </summary>
	Public Function Get_SZeit_lv2(ByVal lv2 As ctrl_lv, ByVal DisplayInfo As Boolean) As Boolean
		Dim ListItem As ListViewItem
		Dim xkey, FText As String
		Dim rData(,) As String
		Dim Count, MaxRecords As Integer
		Dim ReadMode As Integer
		Dim Found, Retrieved As Boolean
		Dim SelectString, NodeString, WhereString, OrderString As String

		'********************************************************************************************************************
		' Feldtags initialisieren
		'********************************************************************************************************************

		My.Forms.els4F.lv2_ClearTitle(True)
		lv2.Tag = "Key_Sommerzeit"
		My.Forms.els4F.lblTitle.Text = LG(471)
		Last_EditTitle = My.Forms.els4F.lblTitle.Text
		Last_Edit = LG(472)
		My.Forms.els4F.sb2.Items(0).Text = Last_Edit
		My.Forms.els4F.HelpContextID = 4510

		'********************************************************************************************************************
		' Spaltenheader
		'********************************************************************************************************************
		With My.Forms.els4F.lvCol
			.Clear(True)
			.Width = lv2.Width

			.ColumnHeaders.Add(LG(460), CPixelsX(1885))
			.ColumnHeaders.Add(LG(461), CPixelsX(1885))


			.ColumnHeaders.Add(LG(150), CPixelsX(1545))
			.ColumnHeaders.Add(LG(151), CPixelsX(1685))

			.FitColumnWidth1(2, 1885)

		End With

		'keine Custom Columns
		CopyColumnHeaders(My.Forms.els4F.lvCol, lv2)


		SelectString = "quadalin.Sommerzeit"
		NodeString = "count(*)"
		WhereString = ""
		OrderString = ""


		ReadMode = 1
		Count = 1
		ReDim rData(Count, 1)
		' Found is the read result here, and not the error flag that Get_Count returns.
		Found = ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0)
		'kein Fehler
		If Not Found Then
			Exit Function
		End If
		Count = valI(rData(1, 1))
		If Count = 0 Then
			If DisplayInfo Then
				FText = LG(473) & vbCrLf
				FText &= LG(474)
				MsgBox1(FText, MsgBoxStyle.Information)
			End If
			rData = Nothing
			Get_SZeit_lv2 = True
			Exit Function
		End If

        SelectString = "quadalin.Sommerzeit"
        NodeString = "EinDatum,AusDatum,LetzteAenderung_am,LetzteAenderung_von"
        WhereString = ""
        OrderString = ""


        ReadMode = 4
        ReDim rData(Count, ReadMode)
        Found = ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, ReadMode, Count, rData, 100, MaxRecords, Retrieved, 0, 0)
		If Not Found Then
			Exit Function
		End If
		xkey = "S-001"
		ListItem = lv2.ListItems.Add(xkey, XDateGR(rData(1, 1)), 13)
		ListItem.SubItems.Add(XDateGR(rData(1, 2)))
		ListItem.SubItems.Add(DateTimeDbToSort(rData(1, 3)))
		ListItem.SubItems.Add(rData(1, 4))
		rData = Nothing
		Get_SZeit_lv2 = True

	End Function

	''' <summary>
	''' Dispatches calendar actions by IdxMode: 0 inserts, 1 edits the calendar in SelectedKey, and
	''' 5 deletes; 3 and 6 do nothing. Each action first passes Check_Access with its own code. The
	''' device form is unloaded beforehand.
	''' </summary>
	Public Sub Handle_FTagKalender(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)
		Dim FTagKalenderNr As Integer

		'Feldtabellen bearbeitung
		If deviceF_loaded Then deviceF.Unload()

		Select Case IdxMode
			Case 0
				If Not Check_Access(4, 2) Then Exit Sub
				ftagkalenderF.Tag = "insert"
				ftagkalenderF.ShowDialog()
				DoEvents(False)
				ftagkalenderF.Unload()
			Case 1
				If Not Check_Access(4, 1) Then Exit Sub
				Select Case SelectedKey
					Case Is = ""
						BeepZ()
						Exit Sub
					Case Is = "multiselect"
						If Not Check_Access(4, 4) Then Exit Sub
						MsgBox1(LG(153), MsgBoxStyle.Information)
					Case Else
						' SelectedKey is in the form "FTKL-###", so characters from 6 on give the
						' calendar number.
						FTagKalenderNr = valI(Mid(SelectedKey, 6))

						ftagkalenderF.UsedFTagKalenderNr = FTagKalenderNr
						ftagkalenderF.Tag = "update"
						ftagkalenderF.ShowDialog()
						DoEvents(False)
						ftagkalenderF.Unload()
				End Select
			Case 3
			Case 5
				If Not Check_Access(4, 8) Then Exit Sub
				Delete_FTagKalender_lv(tv1, lv1, lv2)
			Case 6
		End Select

	End Sub
	''' <summary>
	''' Dispatches holiday actions. With nothing selected in lv1, the action goes to
	''' Handle_FTagKalender instead, and insert becomes an edit of the calendar selected in the
	''' tree. With a selection, insert opens the holiday dialog, edit loads the "FTAG-###" key into
	''' the shared feiertag record, and delete only shows a message.
	''' </summary>
	Public Sub Handle_Feiertage(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)

		Dim FTagKalenderNr As Integer

		'**************************************************************************************************************************
		'no Feiertag on lv1 select
		'**************************************************************************************************************************
		If lv1.SelectCount = 0 Then
			'--------------------------------------------------------------------------------------------------------------
			' Neue Feldtage anlegen bei tv1.selNode=Kapitel
			'--------------------------------------------------------------------------------------------------------------
			If IdxMode = 0 Then
				' SelectedKey is built here in the "FTKL-###" form that Handle_FTagKalender's edit
				' branch reads back.
				IdxMode = 1
				FTagKalenderNr = valI(tvlv_SplitX(tv1.SelectedNode.Name, 1))
				SelectedKey = "FTKL-" & str0(FTagKalenderNr, 3)
				ftagkalenderF.cmdNew.Tag = "insert"
			End If
			Handle_FTagKalender(tv1, lv1, lv2, IdxMode)
			Exit Sub
		End If
		'**************************************************************************************************************************
		' alle anderen Funktionen sind bei Feiertagsnr=0 obsolet!
		'**************************************************************************************************************************
		Select Case IdxMode
			Case 0
				If Not Check_Access(4, 2) Then Exit Sub
				Insert_Feiertag(tv1)
			Case 1
				If Not Check_Access(4, 1) Then Exit Sub
				Select Case SelectedKey
					Case Is = ""
						BeepZ()
						Exit Sub
					Case Is = "multiselect"
						If Not Check_Access(4, 4) Then Exit Sub
						MsgBox1(LG(153), MsgBoxStyle.Information)
					Case Else
						feiertag.FeiertagNr = valI(Mid(SelectedKey, 6))
						feiertag.FeiertagDatum = ""
						feiertag.FeiertagDesc = ""
						feiertagF.Tag = "update"
						feiertagF.ShowDialog()
						DoEvents(False)
				End Select
			Case 3
			Case 5
				If Not Check_Access(4, 8) Then Exit Sub
				MsgBox1(LG(1203), MsgBoxStyle.Information)
			Case 6
		End Select
	End Sub
	''' <summary>
	''' Dispatches summer-time actions. Insert is refused while lv2 already shows a row, so at most
	''' one record exists. Delete records the shown start and end as the journal text and then
	''' reloads the list and the tree. Mode 6 reloads the list without an information box.
	''' </summary>
	Public Sub Handle_Sommerzeit(ByVal lv2 As skctrl4.ctrl_lv, ByVal IdxMode As Integer)
		Select Case IdxMode
			Case 0
				If lv2.ListItems.Count > 0 Then
					MsgBox1(LG(475), MsgBoxStyle.Information)
					Exit Sub
				End If
				If Not Check_Access(5, 2) Then Exit Sub
				sommerzeitF.Tag = "insert"
				sommerzeitF.ShowDialog()
				DoEvents(False)
				sommerzeitF.Unload()
			Case 1
				If Not Check_Access(5, 1) Then Exit Sub
				Select Case SelectedKey
					Case Is = ""
						BeepZ()
						Exit Sub
					Case Is = "multiselect"
						MsgBox1(LG(153), MsgBoxStyle.Information)
					Case Else
						sommerzeitF.Tag = "update"
						sommerzeitF.ShowDialog()
						DoEvents(False)
						sommerzeitF.Unload()
				End Select
			Case 3
			Case 5
				If Not Check_Access(5, 8) Then Exit Sub
				If lv2.SelectedItem Is Nothing Then BeepZ() : Exit Sub
				If Delete_Sommerzeit(lv2.SelectedItem.Text & " - " & lv2.SelectedItem.SubItems(1).Text) Then
					Get_SZeit_lv2(lv2, True)
					My.Forms.els4F.Refresh_tv1(True, False, False)
				End If
			Case 6
				Get_SZeit_lv2(lv2, False)
		End Select
	End Sub


	''' <summary>
	''' Loads the holidays of one calendar, from today on and in date order, into dalbevio's date
	''' buffer as entries 1 to found. When reading fails, found stays 0 and the result is False.
	''' </summary>
	Public Function Prepare_Feiertage(ByVal FTagKalenderNr As Integer, ByRef found As Integer) As Boolean
		' The date parts are Bytes filled by valB, so each part holds one two-digit field.
		Dim t, m, j As Byte
		Dim i, Count, FieldCount, MaxRecords As Integer
		Dim datum As Byte
		Dim yFound As Boolean
		Dim SelectString, NodeString, WhereString, OrderString As String
		Dim rData(,) As String
		Dim Retrieved As Boolean
		found = 0
		'******************************************************************
		'Anzahl DatenSÃksze in Feiertage ermitteln
		'******************************************************************

		SelectString = "quadalin.Feiertage"

		Count = 1                       'default immer 1 datensatz
		' The whole table is counted, not just this calendar's rows, so the array is at least as
		' large as the filtered read needs.
		FieldCount = Get_Count(SelectString, "", 1, yFound)
		If yFound Then Exit Function

		ReDim rData(FieldCount, Count)

		NodeString = "Datum"
		WhereString = using2S("where FTagKalenderNr=# and Datum >= '#'", CStr(FTagKalenderNr), DateToDB)
		OrderString = "order by Datum asc"
		' The fifth argument is the column count, here 1 through Count, and the sixth is the row
		' capacity, here FieldCount; the names are swapped compared with the other readers. Only
		' dates from DateToDB on are read.
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, Count, FieldCount, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		If MaxRecords < 1 Then
			dalbevio.FTagCount = 0
		Else
			dalbevio.FTagCount = MaxRecords
		End If

		For i = 1 To MaxRecords
			' Takes characters 9-10, 6-7, 1-2 and 3-4 of the date. For a value like 2024-05-01
			' these are 01, 05, 20 and 24.
			datum = valB(Mid(rData(i, 1), 9, 2)) 'datum
			m = valB(Mid(rData(i, 1), 6, 2)) 'monat
			t = valB(Mid(rData(i, 1), 1, 2)) 'tag
			j = valB(Mid(rData(i, 1), 3, 2)) 'jahr
			dalbevio.Set_FTagBuf(i, datum, m, t, j)
		Next i
		rData = Nothing

		found = MaxRecords
		Prepare_Feiertage = True
	End Function

	''' <summary>
	''' Loads those vacation ranges of one calendar that have not yet ended into dalbevio's date
	''' buffer, as start/end pairs.
	''' </summary>
	Private Function Prepare_Ferien(ByVal FTagKalenderNr As Integer) As Boolean
		Dim SelectString, NodeString, WhereString, OrderString, dStr As String
		Dim rData(,) As String
		Dim Count, FieldCount, MaxRecords As Integer
		Dim DatumVon, DatumBis As Byte
		Dim monatVon, monatBis, tagVon, tagBis As Byte
		Dim jahrVon, jahrBis As Byte
		Dim h1, h2 As Integer
		Dim Retrieved, yFound As Boolean
		'******************************************************************
		'Anzahl DatenSÃksze in Ferientage ermitteln
		'******************************************************************
		SelectString = "quadalin.Ferientage"


		FieldCount = 2
		Count = Get_Count(SelectString, "", 1, yFound)
		If yFound Then Exit Function
		ReDim rData(Count, FieldCount)
		NodeString = "DatumVon,DatumBis"

		dStr = DateToDB()
		WhereString = using1I("where FTagKalenderNr=#", FTagKalenderNr)
		' Keeps ranges that start today or later, or that end today or later, so a range already
		' in progress is still sent.
		WhereString &= using2S(" and ((DatumVon >= '#') or (DatumBis >= '#'))", dStr, dStr)

		OrderString = "order by DatumVon"
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, FieldCount, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		If MaxRecords < 1 Then
			dalbevio.FTagCount = 0
		Else
			' Each range takes two buffer entries. For example, 3 ranges give FTagCount 6, with
			' range 2 at entries 3 (start) and 4 (end).
			dalbevio.FTagCount = MaxRecords * 2
		End If

		h2 = 0
		For h1 = 1 To MaxRecords
			DatumVon = valB(Mid(rData(h1, 1), 9, 2)) 'datum
			monatVon = valB(Mid(rData(h1, 1), 6, 2)) 'monat
			tagVon = valB(Mid(rData(h1, 1), 1, 2)) 'tag
			jahrVon = valB(Mid(rData(h1, 1), 3, 2)) 'jahr

			DatumBis = valB(Mid(rData(h1, 2), 9, 2)) 'datum
			monatBis = valB(Mid(rData(h1, 2), 6, 2)) 'monat
			tagBis = valB(Mid(rData(h1, 2), 1, 2)) 'tag
			jahrBis = valB(Mid(rData(h1, 2), 3, 2)) 'jahr

			' h2 runs on across the rows: odd entries hold start dates and even entries hold end
			' dates.
			incrI(h2, 1)
			dalbevio.Set_FTagBuf(h2, DatumVon, monatVon, tagVon, jahrVon)
			incrI(h2, 1)
			dalbevio.Set_FTagBuf(h2, DatumBis, monatBis, tagBis, jahrBis)
		Next h1
		rData = Nothing
		Prepare_Ferien = True
	End Function
	''' <summary>
	''' Loads the first summer-time record into buffer entries 1 (EinDatum) and 2 (AusDatum).
	''' Returns False only when the read fails.
	''' </summary>
	Public Function Prepare_Sommerzeit() As Boolean
		Dim rData(,) As String
		Dim Retrieved As Boolean
		Dim SelectString, NodeString, WhereString, OrderString As String
		Dim Count, FieldCount, MaxRecords As Integer
		Dim datum As Byte
		Dim monat, tag, jahr As Byte
		'******************************************************************
		'Anzahl DatenSÃksze in Sommerzeit ermitteln
		'******************************************************************
		SelectString = "quadalin.Sommerzeit"

		FieldCount = 2
		Count = 1
		ReDim rData(Count, FieldCount)
		NodeString = "EinDatum, AusDatum"
		WhereString = ""
		OrderString = ""
		If Not ReadXRowsXFields(SelectString, NodeString, WhereString, OrderString, FieldCount, Count, rData, 100, MaxRecords, Retrieved, 0, 0) Then
			'Suchergebnis als Null melden
			rData = Nothing
			'Fehler
			Exit Function
		End If
		'kein Fehler
		dalbevio.FTagCount = 2
		If MaxRecords > 0 Then
			datum = valB(Mid(rData(1, 1), 9, 2)) 'datum
			monat = valB(Mid(rData(1, 1), 6, 2)) 'monat
			tag = valB(Mid(rData(1, 1), 1, 2)) 'tag
			jahr = valB(Mid(rData(1, 1), 3, 2)) 'jahr
			dalbevio.Set_FTagBuf(1, datum, monat, tag, jahr)

			datum = valB(Mid(rData(1, 2), 9, 2)) 'datum
			monat = valB(Mid(rData(1, 2), 6, 2)) 'monat
			tag = valB(Mid(rData(1, 2), 1, 2)) 'tag
			jahr = valB(Mid(rData(1, 2), 3, 2)) 'jahr
			dalbevio.Set_FTagBuf(2, datum, monat, tag, jahr)
		End If

		rData = Nothing
		Prepare_Sommerzeit = True
	End Function


End Module
