' Shows a list of configured readers and outputs, lets the user pick which ones to remove or
' refresh, and then hands the chosen device numbers on. Execute_Event reads the device rows and
' fills selectF.lvSelect. It checks that the selected device types may be handled together and
' passes a comma-separated number list to Execute_EventX. If a check fails, it jumps back to
' tryAgain and shows the dialog again. Execute_CarddevX passes a device number to carddevF through
' its Tag and shows that form inside a Domtronic connection.
Option Strict Off
Option Explicit On

Imports skwsock4
Imports sknetconf4

Partial Module DEVICE1

   Public Sub Execute_Event()
      ' DIALOG: Create/Delete/Refresh Reader, Output
      Dim ViewAllTid As String = "domtronic.Devices"
      Dim GetCountErr As Boolean
      Dim ReadErr As Boolean
      Dim ErrCond As String
      Dim Count As Integer, NrCols As Integer
      Dim TmpS As String
      Dim lvi As ListViewItem
      Dim ieND As Integer
      Dim NrRows As Integer
      Dim ReadTxtOk As Boolean
      Dim Ident As Integer
      Dim ViewAllTids(,) As String
      Dim Name As String
      Dim xL As String, DeviceTyp As String
      Dim result As DialogResult
      Dim n As Integer, NrDevices As Integer
      Dim NrDrucker As Integer
      Dim NrXL As Integer, NrXP As Integer, NrXB As Integer, NrXT As Integer, NrXAM As Integer, NrXOLD As Integer
      Dim S As String
      Dim List As String

      ' The array is sized from the row count of domtronic.Devices, but the rows are read later
      ' from domtronic.VDevices.
      Count = Get_Count(ViewAllTid, "", 1, GetCountErr)
      If GetCountErr Then Exit Sub
      NrCols = 6
      ReDim ViewAllTids(Count, NrCols)

      ViewAllTid = "domtronic.VDevices"
      S = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,Max_Transponder"
      ' In online mode only reader types 04–09 are listed. Otherwise the listed types are excluded
      ' instead, and using1S puts the quoted list in place of the # sign.
      If (ELSLINE_ONLINE2) Then
         List = "'" & "04','05','06','07','08','09" & "'"
         ErrCond = using1S("where DeviceTyp in (#)" _
                    & " and status=1", List)
      Else
         List = "'" & "0E','31','33','35','3B','3D" & "'"
         ErrCond = using1S("where status=1" _
                    & " and not (DeviceTyp in (#))", List)
      End If
      Dim order As String = "order by DeviceTyp,Beschreibung,LeserNr"

      CheckMandant = True
      ' Columns come back in the order of S from index 1, so 1 is DeviceNr, 2 DeviceTyp, 3
      ' DT_Beschreibung, 4 LeserNr, 5 Beschreibung and 6 Max_Transponder.
      ReadTxtOk = ReadXRowsXFields(ViewAllTid, S, ErrCond, order, _
                 NrCols, Count, ViewAllTids, 100, NrRows, ReadErr, 0, 0)
      If Not ReadTxtOk Then
         ViewAllTids = Nothing
         Exit Sub
      End If

      With selectF

         If ELSLINE_ONLINE2 Then
            .Text = LG(308) '"Leser"
         Else
            .Text = LG(309) & " ..." '"Ereignisse lesen ..."
         End If
         .lblSelect.Text = LG(310) '"Bitte Leser, welcher entfernt oder aktualisiert werden soll markieren:"

         .lvSelect.Clear(True)
         .lvSelect.ColumnHeaders.Add(LG(255), CPixelsX(1885)) '"Ser.Nr."
         .lvSelect.ColumnHeaders.Add(LG(256), CPixelsX(1885)) '"Description"
         .lvSelect.ColumnHeaders.Add(LG(169), CPixelsX(750), HorizontalAlignment.Center) 'device type
         .lvSelect.ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center) '"CU-Nr."
         .lvSelect.MultiSelect = True
         .lvSelect.FitColumnWidth1(1, 1885)
      End With  'with selectF

      If NrRows = 0 Then
         If (ELSLINE_ONLINE2) Then
            TmpS = LG(311) '"Es ist kein Leser vorhanden!"
         Else
            TmpS = LG(312) '"Es ist kein Output (alte Form) vorhanden!"
         End If
         MsgBox1(TmpS, MsgBoxStyle.Information, "")
         ViewAllTids = Nothing
         Exit Sub
      End If

      For ieND = 1 To NrRows
         DeviceTyp = ViewAllTids(ieND, 2)
         ' The item key has the form D-type-number, for example type 14 and number 123 give
         ' "D-14-123". The selection code later takes characters 3–4 as the type and everything
         ' from character 6 on as the number.
         Name = using2S("D-#-#", DeviceTyp, ViewAllTids(ieND, 1))
         ' Ident picks the list image for each device type, and any unknown type shows the output
         ' image 2.
         Select Case DeviceTyp
            Case "04", "05", "06", "07"
               Ident = 4
            Case "08", "09"
               Ident = 18
            Case "0A", "0B"
               Ident = 7
            Case "11"
               Ident = 3
            Case "12"
               Ident = 6
            Case "13"
               Ident = 10
            Case "14"
               Ident = 11
            Case "15"
               Ident = 17
            Case "16"
               Ident = 19
            Case "18"
               Ident = 24
            Case "20", "21", "22"
               Ident = 35
            Case "32", "34", "36", "3C", "3E"
               Ident = 30
            Case "3F"
               Ident = 34
            Case "40", "41", "42", "49", "4B", "4D", "4F"
               Ident = 33
            Case Else
               Ident = 2 'Output
         End Select
         lvi = selectF.lvSelect.ListItems.Add(Name, ViewAllTids(ieND, 5), Ident)

         ' Column 3 is overwritten with the Check_XL result before it is shown as the type column.
         ViewAllTids(ieND, 3) = Check_XL(DeviceTyp, ViewAllTids(ieND, 3), ViewAllTids(ieND, 6))
         lvi.SubItems.Add(ViewAllTids(ieND, 3))
         lvi.SubItems.Add(ViewAllTids(ieND, 1))
         lvi.SubItems.Add(ViewAllTids(ieND, 4))
      Next ieND
      ViewAllTids = Nothing

      ' A single reader of type 04–07 is selected automatically and the dialog is skipped, unless
      ' ShowMandant is set.
      If NrRows = 1 Then
         If Ident = 4 Then
            If Not ShowMandant Then
               selectF.lvSelect.ListItems(0).Selected = True
               GoTo subEvent
            End If
         End If
      End If

