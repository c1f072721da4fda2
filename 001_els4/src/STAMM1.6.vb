' Registers a new Stamm record through a chain of modal dialogs. The record count is checked
' against MAX_PERSON, selectF offers the transponder types allowed by the device flags, and
' transpondernrF collects a serial. The serial is then looked up in quadalin.VStamms, and stammF
' is opened with the values handed over through the shared stamm object. If the serial already
' belongs to a record, the user is offered to edit that record or to link it to the current
' mandant instead. The xFeld array is reused for both queries and released before each exit. A
' private helper finds the next Butler serial at or above a given one.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports skctrl4.ctrl

Partial Module STAMM1


    Public Function Insert_Stamm( _
                                ByVal StammTypNrX As Integer _
                                ) As Boolean
        Dim ok As Boolean
        Dim DbErr As Boolean
        Dim max1 As Integer
        Dim erg As DialogResult
        Dim ix As Integer
        Dim imageIndex As Integer
        Dim NewItem As ListViewItem
        Dim chckBox As String
        Dim ItemKey As String
        Dim xFeld(,) As String
        Dim UpB2 As Integer
        Dim DimX2 As Integer
        Dim TransponderTypDesc As String
        Dim StammTypDesc As String
        Dim Desc As String
        Dim Txt As String
        Dim TransponderTyp As String
        Dim TransponderSNr As String

        Dim TransponderTypOld As String
        Dim Condition As String
        Dim TableName As String
        Dim KeyNamesX As String
        Dim KeyNamesX2 As String
        Dim OrderFields As String
        Dim IsDBNullx As Boolean
        Dim StammTypX As String
        Dim HasSNrOnly As Boolean
        Dim HasDevice34 As Boolean
        Dim HasDeviceEM As Boolean
        Dim DeviceTypes As String
        Dim MandantInserted As Boolean
        Dim StammNrX As Integer

        ' Every early exit, GoTo to the end label and cancelled dialog leaves this False. Only a
        ' confirmed stammF dialog or a completed mandant link sets a result.
        Insert_Stamm = False
        chckBox = ""
        TransponderTypDesc = ""

        els4F.lv12_Unselect(False)
        ' The Stamm type description is read from column 4 of the ELS_4 table at row StammTypNrX.
        ' It goes into the selectF caption and into stammF.
        StammTypDesc = ELS_4.xFeld(StammTypNrX, 4)
        TableName = "quadalin.Stamms"
        ' An empty condition counts every row. A database error returns False with no message, and
        ' a count at or above MAX_PERSON only shows a notice.
        max1 = Get_Count(TableName, "", 0, DbErr)
        If DbErr Then
            Exit Function
        Else
            If max1 >= MAX_PERSON Then
                Txt = LG(298) & vbCrLf
                Txt &= using1I(LG(16), MAX_PERSON)
                Call MsgBoxDbg(Txt, vbInformation, "")
            Else
                ' StammNrX stays 0 unless an existing record is found. The insert path at the end
                ' therefore always hands 0 to stammF.
                StammNrX = 0
                UpB2 = 9
                DimX2 = 2
                ReDim xFeld(UpB2, DimX2)
                TableName = "quadalin.Transponder_Typen"
                KeyNamesX = "TransponderTyp,Beschreibung"
                OrderFields = "order by TransponderTyp"
                TransponderTyp = ""

                ' In VB, And binds tighter than Or, so the last term is (XXX_PRO_DEVICES And Not
                ' XXX_PRO_DEISTER) and the other flags stand alone.
                If XXX_ELS_DEVICES _
                            Or XXX_V10_DEVICES _
                            Or XXX_OEM_DEVICES _
                            Or XXX_ACM_DEVICES _
                            Or XXX_PRO_DEVICES And Not XXX_PRO_DEISTER _
                            Then
                    TransponderTyp = AddHk("00") & "," & AddHk("01")
                End If
                ' Each DeviceTypExists result can widen the type list below. A database error in
                ' either check ends the function with False.
                HasDevice34 = DeviceTypExists("'34'", DbErr)
                If DbErr Then
                    Exit Function
                End If
                DeviceTypes = "'36','3E','3F'"
                HasDeviceEM = DeviceTypExists(DeviceTypes, DbErr)
                If DbErr Then
                    Exit Function
                End If
                If XXX_ELS_DEVICES _
                            Or XXX_PTG_DEVICES _
                            Or HasDevice34 Then
                    chckBox = AddHk("02") & "," & AddHk("03")
                    ' AddByComma1 joins the growing IN-list, so each block adds its codes only
                    ' when its flags hold.
                    TransponderTyp = AddByComma1(TransponderTyp, chckBox)
                End If
                If XXX_BUT_DEVICES Then
                    Txt = AddHk(TTYP_BUTLER)
                    TransponderTyp = AddByComma1(TransponderTyp, Txt)
                End If
                If XXX_ACM_DEVICES _
                            Or XXX_PRO_DEVICES And Not XXX_PRO_DEISTER _
                            Then
                    Txt = AddHk(TTYP_HITAG_S)
                    TransponderTyp = AddByComma1(TransponderTyp, Txt)
                End If
                If HasDevice34 _
                            Or HasDeviceEM _
                            Or XXX_PRO_DEVICES And Not XXX_PRO_DEISTER _
                            Then
                    Txt = AddHk(TTYP_EM_1) & "," & AddHk(TTYP_EM_2)
                    TransponderTyp = AddByComma1(TransponderTyp, Txt)
                End If
                Txt = AddHk(TTYP_UNDEFINIERT) ' <-- werden im Stammlist-Screen unterdrückt
                ' With PTG devices, the undefined type is left out when the list is exactly the
                ' pair added as chckBox. This happens when none of the earlier flags added
                ' "00"/"01". Otherwise it is always appended.
                If XXX_PTG_DEVICES Then
                    If TransponderTyp = chckBox Then
                    Else
                        TransponderTyp = AddByComma1(TransponderTyp, Txt)
                    End If
                Else
                    TransponderTyp = AddByComma1(TransponderTyp, Txt)
                End If
                Condition = using1S("where TransponderTyp in (#)", TransponderTyp)

                ' This fills xFeld from row 1 with TransponderTyp in column 1 and Beschreibung in
                ' column 2, ordered by type. It overwrites max1 with the number of rows read,
                ' which the loop below uses as its bound.
                ok = ReadXRowsXFields( _
                    TableName, _
                    KeyNamesX, _
                    Condition, _
                    OrderFields, _
                    DimX2, _
                    UpB2, _
                    xFeld, _
                    100, _
                    max1, _
                    IsDBNullx, _
                    0, _
                    0 _
                    )
                If ok = False Then
                    xFeld = Nothing
                    Exit Function
                End If
                selectF.Text = using1S(LG(554), StammTypDesc)
                selectF.lblSelect.Text = LG(555)
                '          Hier soll EIN listview Control gefüllt werden
                selectF.lvSelect.Clear(True)
                ' The first column shows the description as item text. The second holds the type
                ' code as subitem 1, which is read back after the dialog.
                Call selectF.lvSelect.ColumnHeaders.Add( _
                            LG(556) _
                            )
                Call selectF.lvSelect.ColumnHeaders.Add( _
                            LG(557), _
                            CPixelsX(1725) _
                            )
                selectF.lvSelect.MultiSelect = False
                selectF.lvSelect.FitColumnWidth1( _
                            1, _
                            1200 _
                            )
                ' The key is "ttyp-" plus the type code. Codes outside the listed cases get image
                ' index 2.
                For ix = 1 To max1
                    ItemKey = using1S("ttyp-#", xFeld(ix, 1))
                    Select Case xFeld(ix, 1)
                        Case "00"
                            imageIndex = 25
                        Case "01"
                            imageIndex = 26
                        Case "02"
                            imageIndex = 22
                        Case "03"
                            imageIndex = 23
                        Case TTYP_BUTLER
                            imageIndex = 20
                        Case TTYP_HITAG_S
                            imageIndex = 27
                        Case TTYP_EM_1
                            imageIndex = 31
                        Case TTYP_EM_2
                            imageIndex = 32
                        Case Else
                            imageIndex = 2
                    End Select
                    NewItem = selectF.lvSelect.ListItems.Add( _
                                    ItemKey, _
                                    xFeld(ix, 2), _
                                    imageIndex _
                                    )
                    Call NewItem.SubItems.Add(xFeld(ix, 1))
                Next
                ' The rows now live in the list view, so the array is released before the modal
                ' dialog.
                xFeld = Nothing

                selectF.HelpContextID = 10009
                erg = selectF.ShowDialog
                Call DoEvents(False)
                If erg = DialogResult.OK Then
                    TransponderTypOld = ""
                    With selectF.lvSelect
                        ' MultiSelect is off, so the first selected item is the only one. Its
                        ' subitem gives the type code and its text gives the description.
                        For ix = 0 To .ListItems.Count - 1
                            If .ListItems.Item(ix).Selected = True Then
                                TransponderTypOld = selectF.lvSelect.ListItems(ix).SubItems(1).Text
                                TransponderTypDesc = selectF.lvSelect.ListItems(ix).Text
                                Exit For
                            End If
                        Next
                    End With
                    ' An empty code means OK was pressed with nothing selected. The Butler type is
                    ' refused unless DO_DEBUGMODE is set. The undefined type skips the serial
                    ' dialog and takes StammNrX, still 0, formatted by str0 with width 8 as its
                    ' serial.
                    Select Case TransponderTypOld
                        Case ""
                            Call MsgBoxDbg("Internal error in 'Insert_Stamm()'", vbExclamation, "")
                            GoTo EndOf_Insert_Stamm
                        Case TTYP_BUTLER
                            If DO_DEBUGMODE Then
                            Else
                                Call MsgBox1(LG(1259), vbInformation, "")
                                GoTo EndOf_Insert_Stamm
                            End If
                        Case TTYP_UNDEFINIERT
                            TransponderSNr = str0(StammNrX, 8)
                            GoTo Without_TransponderSNr 'i.e. for "open quadalin Stämme ohne Transponder nach Stammnr"
                    End Select

                    ' transpondernrF works on the shared stamm object. The serial is cleared first
                    ' so that after OK it holds exactly what the user entered.
                    stamm.TransponderTyp.Value = TransponderTypOld
                    stamm.TransponderTypDesc = TransponderTypDesc
                    stamm.TransponderSNr.Value = ""
                    erg = transpondernrF.ShowDialog
                    Call DoEvents(False)
                    If erg = DialogResult.OK Then
                        TransponderSNr = stamm.TransponderSNr.Value
                        ' Room for one row of five fields: column 1 Name, 2 Vorname, 3 StammNr, 4
                        ' MandantNr, 5 KartenNr. Later code reads only row 1 of the result.
                        UpB2 = 1
                        DimX2 = 5
                        ReDim xFeld(UpB2, DimX2)
                        TableName = "quadalin.VStamms"
                        KeyNamesX = "Name,Vorname,StammNr,MandantNr,KartenNr"
                        OrderFields = ""
                        ' Types "02" and "03" are matched with a LIKE character class on the type,
                        ' so a serial registered under either one counts as taken. In every
                        ' condition, single quotes in the serial are doubled to keep the SQL
                        ' literal intact.
                        If TransponderTypOld = "02" _
                                    Or TransponderTypOld = "03" Then
                            Condition = using1S("where TransponderSNr='#' and TransponderTyp like '0[2,3]'", Replace(TransponderSNr, "'", "''"))
                            HasSNrOnly = True
                        Else
                            Condition = using2S("where TransponderTyp='#' and TransponderSNr='#'", TransponderTypOld, Replace(TransponderSNr, "'", "''"))
                        End If
                        ok = ReadXRowsXFields( _
                                        TableName, _
                                        KeyNamesX, _
                                        Condition, _
                                        OrderFields, _
                                        DimX2, _
                                        UpB2, _
                                        xFeld, _
                                        100, _
                                        max1, _
                                        IsDBNullx, _
                                        0, _
                                        0 _
                            )
                        If ok = False Then
                            xFeld = Nothing
                            GoTo EndOf_Insert_Stamm
                        Else
                            ' No hit falls through to the insert path at Without_TransponderSNr. A
                            ' hit shows the owner's name and, in messages, the serial alone for
                            ' "02"/"03" or "type.serial" otherwise.
                            If max1 > 0 Then
                                'StammNr, Name und Vorname anzeigen; Überschreiben?
                                Desc = NameVorname(xFeld(1, 1), xFeld(1, 2))
                                If HasSNrOnly Then
                                    KeyNamesX2 = TransponderSNr
                                Else
                                    KeyNamesX2 = using2S("#.#", TransponderTypOld, TransponderSNr)
                                End If
                                ' The check applies only when mandants are hidden and the found
                                ' record belongs to another mandant. A HAENDLER_VERSION record
                                ' with mandant "0" may be shared: if it is already linked to the
                                ' current mandant, control falls through to the overwrite prompt.
                                ' Any other foreign mandant ends with an error message.
                                If MANDANTEN_VERSION AndAlso Not ShowMandant AndAlso xFeld(1, 4) <> CStr(mandant.MandantNr) Then
                                    If HAENDLER_VERSION And xFeld(1, 4) = "0" Then
                                        StammNrX = valI(xFeld(1, 3))
                                        ' Exactly one link row in quadalin.VMandantenStamm for
                                        ' this StammNr and the current mandant counts as already
                                        ' registered.
                                        ok = (Get_Count("quadalin.VMandantenStamm", "where StammNr=" & CStr(StammNrX) & " and MandantNr=" & CStr(mandant.MandantNr), 0, DbErr) = 1)
                                        If DbErr Then
                                            xFeld = Nothing
                                            GoTo EndOf_Insert_Stamm
                                        Else
                                            If ok Then
                                            Else
                                                Txt = using2S(LG(883), KeyNamesX2, Desc) ' <-- registrierte Stamm wird für Mandant registriert
                                                Txt = Txt & vbCrLf & LG(885) ' <-- Mandant hinzufügen ?
                                                If MsgBox1(Txt, vbYesNo Or vbQuestion, "") = vbYes Then
                                                    ' After a Yes, the existing Stamm is linked to the
                                                    ' current mandant. The function result is whatever
                                                    ' Insert_Stamm_lv12 returns when adding it to lv1
                                                    ' and lv2, and it stays False if no link was
                                                    ' inserted.
                                                    If Insert_MandantenStamm(StammNrX, mandant.MandantNr, True, MandantInserted, True) Then
                                                        If MandantInserted Then
                                                            Insert_Stamm = Insert_Stamm_lv12(els4F.lv1, els4F.lv2, StammNrX)
                                                        End If
                                                    End If
                                                End If
                                                xFeld = Nothing
                                                GoTo EndOf_Insert_Stamm
                                            End If
                                        End If
                                    Else
                                        Txt = using2S(LG(304), KeyNamesX2, Desc)
                                        Txt = Txt & vbCrLf & LG(558)
                                        Call MsgBox1(Txt, vbExclamation, "")
                                        xFeld = Nothing
                                        GoTo EndOf_Insert_Stamm
                                    End If
                                End If
                                ' Here the serial belongs to an accessible record. A Yes opens
                                ' that record for editing by its StammNr from column 3 instead of
                                ' inserting, and the function still returns False on this path.
                                Txt = using2S(LG(306), KeyNamesX2, Format2(Desc, xFeld(1, 5))) ' <-- Stamm wird jetzt ohne Mandant mit z.T.neuen Stammdaten overlayed
                                Txt = Txt & vbCrLf & LG(559)
                                If MsgBox1(Txt, vbYesNo Or vbInformation, "") = vbYes Then
                                Else
                                    xFeld = Nothing
                                    GoTo EndOf_Insert_Stamm
                                End If
                                StammTypX = str0(StammTypNrX, 2)
                                ' A loaded stammF set up for a different Stamm type is unloaded,
                                ' so the next open starts with this type.
                                If stammF_loaded AndAlso stamm.StammTyp.Value <> StammTypX Then
                                    Call stammF.Unload()
                                End If

                                Call Edit_Stamm(valI(xFeld(1, 3)), StammTypX, False)
                                GoTo EndOf_Insert_Stamm
                            End If
                        End If
