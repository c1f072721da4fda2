' Reads one transponder through the reader chosen on this form and links it to a master-data
' (Stamm) record. The handler resolves the reader into xdevice(1), optionally through a handheld
' number the user picks, then locks the buttons and cbAK and starts a timed loop. On the first
' pass the loop sends one-shot setup commands for butler, OEM and ACM readers; on each pass it
' polls with Send_DalbeVio until a card answers or CancelRequest is set. The reply's first byte
' selects a decoder that derives the serial hexS4, a card number KNr1, a key byte fff_key and the
' type codes tagutype and tagtype. Master, programming and service cards end with a message, and
' on 0A readers they can set the object ID; other cards are found or created as Stamm rows and
' opened with Edit_Stamm, and every loop exit runs TestModeOff and restores the form.
Partial Class deviceF
    Inherits System.Windows.Forms.Form

#Region "cmdGetCard_Click"
    ''' <summary>
    ''' Three labels steer control besides Exit While: cont_butler_reader_done joins the 0A
    ''' blank-card shortcut into the result dispatch, cont_butler_reader_no_flash_prg skips to the
    ''' end of a pass so a failed page read is retried on the next poll, and
    ''' cont_acmreader_cardnr_ok leaves the loop straight for cleanup.
    ''' </summary>
    Private Sub cmdGetCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetCard.Click
        '==================================================================================
        'QUADALIN-Reader einlesen
        ' -> Einmal jede Sekunde wiederholen
        ' -> solange wiederholen bis <Cancelrequest>
        '==================================================================================
        Dim T As CONSTS.DeviceType : T.Initialize()
        Dim RTV As Boolean
        Dim Bedo As String
        ' reset_reader, butler_reader, acm_reader and reset_reader_warning are one-shot flags:
        ' each is cleared after its setup command succeeds, so that command goes out on the first
        ' pass only.
        Dim reset_reader As Boolean
        Dim reset_reader_warning As Boolean
        Dim butler_reader As Boolean
        Dim acm_reader As Boolean
        Dim acm_device As Boolean
        Dim get_butler_SerNr As Boolean
        Dim set_sernr_master As Boolean
        Dim set_progkey As Boolean
        ' Set only after a new TS number was written to a 0A card, so that a later cancel in the
        ' selection dialog can still log the change.
        Dim new_tsnr_written As Boolean
        Dim ss As String = ""
        Dim s As String = ""
        Dim msg As String = ""
        Dim ss_oid As String = ""
        Dim ss2 As String = ""
        Dim base_StammTyp As String = ""
        Dim ScNr As String = ""
        Dim txt_msg As String
        Dim xStr As String
        Dim ss4 As String
        Dim Chk_msg As String
        Dim xHandheld As Integer
        Dim xDev As Integer
        Dim fFlag As Boolean
        Dim fFlag2 As Boolean
        Dim IsOemReader As Boolean
        ' Counts the "no card" prompt for non-butler readers: the first empty reply asks
        ' OK/Cancel, the second ends the loop.
        Dim msg_first_time_butler_initialized As Boolean
        Dim reset_tagutype As Boolean
        Dim ms1 As MsgBoxResult
        ' Built from the second and fourth characters of the reader's Q reply and compared with
        ' DXD1_IDX before any polling.
        Dim card_byte As Integer
        Dim n As Integer
        Dim l As Integer
        Dim lenHr As Integer
        Dim Cs As Integer
        Dim US4 As Integer
        Dim cnt As Integer
        Dim xpagenr As Integer
        ' Key/mode byte taken from the reply; it restarts at 255 on each evaluated reply, and
        ' before Insert_Stamm_Dummy any value above 1 is forced back to 255.
        Dim fff_key As Integer
        Dim hex_c As String
        Dim hex_c_HK As String
        Dim hexS4 As String
        Dim SNr_HK As String
        Dim tagutype As String
        Dim tagtype As String
        Dim KNr1 As String
        Dim bstring_new As String
        Dim strn_found As Boolean
        Dim xMasterSnr As Integer
        Dim anzProgCards As Integer
        Dim ProgKeyFound As Boolean
        Dim max_oid As Integer
        Dim get_oid1 As String
        ' Buffer slot the "4" command writes a new TS number into: 1 for a blank card,
        ' anzProgCards + 1 when no key for the object ID exists, otherwise the per-reply reset
        ' value 0.
        Dim writebufferNr As Integer
        Dim oid_idx As Integer
        Dim xObjectId6 As String
        Dim XSNr_hex As String
        Dim KeyHex As String
        Dim yy As Integer
        Dim yValue As Integer
        Dim uSnr As String
        Dim stammCode As String
        Dim NAME_20 As String
        Dim ok_StammTyp As Boolean
        Dim mc_stamm_row_nr As Integer
        Dim mc_stamm_mandant_nr As Integer
        Dim Rsp As Boolean
        Dim index_nr As Integer
        ' Set whenever a Stamm row is linked or changed, so that one history entry is written at
        ' the end.
        Dim bond As Boolean

        ' MousePointer doubles as a busy flag: while a read runs it is non-zero, so a second click
        ' returns at once; the early exits below and the final cleanup all set it back to 0.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = FTKL_IDX
        Application.DoEvents()
        ' Reading always happens with the properties tab in front; DoEvents(False) lets the tab
        ' switch take effect before the reader is contacted.
        If TabX.TabPages(TabX.SelectedIndex).Name <> _TabX_Prop.Name Then
            TabX.SelectedTab = _TabX_Prop
            DoEvents(False)
        End If
        ' Bedo is the command letter of the regular poll: "U" by default, changed to "S" for ACM
        ' readers in the loop.
        Bedo = "U"

        'OEM5v4-AREA (deviceF)
        IsOemReader = IsTyp08Hheld
        ' Initial reader kind; for a handheld picked below, the type of the first tagged device
        ' can still switch on the OEM or ACM handling.
        acm_device = IsAcmReader

        ' Default device count in case the handheld branch is skipped without calling
        ' Get_TaggedDevices.
        xDev = 1
        ' Only access-area installations whose current device is none of the listed reader kinds
        ' ask for a handheld number; every other case uses the devices tagged for device.DeviceNr.
        If USE_AREA_ZUO And Not (deviceX.IsZuoDevice Or IsButlerReader Or IsOemDevice Or IsButDevice Or acm_device Or IsAcmDevice) Then
            ' A true fFlag from the selection skips the tagged-device lookup and ends the handler
            ' at the check after this block.
            xHandheld = Select_HandheldNr(device.DeviceTyp.Value, fFlag)
            pause(100)
            If Not fFlag Then
                ' Handheld number 0 ends the handler without reading.
                If xHandheld = 0 Then
                    MousePointer = 0
                    Exit Sub
                End If
                ' Get_TaggedDevices fills xdevice and xDev; type "08" on the first device enables
                ' the OEM card-byte warning, "31", "33" and "35" enable the ACM path.
                Call Get_TaggedDevices(xHandheld, xDev, get_butler_SerNr, fFlag2, fFlag, False)
                If xDev > 0 Then
                    Select Case xdevice(1).DeviceTyp.Value
                        Case "08" : IsOemReader = True
                        Case "31", "33", "35" : acm_device = True
                    End Select
                End If
            End If
        Else
            ' Same lookup as above, keyed directly by the form's device number.
            Call Get_TaggedDevices(device.DeviceNr, xDev, get_butler_SerNr, fFlag2, fFlag, False)
        End If

        ' Nothing has been locked yet, so resetting the cursor is the only cleanup needed here.
        If fFlag Or xDev = 0 Then
            MousePointer = 0
            Exit Sub
        End If

        ' From here on every way out passes the cleanup after the loop; CancelRequest is cleared
        ' so the still-enabled cancel control can stop the loop.
        MousePointer = DXS1_IDX
        CancelRequest = False
        Call Buttons_Enable(False, True, True) 'Buttons sperren

        'AK-Funktionen sperren
        Dim AkEnabled As Boolean = CType(cbAK, Control).Enabled
        ' The prior Enabled state of cbAK is kept in AkEnabled and restored after the loop instead
        ' of simply enabling it again.
        CType(cbAK, Control).Enabled = False

        '--------------------------------------------------
        'Hauptprogramm (Einlesen TS bzw. Adresse aufrufen)
        '--------------------------------------------------

        T = xdevice(1)
        ' reset_reader is based on IsOemDevice only; reset_reader_warning follows the possibly
        ' overridden IsOemReader.
        reset_reader = IsOemDevice
        ' Butler setup is needed both for butler readers and butler devices.
        butler_reader = IsButlerReader Or IsButDevice
        ' acm_reader merges the reader kind from the handheld lookup with IsAcmDevice; it is
        ' cleared after setup and derived again for each reply.
        acm_reader = (acm_device Or IsAcmDevice)
        reset_reader_warning = IsOemReader

        ' One pass per timer period: send pending setup commands, poll the reader, evaluate any
        ' reply, wait; only Exit While or the GoTo to cleanup leaves it.
        While True
            If CancelRequest Then Exit While
            ' Starts timer 1 for the pass; the wait loop at the end of the pass polls the same
            ' timer, so each pass lasts at least this long even when the reader answers at once.
            xTimer1(1000, 1)

            If butler_reader Then
                ' Butler setup command "2"; a failed send ends the whole read.
                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "2", -1, 2, get_butler_SerNr, ss)
                If Not RTV Then Exit While

                ' Only a butler reader with serial FFFFFFFF gets the extra raw bytes on xComm1; On
                ' Error Resume Next keeps a port error from ending the handler, and other butler
                ' devices just wait 1000.
                If IsButlerReader And T.DeviceSNr.Value = "FFFFFFFF" Then
                    pause(400)
                    On Error Resume Next
                    xComm1.Output = Chr(&H4) & Chr(&H12) & Chr(&H80) & Chr(&H96)
                    pause(40)
                    On Error GoTo 0
                Else
                    pause(1000)
                End If
                ' set_sernr_master is handed to every TestModeOff call from here on.
                butler_reader = False
                set_sernr_master = True
            End If

            If reset_reader Then
                ' OEM reset command "Q"; its reply in ss decides whether later replies are cut
                ' short.
                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "Q", -1, 2, get_butler_SerNr, ss)
                If Not RTV Then Exit While

                ' A reply starting with "V1" marks a reader whose replies are evaluated over five
                ' characters only, so the warning below applies.
                reset_tagutype = (Microsoft.VisualBasic.Left(ss, 2) = "V1")
                'OEM5v4-AREA (deviceF)
                If reset_tagutype Then
                    ' OemReadTrsMsgDone is kept outside this method, so the warning shows only
                    ' once across clicks.
                    If Not OemReadTrsMsgDone Then
                        txt_msg = xDeviceTypen(DXD1_IDX) & " - " & LG(207) & " : " & ss & vbNewLine & vbNewLine
                        ' xLG_PG = 1 selects the German text, any other value the English one.
                        If xLG_PG = 1 Then
                            txt_msg &= "ACHTUNG: Bitte nur Hitag-Transponder ohne Sonderfunktion einlesen.!" & vbNewLine
                            txt_msg &= "Ansonsten wird ein Fehler verursacht.!" & vbNewLine & vbNewLine
                            txt_msg &= "INFO: Die HR-Nummer kann auch nicht ausgelesen werden."
                        Else
                            txt_msg &= "ATTENTION: Please read in only Hitag transponder without special function!" & vbNewLine
                            txt_msg &= "Otherwise, this will cause malfunction.!" & vbNewLine & vbNewLine
                            txt_msg &= "INFO: Reading in <HR-Number>, also not possible."
                        End If
                        MsgBox1(txt_msg, MsgBoxStyle.Exclamation, "")
                        OemReadTrsMsgDone = True
                    End If
                End If
                reset_reader = False
            End If

            If acm_reader Then
                ' ACM readers poll with "S" for the rest of this click; this setup send passes 0
                ' where the others pass -1.
                Bedo = "S"
                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, Bedo, 0, 2, get_butler_SerNr, ss)
                If Not RTV Then Exit While
                acm_reader = False
            End If

            If reset_reader_warning Then
                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "Q", -1, 2, get_butler_SerNr, ss)
                If Not RTV Then Exit While

                ' Characters 2 and 4 of the Q reply form card_byte; a value below DXD1_IDX shows
                ' LG(1070)/LG(1262) and stops before any card is polled.
                card_byte = valB(Mid(ss, 2, 1) & Mid(ss, 4, 1))
                If card_byte < DXD1_IDX Then
                    xStr = using2S(LG(1070), "2", "1")
                    xStr &= vbNewLine & LG(1262)
                    MsgBox1(xStr, MsgBoxStyle.Exclamation, "")
                    Exit While
                End If
                reset_reader_warning = False
            End If

            ' Regular poll; the reply goes into s and is evaluated below.
            RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, Bedo, 0, 0, get_butler_SerNr, s)
            ' CancelRequest is checked again after the send, so a cancel pressed during the call
            ' ends the loop before the reply is evaluated.
            If CancelRequest Or Not RTV Then Exit While

            '------------------------------------------------
            'Auswertung der empfangenen Reader-Information:
            '------------------------------------------------
            '
            'xxxxxxx = Fehlernummer (z.B. reader offline)
            'xxxyyyy = Reader-Information (z.B. 158000206022437 = S/N)
            '
            'noch keine Antwort-Information vorhanden
            '
            If s = "" Or s = "<NODATA>" Or Len(s) = 4 Then
                ' Butler readers beep on every empty pass and keep polling without limit.
                If IsButlerReader Or IsButDevice Then
                    BeepZ()
                Else
                    If msg_first_time_butler_initialized Then
                        xStr = LG(1387)
                        MsgBox1(xStr, MsgBoxStyle.Information, "")
                        ' Second empty reply for a non-butler reader: message LG(1387) and end.
                        Exit While

                    Else
                        xStr = LG(1386)
                        ms1 = MsgBox1(xStr, MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "")
                        ' Cancel on the first prompt ends the read; OK keeps polling for one more
                        ' empty reply at most.
                        If ms1 = MsgBoxResult.Cancel Then Exit While
                        msg_first_time_butler_initialized = True
                    End If
                End If

            Else

                'AcmReader - Antwortinformation ist im Hex-2-String-Format,
                'muss erst umgewandelt werden.
                acm_reader = (acm_device Or IsAcmDevice)
                If acm_reader Then
                    ' ACM replies carry four leading characters and then hex text; from character
                    ' 5 on the text is turned back into a byte string so the same offsets apply as
                    ' for other readers.
                    s = Mid(s, 5)
                    s = Hex2StringToString(s)
                End If

                ' Per-reply state is reset so nothing from an earlier pass leaks in; tagtype
                ' "null" means no value is written to ST_I1 later.
                tagutype = ""
                KNr1 = ""
                bond = False
                tagtype = "null"
                writebufferNr = 0
                oid_idx = 0
                ' n is the reply length in characters; all positions below are 1-based Mid offsets
                ' into s.
                n = Len(s)
                fff_key = 255
                xpagenr = 0

                '-------------------------------------------------------------------
                'Transpondernummer prüfen (5 stellig) - HHHHK (H=Hexzeichen, K=CS)
                'Achtung: Schließanlage, Anmeldung, Transponder-Typ
                '         und Malfunction Cardtype sind noch nicht hier...
                '-------------------------------------------------------------------
                '
                If n >= 5 Then
                    'Typ OemReader -> prüfen ob card_byte aus Reader
                    If IsOemDevice Then
                        ' For an OEM device whose Q reply started with "V1", n is set to 5, so
                        ' every length test below sees only the code byte and the four serial
                        ' bytes.
                        If reset_tagutype Then n = 5
                    End If

                    ' The first character is the card-class code as two hex digits; the quoted
                    ' form hex_c_HK is what Get_StammInfo and the insert routines receive.
                    hex_c = hex0(Asc(Mid(s, 1, 1)), 2)
                    hex_c_HK = "'" & hex_c & "'"

                    hexS4 = ""
                    ' Characters 2 to 5 make the eight-digit serial hexS4, e.g. bytes &H12 &H34
                    ' &H56 &H78 give "12345678".
                    For l = 2 To 5
                        hexS4 = hexS4 & hex0(Asc(Mid(s, l, 1)), 2)
                    Next

                    ' SNr_HK is the serial as passed to the Stamm routines; branches below may
                    ' swap it for a key value or "null".
                    SNr_HK = AddHk(hexS4)

                    ' Dispatch on the class code; any code not listed shows an error with code and
                    ' serial and ends the read.
                    Select Case hex_c
                        Case "00"
                            'Transpondernummer+CS gefunden - (ACM-Reader - Adresse aufrufen)
                            If acm_reader And n = 6 Then
                                ' A six-character ACM reply carries the key byte as its sixth
                                ' character; the card number must then be read separately.
                                fff_key = Asc(Mid(s, 6, 1))
                                xpagenr = 5
                                bstring_new = ""
                                ' Page 5 of the card is requested with "Y"; its hex reply becomes
                                ' the stamm number via Build_DOM_LfdNr.
                                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "Y", xpagenr, 2, get_butler_SerNr, bstring_new)
                                If Not RTV Then Exit While

                                ' cnt counts consecutive "<NODATA>" page reads across passes:
                                ' counts 1 to 4 jump to the end of the pass and poll again, the
                                ' fifth gives up with fff_key 255 and no card number.
                                If bstring_new = "<NODATA>" Then
                                    incrI(cnt, 1)
                                    If cnt > 4 Then
                                        If DO_DEBUGMODE Then MsgBox1("Error reading Hitag-2 transponder page: 5.!", MsgBoxStyle.Exclamation, "DEBUG")
                                        fff_key = &HFF
                                    Else
                                        GoTo cont_butler_reader_no_flash_prg
                                    End If
                                End If
                                ' Reached only after a page was read or retries were exhausted, so
                                ' the counter starts fresh for the next card.
                                cnt = 0
                                If bstring_new <> "<NODATA>" Then
                                    KNr1 = Build_DOM_LfdNr(bstring_new)
                                End If
                            End If

                            ' Full-length reply: checksum is the low byte of the sum of bytes 6 to
                            ' 8 and must equal byte 9, e.g. &H80 + &H90 + &HA0 = &H1B0 gives &HB0;
                            ' only a match takes byte 8 as fff_key.
                            If n = DXS1_IDX Then
                                Cs = 0
                                For lenHr = 6 To 8 Step 1
                                    Cs = Cs + Asc(Mid$(s, lenHr, 1))
                                Next
                                Cs = Cs And &HFF
                                If Cs = Asc(Mid$(s, 9, 1)) Then fff_key = Asc(Mid$(s, 8, 1))

                                ' Four "U" at MTRA_IDX mark an unset stamm number; otherwise the
                                ' bytes from MTRA_IDX through DXS1_IDX are hex-encoded and passed
                                ' to Build_DOM_LfdNr.
                                If Mid$(s, MTRA_IDX, 4) <> "UUUU" Then
                                    'Stammnummer nur auswerten, wenn überhaupt gesetzt
                                    bstring_new = ""
                                    For lenHr = MTRA_IDX To DXS1_IDX Step 1
                                        bstring_new = bstring_new & hex0(Asc(Mid$(s, lenHr, 1)), 2)
                                    Next
                                    KNr1 = Build_DOM_LfdNr(bstring_new)
                                End If
                            End If

                        Case "01"

                            'Transpondernummer+CS gefunden - (ACM-Reader - Adresse aufrufen)
                            If acm_reader And n = 6 Then
                                ' As for "00", the sixth character of a short ACM reply is the key
                                ' byte; the data pages are then read with "L8".
                                fff_key = Asc(Mid(s, 6, 1))

                                xpagenr = 8
                                bstring_new = ""

                                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "L8", xpagenr, 2, get_butler_SerNr, bstring_new)
                                If Not RTV Then Exit While

                                If bstring_new = "<NODATA>" Then
                                    incrI(cnt, 1)
                                    If cnt > 4 Then
                                        If DO_DEBUGMODE Then MsgBox1("Error reading Hitag transponder pages: 32-35.!", MsgBoxStyle.Exclamation, "DEBUG")
                                        ' After five failed reads a fixed 16-digit hex value
                                        ' stands in for the page data and fff_key becomes 255, so
                                        ' evaluation can continue.
                                        bstring_new = "575F4F4B55555555"
                                        fff_key = &HFF
                                    Else
                                        GoTo cont_butler_reader_no_flash_prg
                                    End If
                                End If
                                cnt = 0
                                ' The first five characters of the reply are kept and the first 16
                                ' hex digits of the page data are decoded and appended, so the
                                ' full-length branch below evaluates this reply the same way as a
                                ' direct one.
                                s = Mid(s, 1, 5) & Hex2StringToString(Mid(bstring_new, 1, 16))
                                n = Len(s)
                            End If

                            If n = DXS1_IDX Then
                                Cs = 0
                                For lenHr = 6 To 8 Step 1
                                    Cs = Cs + Asc(Mid$(s, lenHr, 1))
                                Next
                                Cs = Cs And &HFF
                                ' Type bytes are only trusted when the checksum over bytes 6 to 8
                                ' matches byte 9.
                                If Cs = Asc(Mid$(s, 9, 1)) Then

                                    tagutype = hex0(Asc(Mid$(s, 6, 1)), 2)

                                    ' Byte 6 "04" is combined with byte 7, e.g. 04 and 01 give
                                    ' "0401"; "05" becomes "RF"; "07" becomes "EE" only when bytes
                                    ' 7 and 8 are "G" and "P", otherwise it is cleared.
                                    Select Case tagutype
                                        Case "04"
                                            US4 = Asc(Mid$(s, 7, 1))
                                            tagutype = tagutype & hex0(US4, 2)
                                        Case "05"
                                            tagutype = "RF"
                                        Case "07"
                                            If Mid$(s, 7, 1) <> "G" OrElse Mid$(s, 8, 1) <> "P" Then
                                                tagutype = ""
                                            Else
                                                tagutype = "EE"
                                            End If
                                    End Select

                                    ' Only "0401" and "0402" set a tagtype for ST_I1; the "0401"
                                    ' value depends on USE_FBSQL, and every other tagutype leaves
                                    ' tagtype "null".
                                    Select Case tagutype
                                        Case "0401"
                                            If USE_FBSQL Then
                                                tagtype = valHexStrI("81000000")
                                            Else
                                                tagtype = valHexStrI("80000000")
                                            End If
                                        Case "0402"
                                            tagtype = valHexStrI("40000000")
                                    End Select
                                End If

                                ' Same stamm-number rule as for class "00": skipped when MTRA_IDX
                                ' holds four "U".
                                If Mid$(s, MTRA_IDX, 4) <> "UUUU" Then
                                    'Stammnummer nur auswerten, wenn überhaupt gesetzt
                                    bstring_new = ""
                                    For lenHr = MTRA_IDX To DXS1_IDX Step 1
                                        bstring_new = bstring_new & hex0(Asc(Mid$(s, lenHr, 1)), 2)
                                    Next
                                    KNr1 = Build_DOM_LfdNr(bstring_new)
                                End If
                            End If


                        Case "0C" 'newer Schließzylinder 2.Gen.
                            'Transpondernummer+CS gefunden - (ACM-Reader - Adresse aufrufen)
                            If acm_reader And n = 6 Then
                                fff_key = Asc(Mid(s, 6, 1))
                                xpagenr = 8
                                bstring_new = ""
                                ' Class "0C" reads with "Y" and this page number; unlike "00" and
                                ' "01" a "<NODATA>" reply is not retried.
                                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "Y", xpagenr, 2, get_butler_SerNr, bstring_new)
                                If Not RTV Then Exit While

                                If bstring_new = "<NODATA>" Then
                                    ' A failed page read only forces fff_key to 255 and leaves
                                    ' KNr1 empty.
                                    If fff_key <> &HFF Then
                                        fff_key = &HFF
                                    End If
                                Else
                                    KNr1 = Build_DOM_LfdNr(bstring_new)
                                End If
                            End If

                            ' For class "0C" the stamm number is always decoded, without the
                            ' "UUUU" check used by "00" and "01".
                            If n = DXS1_IDX Then 'Transpondernummer+CS gefunden - ACM/OemReader
                                Cs = 0
                                For lenHr = 6 To 8 Step 1
                                    Cs = Cs + Asc(Mid$(s, lenHr, 1))
                                Next
                                Cs = Cs And &HFF
                                ' fff_key comes from byte 8 only when the checksum matches;
                                ' otherwise it keeps the key byte already set.
                                If Cs = Asc(Mid$(s, 9, 1)) Then
                                    fff_key = Asc(Mid$(s, 8, 1))
                                End If

                                'Stammnummer auswerten
                                bstring_new = ""
                                For lenHr = MTRA_IDX To DXS1_IDX Step 1
                                    bstring_new = bstring_new & hex0(Asc(Mid$(s, lenHr, 1)), 2)
                                Next
                                KNr1 = Build_DOM_LfdNr(bstring_new)
                            End If


                        Case "02", "03" 'Programmierkarte, Master-Karte
                            ' The card number is the last four hex digits of hexS4 run through
                            ' valHexStrI, e.g. "0000002A" passes "002A".
                            KNr1 = valHexStrI(Mid(hexS4, 5, 4))
                            'QuadaLin PTG-Cardnumber - prüfen auf "0000xxxx",
                            'in hex/dez-umwandeln
                            'wenn nicht der Fall, dann Fehlermeldung bringen.....
                            '------------------------------------------------------------------
                            If XXX_PTG_DEVICES Then
                                ' With XXX_PTG_DEVICES the first four digits must equal
                                ' PTG_CUSTOM_DATA and the number must lie in 1..Max_Ptg_CardNr;
                                ' anything else is refused with the code and serial shown.
                                strn_found = (Mid(hexS4, 1, 4) = PTG_CUSTOM_DATA)
                                If strn_found Then
                                    xMasterSnr = valI(KNr1)
                                    If xMasterSnr < 1 OrElse xMasterSnr > DC.dalbevio.Max_Ptg_CardNr Then
                                        strn_found = False
                                    End If
                                End If
                                If Not strn_found Then
                                    msg = LG(523) & " "
                                    msg &= using2S("<Deister '#.#'>", hex_c, hexS4)
                                    MsgBox1(using1S(LG(164), msg), MsgBoxStyle.Exclamation, "")
                                    Exit While
                                End If
                            End If
                            '------------------------------------------------------------------

                        Case "0A" 'ButlerReader (Iris V1 <-> Iris V2)
                            ' A 0A reply is one code byte, seven-byte records and one trailing
                            ' type byte, so its length must be 2 + 7k: n = 9 is one record, n = 16
                            ' two; any other length shows LG(751), runs TestModeOff and stops.
                            If (n - 2) Mod 7 <> 0 Then
                                'OEM5v4-AREA-Anfang (deviceF)
                                msg = LG(751) 'Fehler beim Einlesen der Karte....
                                If UserIsDBA Then msg &= vbNewLine & "(" & StringToHex2x(s, False) & ")"
                                Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                                'OEM5v4-AREA-Ende (deviceF)
                                Exit While
                            End If

                            ' The last character is the card type: "01" means unreadable type
                            ' info, "03" and "04" are mapped to "0401"/"0402" with a tagtype, "02"
                            ' and "F2" stay, any other becomes "FF"; this value decides below
                            ' between message path and Stamm path.
                            tagutype = hex0(Asc(Mid$(s, n, 1)), 2)
                            Select Case tagutype
                                Case "01"
                                    msg = "Get <transponder type> information failed.!" & vbNewLine
                                    msg &= "Maybe, that this transponder is not correct initialized."
                                    msg &= vbNewLine & vbNewLine & "(" & StringToHex2x(s, False) & ")"
                                    Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                    MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                                    Exit While
                                Case "02" 'masterkarte
                                Case "03" 'progkarte
                                    If USE_FBSQL Then
                                        tagtype = valHexStrI("81000000")
                                    Else
                                        tagtype = valHexStrI("80000000")
                                    End If
                                    tagutype = "0401"
                                Case "04" 'einwegkarte
                                    tagtype = valHexStrI("40000000")
                                    tagutype = "0402"
                                Case "F2" 'master
                                Case Else 'undefined
                                    tagutype = "FF"
                            End Select


                            'wenn eine leere Prog.Karte gelesen wird, dann den
                            'alten vorhandenen Programmierschlüssel schreiben.
                            If n = 9 And hexS4 = "FFFFFFFF" Then
                                SNr_HK = "null"
                                anzProgCards = 0
                                ss_oid = StringS("F", 6)
                                writebufferNr = 1
                                If tagutype = "02" Or tagutype = "F2" Then
                                    msg = "Get <master transponder serial number> failed.!" & vbNewLine
                                    msg &= "Maybe, that this transponder is not correct initialized."
                                    msg &= vbNewLine & vbNewLine & "(" & StringToHex2x(s, False) & ")"
                                    Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                    MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                                    Exit While
                                Else
                                    ' The record scan is skipped; the blank card goes straight to
                                    ' the result dispatch with ss_oid all F.
                                    GoTo cont_butler_reader_done
                                End If
                            End If

                            '-----------------------------------------------------------------------
                            'get_OemProgramByte - Daten bzw. Schlüssel aus der Karte auslesen
                            '-----------------------------------------------------------------------
                            anzProgCards = (n - 2) \ 7
                            ProgKeyFound = False

                            ' Record l holds the key in bytes (l-1)*7+2 to +5 and the object ID in
                            ' bytes (l-1)*7+6 to +8: l = 1 uses 2-5 and 6-8, l = 2 uses 9-12 and
                            ' 13-15.
                            For l = 1 To anzProgCards
                                ss_oid = hex0(Asc(Mid(s, (l - 1) * 7 + 6, 1)), 2) & _
                                         hex0(Asc(Mid(s, (l - 1) * 7 + 7, 1)), 2) & _
                                         hex0(Asc(Mid(s, (l - 1) * 7 + 8, 1)), 2)

                                ' Only records carrying the configured OBJECT_ID6 are examined;
                                ' oid_idx marks the record for the debug listing.
                                If ss_oid = OBJECT_ID6 Then
                                    oid_idx = l

                                    get_oid1 = hex0(Asc(Mid(s, (l - 1) * 7 + 2, 1)), 2) & _
                                               hex0(Asc(Mid(s, (l - 1) * 7 + 3, 1)), 2) & _
                                               hex0(Asc(Mid(s, (l - 1) * 7 + 4, 1)), 2) & _
                                               hex0(Asc(Mid(s, (l - 1) * 7 + 5, 1)), 2)

                                    max_oid = 0
                                    ' A usable key starts with "0000" and its last four digits
                                    ' give a value from 0 to 31999.
                                    ProgKeyFound = (Mid(get_oid1, 1, 4) = "0000")
                                    If ProgKeyFound Then
                                        max_oid = valHexStrI(Mid(get_oid1, 5, 4))
                                        ProgKeyFound = (max_oid >= 0) And (max_oid <= 31999)
                                    End If

                                    If ProgKeyFound Then
                                        ' The matching key replaces the card serial, so the Stamm
                                        ' lookup below is done by key, not by card serial.
                                        hexS4 = get_oid1
                                        SNr_HK = AddHk(hexS4)
                                        Exit For
                                    End If

                                    ' "0000FFFF" marks an empty slot for this object ID; it is not
                                    ' counted, e.g. three records with one empty slot leave
                                    ' anzProgCards at 2.
                                    If get_oid1 = "0000FFFF" Then
                                        SNr_HK = "null"
                                        anzProgCards -= 1
                                    Else
                                        msg = LG(751) 'Fehler beim Einlesen der Karte....
                                        If UserIsDBA Then msg &= vbNewLine & "(" & StringToHex2x(s, False) & ")"
                                        Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                        MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                                        ' Any other value in a matching record is an error; the
                                        ' jump leaves the loop directly, and cleanup calls
                                        ' TestModeOff a second time.
                                        GoTo cont_acmreader_cardnr_ok
                                    End If
                                End If
                            Next

                            ' The object ID is configured but no key for it was found: master
                            ' cards keep no serial, other cards get the next buffer slot
                            ' anzProgCards + 1 for a new TS number.
                            If ButIdProgOk And Not ProgKeyFound Then
                                If tagutype = "02" Or tagutype = "F2" Then
                                    SNr_HK = "null"

                                Else
                                    SNr_HK = "null"
                                    l = anzProgCards + 1
                                    writebufferNr = l
                                    ' Slots above MTRA_IDX cannot be written, so the read is
                                    ' aborted with LG(298).
                                    If l > MTRA_IDX Then
                                        msg = LG(298) & vbNewLine
                                        msg &= "(Impossible to write more than 10 Object-IDs.!)"
                                        If UserIsDBA Then msg &= vbNewLine & "(" & StringToHex2x(s, False) & ")"
                                        Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                        MsgBox1(msg, MsgBoxStyle.Exclamation, "") 'Aktion abgebrochen
                                        Exit While
                                    End If
                                End If
                            End If


                        ' Classes "2A" and "2B" need no decoding here; tagutype stays empty, so
                        ' they go to the Stamm lookup with the serial from characters 2 to 5.
                        Case "2A" 'DOM-Daten vorhanden - (Hex-Str.+CS) + DESFire-Kartennummer
                        Case "2B" 'WAP-Daten vorhanden - (Hex-Str.+CS) + DESFire-Kartennummer
                        Case Else
                            msg = LG(562) & ": " & Chr(34) & hex_c & Chr(34) & " "
                            msg &= "(" & LG(290) & ": " & Chr(34) & hexS4 & Chr(34) & ")"
                            Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                            MsgBox1(using1S(LG(164), msg), MsgBoxStyle.Exclamation, "") 'Aktion abgebrochen
                            Exit While
                    End Select