tryAgain:
      ' selection of object to be updated 
      If selectF.lvX.ListItems.Count > 0 Then _
         selectF.lvX.Clear(False)
      selectF.Width = CPixelsX(8400)

      CenterForm(selectF, Nothing)
      selectF.HelpContextID = 6210 '    Create/Delete/Refresh Reader/Output
      result = selectF.ShowDialog()
      DoEvents(False)
      If result <> DialogResult.OK Then
         Exit Sub
      End If

subEvent:
      NrDevices = 0
      NrDrucker = 0
      NrXL = 0
      xL = ""
      NrXB = 0
      NrXP = 0
      NrXT = 0
      NrXAM = 0
      NrXOLD = 0
      With selectF.lvSelect
         ' Reader types 04–09 overwrite xL with their own number, are counted in NrDevices, and
         ' skip the NrXL and group counters.
         For n = 0 To .ListItems.Count - 1
            If (.ListItems(n).Selected = True) Then
               DeviceTyp = Mid$(.ListItems(n).Name, 3, 2)
               Select Case DeviceTyp
                  Case "04", "05", "06", "07", "08", "09"
                     xL = Mid$(.ListItems(n).Name, 6)
                     NrDevices = NrDevices + 1
                     GoTo subNext
                  ' Types 0A/0B add their number to lvX as an eight-digit zero-padded string, for
                  ' example 5 becomes "00000005". They are counted in NrXL and NrDrucker but are
                  ' not added to xL.
                  Case "0A", "0B"
                     Ident = valI(Mid$(.ListItems(n).Name, 6))
                     Name = str0(Ident, 8)
                     lvi = selectF.lvX.ListItems.Add(Name)
                     incrI(NrDrucker, 1)
                  Case Else
                     If xL <> "" Then xL = xL & ","
                     xL = xL & Mid$(.ListItems(n).Name, 6)
               End Select
               incrI(NrXL, 1)
               Select Case DeviceTyp
                  Case "14"
                     incrI(NrXB, 1)
                  Case "15"
                     incrI(NrXP, 1)
                  Case "16"
                     incrI(NrXT, 1)
                  Case "20", "21", "22"
                     incrI(NrXOLD, 1)
                  Case "32", "34", "36", "3C", "3E", "3F"
                     incrI(NrXAM, 1)
                  Case "40", "41", "42", "49", "4B", "4D", "4F"
                     incrI(NrXOLD, 1)
               End Select
            End If