' Reached when the serial is free or the undefined type was chosen. TransponderSNr holds either
' the entered serial or the str0 value.
Without_TransponderSNr:
                        StammTypX = str0(StammTypNrX, 2)
                        If stammF_loaded AndAlso stamm.StammTyp.Value <> StammTypX Then
                            Call stammF.Unload()
                        End If

                        stamm.KartenNr = ""
                        ' Only for PTG devices with type "02"/"03" is KartenNr derived. The serial
                        ' from character 5 onward goes through valHexStrI, so for "12345678" the
                        ' part "5678" is converted and stored as text. All other cases keep an
                        ' empty KartenNr.
                        If XXX_PTG_DEVICES Then
                            If TransponderTypOld = "02" _
                                        Or TransponderTypOld = "03" Then
                                stamm.KartenNr = CStr(valHexStrI(Mid(TransponderSNr, 5)))
                            Else
                            End If
                        End If
                        ' Every value stammF needs is placed on the shared stamm object before the
                        ' dialog opens. The Tag "insert" marks the dialog's mode.
                        stamm.StammNr = StammNrX
                        stamm.StammTyp.Value = StammTypX
                        stamm.StammTypDesc = StammTypDesc
                        stamm.TransponderTyp.Value = TransponderTypOld
                        stamm.TransponderSNr.Value = TransponderSNr
                        stamm.TransponderTypDesc = TransponderTypDesc
                        stamm.CallerIsProgDevice = False
                        stammF.Tag = "insert"
                        erg = stammF.ShowDialog
                        Call DoEvents(False)
                        xFeld = Nothing
                        ' The result is True only when the Stamm dialog is closed with OK.
                        Insert_Stamm = (erg = DialogResult.OK)
                    End If
                End If
            End If
        End If