' Target of the 0A blank-card shortcut; from here on only tagutype and hex_c decide the path.
cont_butler_reader_done:

                    Select Case tagutype
                        ' These card kinds are never linked to a Stamm row: each ends the loop
                        ' with a message, while four-character codes such as "0401" and "0402",
                        ' "FF" and an empty tagutype go to Case Else.
                        Case "02", "03", "04", "05", "06", "07", "F2", "RF", "EE"
                            'Transpondernummer+CS gefunden - OemReader

                            Select Case tagutype
                                Case "02", "F2" : msg = MASTER_CARD
                                Case "03" : msg = PROG_CARD
                                Case "06" : msg = "Test Card (ACM, Protector, Guardian)>"
                                Case "RF" : msg = "<RF Online Card>"
                                Case "EE" : msg = "<Protector EE Service Card>"
                            End Select

                            ' Administrators also see the raw code and serial in the message.
                            If UserIsDBA Then
                                msg = msg & " " & hex_c & "." & hexS4
                            End If

                            'OEM5v4-AREA-Anfang (deviceF)
                            If hex_c = "0A" Then 'OEM5-Daten vorhanden - (5 Hex-Zeichen S/N.) + ...
                                msg &= vbNewLine
                                If Not ButIdProgOk Then
                                    ' With no object ID configured yet, the ID of the record where
                                    ' the scan stopped becomes the candidate, so the equality test
                                    ' below always passes and that ID is adopted.
                                    xObjectId6 = ss_oid
                                Else
                                    xObjectId6 = OBJECT_ID6
                                End If
                                If ss_oid = xObjectId6 Then 'OEM5v4-Anfang (deviceF)
                                    If IsButDevice Then
                                        'Secret-Key-(Programm-Schlüssel) aus Prog/Master-Karte auslesen
                                        DC.dalbevio.Set_EpromAddr(6, 136)
                                        ' Butler devices are asked for EEPROM data with "C" after
                                        ' the address is set, to compare the device's object ID
                                        ' and key with the card.
                                        RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "C", -1, 2, get_butler_SerNr, ss2)
                                        If Not RTV Then Exit While

                                        'Secret-Key-Nummer und -TS(-SNr.) aus EEPROM-Werten bauen
                                        XSNr_hex = Mid(ss2, 5, 2) & Mid(ss2, 3, 2) & Mid(ss2, 1, 2)
                                        ' XSNr_hex takes the first three hex pairs of ss2 in
                                        ' reverse order, e.g. "563412" gives "123456"; KeyHex is
                                        ' "0000" followed by the pairs at FTKL_IDX and 9.
                                        KeyHex = StringS("0", 4) & Mid(ss2, FTKL_IDX, 2) & Mid(ss2, 9, 2)

                                        If ButIdProgOk Then
                                            ' A device still holding no object ID (six F) while
                                            ' one is configured sets set_progkey; TestModeOff
                                            ' after the loop receives it.
                                            If XSNr_hex = StringS("F", 6) Then
                                                set_progkey = True
                                                Exit While
                                            End If
                                        End If

                                        ' The device belongs to another object ID than the card:
                                        ' message with both IDs and stop.
                                        If XSNr_hex <> xObjectId6 Then
                                            msg = msg & Format2(LG(1250), xObjectId6) & vbNewLine & vbNewLine
                                            msg &= "<" & T.DeviceDesc & ">" & vbNewLine
                                            msg &= using1S(LG(772), Format2(LG(1250), XSNr_hex))
                                            MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                                            Exit While
                                        End If


                                        ' When the keys differ, a card key lower than the device
                                        ' key sets set_progkey; otherwise the device's key is
                                        ' shown and the read stops.
                                        If KeyHex <> hexS4 Then
                                            yy = valHexStrI(hexS4)
                                            yValue = valHexStrI(KeyHex)
                                            If yy < yValue Then
                                                set_progkey = True
                                                Exit While
                                            Else
                                                msg = msg & vbNewLine & "<" & T.DeviceDesc & ">" & vbNewLine
                                                msg &= using1S(LG(772), Format2(LG(1236), KeyHex))
                                                MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                                                Exit While
                                            End If
                                        End If
                                    End If

                                    ' ss2 is reused as display text for the object ID.
                                    ss2 = LG(1236) & ": " & AddHk(ss_oid)

                                    If ButIdProgOk Then
                                        msg &= using1S(LG(1255), ss2) & vbNewLine & vbNewLine
                                        msg &= LG(1258)
                                    Else
                                        ' The object ID is stored with Write_VarConfig under "I7"
                                        ' first; only when that succeeds are OBJECT_ID6 and
                                        ' ButIdProgOk set for the rest of the session.
                                        If Not Write_VarConfig("I7", xObjectId6, True) Then Exit While
                                        msg &= using1S(LG(1251), ss2) & vbNewLine & vbNewLine
                                        msg &= LG(1257)
                                        OBJECT_ID6 = xObjectId6
                                        ButIdProgOk = True
                                    End If
                                    ' Every device except type "0E" also shows LG(1252).
                                    If T.DeviceTyp.Value <> "0E" Then
                                        MsgBox1(LG(1252), MsgBoxStyle.Information, "")
                                    End If
                                    ' TestModeOff runs before the final message, so the reader
                                    ' leaves its current mode while the user reads it.
                                    Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                    MsgBox1(msg, MsgBoxStyle.Information, "")
                                Else
                                    ss2 = LG(1236) & ": " & AddHk(ss_oid)
                                    ' The card's object ID differs from the configured one: both
                                    ' are shown as a critical message.
                                    msg &= using2S(LG(1256), ss2, AddHk(OBJECT_ID6))
                                    Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                    MsgBoxDbg(msg, MsgBoxStyle.Critical, "")
                                End If
                                ' Clearing msg skips the generic abort message below for 0A cards;
                                ' the loop ends either way.
                                msg = ""
                            End If

                            If msg <> "" Then
                                Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                MsgBox1(using1S(LG(164), msg), MsgBoxStyle.Exclamation, "") 'Aktion abgebrochen
                                Exit While
                            End If
                            'OEM5v4-AREA-Ende (deviceF)
                            Exit While

                        Case Else

                            '-----------------------------------------------------------------------
                            'wenn es eine Master- oder Prog.Card ist, dann S/N. des Readers auslesen
                            'und in die Info-mit reinpacken.....
                            '-----------------------------------------------------------------------
                            'OEM5v4-AREA-Anfang (deviceF)
                            If hex_c = "0A" Then 'OEM5-Daten vorhanden - (5 Hex-Zeichen S/N.) + ...
                                ' 0A cards that go to the Stamm path ask the reader for its serial
                                ' with "3"; a five-character reply is hex-formatted and pieced
                                ' together into KNr1, any other length leaves KNr1 empty.
                                RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, "3", -1, 2, get_butler_SerNr, ss2)
                                If Not RTV Then Exit While
                                If Len(ss2) = 5 Then
                                    uSnr = StringToHex2x(ss2, False)
                                    KNr1 = Mid(uSnr, 1, 2) & Mid(uSnr, 4, 3) & Mid(uSnr, 7, 4)
                                Else : KNr1 = ""
                                End If
                            End If

                            '-----------------------------------------------------------------------
                            'den Transponder in der Stammdatei suchen.....
                            '----------------------------------------------------------------------
                            If Get_StammInfo("", hex_c_HK, SNr_HK, mc_stamm_row_nr, base_StammTyp, ScNr, msg, ok_StammTyp, mc_stamm_mandant_nr) Then
                                stammCode = hex_c & "." & hexS4
                                ' The card name is only needed for the mandant messages below.
                                NAME_20 = Get_KartenName20(mc_stamm_row_nr)

                                Select Case hex_c
                                    Case "00", "01", "0C"
                                        ' Classes "00", "01" and "0C" update the transponder mode
                                        ' with fff_key; a failed update stops the read.
                                        If Not CheckAndUpdateTrspMode(mc_stamm_row_nr, hex_c, fff_key) Then Exit While
                                    Case "0A"
                                        ' For 0A the secret key goes to the device both for known
                                        ' and for new cards.
                                        Call DC.Write_SecretKey(T, get_butler_SerNr) 'secret key
                                End Select

                                If MANDANTEN_VERSION Then
                                    If Not ShowMandant Then 'wenn der Mandanten ne'd selektiert ist
                                        If mc_stamm_mandant_nr <> mandant.MandantNr Then 'ist der MandantenNr.  vom User verschieden, dann nachfragen..
                                            ' A card owned by mandant 0 can be taken over:
                                            ' Check_MandantenStamm decides whether it is free; a
                                            ' free card only shows LG(1106), otherwise the user
                                            ' must answer Yes before Insert_MandantenStamm moves
                                            ' it.
                                            If mc_stamm_mandant_nr = 0 Then
                                                RTV = Check_MandantenStamm(mc_stamm_row_nr, mc_stamm_mandant_nr, mandant.MandantNr, fFlag)
                                                If fFlag Then Exit While
                                                If RTV Then 'Stamm ist bereits frei.....
                                                    txt_msg = using2S(LG(1106), stammCode, NAME_20)
                                                    MsgBox1(txt_msg, MsgBoxStyle.Information, "")
                                                Else
                                                    txt_msg = using2S(LG(1106), stammCode, NAME_20)
                                                    txt_msg = txt_msg & vbNewLine & LG(885)
                                                    If MsgBox1(txt_msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then Exit While
                                                    If Not Insert_MandantenStamm(mc_stamm_row_nr, mandant.MandantNr, True, Rsp, True) Then Exit While 'der Stamm wird frei und in neue Mandant geschrieben....
                                                End If
                                            Else
                                                ' A card owned by another, non-zero mandant is
                                                ' refused; the user must select that mandant first.
                                                txt_msg = using2S(LG(304), stammCode, NAME_20)
                                                txt_msg = txt_msg & vbNewLine & LG(558)
                                                MsgBox1(txt_msg, MsgBoxStyle.Exclamation, "")
                                                Exit While 'richtigen Mandanten wählen....
                                            End If
                                        End If
                                    End If
                                End If

                            Else
                                If hex_c = "0A" Then 'OEM5v4-AREA (deviceF)
                                    If Not ButIdProgOk Then
                                        ' An unknown 0A card cannot be registered before a master
                                        ' card has set the object ID.
                                        msg = LG(1254)
                                        MsgBox1(msg, MsgBoxStyle.Information, "")
                                        Exit While
                                    End If
                                End If


                                'falls die TS-Dummy noch nicht vergeben ist
                                If hex_c = "0A" And SNr_HK = "null" Then 'ist Neue Transportsicherung zu vergeben......
                                    'Dieses Stammfile mit der nächsten freien TS-Dummy-Nr. versorgen
                                    hexS4 = Get_NextFreeButlerTSNr(fFlag)
                                    ' The next free TS number comes from Get_NextFreeButlerTSNr;
                                    ' an error flag or empty result stops before anything is
                                    ' written to the card.
                                    If fFlag Or hexS4 = "" Then Exit While
                                    SNr_HK = AddHk(hexS4)
                                    'Transportsicherung beim Reader zuweisen
                                    'die OBJECT-ID der Zylindergruppe hier mit reinpacken
                                    ss = Mid(hexS4, 5, 4) & OBJECT_ID6
                                    ' The write buffer is the last four digits of the new number
                                    ' followed by OBJECT_ID6, e.g. "00001234" gives "1234" &
                                    ' OBJECT_ID6.
                                    DC.dalbevio.Set_EpromHexBuf(ss)

                                    DC.dalbevio.Set_EpromAddr(5, &HFFFF)
                                    ' Command "4" writes the buffer into slot writebufferNr of the
                                    ' card, after the EEPROM address has been set.
                                    RTV = Send_DalbeVio(T.IP_Adresse, T.IP_Port, T.DeviceTyp.Value, T.DeviceSNr.Value, T.DeviceDesc, _
                                                    "4", writebufferNr, 2, get_butler_SerNr, ss)
                                    If Not RTV Then Exit While
                                    ' From here on the card has already changed, so a later cancel
                                    ' is logged.
                                    new_tsnr_written = True
                                End If

                                If hex_c = "0A" Then 'OEM5v4-AREA (deviceF)
                                    Call DC.Write_SecretKey(T, get_butler_SerNr) 'secret key
                                End If


                                ' Debug listing of all records: xpagenr serves as record offset
                                ' starting at 2 with step 7, so record 1 shows bytes 6-8 as object
                                ' ID and bytes 4-5 as ID, and "(x)" marks the record found in the
                                ' scan.
                                If hex_c = "0A" And DO_DEBUGMODE Then
                                    If anzProgCards <> 0 Then
                                        xpagenr = 2
                                        ss = "OBJECT-ID" & Space(4) & "IDG-ID" & vbNewLine
                                        ss = ss & StringS("-", DXS1_IDX) & Space(4) & StringS("-", DXS1_IDX) & Space(16)
                                        For l = 1 To anzProgCards
                                            ss2 = StringToHex2x(Mid(s, xpagenr + 4, 3), False) & Space(MTRA_IDX) & StringToHex2x(Mid(s, xpagenr + 2, 2), False)
                                            ss = ss & vbNewLine & ss2
                                            If l = oid_idx Then ss = ss & "   (x)"
                                            incrI(xpagenr, 7)
                                        Next
                                        MsgBox1(ss, MsgBoxStyle.Information, "")
                                    End If
                                End If

                                'OEM5v4-AREA-Ende (deviceF)
                                Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                                ' TestModeOff runs before the type lookup and selection, and its
                                ' failure ends the read.
                                If Not RTV Then Exit While

                                '-----------------------------------------------------------------------
                                'die Chipkarte im Bestand der Transpondertypen suchen, wenn nicht dann
                                'als "<Undefinierter Chip-Typ xxxx> einfügen.....
                                '----------------------------------------------------------------------
                                'KNr wird hier als TypenBezeichnung in Tabelle Ttyp eingetragen
                                Get_TTyp_Undefiniert(hex_c, hexS4, KNr1)

                                '-----------------------------------------------------------------------
                                'neue Einträge: Die TS wurde in der Transpondertabelle nicht gefunden..
                                '----------------------------------------------------------------------
                                ss = selectF.Tag
                                ' selectF.Tag "cancel" means the user did not pick a target; for
                                ' 0A cards with a freshly written TS number a history entry
                                ' records the change before the loop ends.
                                If ss = "cancel" Then
                                    If hex_c = "0A" Then 'OEM5v4-AREA (deviceF)
                                        If new_tsnr_written Then 'für Logbuch-Eintrag
                                            txt_msg = hex_c & "." & hexS4 & " " & CheckSql(LG(719), True)
                                            Write_StammHistory(hex_c & hexS4, KNr1, txt_msg, "", 0, "00", 0, bediener, mandant.MandantNr, True)
                                        End If
                                    End If
                                    Exit While
                                End If

                                'Daten aus der Datei selectF holen...
                                With selectF.lvSelect
                                    ' The selected item's Name encodes the target: characters 3-5
                                    ' are the mandant, 7-8 the StammTyp, and from MTRA_IDX on the
                                    ' row number, where 0 asks for a new dummy Stamm.
                                    mc_stamm_mandant_nr = valI(Mid(.SelectedItem.Name, 3, 3))
                                    base_StammTyp = Mid(.SelectedItem.Name, 7, 2)
                                    mc_stamm_row_nr = valI(Mid(.SelectedItem.Name, MTRA_IDX))
                                End With

                                If mc_stamm_row_nr = 0 Then 'TS-Card ist noch nicht vergeben
                                    ' Only key values 0 and 1 are stored as they are; e.g. 2
                                    ' becomes 255.
                                    If fff_key > 1 Then fff_key = &HFF
                                    If Not Insert_Stamm_Dummy(fff_key, base_StammTyp, hex_c_HK, SNr_HK, "", "", "", "", "", KNr1, _
                                                    bediener, Get_MandantNr_cb(cbMandant), mc_stamm_row_nr, True) Then Exit While
                                    ' hexS4 is refreshed from SNr_HK without its first character,
                                    ' so the later messages use the serial as stored.
                                    hexS4 = Mid(SNr_HK, 2, 8)
                                Else

                                    'Indexnummer-Funktion ist aktiv
                                    '------------------------------
                                    If Not Update_FFTyp_TransponderSNr(mc_stamm_row_nr, hex_c_HK, SNr_HK, mc_stamm_mandant_nr) Then Exit While

                                    ' A "0C" card with key byte 1 gets an ST_S2 entry: intelligent
                                    ' mode writes -1, indexed mode takes the next free index
                                    ' number.
                                    If hex_c = "0C" Then
                                        If fff_key = 1 Then
                                            If PRO_TRSMODE_INTELLIGENT Then
                                                txt_msg = Get_KartenName20(mc_stamm_row_nr) & " : " & LG(1376)
                                                If Not Update_StammFeldX(mc_stamm_row_nr, "ST_S2", -1, txt_msg, bediener, True) Then Exit While
                                            ElseIf PRO_TRSMODE_INDIZIERT Then
                                                index_nr = Get_NextFreeStammIndexNr(True, fFlag)
                                                If fFlag Then Exit While
                                                ' -1 means no index number is left; the message
                                                ' shows 32000 as the limit.
                                                If index_nr = -1 Then
                                                    txt_msg = using1I(LG(1390), 32000)
                                                    ss4 = Format2(LG(1262), txt_msg)
                                                    MsgBoxDbg(ss4, MsgBoxStyle.Exclamation, "")
                                                    Exit While
                                                Else
                                                    txt_msg = Get_KartenName20(mc_stamm_row_nr) & " : " & LG(1376)
                                                    ' The index is shown one-based, e.g. index_nr 0
                                                    ' appears as 1.
                                                    txt_msg = Format2(txt_msg, using1I(LG(1374), index_nr + 1))
                                                    If Not Update_StammFeldX(mc_stamm_row_nr, "ST_S2", index_nr, txt_msg, bediener, True) Then Exit While
                                                End If
                                            End If
                                        End If
                                    End If

                                    '----------------------------------------------------------------------------------------
                                    'Transpondertyp eintragen: digipas=0, digiscat=1, digipaq=2, digiscat_2=3 digiscat_3=4
                                    Select Case hex_c
                                        Case "00", "01", "0C"
                                            ' Same transponder-mode update as for found cards, now
                                            ' for the selected existing row.
                                            If Not CheckAndUpdateTrspMode(mc_stamm_row_nr, hex_c, fff_key) Then Exit While
                                    End Select

                                    ' Linking an existing row counts as a change for the history
                                    ' entry.
                                    bond = True
                                End If

                                ' The Stamm info is read again so ScNr, StammTyp and mandant come
                                ' from the row the card is now linked to.
                                If Not Get_StammInfo("", hex_c_HK, SNr_HK, mc_stamm_row_nr, base_StammTyp, ScNr, msg, ok_StammTyp, mc_stamm_mandant_nr) Then _
                                Exit While

                            End If

                            ' Both the found and the newly linked case reach this TestModeOff
                            ' before the Stamm form opens.
                            Call TestModeOff(T, set_progkey, set_sernr_master, RTV)
                            If Not RTV Then Exit While

                            If stammF_loaded Then
                                ' An open Stamm form of a different StammTyp is unloaded before
                                ' Edit_Stamm opens this row.
                                If stamm.StammTyp.Value <> base_StammTyp Then
                                    stammF.Unload()
                                End If
                            End If

                            'Kartennummer prüfen bzw. eintragen
                            If ScNr = "" Then 'wenn keine Kartennr. vorhanden ist
                                ' The card number is only filled when the row has none;
                                ' CheckIfEqualCardNr returns the number to write or "" when
                                ' nothing should be written.
                                If KNr1 <> "" Then
                                    ScNr = KNr1
                                    '-------------------------------------------
                                    'check if same cardnumber is already defined
                                    '-------------------------------------------
                                    KNr1 = CheckIfEqualCardNr(ScNr, fFlag) 'cardnr must corresponse to cardnr-definition
                                    If fFlag Then Exit While

                                    If KNr1 <> "" Then
                                        ' 0A cards write the number without asking; every other
                                        ' class needs a Yes from the user.
                                        If hex_c = "0A" Then 'OEM5v4-AREA (deviceF)
                                            RTV = True
                                        Else
                                            RTV = (MsgBox1(using1S(LG(1010), KNr1), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes)
                                        End If
                                        If RTV Then
                                            Chk_msg = LG(226) & ": " & KNr1
                                            If Not Update_StammFeldX(mc_stamm_row_nr, "KartenNr", AddHk(KNr1), Chk_msg, bediener, True) Then Exit While
                                            bond = True
                                        End If
                                    End If
                                End If
                            End If

                            'Typ dekodieren
                            txt_msg = Get_Field("quadalin.Stamms", "ST_I1", WhereStammNr(mc_stamm_row_nr), fFlag, False)
                            If fFlag Then Exit While
                            ' ST_I1 must match tagtype: with "null" an empty field or "0" is
                            ' accepted, otherwise the value must be equal.
                            If tagtype = "null" Then
                                RTV = (txt_msg = "" Or txt_msg = "0")
                            Else
                                RTV = (txt_msg = tagtype)
                            End If
                            If Not RTV Then
                                If tagtype = "null" Then
                                    txt_msg = hex0(0, 8)
                                Else
                                    txt_msg = hex0(valI(tagtype), 8)
                                End If
                                ' The label for the change log follows the first digit of the
                                ' eight-digit hex form: 1, 2, 4 and 8 have their own text, any
                                ' other digit is reported as unknown.
                                Select Case Microsoft.VisualBasic.Left(txt_msg, 1)
                                    Case "1" : Chk_msg = "<Reserved-IS> " & LG(523)
                                    Case "2" : Chk_msg = "<Reserved-4A> " & LG(523)
                                    Case "4" : Chk_msg = LG(1173) & " " & LG(523)  '1-Stck
                                    Case "8" : Chk_msg = LG(1174) & " " & LG(523)
                                    Case Else : Chk_msg = LG(1175)                      'Unbekannt
                                End Select
                                ' A failed ST_I1 write stops before the history entry and before
                                ' the form opens.
                                If Not Update_StammFeldX(mc_stamm_row_nr, "ST_I1", tagtype, Chk_msg, bediener, True) Then Exit While
                            End If

                            ' One history entry covers all changes made in this read.
                            If bond Then Call HISTORY1.Write_StammHistory_X(mc_stamm_row_nr, bediener, True)

                            'OEM5v4-AREA-Anfang (deviceF)
                            If USE_AREA_ZUO And Not (deviceX.IsZuoDevice Or IsButlerReader Or IsOemDevice Or IsButDevice Or IsAcmReader Or IsAcmDevice) Then
                                'für Zutrittsbereiche ist das Feld stamm.ZuoDeviceNr wichtig
                                'damit eine Zutrittssperre funktioniert.....
                                'z.B.: Handheld-Nr.
                                stamm.ZuoDeviceNr = device.DeviceNr
                            End If

                            Edit_Stamm(mc_stamm_row_nr, base_StammTyp, True)
                            ' Reset right after Edit_Stamm so the device number does not carry
                            ' over to later edits.
                            stamm.ZuoDeviceNr = 0
                            'OEM5v4-AREA-Ende (deviceF)

                            Exit While
                    End Select
                End If
            End If
' End of pass; page-read retries jump here to wait out the timer and poll again.
cont_butler_reader_no_flash_prg:


            ' Waits until timer 1 has run out; DoEvents(True) keeps the form responsive so a
            ' cancel can set CancelRequest for the check at the top of the next pass.
            While Not xTimer1(0, 2)
                DoEvents(True)
            End While
        End While

' Every loop exit lands here, including the direct jump from the 0A record scan; TestModeOff gets
' the set_progkey and set_sernr_master flags collected during the read.
cont_acmreader_cardnr_ok:
        Call TestModeOff(T, set_progkey, set_sernr_master, RTV)

        ' cbAK gets back the Enabled state it had before the read.
        CType(cbAK, Control).Enabled = AkEnabled

        Call Buttons_Enable(True, True, True)
        xSetFocus(cmdGetCard, False)
        ' Clearing the pointer also releases the busy check at the top of the handler, so the next
        ' click can start a new read.
        MousePointer = 0
    End Sub
#End Region

End Class 'deviceF: Form
