' Lists the people that Stamm_OtherData records as present in one area, and lets the user remove
' selected entries. Shown reads the area number from Tag and calls Get_Aufenthalt. Get_Aufenthalt
' fills lvStamms from a join with Stamms and shows the minutes since each entry, with a 60-minute
' correction on daylight-saving switch days. Menu, toolbar, context-menu and key handlers only
' store an action code in Timer1Action and start Timer1, whose single tick runs the action.
' Removal deletes rows in one transaction, writes a journal entry per row, then reloads the list.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class aufenthaltF
	Inherits System.Windows.Forms.Form
	
	Dim f1 As findlvF
	''' <summary>
	''' Set to ulLoading in Load, to ulUser at the end of Shown and to ulUnload just before Unload
	''' closes the form.
	''' </summary>
	Dim UnloadMode As CONFIG.UnloadModeEnum = CONFIG.UnloadModeEnum.ulUser
	
	''' <summary>
	''' Holds the last VB6-style pointer code given to MousePointer. DeleteFromOtherData treats any
	''' value above 0 as busy and does nothing.
	''' </summary>
	Dim FormMousePtr As Integer
	
	''' <summary>
	''' Action code read by Timer1_Tick: 2 closes, 3 removes, 4 searches, 5 reloads.
	''' </summary>
	Dim Timer1Action As Integer
	
	''' <summary>
	''' Area number taken from Tag in Shown. It must be 1 to 4 or the list is never loaded.
	''' </summary>
	Dim xarea As Integer
	
	''' <summary>
	''' Set only by a KeyDown without Shift. This stops an Esc pressed in another window from
	''' closing this form when it is released here.
	''' </summary>
	Dim EscKeyDown As Boolean
	Dim DelKeyDown As Boolean
	
	Dim FormLoaded As Boolean

	
	''' <summary>
	''' Window size and state are saved only while FormLoaded is set, so a form that never loaded
	''' leaves the stored settings alone.
	''' </summary>
	Public Sub Unload()
		
		Dim SaveCursor As Boolean
		
		If FormLoaded Then
			
			lvStamms.Clear(True)
			
			DEVICE2.UnloadFindForm(f1)
			
			'Save Window State
			If Not Me.WindowState = FormWindowState.Minimized Then 
				' A maximized window saves only its state, so the last normal size stays stored. A
				' minimized window saves nothing.
				If Me.WindowState = FormWindowState.Maximized Then 
					SaveSetting(ONLINE1.AppTitle, "Settings", "aufenthaltF_WindowState", CStr(FormWindowState.Maximized))
				Else
					' Sizes are stored in twips, which Load converts back with CPixelsX/CPixelsY.
					SaveSetting(ONLINE1.AppTitle, "Settings", "aufenthaltF_Width", CStr(FUNCTIONS.CTwipsX(Me.Width)))
					SaveSetting(ONLINE1.AppTitle, "Settings", "aufenthaltF_Height", CStr(FUNCTIONS.CTwipsY(Me.Height)))
					SaveSetting(ONLINE1.AppTitle, "Settings", "aufenthaltF_WindowState", CStr(FormWindowState.Normal))
				End If
			End If
		End If
		
		' Set before Close so that closing handlers can tell a program-driven unload from a user
		' close.
		UnloadMode = CONFIG.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	''' <summary>
	''' Maps the VB6 pointer codes onto WinForms cursors: 0 is default, 11 is wait, 13 is
	''' app-starting. Any other code raises run-time error 5 after FormMousePtr is already stored.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			
			FormMousePtr = Value
			
			Select Case FormMousePtr
				Case 0
					Me.Cursor = Cursors.Default
				Case 11
					Me.Cursor = Cursors.WaitCursor
				Case 13
					Me.Cursor = Cursors.AppStarting
				Case 1, 3, 4, 5, 6, 7, 8, 9, 10, 12
					VB.Err.Raise(5)
				Case Else
					VB.Err.Raise(5)
			End Select
		End Set
	End Property
	
	
	''' <summary>
	''' Sets HandleSummerTime when this year's local DST starts in March at hour 2 and ends in
	''' October at hour 3. It then recomputes the four day/switch flags that Get_Aufenthalt uses to
	''' correct durations.
	''' </summary>
	Private Sub Check_Summertime()
		
		Dim tz As System.TimeZone
		Dim dst As Globalization.DaylightTime
		Dim dstStart As System.DateTime
		Dim dstEnd As System.DateTime
		Dim xHour As Integer
        Dim xTime As String
        Dim xMin As Integer
		
		tz = System.TimeZone.CurrentTimeZone
		dst = tz.GetDaylightChanges(VB.Now.Year)
		dstStart = dst.Start
		dstEnd = dst.End
		
		If dstStart.Month = 3 Then
			If dstStart.Hour = 2 Then
				If dstEnd.Month = 10 Then
					If dstEnd.Hour = 3 Then
						HandleSummerTime = True
					End If
				End If
			End If
		End If
		
		' The four flags are cleared on every call, so they describe only the current day and
		' hour.
		LastSundayInMarch = False
		SummertimeSwitchedOn = False
		LastSundayInOctober = False
		SummertimeSwitchedOff = False
		
		If HandleSummerTime Then
			
			' Reads the current clock as "HH:MM". On a switch day, an hour above 2 means the clock
			' change has already happened.
			xTime = VB.Mid(TimeString, 1, 5)
			xHour = ONLINE1.valI(VB.Mid(xTime, 1, 2))
            xMin = ONLINE1.valI(VB.Mid(xTime, 4, 2))
			
			If IsLastSundayInMarch Then
				LastSundayInMarch = True
				If xHour > 2 Then SummertimeSwitchedOn = True
			ElseIf IsLastSundayInOctober Then 
				LastSundayInOctober = True
				If xHour > 2 Then SummertimeSwitchedOff = True
			End If
		End If
	End Sub
	
	'if no rights for stammnr return 0
	Private Function Get_StammMndt(ByVal StammNr As Integer, ByRef DbError As Boolean) As Integer
		
		Dim Field As String
		Dim Where_Renamed As String
		
		Field = "MandantNr"
		' StammNr is concatenated into the SQL text. The function returns whatever Get_Result
		' yields for MandantNr, and sets DbError by reference.
		Where_Renamed = "where StammNr=" & StammNr
		Get_StammMndt = ONLINE1.Get_Result("quadalin.Stamms", Field, Where_Renamed, DbError)
	End Function
	
	''' <summary>
	''' Returns False when the client lookup fails, because the function exits before assigning a
	''' result. DeleteFromOtherData treats that as failure and rolls back.
	''' </summary>
	Private Function Journalize_Remove(ByVal StammNr As Integer) As Boolean
        Dim DbError As Boolean

        Dim Field As String
        Dim StammKartenname As String = STAMM.Get_KartenName20(StammNr)
        ' Journal text is the 20-character card name, " : (--) " and the area description, for
        ' example "Name : (--) Hall".
        Dim Content As String = StammKartenname & " : (--) " & DEVICE2.AreaCtrl_AreaDesc(xarea)
		Dim Mandant As Integer = Get_StammMndt(StammNr, DbError)

        If DbError Then Exit Function
        Journalize_Remove = WSQLLINE.Write_Journal("U", ONLINE1.TBL_AUFENTHALT, Content, ONLINE1.bediener, Mandant, False)
    End Function

    ''' <summary>
    ''' Removes the selected people from the area after a Yes/No confirmation. When the area has a
    ''' minute limit, each person must have stayed longer than that limit. One person under the
    ''' limit stops the loop and rolls back all deletes already made in this run. Rows whose entry
    ''' time cannot be found are skipped. The commit happens only after every selected row is
    ''' handled, and the list is then reloaded at the last handled item.
    ''' </summary>
    Private Sub DeleteFromOtherData()

        ' ---------------------------------------------------------------
        ' Zulassungen löschen
        ' ---------------------------------------------------------------
        Dim Item As ListViewItem = Nothing
        Dim i As Integer
        Dim xMinutes As Integer
        Dim xHr As Integer
        Dim ItemString As String
        Dim Field As String
        Dim Msg As Integer
        Dim DbError As Boolean
        Dim StammNr As Integer
        Dim xTyp As Integer
        Dim Mandant As Integer

        Dim Where_Renamed As String

        Dim LastRemoveError As Boolean

        Dim RollbackDelStam As Boolean

        Dim Table As String
        Dim TimeOK As Boolean
        Dim UpToTime As Boolean

        ' Any pointer code above 0 means another action is still running, so the call is dropped
        ' rather than queued.
        If MousePointer > 0 Then Exit Sub

        MousePointer = 11

        With lvStamms
            Select Case .SelectCount
                Case 0
                    Beep()
                Case Else
                    ItemString = DEVICE2.AreaCtrl_AreaDesc(xarea)
                    ItemString = USINGX.using2S(lg(243), ItemString, .SelectedItemsString(3, ","))
                    Msg = ONLINE1.MsgBox1(ItemString, MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "")
                    Select Case Msg
                        Case MsgBoxResult.Yes
                            Table = "quadalin.Stamm_OtherData"
                            ' loop table otherdata
                            i = -1
                            Do
                                FUNCTIONS.incrI(i, 1)
                                If i >= lvStamms.SelectCount Then Exit Do

                                Item = lvStamms.SelectedItems(i)
                                TimeOK = True
                                UpToTime = False
                                StammNr = valI(Item.SubItems(1).Text)
                                ' Column 6 holds the STOD_C1 value that Get_Aufenthalt stored as
                                ' DeviceNr. The delete below matches on it.
                                xTyp = valI(Item.SubItems(6).Text)

                                ' A minute limit of 0 skips the time check, so TimeOK stays True
                                ' and every selected row is deleted.
                                If DEVICE2.AreaCtrl_Minutes(xarea) Then
                                    Field = "STOD_T1"

                                    Where_Renamed = "where StammNr=" & StammNr
                                    Where_Renamed = Where_Renamed & " and (STOD_I1=" & xarea & ")"
                                    Where_Renamed = Where_Renamed & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
                                    Where_Renamed = Where_Renamed & " and (STOD_C1 in (" & DEVICE2.AreaCtrl_ReaderList(xarea) & "))"

                                    ' Looks up the entry time again, with the same filter that
                                    ' Get_Aufenthalt uses, so the duration is current rather than
                                    ' taken from the displayed list.
                                    ItemString = ONLINE1.Get_Field(Table, Field, Where_Renamed, DbError)
                                    If DbError Then GoTo Rollback
                                    If ItemString <> "" Then
                                        xMinutes = DEVICE2.SelectMinutesToNow(ItemString)
                                        If Item.SubItems.Count > 3 Then
                                            Item.SubItems(3).Text = hm60(xMinutes)
                                        Else
                                            Item.SubItems.Insert(3, New ListViewItem.ListViewSubItem(Nothing, hm60(xMinutes)))
                                        End If
                                        ' Only stays longer than the limit may be removed. For
                                        ' example, with a limit of 30, 45 minutes passes and 30
                                        ' minutes does not.
                                        TimeOK = xMinutes > DEVICE2.AreaCtrl_Minutes(xarea)
                                    Else
                                        TimeOK = False
                                        ' No matching row means the entry has already gone, so the
                                        ' item is skipped without a delete and without aborting.
                                        UpToTime = True
                                    End If
                                End If
                                If TimeOK Then

                                    ' delete otherdata

                                    Where_Renamed = "delete from quadalin.Stamm_OtherData"
                                    Where_Renamed = Where_Renamed & " where (STOD_I1=" & xarea & ")"
                                    Where_Renamed = Where_Renamed & " and (StammNr=" & StammNr & ")"

                                    ' use1I: Ausdruck mit #(1 option) formatieren
                                    Where_Renamed = Where_Renamed & " and " & using1I("(STOD_C1 = #)", xTyp)

                                    If Not WSQLLINE.SQL_ExecDeleteStatement(Table, "", Where_Renamed, 0, LastRemoveError, "", -1, False) Then GoTo Rollback
                                    ' From here on there is an open change, so any later failure
                                    ' must reach the rollback.
                                    RollbackDelStam = True

                                    ' Journal
                                    ' --- Journal (Remove)
                                    If Not Journalize_Remove(StammNr) Then GoTo Rollback
                                ElseIf UpToTime Then

                                Else
                                    ' Marks the item red and blinks its selection twice, 200 ms
                                    ' apart. The jump to Rollback then skips the refresh, so the
                                    ' red mark stays visible.
                                    Item.ForeColor = Color.Red
                                    Item.EnsureVisible()
                                    Item.Selected = False
                                    pause(200)
                                    Item.Selected = True
                                    pause(200)
                                    Item.Selected = False
                                    pause(200)
                                    Item.Selected = True
                                    pause(200)
                                    Item.Selected = False
                                    GoTo Rollback
                                End If
                            Loop
                            ' The flag is cleared only when Commit succeeds. A failed commit
                            ' therefore still falls through to the rollback below.
                            If RollbackDelStam Then If WSQLLINE.Commit() Then RollbackDelStam = False
                            ' refresh
                            If Item Is Nothing Then
                                i = -1
                            Else
                                i = Item.Index
                            End If
                            ' Reloads the list and refocuses the row at the last handled index.
                            ' Get_Aufenthalt clamps that index if the list has become shorter.
                            Get_Aufenthalt(i)

                        Case MsgBoxResult.No

                    End Select

            End Select
        End With
' Also reached on the normal path, on No and on an empty selection. RollbackDelStam is False in
' those cases, so only the cursor is reset.
Rollback:
        If RollbackDelStam Then WSQLLINE.Rollback()

        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Returns False only when the device read fails. An unknown DeviceNr still returns True, with
    ''' the description set to lg(42) and an empty LeserNr.
    ''' </summary>
    Private Function Get_DeviceDescLeserNr(ByVal DeviceNr As Integer, ByRef DeviceDesc As String, ByRef LeserNr As String) As Boolean

        Dim DbError As Boolean

        Dim Field As String
        Dim Where_Renamed As String
        Dim GroupBy As String

        Dim RecCount As Integer
        Dim xNr As Integer

        Dim xFields As Integer = 2
        Dim xKeys As Integer = 1

        Dim xEOF As Boolean
        Dim NoRec As Integer
        ' Rows and fields are read 1-based, so index 0 of each dimension is unused.
        Dim xData(xKeys, xFields) As String

        Field = "Beschreibung,LeserNr"
        Where_Renamed = "where DeviceNr=" & DeviceNr
        GroupBy = ""
        If Not ONLINE1.ReadXRowsXFields("quadalin.Devices", Field, Where_Renamed, GroupBy, xFields, xKeys, xData, 100, DbError, NoRec, xEOF, 0) Then Exit Function
        If NoRec = 0 Then
            DeviceDesc = ONLINE1.lg(42)
            LeserNr = ""
        Else
            DeviceDesc = xData(1, 1)
            LeserNr = xData(1, 2)
        End If

        Get_DeviceDescLeserNr = True
        xData = Nothing
    End Function
	
	
	''' <summary>
	''' Rebuilds lvStamms from Stamm_OtherData joined with Stamms for the current area, keeping only
	''' devices on line xLineNr. Rows are ordered by STOD_T1 and then STOD_C2. Returns False on a
	''' database error, or after the error handler shows its message. xIndex, when 0 or above, names
	''' the row to scroll to and focus afterwards.
	''' </summary>
	Private Function Get_Aufenthalt(Optional ByVal xIndex As Integer = -1) As Boolean
		
		Dim DbError As Boolean
		
		Dim ItemString As String = ""
		Dim DeviceNr As Integer
		Dim TimeString As String
		
		Dim i As Integer
		Dim xMinutes As Integer
		Dim hr As Integer
		Dim xKartenTyp As String
		
		Dim Field As String
		Dim Where_Renamed As String
		
		Dim xEntree As Boolean
		Dim xAusgang As Boolean
		
		Dim Item As ListViewItem = Nothing
		Dim xKartenNr As String
		Dim xLeserNr As String = ""
		
		On Error GoTo Err_Renamed
        If lvStamms.Count > 0 Then
            ' The list is emptied before the query, so it stays empty if the read fails part-way.
            lvStamms.Clear(False)
            pause(200)
        End If

        ' must loop table stamm_otherdata

        Check_Summertime()


        Dim NoFields As Integer
        Dim NoRecs As Integer
        Dim ErrorEOF As Boolean

        Dim xData(,) As String = Nothing
        Dim StammNr As Integer
        Dim LineNr As Integer

        Dim xRec As Integer
        Dim xEOF As Boolean
        Dim xStammName As String
        Dim GroupBy As String
        Dim Table As String
        Dim xTyp As Integer

        ' The title shows the database time, the area and the minute limit in hours and minutes
        ' when one is set.
        ItemString = WSQLLINE.DateTimeDbToGrSS(WSQLLINE.DateTimeToDB) & " - "
        ItemString = ItemString & lg(198) & ": " & DEVICE2.AreaCtrl_AreaDesc(xarea)
        If DEVICE2.AreaCtrl_Minutes(xarea) Then ItemString = ItemString & " (" & hm60(DEVICE2.AreaCtrl_Minutes(xarea)) & ")"
        lblTitle.Text = ItemString


        Table = "quadalin.Stamm_OtherData od,quadalin.Stamms st"

        ' fields
        Field = "od.StammNr,od.STOD_I2,od.STOD_T1,od.STOD_C1,od.STOD_C2,st.TransponderTyp,st.KartenNr,st.Name,st.Vorname"

        Where_Renamed = "where od.STOD_I1=" & xarea
        Where_Renamed = Where_Renamed & " and ((od.STOD_I2 >0) or (od.STOD_I2 = -2))"

        Where_Renamed = Where_Renamed & " and (st.StammNr=od.StammNr)"

        ' The rows are counted first so that xData can be sized. No rows still counts as success,
        ' and the list stays empty.
        NoRecs = ONLINE1.Get_Count(Table, Where_Renamed, 0, DbError)
        If DbError Then Exit Function

        If NoRecs = 0 Then
            Get_Aufenthalt = True
        Else

            NoFields = 9
            ReDim xData(NoRecs, NoFields)

            GroupBy = "order by od.STOD_T1,od.STOD_C2"

            If Not ONLINE1.ReadXRowsXFields(Table, Field, Where_Renamed, GroupBy, NoFields, NoRecs, xData, 100, DbError, xRec, xEOF, 0) Then Exit Function

            For i = 1 To xRec

                StammNr = valI(xData(i, 1))
                xTyp = valI(xData(i, 2))
                TimeString = Mid(xData(i, 3), 1, 19)
                DeviceNr = valI(xData(i, 4))
                LineNr = WSQLLINE.Get_LineNr(DeviceNr, DbError)
                If DbError Then Exit Function
                ' Rows whose device is on another line are skipped, so the status bar counts only
                ' the rows that are shown.
                If LineNr = xLineNr Then

                    ' Column 5 (STOD_C2) marks the event kind: "2A" counts as an entry and "2B" as
                    ' an exit. These flags matter only on the October switch day.
                    xEntree = xData(i, 5) = "2A"
                    xAusgang = xData(i, 5) = "2B"
                    xKartenTyp = xData(i, 6)
                    ' The query field order puts KartenNr in xStammName and Name (plus ", Vorname"
                    ' when present) in xKartenNr. The item text therefore shows the name, and
                    ' column 2 shows the card number.
                    xStammName = xData(i, 7)
                    xKartenNr = xData(i, 8)

                    If (xData(i, 9) <> "") Then
                        xKartenNr = xKartenNr & ", " & xData(i, 9)
                    End If
                    ' get receicer desc
                    If Not Get_DeviceDescLeserNr(DeviceNr, ItemString, xLeserNr) Then Exit Function

                    ' Picks the small-icon index from the transponder type. For example, "03"
                    ' gives 6, and an unlisted type gives 2. hr is reused further down for hours
                    ' and minutes.
                    Select Case xKartenTyp
                        Case "00"
                            hr = 4
                        Case "01"
                            hr = 4
                        Case "02"
                            hr = 5
                        Case "03"
                            hr = 6
                        Case "0A"
                            hr = 7
                        Case "0C"
                            hr = 8
                        Case "2A"
                            hr = 9
                        Case "2B"
                            hr = 10
                        Case Else
                            hr = 2
                    End Select

                    Field = "SID-" & StammNr
                    ' The item key is "SID-" followed by StammNr. The new item has only its text,
                    ' so each column below is inserted if missing and overwritten if present.
                    Item = lvStamms.ListItems.Add((Field), xKartenNr, hr)
                    If i = 1 Then Item.Selected = False
                    If Item.SubItems.Count > 1 Then
                        Item.SubItems(1).Text = CStr(StammNr)
                    Else
                        Item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(StammNr)))
                    End If

                    If Item.SubItems.Count > 2 Then
                        Item.SubItems(2).Text = xStammName
                    Else
                        Item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, xStammName))
                    End If
                    ' subitem 4
                    xMinutes = DEVICE2.SelectMinutesToNow(TimeString)

                    ' On the March switch day, after 2:00, 60 minutes are subtracted from entries
                    ' for which SelectMinutesToHour2 is positive, so 130 becomes 70. On the
                    ' October day, 60 minutes are added instead. In the October range from -59 to
                    ' 0, only "2A" rows get +60 and "2B" rows are only coloured. Corrected rows
                    ' turn blue.
                    If HandleSummerTime Then
                        If LastSundayInMarch Then
                            If Not SummertimeSwitchedOn Then

                                ' The switch flag is checked again against the clock for each row,
                                ' so a reload that runs across 2:00 picks up the change.
                                hr = valI(Mid(VB.TimeString, 1, 2))
                                SummertimeSwitchedOn = (hr > 2)
                            End If
                            ' is it now after 2.00
                            hr = DEVICE2.SelectMinutesToHour2(TimeString)
                            If hr > 0 Then
                                If SummertimeSwitchedOn Then
                                    xMinutes = xMinutes - 60
                                    Item.ForeColor = Color.Blue
                                End If
                            End If
                        ElseIf LastSundayInOctober Then
                            If Not SummertimeSwitchedOff Then
                                hr = valI(Mid(VB.TimeString, 1, 2))
                                SummertimeSwitchedOff = (hr > 2)
                            End If
                            hr = DEVICE2.SelectMinutesToHour2(TimeString)
                            If hr > 0 Then
                                If SummertimeSwitchedOff Then
                                    xMinutes = xMinutes + 60
                                    Item.ForeColor = Color.Blue
                                End If
                            ElseIf hr > -60 Then
                                If SummertimeSwitchedOff Then
                                    If xEntree Then
                                        xMinutes = xMinutes + 60
                                        Item.ForeColor = Color.Blue
                                    ElseIf xAusgang Then
                                        Item.ForeColor = ColorTranslator.FromOle(RGB(192, 0, 192))
                                    End If
                                End If
                            End If
                        End If
                    End If


                    If Item.SubItems.Count > 3 Then
                        Item.SubItems(3).Text = hm60(xMinutes)
                    Else
                        Item.SubItems.Insert(3, New ListViewItem.ListViewSubItem(Nothing, hm60(xMinutes)))
                    End If
                    ' subitem 5
                    If Item.SubItems.Count > 4 Then
                        Item.SubItems(4).Text = WSQLLINE.DateTimeDbToGr(TimeString, False)
                    Else
                        Item.SubItems.Insert(4, New ListViewItem.ListViewSubItem(Nothing, WSQLLINE.DateTimeDbToGr(TimeString, False)))
                    End If
                    ' subitem 6
                    If Item.SubItems.Count > 5 Then
                        Item.SubItems(5).Text = ItemString
                    Else
                        Item.SubItems.Insert(5, New ListViewItem.ListViewSubItem(Nothing, ItemString))
                    End If

                    If Item.SubItems.Count > 6 Then
                        Item.SubItems(6).Text = CStr(DeviceNr)
                    Else
                        Item.SubItems.Insert(6, New ListViewItem.ListViewSubItem(Nothing, CStr(DeviceNr)))
                    End If

                    If Item.SubItems.Count > 7 Then
                        Item.SubItems(7).Text = xLeserNr
                    Else
                        Item.SubItems.Insert(7, New ListViewItem.ListViewSubItem(Nothing, xLeserNr))
                    End If

                    If DEVICE2.AreaCtrl_Minutes(xarea) Then
                        ' With a minute limit set, column 3 turns DeepPink when the minutes exceed
                        ' this row's STOD_I2 value. The comparison relies on Option Strict Off
                        ' converting the string.
                        If xMinutes > xData(i, 2) Then
                            Item.UseItemStyleForSubItems = False
                            Item.SubItems(3).ForeColor = Color.DeepPink
                        End If
                    End If


                End If
            Next i
        End If


        ' An index past the end moves to the last row. With xIndex at its default of -1, no row is
        ' focused.
        If xIndex >= 0 Then
            If lvStamms.Count > 0 Then
                If xIndex >= lvStamms.Count Then
                    xIndex = lvStamms.Count - 1
                End If
                lvStamms.ListItems(xIndex).EnsureVisible()
                lvStamms.ListItems(xIndex).Focused = True
            End If
        End If

        sb1.Items(0).Text = using1I(lg(242), lvStamms.ListItems.Count)

        Get_Aufenthalt = True
ExitLabel:
        xData = Nothing
        Item = Nothing
        Exit Function
' Any runtime error shows the function name, the error number and the error text. It then leaves
' through ExitLabel with the result still False.
Err_Renamed:
        ItemString = "Function: " & Me.Name & ".Get_Aufenthalt()" & vbNewLine
        ItemString = ItemString & lg(145) & ": " & Err.Number & vbNewLine & Err.Description
        VB.MsgBox(ItemString, MsgBoxStyle.Exclamation)
        Resume ExitLabel
    End Function
	
	''' <summary>
	''' Delete without Shift starts a remove through Timer1. Esc is only recorded here, so KeyUp
	''' closes the form only for an Esc that was pressed while this form had focus.
	''' </summary>
	Private Sub aufenthaltF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        If Not eventArgs.Shift Then
            EscKeyDown = (KeyCode = System.Windows.Forms.Keys.Escape)
            DelKeyDown = (KeyCode = System.Windows.Forms.Keys.Delete)
        Else
            EscKeyDown = False
            DelKeyDown = False
        End If
        If DelKeyDown Then
            Timer1Action = 3
            Timer1.Enabled = True
        End If
    End Sub

	''' <summary>
	''' With Shift, Ctrl or Alt held at release, Esc is ignored.
	''' </summary>
	Private Sub aufenthaltF_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
		Dim KeyCode As Integer = eventArgs.KeyCode

		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			Select Case KeyCode
				Case System.Windows.Forms.Keys.Escape
					If EscKeyDown Then
						Me.Close()
						Exit Sub
					End If
			End Select
		End If
	End Sub

    ''' <summary>
    ''' Runs after the form is first painted. DoEvents lets the wait cursor and layout show before
    ''' the query blocks the UI thread.
    ''' </summary>
    Private Sub aufenthaltF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown

        MousePointer = 11
        EscKeyDown = False
        xarea = valI(Me.Tag)
        If Not (xarea < 1 Or xarea > 4) Then
            System.Windows.Forms.Application.DoEvents()
            Call Get_Aufenthalt()
        End If
        MousePointer = 0
        UnloadMode = CONFIG.UnloadModeEnum.ulUser
    End Sub
	
	Private Sub aufenthaltF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
		' Guards against running the setup twice, which would add the columns and menu items
		' again.
		If FormLoaded Then Exit Sub
		FormLoaded = True
		UnloadMode = CONFIG.UnloadModeEnum.ulLoading
		Me.Text = AppTitle & " - " & lg(18)
		lblTitle.Text = ".........."
		' The stored size is in twips, with defaults of 9900 x 6300. It is clamped to at least the
		' size of areaconfigF and at most the screen size.
		Me.Width = FUNCTIONS.CPixelsX(valI(GetSetting(AppTitle, "Settings", "aufenthaltF_Width", CStr(9900))))
		Me.Height = FUNCTIONS.CPixelsY(valI(GetSetting(AppTitle, "Settings", "aufenthaltF_Height", CStr(6300))))
		If Me.Width < areaconfigF.Width Then Me.Width = areaconfigF.Width
		If Me.Height < areaconfigF.Height Then Me.Height = areaconfigF.Height
		If Me.Width > FUNCTIONS.ScreenWidth Then Me.Width = FUNCTIONS.ScreenWidth
		If Me.Height > ScreenHeight Then Me.Height = ScreenHeight
        ONLINE1.CenterForm(Me)
		' A missing setting gives 0, which CFormWindowState turns into a window state.
		Dim xFormState As String = GetSetting(AppTitle, "Settings", "aufenthaltF_WindowState", CStr(0))
		Me.WindowState = CFormWindowState(valI(xFormState))
		lvStamms.SmallIcons = imgSmallIcons
		
		' These eight columns line up with the subitem indexes 0 to 7 that Get_Aufenthalt fills.
		' Column 6 must keep STOD_C1 for the remove step.
		With lvStamms.ColumnHeaders
			.Add(lg(239), FUNCTIONS.CPixelsX(2400))
			.Add(lg(87), FUNCTIONS.CPixelsX(765), HorizontalAlignment.Center)
			.Add(lg(240), FUNCTIONS.CPixelsX(1080))
			.Add(FUNCTIONS.Format2(lg(177), lg(18)), FUNCTIONS.CPixelsX(1350), HorizontalAlignment.Right)
			.Add(lg(241) & " ", FUNCTIONS.CPixelsX(1710), HorizontalAlignment.Center)
			.Add(lg(201), FUNCTIONS.CPixelsX(2070))
			.Add(lg(91), FUNCTIONS.CPixelsX(765), HorizontalAlignment.Center)
			.Add(lg(240), FUNCTIONS.CPixelsX(1080))
		End With
		
		lvStamms.MultiSelect = True
		
		mFile.Text = "&" & lg(232)
		mFile_Print.Visible = False
		mFile_x1.Visible = False
		mFile_Exit.Text = "&" & lg(223)
		mEdit.Text = lg(233)
		mEdit_Remove.Text = "&" & lg(206)
		mEdit_Search.Text = "&" & lg(234)
		mEdit_Refresh.Text = "&" & lg(238)
		' contextmenue
		mEdit2_Remove.Text = lg(206)
		mEdit2_Search.Text = lg(234)
		mEdit2_Refresh.Text = lg(238)
        ' The context menu reuses the shared separator and the three mEdit2 items.
        cmStrip.Items.Add(mEdit2_Remove)
        cmStrip.Items.Add(mEdit2_Search)
        cmStrip.Items.Add(mEdit2_x1)
        cmStrip.Items.Add(mEdit2_Refresh)
        lvStamms.ContextMenuStrip = cmStrip

        ' Toolbar items 1, 2, 4, 5 and 7 take their tooltips from the menu texts, with the
        ' shortcut markers removed.
        lvStamms.DisableBackColorAutoSet = True
		
		' Toolbar
		tbToolBar.Items(1).ToolTipText = FUNCTIONS.RemoveShortCut(mFile_Print.Text)
		tbToolBar.Items(2).ToolTipText = FUNCTIONS.RemoveShortCut(mFile_Exit.Text)
		tbToolBar.Items(4).ToolTipText = FUNCTIONS.RemoveShortCut(mEdit_Remove.Text)
		tbToolBar.Items(5).ToolTipText = FUNCTIONS.RemoveShortCut(mEdit_Search.Text)
		tbToolBar.Items(7).ToolTipText = FUNCTIONS.RemoveShortCut(mEdit_Refresh.Text)
		
		tbToolBar.Items(1).ImageIndex = 0
		tbToolBar.Items(2).ImageIndex = 2
		tbToolBar.Items(4).ImageIndex = 1
		tbToolBar.Items(5).ImageIndex = 3
		tbToolBar.Items(7).ImageIndex = 8
		
		sb1.Items(1).Text = DateGR
		sb1.Items(2).Text = TimeString
		
		' initialize objects
		Timer1.Interval = 10
		Timer1.Enabled = False
		' Timer2 refreshes the status-bar date and time once a second.
		Timer2.Interval = 1000
		Timer2.Enabled = True
		
		EscKeyDown = False
		
		lvStamms.FitColumnWidth1(1, 2400)
		
	End Sub
	
	Private Sub aufenthaltF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
	
	''' <summary>
	''' The ByRef flag is always set to True after the search form is shown or advanced.
	''' </summary>
	Private Sub lvStamms_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvStamms.xStartFind
		Call DEVICE2.Find_lv(Me, f1, lvStamms, FindNext)
		findlvF_loaded = True
	End Sub
	
	Public Sub mFile_Exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Exit.Click
		Timer1Action = 2
		Timer1.Enabled = True
	End Sub
	
	Public Sub mEdit_Remove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Remove.Click
		Timer1Action = 3
		Timer1.Enabled = True
	End Sub
	
	Public Sub mEdit_Search_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Search.Click
		Timer1Action = 4
        Timer1.Enabled = True
    End Sub

	Public Sub mEdit_Refresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Refresh.Click
        Timer1Action = 5
        Timer1.Enabled = True
	End Sub
	
	Private Sub tbToolBar_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click
		' Dispatches on the button's Tag. A button whose Tag is not one of the four strings does
		' nothing.
		Dim Button As System.Windows.Forms.ToolStripItem = eventSender
		Dim ItemString As String = Button.Tag
		Select Case ItemString
			Case "Exit" 
                mFile_Exit_Click(mFile_Exit, New System.EventArgs())
			Case "Remove" 
                mEdit_Remove_Click(mEdit_Remove, New System.EventArgs())
			Case "Search" 
                mEdit_Search_Click(mEdit_Search, New System.EventArgs())
			Case "Refresh" 
                mEdit_Refresh_Click(mEdit_Refresh, New System.EventArgs())
		End Select
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		' Turning the timer off first makes each request one-shot. A new request during the action
		' re-enables it for another tick.
		Timer1.Enabled = False
		Select Case Timer1Action
			Case 2
				Me.Close()
			Case 3
				Call DeleteFromOtherData()
			Case 4
				' An empty list gives a beep instead of a search window.
				If lvStamms.ListItems.Count = 0 Then
					Beep()
				Else
					lvStamms.ShowFindWindow(False)
				End If
			Case 5
				MousePointer = 11
				' The reload is bracketed by ONLINE1.xTimer3, started with (200, 1). The loop then
				' pumps messages until xTimer3(0, 2) returns True, keeping the wait cursor up
				' meanwhile.
				ONLINE1.xTimer3(200, 1)
				Get_Aufenthalt()
				Do Until ONLINE1.xTimer3(0, 2)
					System.Windows.Forms.Application.DoEvents()
				Loop
				MousePointer = 0
		End Select
	End Sub
	
	Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
		Dim xDate As String = DateGR
		Dim xTime As String = TimeString
		' The date label is rewritten only when the date changes, and the time label every tick.
		If sb1.Items(1).Text <> xDate Then
			sb1.Items(1).Text = xDate
		End If
		sb1.Items(2).Text = xTime
	End Sub
	
	Private Sub cmStrip_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmStrip.Opening
		' Remove is enabled only while rows are selected. The menu and toolbar routes have no such
		' check and rely on the beep in DeleteFromOtherData.
		mEdit2_Remove.Enabled = lvStamms.SelectCount > 0
	End Sub
	
	Private Sub mEdit2_Refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit2_Refresh.Click
		' Refresh
		Timer1Action = 5
		Timer1.Enabled = True
	End Sub
	
	Private Sub mEdit2_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit2_Remove.Click
		Timer1Action = 3
		Timer1.Enabled = True
	End Sub
	
	Private Sub mEdit2_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit2_Search.Click
		' Suchen
		Timer1Action = 4
		Timer1.Enabled = True
	End Sub
End Class
