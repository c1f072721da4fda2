' Reads card and transponder data from the readers selected for a run and stores it through the
' shared card and history routines, showing progress in lblCardsInfo and pbCards. The Shown
' handler drives everything in one pass: with AUSSENSTELLEN it first dials each modem listed in
' selectF.lvX (Card_ModemDevices, DialAndCard), then reads the device list held in Tag through
' Card_TaggedDevices. Card_TaggedDevices either hands a handheld to Get_Handheld_Cards, which may
' first import the transponder table with Get_PDA_Transponders, or polls every networked device in
' rounds. The routines share the xdevice array, where DeviceTypDesc ("ok", "error", "cancel")
' records each device's state. They also share CancelRequest, which InitCancel raises and which
' the loops check after each transmission.
Option Strict Off
Option Explicit On

Imports skctrl4
Imports dalvobex

Friend Class carddevF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Checked in FormClosing. From Load until Shown sets ulOk, the mode is ulLoading and every
	''' close is refused. Unload sets ulUnload first so that its own Close goes through.
	''' </summary>
	Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	''' <summary>
	''' Number of xdevice entries filled by the last device retrieval. Every device loop runs 1 To
	''' this value, and it is reset to 0 before each retrieval.
	''' </summary>
	Private TaggedDevices As Integer
	''' <summary>
	''' Backing value of the MousePointer property. FormClosing reads it as 13 to tell that a
	''' transfer is running.
	''' </summary>
	Private FormMousePtr As Integer
	
	'DalbeVio
	
	Private IsHandheld, IsModem As Boolean
	''' <summary>
	''' Cleared in Shown, at the start of Card_TaggedDevices and at the start of DialAndCard. Set
	''' only by InitCancel and polled between device transmissions.
	''' </summary>
	Private CancelRequest As Boolean
	
	''' <summary>
	''' Set when any modem run in Card_ModemDevices fails; reset in Shown.
	''' </summary>
	Private ModemError As Boolean
	
	''' <summary>
	''' Stops Load from initialising twice; Disposed clears it again.
	''' </summary>
	Private FormLoaded As Boolean
	
	
	''' <summary>
	''' Setting ulUnload before Close matters because FormClosing cancels any close while the mode
	''' is still ulLoading.
	''' </summary>
	Public Sub Unload()
		' Purpose : Unload form when selecting Devices from list
		'           lvX is contains only Modems.
		' Created : 18.03.2001 12:45:47
		' Changed : -
		
		UnloadMode = UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	''' <summary>
	''' Maps the numeric pointer codes 0, 11 and 13 to the default, wait and app-starting cursors.
	''' Any other value raises error 5, so callers may use only these three codes.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal NewMousePtr As Integer)
			' Purpose :
			' Created : 21.01.1999 15:38:31
			' Changed : -
			
			FormMousePtr = NewMousePtr
			
			Select Case FormMousePtr
				Case 0
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	''' <summary>
	''' Pulls the handheld's transponder table with command E8 one block at a time and parses each
	''' 65-character record. It looks up or creates the master record for each one and writes its
	''' validity and ST fields. One Commit or Rollback covers the whole run. It returns False on a
	''' failed transmission, a cancel or any database error.
	''' </summary>
	Private Function Get_PDA_Transponders(ByRef hdev As CONSTS.DeviceType) As Boolean
		' Purpose :
		' Created : 21.05.2001 12:02:46
		' Changed : -
		
		Dim ActPDAStepX As Integer
		Dim CardeNr As String 'V044!
		Dim cTransponders As Integer
		Dim nCmd As String
		Dim RawLen As Integer
		Dim InsertErr As Boolean
		Dim PDARawText As String = ""
		Dim tmTransponderRaw, tmDesFireRaw As String
		Dim StammMandant, StammPerson, StammCardNr As String
		Dim DesFireUID, Transpondernr, Mandant1, Person As String
		Dim TransponderStammNummer, Cnt, StammOpt As Integer
		Dim valid_from, valid_until As Double
		Dim DoNotCheck As Boolean
		
		Dim CardeInserted As Boolean
		
		Dim NewRecord As Boolean 'V108!
		Dim PDASTI1 As Integer ' local, damit nicht mit carddevF.Tag verwechselt wird
		Dim PDASTS1 As Byte ' local, damit nicht mit carddevF.Tag verwechselt wird
		Dim j, n, ProgressScale, BlockSize, BlockCount, BlockSizeDev, BlockCountDev, AnzInsert, AnzOk As Integer
		Dim TimeOk As Boolean
		Dim HhResult As String 'V260!
		Dim CardPreText As String
		Dim pRes As Boolean
		Dim p, l As Integer
		
		StammMandant = "" : StammPerson = "" : StammCardNr = ""
		
		' Gives the ceiling of Max_Transponder / 3, because CInt(True) is -1 and the minus sign
		' turns the remainder test into +1. For example, 10 \ 3 = 3 plus 1 gives 4 blocks. MaxI
		' keeps the count at 1 or more, so the progress division below never divides by zero.
		BlockSizeDev = 3 'PDA-9501-du (385)
		BlockCountDev = CInt(hdev.Max_Transponder \ BlockSizeDev + -CInt(hdev.Max_Transponder Mod BlockSizeDev <> 0))
		BlockCount = MaxI(BlockCountDev, 1)
		ProgressScale = 1000
		
		Me.pbCards.Value = 0
		Me.pbCards.Maximum = valI(CStr(ProgressScale))
		
		nCmd = "E8"
		' Code 13 also lets FormClosing turn a close attempt into a cancel while the import runs.
		MousePointer = 13
		pause(100)
		
		' Label stored with new dummy records: the operator name cut to 9 characters, a space and
		' READ_CARD, cut to 20 characters in total.
		CardPreText = StringMaxChars(StringMaxChars(ELS_4.bediener, 9) & " " & ELS_4.READ_CARD, 20)
		Dim DeviceText As String = DEVICE1.LeserName(hdev.DeviceNr, hdev.LeserNr, hdev.DeviceDesc, hdev.DeviceTyp.Value)
		SetLabelCaption(Me.lblCardsInfo, DeviceText & vbCrLf & ELS_4.LG(1292) & " ..........")
		pause(100)
		
		' Each record is 65 characters. Character 1 is the transponder code, 2-5 the UID, 6-25 the
		' client, 26-45 the person, 46-50 and 51-55 the validity range, 56 the source of ST_I1 and
		' 57 ST_S1. The remaining characters are not read.
		BlockSize = 65
		nCmd = "E8"
		
		' Starts at -1 so that the first request asks for step 0.
		ActPDAStepX = -1
		'0. READ PDA TRANSPONDER
		Do 'transponder in pieces
			
			'MAIN-EXIT
			If CancelRequest Then Exit Do
			
			ActPDAStepX = ActPDAStepX + 1
			
			' Progress advances per block on a 0-1000 scale. With BlockCount 4, block 1 gives 250
			' and block 2 gives 500. Values at or above Maximum are not written.
			j = j + 1
			l = ((j * ProgressScale)) \ BlockCount
			If l <> p Then
				p = l
				If p < Me.pbCards.Maximum Then
					Me.pbCards.Value = valI(CStr(p))
				End If
			End If
			
			' Asks for block ActPDAStepX, and the reply text arrives in PDARawText.
			pRes = Send_DalbeVio(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, nCmd, ActPDAStepX, 2, True, PDARawText)
			
			'MAIN-EXIT
			If (CancelRequest) Or (Not pRes) Then Exit Do
			
			'MAIN-EXIT
			RawLen = Len(PDARawText)
			' An empty reply ends the import normally and leaves pRes True.
			If RawLen = 0 Then Exit Do
			
			'ERROR 23! Requestblock to large
			If RawLen Mod BlockSize <> 0 Then
				MsgBoxDbg("GET_TRANSPONDER: MOD65-ERROR", MsgBoxStyle.Exclamation, "")
				pRes = False : Exit Do
			End If
			
			'-------------------------
			For Cnt = 1 To RawLen Step BlockSize
				
				cTransponders = cTransponders + 1
				' The first character, formatted by hex0 to two characters, gives the code tested
				' in the Select below. The four UID characters are formatted the same way and
				' joined into eight characters.
				Transpondernr = hex0(Asc(Mid(PDARawText, Cnt, 1)), 2)
				tmTransponderRaw = AddHk(Transpondernr)
				'transponder data
				DesFireUID = ""
				For n = 1 To 4
					DesFireUID = DesFireUID & hex0(Asc(Mid(PDARawText, Cnt + n, 1)), 2) '09022012
				Next 
				tmDesFireRaw = AddHk(DesFireUID)
				
				' Used only in the error message when the inserted record cannot be read back.
				CardeNr = Transpondernr & "." & DesFireUID
				
				Mandant1 = CheckSql(Mid(PDARawText, Cnt + 5, 20), True)
				Person = CheckSql(Mid(PDARawText, Cnt + 25, 20), True) 'V079!
				
				valid_from = valD(StringToDez2x(Mid(PDARawText, Cnt + 45, 5)))
				valid_until = valD(StringToDez2x(Mid(PDARawText, Cnt + 50, 5)))
				
				' Builds ST_I1 from character 56's two-character code followed by six zeros,
				' parsed by valHexStrI.
				PDASTI1 = valHexStrI(hex0(Asc(Mid(PDARawText, Cnt + 55, 1)), 2) & StringS("0", 6))
				
				PDASTS1 = CByte(Asc(Mid(PDARawText, Cnt + 56, 1)))
				
				'NEW!
				If USE_FBSQL AndAlso (PDASTI1 = System.Int32.MinValue) Then PDASTI1 = -2130706432
				
				' Reset for each record, because they decide which counter the record adds to
				' further down.
				CardeInserted = False : DoNotCheck = False
				' Only the listed transponder codes are stored. Any other code shows a message and
				' is counted neither as inserted nor as ok.
				Select Case Transpondernr
					Case "00", "01", "02", "03", "0A", "0C", "2A", "2B"
						' If the transponder already has a master record, TransponderStammNummer
						' comes from the lookup. Otherwise a dummy is inserted and looked up again
						' to get its number. A failure at either point jumps to the rollback.
						If Get_StammInfo("", tmTransponderRaw, tmDesFireRaw, TransponderStammNummer, StammMandant, StammPerson, StammCardNr, NewRecord, StammOpt) Then
						Else
							If Insert_Stamm_Dummy(PDASTS1, "00", tmTransponderRaw, tmDesFireRaw, Mandant1, Person, "", "", "", "", CardPreText, hdev.DeviceMndt, TransponderStammNummer, False) Then
								CardeInserted = True
								If Not Get_StammInfo("", tmTransponderRaw, tmDesFireRaw, TransponderStammNummer, StammMandant, StammPerson, StammCardNr, NewRecord, StammOpt) Then
									MsgBoxDbg(using1S(ELS_4.LG(1293), CardeNr), MsgBoxStyle.Exclamation, "")
									InsertErr = True
									GoTo GET_CARDS_EXIT
								End If
							Else
								InsertErr = True : GoTo GET_CARDS_EXIT
							End If
						End If
						
						' Each of the four field writes jumps to the rollback on failure.
						' DoNotCheck, passed to each write, is then read to count a record that
						' was not inserted as ok.
						If Not UpdateX_StammFeldX(TransponderStammNummer, "Gueltig_von", ShortDateTimeDblToDb(valid_from), DoNotCheck, False) Then InsertErr = True : GoTo GET_CARDS_EXIT
						If Not UpdateX_StammFeldX(TransponderStammNummer, "Gueltig_bis", ShortDateTimeDblToDb(valid_until), DoNotCheck, False) Then InsertErr = True : GoTo GET_CARDS_EXIT
						If Not UpdateX_StammFeldX(TransponderStammNummer, "ST_I1", CStr(PDASTI1), DoNotCheck, False) Then InsertErr = True : GoTo GET_CARDS_EXIT
						If Not UpdateX_StammFeldX(TransponderStammNummer, "ST_S1", CStr(PDASTS1), DoNotCheck, False) Then InsertErr = True : GoTo GET_CARDS_EXIT
					Case Else
						MsgBoxDbg(using1S(ELS_4.LG(667), Format2(tmTransponderRaw, tmDesFireRaw)), MsgBoxStyle.Exclamation, "")
				End Select
				
				'insert ok
				If CardeInserted Then
					AnzInsert = AnzInsert + 1
				ElseIf DoNotCheck Then 
					AnzOk = AnzOk + 1
				End If
				
			Next 'n transponder
		Loop 'transponder in pieces
		
' Any error rolls back the whole run. Commit is attempted only when something was inserted or
' counted ok, and a failed commit is rolled back and treated as an error.
GET_CARDS_EXIT: 
		If InsertErr Then
			Rollback()
		ElseIf (AnzInsert > 0) Or (AnzOk > 0) Then 
			If Commit() Then
				HhResult = using1I(ELS_4.LG(570), AnzInsert)
				If DO_DEBUGMODE Then
					HhResult = HhResult & vbCrLf & using1I(ELS_4.LG(1168), AnzOk)
					TimeOk = True
				Else
					' Outside debug mode the result message appears only when new records were
					' inserted.
					TimeOk = AnzInsert > 0
				End If
				If TimeOk Then MsgBox1(HhResult, MsgBoxStyle.Information, "")
			Else
				InsertErr = True : Rollback()
			End If
		End If
		MousePointer = 0
		'V121!
		Get_PDA_Transponders = pRes And (Not (InsertErr Or CancelRequest))
	End Function 'P214
	
	
	
	''' <summary>
	''' Resolves DeviceList into xdevice entries, then reads cards from them. A handheld is handed
	''' to Get_Handheld_Cards. Otherwise, after the user confirms, every "ok" device is polled in
	''' rounds and each device's reply text is joined in xFeld. Each device's text is then stored
	''' with Insert_CardBlock between a begin call and a last-key call. It returns True only on the
	''' confirmed network path without cancel, retrieval or insert error; an empty list, the
	''' handheld path and a No answer return False.
	''' </summary>
	Private Function Card_TaggedDevices(ByVal DeviceList As String) As Boolean
		' Purpose :
		' Created : 21.01.1999 15:43:24
		' Changed : -
		
		Dim EmptyDeviceType As CONSTS.DeviceType
		Dim DeviceType1 As CONSTS.DeviceType
		Dim nLfd, CardsTotal, CardsDone, BlockCount, ActPDAStepX As Integer
		Dim InsertErr, RetrieveErr, pRes As Boolean
		Dim ReadCommand, xFeld(), txt As String
		Dim CardInfoNr, ReadText As String
		Dim CardsNowPercent, ActPercent As Integer
		Dim InitVar As Boolean
		Dim ReadDeviceNr As Integer 'V013!
		
		EmptyDeviceType.Initialize()
		DeviceType1.Initialize()
		ReadText = "" 'V017!
		CancelRequest = False : TaggedDevices = 0
		SetLabelCaption(Me.lblCardsInfo, vbCrLf & ELS_4.LG(1032) & " ..........")
		pause(200)
		
		'1. Geräteliste
		'-----------------
		Get_TaggedDevices(DeviceList, TaggedDevices, IsHandheld, IsModem, RetrieveErr, False)
		' A retrieval error leaves the function with its default False.
		If RetrieveErr Then Exit Function 'MAIN-EXIT
		
		If TaggedDevices = 0 Then
			MsgBox1(ELS_4.LG(312), MsgBoxStyle.Information, "")
		Else
			If IsHandheld Then
				Get_Handheld_Cards()
			Else 'easy2000
				
				'weiter 2.-3. Devices 1-5
				'-----------------------------
				SetLabelCaption(Me.lblCardsInfo, vbCrLf & "..........")
				If PRO_TRSMODE_INDIZIERT Then
					txt = ELS_4.LG(1424) & vbCrLf & vbCrLf 'V013! ' V227!
				ElseIf PRO_TRSMODE_INTELLIGENT Then 
					txt = ELS_4.LG(1423) & vbCrLf & vbCrLf 'V013! 'V227!
				Else
					txt = ""
				End If
				txt = txt & ELS_4.LG(1067) & vbCrLf 'V008!
				txt = txt & ELS_4.LG(1068) 'V008!
				' The question defaults to No (DefaultButton2), so the read starts only on an
				' explicit Yes.
				If MsgBox1(txt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
					
					' V245!
					If IsModem Then
						DeviceType1 = xdevice(1)
						Get_ZuodevDevicesOrAreas(False, DeviceType1, 0, TaggedDevices, RetrieveErr)
						If (RetrieveErr) Or (TaggedDevices = 0) Then GoTo CARD_EXIT
						
						Dim HelpFile As String = ELS_4.LG(317) 'TRANSPONDER
						Dim txt1 As String = using1S(ELS_4.LG(612), DeviceType1.DeviceDesc)
						If ChooseDevices_lv(TaggedDevices, 6110, HelpFile, txt1, 0, 0, False) = 0 Then
							CancelRequest = True : GoTo CARD_EXIT
						End If
					End If
					
					' A single device of type "16" is logged out first, and it must still report
					' "ok" afterwards or the run stops as an error.
					If (TaggedDevices = 1) And (xdevice(1).DeviceTyp.Value = "16") Then '(z.B. G-420)
						Send_Logout(1, TaggedDevices, Me.lblCardsInfo, Me.pbCards)
						If xdevice(1).DeviceTypDesc <> "ok" Then InsertErr = True : GoTo CARD_EXIT
					End If
					
					Dim xDev As String = Build_xxDev(TaggedDevices)
					
					SetLabelCaption(Me.lblCardsInfo, ELS_4.LG(669) & " .........." & vbCrLf & ELS_4.LG(611))
					
					'Zum Abschliessen der Lesung muss cardreadF auf- und abgebaut werden.
					'Um veraltete Informationen bei der nächsten Diensterkennung
					'zu vermeiden, muss es deshalb jetzt abgebaut werden.
					If (cardreadF_loaded) Then
						cardreadF.Unload()
						pause(100) 'V087!
					End If
					
					'auf standardmässigen Devicekonstanten GET_PERSON+LOG die Blockcount ermitteln
					Dim MaxGetCardCount As Integer = 0
					' Estimates how many blocks each device may return, using divisor 80 for type
					' "16", 5 for the listed types and 12 otherwise. The largest estimate sizes
					' the progress total. For example, Max_Transponder 400 gives 5 blocks for type
					' "16" and 80 for type "15".
					For nLfd = 1 To TaggedDevices
						Select Case xdevice(nLfd).DeviceTyp.Value
							Case "15"
								BlockCount = xdevice(nLfd).Max_Transponder \ 5
							Case "16"
								BlockCount = xdevice(nLfd).Max_Transponder \ 80
							Case "20", "21", "22"
								BlockCount = xdevice(nLfd).Max_Transponder \ 5
							Case "32", "34", "36", "3E", "3F"
								BlockCount = xdevice(nLfd).Max_Transponder \ 5
							Case "40", "41", "42", "49", "4B", "4D", "4F"
								BlockCount = xdevice(nLfd).Max_Transponder \ 5
							Case Else
								BlockCount = xdevice(nLfd).Max_Transponder \ 12
						End Select
						MaxGetCardCount = MaxI(MaxGetCardCount, BlockCount)
					Next
					
					'Protokollanzeige: geänderter BlockCount (P214)
					MaxGetCardCount = MaxI(1, MaxGetCardCount)
					
					Me.pbCards.Value = 0
					Me.pbCards.Maximum = 100 'V244!
					
					ActPercent = 0 : CardsDone = 0
					' Phase-one progress counts one step per ok device per round. With 2 devices
					' and MaxGetCardCount 5 the total is 10, so each request adds 10 percent.
					CardsTotal = CInt(Get_Ok_Devices(TaggedDevices) * MaxGetCardCount)
					
					MousePointer = 13
					pause(100)
					
					' Each round sends step ActPDAStepX in two passes: the requests go out with
					' mode 1, Do_WaitData waits, and the replies are collected with mode 2.
					ReadCommand = "T"
					ActPDAStepX = -1 'nur initialisieren!
					' xFeld is indexed by device number from 1 To TaggedDevices, and element 0
					' stays unused.
					ReDim xFeld(TaggedDevices)
					Do
						ActPDAStepX = ActPDAStepX + 1
						ReadDeviceNr = 0
						
						For nLfd = 1 To TaggedDevices
							If xdevice(nLfd).DeviceTypDesc = "ok" Then
								'DC4.00
								
								CardsDone = CardsDone + 1
								CardsNowPercent = ((CardsDone * 100)) \ CardsTotal
								If CardsNowPercent <> ActPercent Then
									ActPercent = CardsNowPercent
									If ActPercent <= Me.pbCards.Maximum Then Me.pbCards.Value = ActPercent
								End If
								
								pRes = Send_DalbeVio(xdevice(nLfd).IP_Adresse, xdevice(nLfd).IP_Port, xdevice(nLfd).DeviceTyp.Value, xdevice(nLfd).DeviceSNr.Value, xdevice(nLfd).DeviceDesc, ReadCommand, ActPDAStepX, 1, False, ReadText) 'V095!
								
								'index für antwort
								If pRes Then
									ReadDeviceNr = nLfd
									xdevice(nLfd).Step1Done = True
									If Not DC.IPDeviceIncluded Then DC.IPDeviceIncluded = (xdevice(nLfd).IP_Adresse <> "")
								End If
								
								'UDINITIALIZE
								If CancelRequest Then Erase xFeld : GoTo CARD_EXIT
								' A failed device is marked "error". Later rounds and the storing
								' phase then skip it, and InsertErr makes the result False.
								If Not pRes Then
									InsertErr = True
									xdevice(nLfd).DeviceTypDesc = "error"
								End If
							End If
						Next
						
						'BLOCKREQUEST (Speziell IPDeviceIncluded)
						'DC4.00
						Do_WaitData(ReadCommand, ReadDeviceNr)
						InitVar = False
						For nLfd = 1 To TaggedDevices
							If xdevice(nLfd).DeviceTypDesc = "ok" Then
								
								pRes = Send_DalbeVio(xdevice(nLfd).IP_Adresse, xdevice(nLfd).IP_Port, xdevice(nLfd).DeviceTyp.Value, xdevice(nLfd).DeviceSNr.Value, xdevice(nLfd).DeviceDesc, ReadCommand, ActPDAStepX, 2, False, ReadText) 'V095!
								
								'UDINITIALIZE
								If CancelRequest Then Erase xFeld : GoTo CARD_EXIT
								
								If pRes Then
									' An empty reply means this device has finished. It is marked
									' "cancel" so later rounds skip it, and its unused block
									' estimate is added to the progress. For example,
									' MaxGetCardCount 5 at step 2 adds 3.
									If ReadText = "" Then
										'kein datenaustausch (d.h. fertig!)
										If ActPDAStepX < MaxGetCardCount Then
											CardsDone = CardsDone + (MaxGetCardCount - ActPDAStepX)
											CardsNowPercent = ((CardsDone * 100)) \ CardsTotal
											If CardsNowPercent <> ActPercent Then
												ActPercent = CardsNowPercent
												If ActPercent <= Me.pbCards.Maximum Then Me.pbCards.Value = ActPercent
											End If
										End If
										xdevice(nLfd).DeviceTypDesc = "cancel"
									Else
										xFeld(nLfd) = xFeld(nLfd) & ReadText
										InitVar = True
									End If
								Else
									InsertErr = True
									xdevice(nLfd).DeviceTypDesc = "error"
								End If
							End If
						Next
						' The rounds end once no device returned data in the current round.
						If Not InitVar Then Exit Do
					Loop
					
					'Reset für Cancel
					For nLfd = 1 To TaggedDevices
						If xdevice(nLfd).DeviceTypDesc = "cancel" Then
							xdevice(nLfd).DeviceTypDesc = "ok"
						End If
					Next
					
					'Alle Leser ok?
					nLfd = Get_Ok_Devices(TaggedDevices)
					'Ablesung für alle devices durchlaufen
					If nLfd = 0 Then
						Erase xFeld
					Else
						SetLabelCaption(Me.lblCardsInfo, ELS_4.LG(672) & " .........." & vbCrLf & ELS_4.LG(611))
						
						'4. Devices 1-5
						'----------------
						CardInfoNr = StringMaxChars(StringMaxChars(ELS_4.bediener, 9) & " " & ELS_4.READ_CARD, 20)
						
						MousePointer = 11
						' Esc is disabled while blocks are stored, so a cancel cannot interrupt
						' Insert_CardBlock.
						Me.cmdEsc.Enabled = False
						
						pause(200)
						Me.pbCards.Value = 0
						Me.pbCards.Maximum = 100 'V244!
						
						ActPercent = 0 : CardsDone = 0
						' Progress now counts one step per stored device. MaxI keeps the divisor
						' at 1 or more.
						CardsTotal = MaxI(Get_Ok_Devices(TaggedDevices), 1)
						pause(200)
						
						'HISTORY-BEGIN
						Insert_CardBlock(EmptyDeviceType, False, "", CardInfoNr, True, False, Nothing)
						
						For nLfd = 1 To TaggedDevices
							'ok vom Device if ok
							If xdevice(nLfd).DeviceTypDesc = "ok" Then
								pRes = Insert_CardBlock(xdevice(nLfd), False, xFeld(nLfd), CardInfoNr, False, False, lblPercent)
								lblPercent.Visible = False
								
								'Ausstieg
								If Not pRes Then
									' The first failed insert stops the remaining devices.
									InsertErr = True : Exit For
								End If
								
								CardsDone = CardsDone + 1
								CardsNowPercent = ((CardsDone * 100)) \ CardsTotal
								If (CardsNowPercent <= Me.pbCards.Maximum) Then
									Me.pbCards.Value = CardsNowPercent
									System.Windows.Forms.Application.DoEvents()
								End If
							End If
						Next
						'HISTORY-LASTKEY
						Insert_CardBlock(EmptyDeviceType, False, "", CardInfoNr, False, True, Nothing)
						
						'HISTORY-END
						MousePointer = 13
						Me.cmdEsc.Enabled = True : xSetFocus(Me.cmdEsc, False)
						System.Windows.Forms.Application.DoEvents()
						Erase xFeld
					End If
CARD_EXIT: 
					Card_TaggedDevices = Not (CancelRequest Or InsertErr Or RetrieveErr)
				End If
			End If 'P239
		End If
	End Function 'P206
	
	
	''' <summary>
	''' Prepares the modem, dials with command "&amp;" and waits 2 or 4 seconds. It then reads the
	''' devices behind the modem through Card_TaggedDevices and always hangs up with "%" once
	''' dialling succeeded, including after a cancel. It returns the card-reading result. A failed
	''' prepare, a failed dial or a cancel before reading returns False.
	''' </summary>
	Private Function DialAndCard(ByVal ModemNr As Integer) As Boolean
		' Purpose : Übertragung der Modem-Befehle von Leserdef auf das Modem
		'           und Verarbeitung der Reaktionen des Modems.
		'           Verbindung zu Card_TaggedDevices.
		' Created : 10.02.2000 10:40:38
		' Changed : -
		
		Dim ModemDeviceType As CONSTS.ModemType
		Dim rezult As Boolean
		Dim Antwort As String
		
		ModemDeviceType.Initialize()
		Antwort = ""
		
		CancelRequest = False
		If Not Prepare_Modem(ModemDeviceType, ModemNr, True) Then
			GoTo Dial_and_Card_Exit
		End If
		
		SetLabelCaption(Me.lblCardsInfo, vbCrLf & using1S(ELS_4.LG(832), ModemDeviceType.DeviceDesc) & "..." & vbCrLf & ModemDeviceType.DialNumber)
		Me.pbCards.Value = 0
		Me.pbCards.Maximum = 60
		' Timer1 adds 1 to pbCards each second up to the 60 maximum, giving timed feedback while
		' the modem connects.
		Me.Timer1.Interval = 1000
		Me.Timer1.Enabled = True
		System.Windows.Forms.Application.DoEvents()
		
		'DalvoBex.00
		rezult = Send_DalbeVio(ModemDeviceType.xIP, ModemDeviceType.xPort, ModemDeviceType.DeviceTyp, ModemDeviceType.DeviceSNumber, ModemDeviceType.DeviceDesc, "&", 0, 0, False, Antwort)
		
		If Not rezult Then
			Me.Timer1.Enabled = False
			GoTo Dial_and_Card_Exit
		End If
		
		' A cancel during dialling skips the reading but still goes through the hang-up below.
		If CancelRequest Then
			Me.Timer1.Enabled = False
			GoTo Dial_and_Card_Redo
		End If
		SetLabelCaption(Me.lblCardsInfo, Antwort)
		'DalvoBex.00
		Select Case ModemDeviceType.DeviceTyp
			Case "0B" ''900XE-Modem
				DC.dalbevio.WaitCancel(2000)
			Case Else
				DC.dalbevio.WaitCancel(4000)
		End Select
		Me.Timer1.Enabled = False
		If CancelRequest Then GoTo Dial_and_Card_Redo
		
		' ModemProgIsActive is True only while the devices behind this modem are being read.
		DC.ModemProgIsActive = True
		' The modem number itself serves as the device list.
		rezult = Card_TaggedDevices(CStr(ModemNr))
		DC.ModemProgIsActive = False
		DialAndCard = rezult
		
Dial_and_Card_Redo: 
		SetLabelCaption(Me.lblCardsInfo, vbCrLf & using1S(ELS_4.LG(834), ModemDeviceType.DeviceDesc) & "...")
		Me.pbCards.Value = 0
		Me.pbCards.Maximum = 60
		Me.Timer1.Interval = 1000
		Me.Timer1.Enabled = True
		System.Windows.Forms.Application.DoEvents()
		
		' The form is disabled and Esc hidden during hang-up, so it cannot be cancelled.
		' Cancel_Request is cleared first so the one-second wait runs in full.
		Me.Enabled = False
		Me.cmdEsc.Visible = False
		System.Windows.Forms.Application.DoEvents()
		rezult = Send_DalbeVio(ModemDeviceType.xIP, ModemDeviceType.xPort, ModemDeviceType.DeviceTyp, ModemDeviceType.DeviceSNumber, ModemDeviceType.DeviceDesc, "%", 0, 0, False, Antwort)
		If rezult Then
			SetLabelCaption(Me.lblCardsInfo, vbCrLf & ELS_4.RemoveDblCrLf(Antwort))
			DC.dalbevio.Cancel_Request = False
			DC.dalbevio.WaitCancel(1000)
		End If
		
		Me.Timer1.Enabled = False
		Me.cmdEsc.Visible = True
		Me.Enabled = True
Dial_and_Card_Exit: 
		SetLabelCaption(Me.lblCardsInfo, vbCrLf & "..........")
		' Runs after every path, including a failed prepare, whenever Prepare_Modem flagged
		' RedoComm.
		If ModemDeviceType.RedoComm Then 'V070!
			Redo_Comm(ModemDeviceType) 'V070!
		End If
		Me.pbCards.Value = 0
	End Function 'P31
	
	
	''' <summary>
	''' Dials and reads each modem whose number is the text of an item in selectF.lvX, one after
	''' another. The list is cleared afterwards, even after a cancel. An empty list returns True,
	''' and any failed modem makes the result False.
	''' </summary>
	Private Function Card_ModemDevices() As Boolean
		' Purpose : Kartenlesung auf Modem nacheinander.
		' Created : 09.12.2002 16:21:34
		' Changed : 
		
		Dim Cnt1, Cnt2 As Integer
		Dim retBool As Boolean = True  'Set default to True
		
		
		If selectF.lvX.ListItems.Count = 0 Then
			Card_ModemDevices = True
		Else
			With selectF.lvX
				'Check Modems for Card
				For Cnt1 = 1 To .ListItems.Count
					Cnt2 = valI(.ListItems(Cnt1 - 1).Text)
					If Not DialAndCard(Cnt2) Then
						ModemError = True
						retBool = False
						' Esc during one modem ends the run; DialAndCard clears CancelRequest for the next.
						If CancelRequest Then Exit For
					End If
				Next Cnt1
				.Clear(False)
			End With
			Card_ModemDevices = retBool
		End If
	End Function
	
	
	''' <summary>
	''' Registers the handheld with DC.dalbevio, reads its device list and lets the user choose
	''' devices. After confirmation it runs the transponder import for types "08" and "09". It then
	''' fetches the card blocks of each ok device through the handheld's address and stores them
	''' with Insert_CardBlock between a begin call and a last-key call. The exits taken before the
	''' begin call, except a failed transponder import, set HISTORY1.xLfdNr to -1.
	''' </summary>
	Private Sub Get_Handheld_Cards()
		' Purpose : Read Cards
		' Created : 13.09.1999 10:22:12
		' Changed : 23.11.1999, V070
		'           06.06.01, P196
		
		Dim EmptyDeviceType As CONSTS.DeviceType
		Dim DeviceType1 As CONSTS.DeviceType
		Dim nLfd, CardsTotal, CardsDone As Integer
		Dim RetrieveErr, Rezult As Boolean
		Dim HhIsHandheld, HhIsModem As Boolean
		Dim ReadCommand, xFeld, txt, RawKey As String
		Dim MaxGetCardCount, BlockCount As Integer
		Dim CardInfoNr As String
		Dim ProgressScale, ReadLen, ReadBlockLen, n As Integer
		Dim CardsNowPercent, ActPercent As Integer
		Dim HandheldCardsRead As Boolean 'P239
		Dim DeviceInfo, ReadText As String 'V032!
		Dim ChooseDevice As Integer
		Dim PDAStep1 As Boolean
		
		Dim AnzCards As Integer 'PDA
		
		EmptyDeviceType.Initialize()
		DeviceType1.Initialize()
		ReadText = "" 'V017!
		
		'1. Leseformat anpassen (GET_PERSON, evtl. weitere cards)
		'------------------------
		DeviceType1 = xdevice(1) 'Handheld ist ip-tagged!
		' The handheld's type and serial must be set before Read_HandheldDevices, which reads the
		' list of devices the handheld holds.
		DC.dalbevio.Set_HandheldDevice(valHexStrB(DeviceType1.DeviceTyp.Value), valHexStrI(DeviceType1.DeviceSNr.Value))
		Dim DeviceText As String = using1S("<#>", DeviceType1.DeviceDesc) & vbCrLf
		SetLabelCaption(Me.lblCardsInfo, DeviceText & ELS_4.LG(1066) & "..........")
		
		
		RawKey = HANDHELD1.Read_HandheldDevices(DeviceType1, RetrieveErr)
		
		If RetrieveErr Then HISTORY1.xLfdNr = (-1) : Exit Sub 'MAIN-EXIT
		
		TaggedDevices = 0
		ELS_4.CheckMandant = True
		' The handheld's reply is resolved like any device list, refilling xdevice and
		' TaggedDevices.
		Get_TaggedDevices(RawKey, TaggedDevices, HhIsHandheld, HhIsModem, RetrieveErr, False)
		SetLabelCaption(Me.lblCardsInfo, vbCrLf & "..........")
		If RetrieveErr Then HISTORY1.xLfdNr = (-1) : Exit Sub 'MAIN EXIT
		
		Dim HelpFileCards As String = ELS_4.LG(317)
		Dim txt1 As String = Format2(ELS_4.LG(67), DeviceType1.DeviceDesc)
		' Returns the number of chosen devices. Zero aborts before anything is read.
		ChooseDevice = ChooseDevices_lv(TaggedDevices, 6410, HelpFileCards, txt1, 0, 0, False)
		If ChooseDevice = 0 Then HISTORY1.xLfdNr = (-1) : Exit Sub 'HISTORY-EXIT
		
		'Menüleiste aktiv, Activate abgeklemmt
		If PRO_TRSMODE_INDIZIERT Then
			txt = ELS_4.LG(1424) & vbCrLf & vbCrLf 'V013! 'V227!
		ElseIf PRO_TRSMODE_INTELLIGENT Then 
			txt = ELS_4.LG(1423) & vbCrLf & vbCrLf 'V013! 'V227!
		Else
			txt = ""
		End If
		txt = txt & ELS_4.LG(1067) & vbCrLf 'V008!
		txt = txt & ELS_4.LG(1068) 'V008!
		If MsgBox1(txt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
			HISTORY1.xLfdNr = (-1) : Exit Sub 'HISTORY-EXIT
		End If
		
		'Zum Abschliessen der Lesung muss cardreadF auf- und abgebaut werden.
		'Um veraltete Informationen bei der nächsten Diensterkennung
		'zu vermeiden, muss es deshalb jetzt abgebaut werden.
		If (cardreadF_loaded) Then
			cardreadF.Unload()
			pause(100) 'V087!
		End If
		
		'BySub
		'3. GET_PDA_TRANSPONDERS
		'-----------------------
		If (DeviceType1.DeviceTyp.Value = "08") Or (DeviceType1.DeviceTyp.Value = "09") Then
			If Not Get_PDA_Transponders(DeviceType1) Then Exit Sub 'P214
			PDAStep1 = True : BlockCount = 5
		Else
			BlockCount = 12
		End If
		
		' Ceiling division as in Get_PDA_Transponders. For example, Max_Transponder 23 with
		' BlockCount 5 gives 4 + 1 = 5. A zero result falls back to MAX_PERSON \ BlockCount.
		MaxGetCardCount = CInt(DeviceType1.Max_Transponder \ BlockCount + -CInt(DeviceType1.Max_Transponder Mod BlockCount <> 0))
		
		If MaxGetCardCount = 0 Then MaxGetCardCount = MAX_PERSON \ BlockCount 'V028!
		
		' Progress total on a 1000 scale: chosen devices times blocks per device, with at least
		' one block each.
		CardsTotal = ChooseDevice * MaxI(MaxGetCardCount, 1)
		
		'Protokollanzeige: geänderter BlockCount (P214)
		ProgressScale = 1000
		Me.pbCards.Value = 0
		Me.pbCards.Maximum = valI(CStr(ProgressScale))
		
		'4. GET_PERSON
		'--------------
		'1. Handheld ist ip-tagged!
		
		ReadCommand = "T"
		MousePointer = 13
		pause(100)
		
		CardInfoNr = StringMaxChars(StringMaxChars(ELS_4.bediener, 9) & " " & ELS_4.READ_CARD, 20)
		
		'HISTORY-BEGIN
		If Not Insert_CardBlock(EmptyDeviceType, PDAStep1, "", CardInfoNr, True, False, Nothing) Then Exit Sub 'P237
		
		For nLfd = 1 To TaggedDevices
			'ok vom Device if ok
			If xdevice(nLfd).DeviceTypDesc = "ok" Then
				
				DeviceInfo = DEVICE1.LeserName(xdevice(nLfd).DeviceNr, xdevice(nLfd).LeserNr, xdevice(nLfd).DeviceDesc, xdevice(nLfd).DeviceTyp.Value) & vbCrLf
				
				SetLabelCaption(Me.lblCardsInfo, DeviceInfo & ELS_4.LG(669) & " ..........")
				pause(100) 'V087!
				
				xFeld = "" : n = -1
				Do 'Blockweise Daten abholen
					
					n = n + 1
					
					'percent blockcount
					CardsDone = CardsDone + 1
					CardsNowPercent = ((CardsDone * ProgressScale)) \ CardsTotal
					
					'percent testen
					If CardsNowPercent <> ActPercent Then
						ActPercent = CardsNowPercent
						If ActPercent < Me.pbCards.Maximum Then Me.pbCards.Value = valI(CStr(ActPercent))
					End If
					
					' Every request goes to the handheld's IP address and port, with each tagged
					' device's own type and serial number.
					Rezult = Send_DalbeVio(DeviceType1.IP_Adresse, DeviceType1.IP_Port, xdevice(nLfd).DeviceTyp.Value, xdevice(nLfd).DeviceSNr.Value, xdevice(nLfd).DeviceDesc, ReadCommand, n, 0, True, ReadText)
					
					' After a cancel, the last-key call is still made if at least one device's
					' cards were already stored. Otherwise the routine leaves without it.
					If CancelRequest Then
						If HandheldCardsRead Then GoTo Get_Card_By_SubLoop_Exit
						Exit Sub
					End If
					
					If Not Rezult Then Exit Sub
					
					' If the first block is empty or "<NODATA>", the device has no cards. A note
					' shows for 2 seconds, and progress jumps to the next device's share, AnzCards
					' * MaxGetCardCount.
					If (n = 0) Then
						If ((ReadText = "<NODATA>") Or (ReadText = "")) Then 'V070!
							txt = DeviceInfo & ELS_4.LG(670)
							'Color EXCLAMATION
							Me.lblCardsInfo.ForeColor = System.Drawing.ColorTranslator.FromOle(192)
							SetLabelCaption(Me.lblCardsInfo, txt)
							pause(2000)
							
							Me.lblCardsInfo.ForeColor = System.Drawing.ColorTranslator.FromOle(12582912)
							SetLabelCaption(Me.lblCardsInfo, "..........")
							If CancelRequest Then Exit Sub 'P237
							
							AnzCards = AnzCards + 1 'PDA
							CardsDone = AnzCards * MaxGetCardCount
							
							pause(100)
							Exit Do
						End If
					End If
					
					ReadLen = Len(ReadText)
					If PDAStep1 Then
						ReadBlockLen = 21
					Else
						Select Case xdevice(nLfd).DeviceTyp.Value
							Case "15", "16"
								ReadBlockLen = 21
							Case "20", "21", "22"
								ReadBlockLen = 21
							Case "32", "34", "36", "3E", "3F"
								ReadBlockLen = 21
							Case "40", "41", "42", "49", "4B", "4D", "4F"
								ReadBlockLen = 21
							Case Else
								ReadBlockLen = 6
						End Select
					End If
					
					' The reply must hold whole records. With 21-character records, 42 characters
					' means two cards, while 43 shows an error and ends the routine without the
					' last-key call.
					If ReadLen Mod ReadBlockLen <> 0 Then
						MsgBoxDbg(using1I("GET_CARDS: MOD#-ERROR", ReadBlockLen), MsgBoxStyle.Critical, "")
						Exit Sub
					End If
					
					'replay Redo
					If ReadText = "" Then
						AnzCards = AnzCards + 1
						CardsDone = AnzCards * MaxGetCardCount
						Exit Do
					Else
						xFeld = xFeld & ReadText
					End If
				Loop
				
				' Only devices that returned data are stored. Esc stays disabled during the insert
				' so it cannot be cut short.
				If xFeld <> "" Then
					MousePointer = 11
					Me.cmdEsc.Enabled = False
					
					SetLabelCaption(Me.lblCardsInfo, DeviceInfo & ELS_4.LG(671) & " ..........") 'V070!
					
					pause(200)
					
					'HISTORY-INSERT
					Rezult = Insert_CardBlock(xdevice(nLfd), PDAStep1, xFeld, CardInfoNr, False, False, lblPercent)
					lblPercent.Visible = False
					If Not Rezult Then Exit Sub
					
					HandheldCardsRead = True
					
					MousePointer = 13
					Me.cmdEsc.Enabled = True : xSetFocus(Me.cmdEsc, False)
					ELS4_FCT.DoEvents(False)
					
				End If
				
			End If
		Next
		
Get_Card_By_SubLoop_Exit: 
		'HISTORY-LASTKEY
		Insert_CardBlock(EmptyDeviceType, PDAStep1, "", CardInfoNr, False, True, Nothing) 'P237
	End Sub 'P189
	
	
	''' <summary>
	''' Raises both the shared DC flag and the form's own flag, and asks the running DC.dalbevio
	''' transfer to stop. The loops then leave at their next check.
	''' </summary>
	Private Sub InitCancel()
		DC.DC_CancelRequest = True
		CancelRequest = True
		MousePointer = 11
		If (Not DC.dalbevio.Cancel_Request) Then DC.dalbevio.Cancel_Request = True
	End Sub
	
	
	
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		
		InitCancel()
		System.Windows.Forms.Application.DoEvents()
		' DialogResult None keeps the dialog open, so the running read finishes its cancel path
		' and Shown closes the form with OK.
		Me.DialogResult = System.Windows.Forms.DialogResult.None
	End Sub
	
	Private Sub carddevF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		
		Select Case eventArgs.KeyCode
			Case System.Windows.Forms.Keys.F1
				els4F.ShowHelpContextID(6410)
		End Select
	End Sub
	
	''' <summary>
	''' Runs the whole read synchronously when the form first appears, with DoEvents keeping the UI
	''' alive. A failed modem run skips the tagged device list. In every case it finally sets ulOk
	''' and DialogResult OK, which closes the dialog.
	''' </summary>
	Private Sub carddevF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
		
		ModemError = False
		CancelRequest = False
		
		SetLabelCaption(Me.lblCardsInfo, vbCrLf & "..........")
		Me.Refresh()
		MousePointer = 11
		If (AUSSENSTELLEN) AndAlso Not Card_ModemDevices() Then GoTo carddevF_Shown_Exit
		If CStr(Me.Tag) <> "" Then Card_TaggedDevices(CStr(Me.Tag))
		