EndOf_Insert_Stamm:
    End Function

    ''' <summary>
    ''' Returns the lowest Butler serial in quadalin.Stamms that is not below TrspSNr, since the rows
    ''' are ordered ascending by TransponderSNr.
    ''' </summary>
    Private Function Get_NextOrEqualTrspSNr( _
                                    ByVal TrspTyp As String, _
                                    ByVal TrspSNr As String, _
                                    ByRef DbError As Boolean _
                                    ) As String
        Dim res As String
        Dim KeyNamesX As String
        Dim Condition As String
        Dim OrderFields As String

        KeyNamesX = "TransponderSNr"
        ' The type in the condition is always TTYP_BUTLER. Single quotes in the serial are doubled
        ' for the SQL literal.
        Condition = using2S("where TransponderTyp='#' and TransponderSNr >='#'", TTYP_BUTLER, Replace(TrspSNr, "'", "''"))
        OrderFields = "order by TransponderSNr"
        res = Get_FieldWithOrder( _
                        "quadalin.Stamms", _
                        KeyNamesX, _
                        Condition, _
                        OrderFields, _
                        False, _
                        DbError _
                        )
        ' DbError is passed ByRef to Get_FieldWithOrder, so the caller must check it before
        ' trusting the returned serial.
        Get_NextOrEqualTrspSNr = res
    End Function

End Module