subNext:
         Next n
      End With  'with selectF.lvSelect

      ' A reader can only be handled alone. It is rejected if anything else is also selected,
      ' including a printer, because NrXL still holds the printers at this point. It is also
      ' rejected if more than one reader is selected.
      If NrDevices > 0 Then
         TmpS = ""
         If NrXL > 0 Then
            TmpS = LG(313)  ' "Die ausgewählten Leser wurden bereits definiert!"
         ElseIf NrDevices > 1 Then
            TmpS = LG(314) ' "Der ausgewählte Leser wurde bereits definiert!"
         End If
         If TmpS <> "" Then
            TmpS = TmpS & vbCrLf & LG(315) '" Bitte einen anderen auswählen."
            MsgBox1(TmpS, MsgBoxStyle.Exclamation, "")
            GoTo tryAgain
         End If
      End If
      ' Printers are taken out of NrXL here, so the checks below apply only to the non-printer
      ' devices.
      decrI(NrXL, NrDrucker)

      ' Each group check rejects mixed selections. For example, two type 14 devices plus one type
      ' 15 give NrXL = 3 and NrXB = 2, and since 3 > 2 the ELS-V message is shown.
      If NrXB > 0 Then
         If NrXL > NrXB Then
            DeviceTyp = "ELS-V"
            TmpS = using1S(LG(1062), DeviceTyp)
            TmpS = TmpS & vbCrLf & LG(315)
            MsgBox1(TmpS, MsgBoxStyle.Exclamation, "")
            GoTo tryAgain
         End If
      End If
      If NrXP > 0 Then
         If NrXL > NrXP Then
            DeviceTyp = "ELS-P"
            TmpS = using1S(LG(1062), DeviceTyp)
            TmpS = TmpS & vbCrLf & LG(315)
            MsgBox1(TmpS, MsgBoxStyle.Exclamation, "")
            GoTo tryAgain
         End If
      End If

      If NrXT > 0 Then
         If NrXL > NrXT Then
            DeviceTyp = "DOM butler"
            TmpS = using1S(LG(1062), DeviceTyp)
            TmpS = TmpS & vbCrLf & LG(315)
            MsgBox1(TmpS, MsgBoxStyle.Exclamation, "")
            GoTo tryAgain
         ElseIf NrXT > 1 Then
            DeviceTyp = "DOM butler"
            TmpS = using1S(LG(1061), DeviceTyp)
            TmpS = TmpS & vbCrLf & LG(315)
            MsgBox1(TmpS, MsgBoxStyle.Exclamation, "")
            GoTo tryAgain
         End If
      End If

      If NrXAM > 0 Then
         If NrXL > NrXAM Then
            DeviceTyp = "DOM AccessManager"
            TmpS = using1S(LG(1062), DeviceTyp)
            TmpS = TmpS & vbCrLf & LG(315)
            MsgBox1(TmpS, MsgBoxStyle.Exclamation, "")
            GoTo tryAgain
         End If
      End If

      ' Old-form outputs (types 20–22 and 40–4F) may only be handled one at a time. Column 3 of
      ' the selected items is listed in the message.
      If NrXOLD > 0 Then
         If NrXL > 1 Then
            S = selectF.lvSelect.SelectedItemsString(3, ",")
            TmpS = LG(309) & " ..." '"Ereignisse lesen ..."
            TmpS = Format2(TmpS, S)
            TmpS = TmpS & vbCrLf & LG(315)
            MsgBox1(TmpS, MsgBoxStyle.Exclamation, "")
            GoTo tryAgain
         End If

      End If
      ' xL holds either a single reader number or a comma-separated list of the other selected
      ' device numbers.
      Execute_EventX(xL)
   End Sub

   Public Sub Execute_CarddevX(DeviceNrX As String)
      ' ControlView/GenServerData/carddev create/delete 

      carddevF.Tag = DeviceNrX
      If (DATABASE.ConnectAsDomtronic()) Then
         carddevF.ShowDialog()
         DoEvents(False)
         carddevF.Unload()
      End If
      ' The disconnect runs even when the connect fails, and the form is shown only after a
      ' successful connect.
      DATABASE.DisconnectDomtronic()

   End Sub
End Module