carddevF_Shown_Exit: 
		MousePointer = 0
		pause(200)
		UnloadMode = UnloadModeEnum.ulOk
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	''' <summary>
	''' Positions the dialog and sets captions. lblPercent is laid 2 pixels inside cmdEsc and
	''' hidden; Insert_CardBlock uses it and it is hidden again after each call.
	''' </summary>
	Private Sub carddevF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'INIT
		
		If FormLoaded Then Exit Sub
		FormLoaded = True
		
		UnloadMode = UnloadModeEnum.ulLoading
		
		Me.CenterToParent()
		Me.Text = ELS_4.ELS4_INFO & ELS_4.LG(1075)
		Me.Top = Me.Top - 40
		Me.lblCardsInfo.Text = ""
		Me.cmdEsc.Text = ELS_4.LG(10)
		Me.lblPercent.Left = Me.cmdEsc.Left + 2
		Me.lblPercent.Top = Me.cmdEsc.Top + 2
		Me.lblPercent.Text = ""
		Me.lblPercent.Visible = False
	End Sub
	
	''' <summary>
	''' While the mode is ulLoading every close is refused. If a transfer is running (pointer 13),
	''' the attempt becomes a cancel request instead.
	''' </summary>
	Private Sub carddevF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Select Case UnloadMode
			Case UnloadModeEnum.ulLoading
				If MousePointer = 13 Then
					InitCancel()
				End If
				eventArgs.Cancel = True
				Exit Sub
		End Select
		
	End Sub
	
	
	''' <summary>
	''' Lets a new instance of the form run Load again.
	''' </summary>
	Private Sub carddevF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
	
	
	''' <summary>
	''' Advances pbCards by one per tick until Maximum, then stops the timer by itself.
	''' </summary>
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		If Not Me.Timer1.Enabled Then Exit Sub
		If Me.pbCards.Value < Me.pbCards.Maximum Then
			Me.pbCards.Value = Me.pbCards.Value + 1
		Else
			Me.Timer1.Enabled = False
		End If
	End Sub
End Class
