''' <summary>
''' Lists records (name, first name, card number) for the devices passed in through the form's Tag,
''' with one column per tagged device showing the record's ZeitzonenNr right, plus a summary column,
''' an optional sBytes column and a DBA-only remark column. Shown resolves the tagged devices,
''' expanding a handheld or modem entry. Get_Devices_Cards then builds the columns and fills the
''' rows from quadalin.VStamms and the device rights view, and Refresh_Devices_Card later rebuilds a
''' single row after an edit. Menu, context-menu and toolbar commands store a command number in
''' mGrantsIndex and start Timer1, whose tick opens the grant edit, sBits or AB dialog, or deletes
''' the selected records. Closing is routed through UnloadTimer and Unload, which save the window
''' size and state that Load restores. DeviceList, TaggedDevices, SpecialFunction and IsProBSDevice
''' are set while loading and read by all later refreshes and commands.
''' </summary>
Friend Class cardshowF
	Inherits System.Windows.Forms.Form

    Const LISTVIEW_BUTTON As Short = 4
    ''' <summary>
    ''' Drives deferred closing: StartUnloadTimer arms it, and its tick calls Unload, so the close
    ''' happens outside the event that requested it.
    ''' </summary>
    Dim WithEvents UnloadTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' ulUser means the form is live and FormClosing must intercept a close request. Load sets
    ''' ulLoading and the end of Shown sets ulUser. StartUnloadTimer and Unload set ulUnload so that
    ''' the final Close passes through.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Dim imgList1 As ImageList
    Dim imgList2 As ImageList

    Dim f1 As findlvF
    ''' <summary>
    ''' Comma-separated DeviceNr values of the tagged devices, built in Get_Devices_Cards and
    ''' spliced verbatim into the IN (...) filters there and in Refresh_Devices_Card.
    ''' </summary>
    Dim DeviceList As String
    ''' <summary>
    ''' Set through UsedMandantNr before the form is shown. When non-empty, its numeric value
    ''' selects the mandant filter in Get_Devices_Cards. Unload clears it.
    ''' </summary>
    Dim xUsedMandantNr As String
    ''' <summary>
    ''' Compared with CStr(vbYes), which is "6", in Shown to decide whether all records or only
    ''' those with rights on the tagged devices are listed.
    ''' </summary>
    Dim xDoShowAll As String

    ''' <summary>
    ''' Backing store for MousePointer. 0 means idle, and StartUnloadTimer does nothing while it is
    ''' non-zero.
    ''' </summary>
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Number of tagged devices. Device j gets subitem index j+2, so the summary column sits at
    ''' TaggedDevices+3.
    ''' </summary>
    Dim TaggedDevices As Integer

    ''' <summary>
    ''' Selects what Timer1_Tick runs: 1 is the grant edit, 2 is the sBits or AB dialog, 3 is
    ''' delete.
    ''' </summary>
    Dim mGrantsIndex As Integer

    ''' <summary>
    ''' Ensures the loading work in Shown runs only once per form instance. Unload resets it.
    ''' </summary>
    Dim InitDone As Boolean
    ''' <summary>
    ''' Set only when Escape goes down on this form without modifiers. An Escape key-up therefore
    ''' closes the form only if the matching key-down was also seen here.
    ''' </summary>
    Dim EscKeyDown As Boolean
    Dim IsHandheld As Boolean
    Dim IsModem As Boolean

    ''' <summary>
    ''' Set by MouseDownX for a right-button press without modifiers. The next ClickX consumes it to
    ''' choose and enable the context menu.
    ''' </summary>
    Dim lvRightButton As Boolean
    ''' <summary>
    ''' True only when exactly one device is tagged and its type is in the special set. It adds the
    ''' sBytes column at subitem TaggedDevices+4.
    ''' </summary>
    Dim SpecialFunction As Boolean
    ''' <summary>
    ''' Whether the sBits/AB grant command is offered. It also makes the double-click path refresh
    ''' the row unconditionally after editing.
    ''' </summary>
    Dim SBitsVisible As Boolean
    ''' <summary>
    ''' Set for types 4D and 4F. It routes command 2 to the AB dialog instead of the sBits dialog
    ''' and is passed to Build_SBytes.
    ''' </summary>
    Dim IsProBSDevice As Boolean

    '----------------------------------------------------------------- privat
    Private Sub StartUnloadTimer()
        ' A busy form (pointer 11 or 13) ignores close requests, so the error paths in Shown reset
        ' MousePointer to 0 before calling this.
        If MousePointer <> 0 Then Exit Sub

        ' The 40 ms delay lets the current event finish before UnloadTimer_Tick calls Unload.
        ' Setting ulUnload also stops FormClosing from cancelling the eventual Close.
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    Public Sub Unload()
        xUsedMandantNr = ""

        UnloadNewFindLvF(f1)

        ' Geometry is saved only from a non-minimized window. Maximized stores state 2 and keeps
        ' the previously saved size. Normal stores width, height and state 0. Minimized saves
        ' nothing, so Load restores the last normal size.
        If Me.WindowState <> FormWindowState.Minimized Then
            If Me.WindowState = FormWindowState.Maximized Then
                SaveSetting(AppTitle, "Settings", "cardshowF_WindowState", CStr(2))
            Else
                SaveSetting(AppTitle, "Settings", "cardshowF_PWidth", CStr(Me.Width))
                SaveSetting(AppTitle, "Settings", "cardshowF_PHeight", CStr(Me.Height))

                SaveSetting(AppTitle, "Settings", "cardshowF_WindowState", CStr(0))
            End If
        End If

        ' Clearing InitDone and setting ulUnload before Close lets FormClosing pass the close
        ' through instead of cancelling it again.
        InitDone = False
        UnloadMode = UnloadModeEnum.ulUnload
        Close()
    End Sub

    ''' <summary>
    ''' Maps numeric pointer codes onto cursors: 0 is default, 11 is wait, 13 is app-starting. Any
    ''' other value raises run-time error 5, after the field has already been stored.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal NewFormMousePtr As Integer)
            FormMousePtr = NewFormMousePtr
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Public WriteOnly Property UsedMandantNr() As String
        Set(ByVal value As String)
            xUsedMandantNr = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form is shown, because Shown reads xDoShowAll only during its
    ''' one-time initialisation.
    ''' </summary>
    Public WriteOnly Property DoShowAll() As String
        Set(ByVal value As String)
            xDoShowAll = value
        End Set
    End Property

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Function Get_Devices_Cards(ByVal ShowAll As Boolean) As Boolean
        ' Builds the list columns for the tagged devices and adds one row per matching record. It
        ' returns True when loading finished or found no rows, and False when the card-length
        ' lookup or row count is cancelled or a read fails. For each record, a second read fetches
        ' its rights on the tagged devices to fill the per-device columns.
        Dim CancelAction, OutsideErr, OutsideEnd As Boolean
        Dim i, j, ix, IdxStammX As Integer
        Dim RecCountX, LoadMaxX, LoadedX, LoadDevice As Integer
        Dim xk, h1, ColumnText As String
        Dim TTMin, TTMax, TimeNow As Double
        Dim ColumnWith As Integer
        Dim ix1 As Integer
        Dim ColumnIdx As Integer
        Dim FieldCount As Integer
        Dim SBytes As Integer
        Dim ShowOk As Boolean
        Dim iAcValue As Integer
        Dim msg As String
        Dim ForceSelectD As String = ""
        Dim ColumnKey, iColumnKey As Integer
        Dim devicetyp As String
        Dim SSQL_ADDR, SSQL_FELDER, SSQL_WHERE, SSQL_ORDER, SSQL_WHERE_DEVICES As String
        Dim Column_Col(,) As String
        Dim itm As ListViewItem

        Get_Devices_Cards = False

        '---------------------------------------------------- special functions
        devicetyp = DEVICE1.xdevice(1).DeviceTyp.Value
        ' SpecialFunction depends on the first tagged device's type and is only on when that is
        ' the sole tagged device. For example, type "40" with two devices tagged gives False.
        Select Case devicetyp
            Case "13", "15", "16"
                SpecialFunction = (TaggedDevices = 1)
            Case "20", "21", "22"
                SpecialFunction = (TaggedDevices = 1)
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                SpecialFunction = (TaggedDevices = 1)
            Case Else
                SpecialFunction = False
        End Select

        ' These flags are reset on every call. Only types 15, 4D and 4F make the sBits entries
        ' visible, and for 4D/4F only while PRO_TRSMODE_INTELLIGENT is off.
        IsProBSDevice = False
        SBitsVisible = False
        If SpecialFunction Then
            Select Case DEVICE1.xdevice(1).DeviceTyp.Value
                Case "15"
                    mGrants_SBits.Text = Format2(LG(380), "&" & LG(1172) & " - " & LG(1276))
                    cmsGrants_SBits.Text = RemoveShortCut(mGrants_SBits.Text)
                    SBitsVisible = True
                Case "4D", "4F"
                    mGrants_SBits.Text = Format2(LG(380), "&" & LG(1452) & " - " & LG(1453))
                    cmsGrants_SBits.Text = RemoveShortCut(mGrants_SBits.Text)
                    IsProBSDevice = True
                    SBitsVisible = Not PRO_TRSMODE_INTELLIGENT
            End Select
        End If
        mGrants_SBits.Visible = SBitsVisible
        cmsGrants_SBits.Visible = SBitsVisible

        ' KartenNrLen sizes the card-number column (at least 80, else 7 per character, so 16
        ' characters give 112) and pads the card number in every row.
        KartenNrLen = STAMM1.Get_KartenLen(CancelAction)
        If CancelAction Then Exit Function

        '---------------------------------------------------- Columns
        With lvCardShow
            .ColumnHeaders.Add(LG(337), 126) 'header text
            .ColumnHeaders.Add(LG(359), 56, HorizontalAlignment.Center) 'header text
            .ColumnHeaders.Add(karte, MaxI(80, KartenNrLen * 7), HorizontalAlignment.Center) 'header text

            ' Device column width shrinks with the device count. 2 devices give 220-80=140 and 4
            ' give 60. From 5 on, the 39 minimum applies (5 would give 20).
            If TaggedDevices > 6 Then
                ColumnWith = 39
            Else
                ColumnWith = MaxI(39, 220 - TaggedDevices * 40)
            End If

            ' DeviceList is rebuilt here. For example, devices 3, 7 and 12 give "3, 7, 12".
            DeviceList = ""
            For i = 1 To TaggedDevices
                If i = 1 Then
                    DeviceList = CStr(DEVICE1.xdevice(i).DeviceNr)
                Else
                    DeviceList = DeviceList & ", " & CStr(DEVICE1.xdevice(i).DeviceNr)
                End If

                ' The header combines LeserNr and the description through Format2 when a LeserNr
                ' exists; otherwise it shows the description alone.
                If DEVICE1.xdevice(i).LeserNr = "" Then
                    ColumnText = DEVICE1.xdevice(i).DeviceDesc
                Else
                    ColumnText = Format2(DEVICE1.xdevice(i).LeserNr, DEVICE1.xdevice(i).DeviceDesc)
                End If

                .ColumnHeaders.Add(ColumnText, ColumnWith, HorizontalAlignment.Center)

                ' Each tagged device ORs one family bit into iColumnKey, which starts at 0. Types
                ' 20-22 and 36/3E/3F share bit &H40, and unlisted types set &H100, which no filter
                ' below accepts.
                If ShowAll Then
                    Select Case DEVICE1.xdevice(i).DeviceTyp.Value
                        Case "11", "12", "13"
                            iColumnKey = iColumnKey Or &H1
                        Case "14", "15"
                            iColumnKey = iColumnKey Or &H2
                        Case "16"
                            iColumnKey = iColumnKey Or &H4
                        Case "18", "3C"
                            iColumnKey = iColumnKey Or &H8
                        Case "20", "21", "22"
                            iColumnKey = iColumnKey Or &H40
                        Case "32"
                            iColumnKey = iColumnKey Or &H10
                        Case "34"
                            iColumnKey = iColumnKey Or &H20
                        Case "36", "3E", "3F"
                            iColumnKey = iColumnKey Or &H40
                        Case "40", "41", "42", "49", "4B", "4D", "4F"
                            iColumnKey = iColumnKey Or &H80
                        Case Else
                            iColumnKey = iColumnKey Or &H100
                    End Select
                End If
            Next

            'RechteSumme
            .ColumnHeaders.Add(LG(206), 86)

            ' Optional columns must be added in this order because row filling addresses them by
            ' position: sBytes at TaggedDevices+4 when SpecialFunction, then the DBA remark at
            ' TaggedDevices+4 or +5.
            If SpecialFunction Then
                .ColumnHeaders.Add(LG(1172), 140)
            End If

            If UserIsDBA Then
                .ColumnHeaders.Add(LG(523), 192) 'header text
            End If

            SSQL_ADDR = "quadalin.Stamms"
            ' The row count comes from quadalin.Stamms without a filter. A cancel here leaves the
            ' function with False.
            RecCountX = Get_Count(SSQL_ADDR, "", 1, CancelAction)
            If CancelAction Then GoTo ExitFunctionOk
            ' FieldCount must match the twelve names in SSQL_FELDER. StammTyp lands in column 11
            ' and ST_I1 in column 12.
            FieldCount = 12
            ' The array is sized from the unfiltered row count of quadalin.Stamms, which bounds any
            ' filtered read.
            Dim Stamm_Col(RecCountX, FieldCount) As String

            SSQL_ADDR = "quadalin.VStamms"
            SSQL_FELDER = _
            "StammNr,Name,Vorname,TransponderTyp,TransponderSNr," + _
            "TT_Beschreibung,KartenNr,gesperrt,Gueltig_von,Gueltig_bis,StammTyp,ST_I1"
            ' The record-type selection starts the WHERE text, and WhereOrAnd prepares it before
            ' the conditions below are appended.
            SSQL_WHERE = STAMM1.Get_STyp_Select()
            WhereOrAnd(SSQL_WHERE)

            If ShowAll Then
                ' Exactly one family bit may be set, meaning all tagged devices belong to one
                ' family. For example, types 11 and 14 together give 3 and fail, so the filter
                ' falls back to excluding type FF only.
                ShowOk = (iColumnKey = 1 _
                Or iColumnKey = 2 _
                Or iColumnKey = 4 _
                Or iColumnKey = 8 _
                Or iColumnKey = 16 _
                Or iColumnKey = 32 _
                Or iColumnKey = 64 _
                Or iColumnKey = 128)

                If ShowOk Then
                    ' Each family restricts TransponderTyp to its own list of type codes, quoted
                    ' by AddHk. Family 128 adds 02 and 03 when XXX_PRO_DEISTER is set.
                    Select Case iColumnKey
                        Case 1
                            ForceSelectD = AddHk("00") + "," + AddHk("01") + "," + AddHk("02") + "," + AddHk("03")
                        Case 2
                            ForceSelectD = AddHk("00") + "," + AddHk("01")
                        Case 4
                            ForceSelectD = AddHk("0A")
                        Case 8
                            ForceSelectD = AddHk("02") + "," + AddHk("03")
                        Case 16
                            ForceSelectD = AddHk("00") + "," + AddHk("01") + "," + AddHk("0C")
                        Case 32
                            ForceSelectD = AddHk("00") + "," + AddHk("01") + "," + AddHk("02") + "," + AddHk("03") + "," + AddHk("0C") + "," + AddHk("2A") + "," + AddHk("2B")
                        Case 64
                            ForceSelectD = AddHk("00") + "," + AddHk("01") + "," + AddHk("0C") + "," + AddHk("2A") + "," + AddHk("2B")
                        Case 128
                            ForceSelectD = AddHk("00") + "," + AddHk("01") + "," + AddHk("0C") + "," + AddHk("2A") + "," + AddHk("2B")

                            If XXX_PRO_DEISTER Then
                                ForceSelectD = ForceSelectD + "," + AddHk("02") + "," + AddHk("03")
                            End If
                    End Select

                    ' FENVOLIO_VERSION also allows type FF.
                    If FENVOLIO_VERSION Then
                        ForceSelectD = AddByComma1(ForceSelectD, AddHk("FF"))
                    End If

                    SSQL_WHERE = SSQL_WHERE + using1S("TransponderTyp in (#)", ForceSelectD)
                Else
                    ' In debug mode, a mixed or unknown device family is reported before the
                    ' fallback filter is applied.
                    If DO_DEBUGMODE Then
                        msg = "Invalid transponder type(s) found in xdevice()"
                        MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                    End If

                    SSQL_WHERE = SSQL_WHERE + using1S("not (TransponderTyp='#')", "FF")
                End If
            Else
                ' Without ShowAll, only records holding a right on at least one tagged device are
                ' selected, through a subquery on Device_Rechte.
                SSQL_WHERE = SSQL_WHERE + "StammNr in (select StammNr from quadalin.Device_Rechte where DeviceNr in (" + DeviceList + "))"
            End If

            SSQL_ORDER = "order by Name,Vorname"
            ' A non-empty UsedMandantNr lets MandantSelectX1 adjust the address and WHERE text for
            ' that number. Otherwise only the CheckMandant flag is set.
            If xUsedMandantNr <> "" Then
                ix = valI(xUsedMandantNr)
                MANDANT1.MandantSelectX1(ix, SSQL_ADDR, SSQL_WHERE)
            Else
                CheckMandant = True
            End If

            'Load add stamm's
            sb1.Items(0).Text = ">> " & LG(580) & " >>"

            ' Rows are stored from index 1 and their count is returned in LoadMaxX. A False result
            ' ends the function with False.
            OutsideEnd = ReadXRowsXFields(SSQL_ADDR, SSQL_FELDER, SSQL_WHERE, SSQL_ORDER, FieldCount, RecCountX, _
            Stamm_Col, 100, LoadMaxX, OutsideErr, 0, 0)

            If Not OutsideEnd Then
                Erase Stamm_Col
            ElseIf LoadMaxX = 0 Then
                sb1.Items(0).Text = using1I(LG(76), .ListItems.Count)
                Erase Stamm_Col
                Get_Devices_Cards = True
            Else
                ' From here, FieldCount and RecCountX describe the rights read: three fields, at
                ' most one row per tagged device.
                FieldCount = 3
                RecCountX = TaggedDevices

                SSQL_ADDR = "quadalin.VDevice_Rechte"
                SSQL_FELDER = "DeviceNr,ZeitzonenNr,sBytes"
                SSQL_WHERE_DEVICES = using1S("where DeviceNr in (#) ", DeviceList)
                SSQL_ORDER = ""

                ' Joins the date integer with the time zero-padded to four digits; date 12345 and
                ' time 930 give 123450930. The validity test compares this with DateTimeDbToDouble
                ' values, so both must share that digit layout.
                TimeNow = Val(CStr(DateToInteger()) & str0(TimeToInteger(), 4))
                msg = LG(380) 'selektion
                msg = msg + " ..... ( # % )"

                sb1.Items(0).Text = using1I(msg, LoadDevice)

                For i = 1 To LoadMaxX
                    ' Column_Col is reallocated for each record so that no rights from the
                    ' previous record remain.
                    ReDim Column_Col(RecCountX, FieldCount)

                    'Get Rights
                    SSQL_WHERE = SSQL_WHERE_DEVICES & "and StammNr=" & Stamm_Col(i, 1)

                    OutsideEnd = ReadXRowsXFields(SSQL_ADDR, SSQL_FELDER, SSQL_WHERE, SSQL_ORDER, FieldCount, RecCountX, _
                    Column_Col, 100, ix1, OutsideErr, 0, 0)
                    ' A failed rights read aborts the whole load with False and leaves the rows
                    ' added so far in the list.
                    If Not OutsideEnd Then
                        Erase Column_Col
                        Erase Stamm_Col
                        GoTo ExitFunctionOk
                    End If

                    ' With ShowAll every selected record gets a row. Otherwise a record gets a row
                    ' only if it has at least one rights row (ix1 > 0).
                    If ShowAll Or ix1 > 0 Then
                        h1 = NameVorname(Stamm_Col(i, 2), Stamm_Col(i, 3))
                        ' The key must keep this layout: "T-", the 2-character type, ".", the
                        ' 8-character serial, "-", then StammNr. Double-click reads characters 3-4
                        ' and 6-13, and the grant and delete commands read StammNr from character
                        ' 15 onward.
                        xk = using2S("T-#.#", Stamm_Col(i, 4), Stamm_Col(i, 5))
                        xk = xk + "-" + Stamm_Col(i, 1)

                        ' Any gesperrt value other than "0" gives image 3. Otherwise the type code
                        ' picks an even image (6 to 20, or 4 for an unknown type), and being
                        ' outside Gueltig_von..Gueltig_bis adds one. For example, an expired type
                        ' 02 gives 11.
                        If Stamm_Col(i, 8) <> "0" Then
                            ColumnKey = 3 'gesperrt
                        Else
                            TTMin = DateTimeDbToDouble(Stamm_Col(i, 9))
                            TTMax = DateTimeDbToDouble(Stamm_Col(i, 10))

                            Select Case (Stamm_Col(i, 4))
                                Case "00" : ColumnKey = 6
                                Case "01" : ColumnKey = 8
                                Case "02" : ColumnKey = 10
                                Case "03" : ColumnKey = 12
                                Case "0A" : ColumnKey = 14
                                Case "0C" : ColumnKey = 16
                                Case "2A" : ColumnKey = 18
                                Case "2B" : ColumnKey = 20
                                Case Else : ColumnKey = 4 'unknow
                            End Select
                            If TTMin <= TimeNow And TTMax >= TimeNow Then
                            Else
                                IncrI(ColumnKey, 1)
                            End If
                        End If

                        ' The image index is ColumnKey. The Tag keeps StammTyp, which ClickX reads
                        ' as a number from 1 to 4 to check update permission.
                        itm = .ListItems.Add(xk, h1, ColumnKey)
                        IdxStammX = itm.Index
                        itm.Tag = Stamm_Col(i, 11)

                        .set_xSubItems(IdxStammX, 1, strSpaceS(Stamm_Col(i, 1), 6))
                        .set_xSubItems(IdxStammX, 2, strSpaceS(Stamm_Col(i, 7), KartenNrLen))

                        'infos from TransponderRights
                        For j = 1 To TaggedDevices
                            ' Every device column starts as "--" and is overwritten below only for
                            ' devices the record holds a right on.
                            .set_xSubItems(IdxStammX, j + 2, "--")
                        Next j

                        'RechteSumme
                        Select Case ColumnKey
                            ' The summary text follows the image key. 3 is blocked, every odd key
                            ' from 5 to 21 means outside the validity period, and anything else
                            ' gets placeholder dots.
                            Case 3
                                .set_xSubItems(IdxStammX, TaggedDevices + 3, LG(538)) 'not valid
                            Case 5, 7, 9, 11, 13, 15, 17, 19, 21
                                .set_xSubItems(IdxStammX, TaggedDevices + 3, LG(677)) 'expired
                            Case Else
                                .set_xSubItems(IdxStammX, TaggedDevices + 3, ".....")
                        End Select

                        ' ColumnIdx tracks the position of the DBA column, moving from 4 to 5 when
                        ' the sBytes column exists.
                        ColumnIdx = 4
                        If SpecialFunction Then
                            ' With SpecialFunction only one device is tagged, so the first rights
                            ' row holds the sBytes hex text. Dots are shown when both it and ST_I1
                            ' are empty; otherwise Build_SBytes formats ST_I1 together with the
                            ' parsed hex value.
                            If Stamm_Col(i, 12) = "" And Column_Col(1, 3) = "" Then
                                .set_xSubItems(IdxStammX, TaggedDevices + 4, ".....")
                            Else
                                SBytes = valI(Stamm_Col(i, 12))
                                iAcValue = valHexStrI(Column_Col(1, 3))
                                .set_xSubItems(IdxStammX, TaggedDevices + 4, SB_ZM_RD.Build_SBytes(SBytes, iAcValue, ".....", IsProBSDevice))
                            End If
                            ColumnIdx = ColumnIdx + 1
                        End If

                        If UserIsDBA Then
                            .set_xSubItems(IdxStammX, TaggedDevices + ColumnIdx, Stamm_Col(i, 4) + "." + Stamm_Col(i, 5) + " (" + Stamm_Col(i, 6) + ")") 'Anmerkung
                        End If

                        ' Each rights row is matched to its device column by DeviceNr, and the
                        ' inner loop stops at the first match. ZeitzonenNr is right-aligned to two
                        ' characters, so "5" becomes " 5", while "32" is written as is.
                        For j = 1 To ix1
                            For ix = 1 To TaggedDevices
                                If valL(Column_Col(j, 1)) = DEVICE1.xdevice(ix).DeviceNr Then
                                    If Column_Col(j, 2) = "32" Then
                                        .set_xSubItems(IdxStammX, ix + 2, "32")
                                        Exit For
                                    Else
                                        .set_xSubItems(IdxStammX, ix + 2, Microsoft.VisualBasic.Right(" " & Column_Col(j, 2), 2))
                                        Exit For
                                    End If
                                End If
                            Next
                        Next

                    End If

                    ' Progress is an integer percent, and the status bar is repainted only when it
                    ' changes. With 250 records, the first two give 0 and the third gives 1.
                    LoadedX = (i * 100) \ LoadMaxX
                    If LoadedX <> LoadDevice Then
                        LoadDevice = LoadedX
                        sb1.Items(0).Text = using1I(msg, LoadDevice)
                    End If
                Next

                ' The final status shows the list count. Both arrays are released before returning
                ' True.
                sb1.Items(0).Text = using1I(LG(76), .ListItems.Count)
                Erase Column_Col
                Erase Stamm_Col
                Get_Devices_Cards = True
            End If
        End With

ExitFunctionOk:
    End Function

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Function Refresh_Devices_Card(ByVal StammNr As Integer, ByVal itmX As ListViewItem) As Boolean
        ' Rebuilds one existing row for StammNr after an edit, using the same column positions and
        ' image rules as Get_Devices_Cards. It returns False when the record read fails or finds
        ' no row. It also returns False when the rights read fails, but by then the name, card
        ' number, image and summary have already been updated.
        Refresh_Devices_Card = False

        Dim OutsideErr, OutsideEnd As Boolean
        Dim i, j, ix As Integer
        Dim LoadMaxX As Integer
        Dim h1 As String
        Dim TTMin, TTMax, TimeNow As Double
        Dim IdxStammX, CardGrantsIdx, IdxStammY As Integer
        Dim iAcValue As Integer
        Dim DevicesOnline As Integer
        Dim SBytes As Integer
        Dim SSQL_ADDR, SSQL_FELDER, SSQL_WHERE, SSQL_ORDER As String
        Dim lvX As skctrl4.ctrl_lv

        'Read stamm info
        Dim Stamm_Col(,) As String
        Dim Stamm_Col1 As Integer

        'Read dev_rights info
        Dim Card_Col(,) As String
        Dim Card_Col1 As Integer

        ' The row index and the list-view control are both taken from itmX, so the item must
        ' belong to an skctrl4.ctrl_lv.
        IdxStammY = itmX.Index
        lvX = CType(itmX.ListView, skctrl4.ctrl_lv)

        ' Device and sBytes cells are cleared first, so rights removed by the edit leave no old
        ' values behind.
        For j = 1 To TaggedDevices
            lvX.set_xSubItems(IdxStammY, j + 2, "--")
        Next j

        If SpecialFunction Then
            lvX.set_xSubItems(IdxStammY, TaggedDevices + 4, ".....")
        End If

        ' Only 11 fields are read because StammTyp is not requested, so ST_I1 is column 11 here
        ' rather than 12 as in the bulk load.
        Stamm_Col1 = 11
        ix = 1
        ReDim Stamm_Col(ix, Stamm_Col1)

        SSQL_ADDR = "quadalin.VStamms"
        SSQL_FELDER = _
        "StammNr,Name,Vorname,Transpondertyp,TransponderSNr," + _
        "TT_Beschreibung,KartenNr,gesperrt,Gueltig_von,Gueltig_bis,ST_I1"
        SSQL_WHERE = "where StammNr=" + CStr(StammNr)
        SSQL_ORDER = ""

        OutsideEnd = ReadXRowsXFields(SSQL_ADDR, SSQL_FELDER, SSQL_WHERE, SSQL_ORDER, Stamm_Col1, ix, _
        Stamm_Col, 100, LoadMaxX, OutsideErr, 0, 0)
        If Not OutsideEnd Then Exit Function
        If LoadMaxX = 0 Then Exit Function

        IdxStammX = 1

        h1 = NameVorname(Stamm_Col(IdxStammX, 2), Stamm_Col(IdxStammX, 3))
        itmX.Text = h1
        itmX.Selected = True

        ' Only the card number at subitem 2 is rewritten. The StammNr at subitem 1 stays as
        ' originally loaded.
        lvX.set_xSubItems(IdxStammY, 2, strSpaceS(Stamm_Col(IdxStammX, 7), KartenNrLen))

        '-------------- make validdays icon
        If Stamm_Col(IdxStammX, 8) <> "0" Then
            CardGrantsIdx = 3 'gesperrt
        Else
            TTMin = DateTimeDbToDouble(Stamm_Col(IdxStammX, 9))
            TTMax = DateTimeDbToDouble(Stamm_Col(IdxStammX, 10))

            Select Case (Stamm_Col(IdxStammX, 4))
                Case "00" : CardGrantsIdx = 6
                Case "01" : CardGrantsIdx = 8
                Case "02" : CardGrantsIdx = 10
                Case "03" : CardGrantsIdx = 12
                Case "0A" : CardGrantsIdx = 14
                Case "0C" : CardGrantsIdx = 16
                Case "2A" : CardGrantsIdx = 18
                Case "2B" : CardGrantsIdx = 20
                Case Else : CardGrantsIdx = 4 'unknow
            End Select

            ' TimeNow uses the same concatenated date-time layout as in Get_Devices_Cards.
            TimeNow = Val(CStr(DateToInteger()) & str0(TimeToInteger(), 4))
            If TTMin <= TimeNow And TTMax >= TimeNow Then
            Else
                IncrI(CardGrantsIdx, 1)
            End If
        End If
        itmX.ImageIndex = CardGrantsIdx

        '-------------- make column infos
        Select Case CardGrantsIdx 'RechteSumme
            Case 3
                lvX.set_xSubItems(IdxStammY, TaggedDevices + 3, LG(538)) 'not valid
            Case 5, 7, 9, 11, 13, 15, 17, 19, 21
                lvX.set_xSubItems(IdxStammY, TaggedDevices + 3, LG(677)) 'expired
            Case Else
                lvX.set_xSubItems(IdxStammY, TaggedDevices + 3, ".....")
        End Select


        'Infos from transponder rights
        Card_Col1 = 3
        ' At most one rights row per tagged device is expected. This read uses the Device_Rechte
        ' table directly.
        ix = TaggedDevices
        ReDim Card_Col(ix, Card_Col1)

        SSQL_ADDR = "quadalin.Device_Rechte"
        SSQL_FELDER = "DeviceNr,ZeitzonenNr,sBytes"
        SSQL_WHERE = using1S("where DeviceNr in (#) ", DeviceList)
        SSQL_WHERE = SSQL_WHERE + "and StammNr=" + CStr(StammNr)

        OutsideEnd = ReadXRowsXFields(SSQL_ADDR, SSQL_FELDER, SSQL_WHERE, SSQL_ORDER, Card_Col1, ix, _
        Card_Col, 100, DevicesOnline, OutsideErr, 0, 0)
        If Not OutsideEnd Then
        Else
            If DevicesOnline = 0 Then
            Else
                If SpecialFunction Then
                    ' SpecialFunction implies exactly one tagged device, so
                    ' Card_Col(TaggedDevices, 3) is the first rights row here.
                    If Stamm_Col(IdxStammX, 11) = "" And Card_Col(TaggedDevices, 3) = "" Then
                        lvX.set_xSubItems(IdxStammY, TaggedDevices + 4, ".....")
                    Else
                        'Build SBytes
                        SBytes = valI(Stamm_Col(IdxStammX, 11))
                        iAcValue = valHexStrI(Card_Col(1, 3))
                        lvX.set_xSubItems(IdxStammY, TaggedDevices + 4, SB_ZM_RD.Build_SBytes(SBytes, iAcValue, ".....", IsProBSDevice))
                    End If
                End If

                ' Device columns are matched and formatted exactly as in the bulk load.
                For i = 1 To DevicesOnline
                    For j = 1 To TaggedDevices
                        If valI(Card_Col(i, 1)) = DEVICE1.xdevice(j).DeviceNr Then
                            If Card_Col(i, 2) = "32" Then
                                lvX.set_xSubItems(IdxStammY, j + 2, "32")
                                Exit For
                            Else
                                lvX.set_xSubItems(IdxStammY, j + 2, Microsoft.VisualBasic.Right(" " & Card_Col(i, 2), 2))
                                Exit For
                            End If
                        End If
                    Next
                Next
            End If

            Erase Card_Col
            Erase Stamm_Col

            Refresh_Devices_Card = True
        End If
    End Function

    '----------------------------------------------------------------- events
    Private Sub cardshowF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Modified keys are ignored entirely, so Shift+F1 or Ctrl+Escape neither opens help nor
        ' affects EscKeyDown.
        If e.Shift Or e.Control Or e.Alt Then Exit Sub

        Select Case e.KeyCode
            Case Keys.F1
                els4F.ShowHelpContextID(6510)
        End Select

        ' Any other unmodified key clears EscKeyDown, so only an uninterrupted Escape press and
        ' release closes the form.
        Select Case e.KeyCode
            Case Keys.Escape
                EscKeyDown = True
            Case Else
                EscKeyDown = False
        End Select
    End Sub

    Private Sub cardshowF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.Shift Or e.Control Or e.Alt Then Exit Sub

        Select Case e.KeyCode
            Case Keys.Escape
                If EscKeyDown Then
                    StartUnloadTimer()
                    Exit Sub
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Performs the one-time load guarded by InitDone: it resolves the tagged devices, expands a
    ''' handheld or modem entry, sets the delete permission and fills the list. Every failure path
    ''' resets MousePointer to 0 before StartUnloadTimer, because that method does nothing while the
    ''' pointer is busy.
    ''' </summary>
    Private Sub cardshowF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim CancelAction As Boolean
        Dim DeviceX As New DeviceType
        DeviceX.Initialize()

        EscKeyDown = False
        If Not InitDone Then
            MousePointer = 11
            ' DoEvents lets the wait cursor appear before the database work starts.
            Application.DoEvents()

            InitDone = True
            ' Checks the details-view button, item 7, whose tooltip Load takes from
            ' mView_ListMode(3).
            CType(tbToolBar.Items.Item(7), ToolStripButton).Checked = True

            'get current device(s)
            TaggedDevices = 0
            ' TaggedDevices is zeroed first, so a call that finds nothing leads to the no-devices
            ' message below.
            Get_TaggedDevices(CStr(Me.Tag), TaggedDevices, IsHandheld, IsModem, CancelAction, False)

            If CancelAction Then
                MousePointer = 0
                StartUnloadTimer()
                Exit Sub

            End If

            If TaggedDevices = 0 Then
                MsgBox1(LG(318), MsgBoxStyle.Information, "")
                MousePointer = 0
                StartUnloadTimer()
                Exit Sub

            End If

            ' For a handheld or modem, the first tagged device is passed to
            ' Get_ZuodevDevicesOrAreas and TaggedDevices is checked again. A zero result shows a
            ' message naming that device.
            If IsHandheld Or IsModem Then
                DeviceX = DEVICE1.xdevice(1)
                HANDHELD1.Get_ZuodevDevicesOrAreas(False, DeviceX, 0, TaggedDevices, CancelAction)

                If CancelAction Then
                    MousePointer = 0
                    StartUnloadTimer()
                    Exit Sub
                End If

                If TaggedDevices = 0 Then
                    MsgBox1(using1S(LG(678), DeviceX.DeviceDesc), MsgBoxStyle.Information, "") 'fehler
                    MousePointer = 0
                    StartUnloadTimer()
                    Exit Sub
                End If

            End If

            If V10_VERSION Then
                ' In V10 builds, delete is enabled only when bit 8 is set in ZUGRIFFSRECHT(10).
                mGrants_Delete.Enabled = ((ZUGRIFFSRECHT(10) And 8) = 8)
                cmsGrants_Delete.Enabled = ((ZUGRIFFSRECHT(10) And 8) = 8)
            End If

            ' ShowAll is True only when DoShowAll was set to CStr(vbYes), which is "6".
            Get_Devices_Cards(xDoShowAll = CStr(vbYes))

            MousePointer = 0
        End If
        ' Setting ulUser after loading routes later user close requests through the deferral in
        ' FormClosing.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub cardreadF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        lvCardShow.DisableBackColorAutoSet = False
    End Sub

    Private Sub cardshowF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        lvCardShow.DisableBackColorAutoSet = True
    End Sub

	Private Sub cardshowF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' cardshowF_loaded is a shared flag reset in Disposed, so this setup runs once per form
        ' lifetime.
        If cardshowF_loaded Then Exit Sub
        cardshowF_loaded = True
        UnloadMode = UnloadModeEnum.ulLoading

        ' The saved size defaults to 660 x 420 and is clamped to the primary screen before
        ' centring, so a size saved on a larger display still fits.
        Me.Width = CInt(GetSetting(AppTitle, "Settings", "cardshowF_PWidth", CStr(660)))
        Me.Height = CInt(GetSetting(AppTitle, "Settings", "cardshowF_PHeight", CStr(420)))

        If Me.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then Me.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        If Me.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then Me.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        CenterToScreen()

        imgList1 = imgLargeIcons
        imgList2 = imgSmallIcons
        lvCardShow.Icons = imgList1
        lvCardShow.SmallIcons = imgList2

        Text = ELS4_INFO & LG(1075) 'Karten
        lblTitle.Text = LG(1079) 'Reservierte Karten

        ' Columns from a previous use are cleared because Get_Devices_Cards appends headers rather
        ' than replacing them.
        If lvCardShow.ColumnHeaders.Count > 0 Then
            lvCardShow.Clear(True)
        End If

        mFile.Text = LG(17) 'Datei
        mFile_Print.Text = LG(20) 'drucken
        mFile_Exit.Text = LG(6) 'beenden

        mView.Text = LG(28) 'mView
        mView_ListMode(0).Text = LG(29) 'grosse Symbole
        mView_ListMode(1).Text = LG(30) 'kleine Symbole
        mView_ListMode(2).Text = LG(31) 'liste
        mView_ListMode(3).Text = LG(32) 'details

        mGrants.Text = "" 'RechteNr(s)
        mGrants_Edit.Text = using1S(LG(607), LG(1077)) 'RechteNr Edit -> Transponder-Rechte
        cmsGrants_Edit.Text = RemoveShortCut(mGrants_Edit.Text)
        mGrants_Delete.Text = LG(1011) 'delete
        cmsGrants_Delete.Text = RemoveShortCut(mGrants_Delete.Text)

        ' Delete entries exist only in V10 builds without XXX_TRANSPONDER. Shown may still disable
        ' them by permission.
        mGrants_Delete.Visible = (V10_VERSION And Not XXX_TRANSPONDER)
        cmsGrants_Delete.Visible = (V10_VERSION And Not XXX_TRANSPONDER)

        mStamm.Text = ""
        mStamm_Edit.Text = LG(679) 'Edit
        cmsStamm_Edit.Text = RemoveShortCut(mStamm_Edit.Text)

        ' Tooltips are taken from the menu texts. View buttons 4 to 7 follow mView_ListMode 0 to
        ' 3, the same mapping mView_ListMode_Click relies on.
        tbToolBar.Items.Item(1).ToolTipText = TTText(mFile_Print.Text)
        tbToolBar.Items.Item(2).ToolTipText = TTText(mFile_Exit.Text)

        tbToolBar.Items.Item(4).ToolTipText = TTText(mView_ListMode(0).Text)
        tbToolBar.Items.Item(5).ToolTipText = TTText(mView_ListMode(1).Text)
        tbToolBar.Items.Item(6).ToolTipText = TTText(mView_ListMode(2).Text)
        tbToolBar.Items.Item(7).ToolTipText = TTText(mView_ListMode(3).Text)

        tbToolBar.Items.Item(9).ToolTipText = mGrants_Edit.Text

        EscKeyDown = False
        ' The saved window state is applied last, after size and position. A stored 2 comes from a
        ' close while maximized.
        Me.WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "cardshowF_WindowState", CStr(0))))
    End Sub


    Private Sub cardshowF_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A close while the form is live is cancelled and replayed through UnloadTimer and Unload,
        ' which save the window settings. Closes under any other UnloadMode, including the one
        ' Unload issues, pass through.
        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
            e.Cancel = True
            Exit Sub

        End If
    End Sub

	Private Sub cardshowF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        cardshowF_loaded = False
	End Sub

    Private Sub lvCardshow_ClickX() Handles lvCardShow.ClickX
        ' The static InsideSub flag blocks re-entry while the menus are being adjusted.
        Static InsideSub As Boolean

        Dim SelectCount As Integer
        Dim StammTypIdx As Integer
        Dim i As Integer
        Dim StammTypExistX(4) As Boolean

        If InsideSub Then Exit Sub
        InsideSub = True

        ' Only a click preceded by a plain right-button press adjusts the context menu. Left
        ' clicks leave it unchanged.
        If lvRightButton Then
            lvRightButton = False

            With lvCardShow
                For i = 0 To .ListItems.Count - 1
                    If .ListItems.Item(i).Selected Then
                        SelectCount = SelectCount + 1
                        ' The item Tag holds StammTyp. Values outside 1 to 4 map to slot 0 of
                        ' StammTypExistX.
                        StammTypIdx = valI(CStr(.ListItems.Item(i).Tag))
                        Select Case StammTypIdx
                            Case 1 To 4
                            Case Else
                                StammTypIdx = 0
                        End Select

                        ' When StammtypenSelectX is 1 or less, the scan stops at the first
                        ' selected item, so SelectCount stays 1 and that item's type decides the
                        ' menu.
                        If StammtypenSelectX <= 1 Then Exit For
                        StammTypExistX(StammTypIdx) = True
                    End If
                Next
            End With

            mGrants_Edit.Enabled = True
            cmsGrants_Edit.Enabled = True

            mGrants_SBits.Enabled = True
            cmsGrants_SBits.Enabled = True

            ' One selected record gets the grants menu if its type may be updated, else the
            ' record-edit menu. Several records get the grants menu, with edit and sBits disabled
            ' if any selected type may not be updated. No selection leaves the menu unchanged.
            If SelectCount = 1 Then
                If StammTypUpdOk(StammTypIdx) Then
                    lvCardShow.ContextMenuStrip = cmsGrants
                Else
                    lvCardShow.ContextMenuStrip = cmsStamm
                End If
            ElseIf SelectCount > 1 Then
                For i = 0 To 4
                    If StammTypExistX(i) And StammTypUpdOk(i) = False Then
                        mGrants_Edit.Enabled = False
                        cmsGrants_Edit.Enabled = False

                        mGrants_SBits.Enabled = False
                        cmsGrants_SBits.Enabled = False

                        Exit For
                    End If
                Next
                lvCardShow.ContextMenuStrip = cmsGrants

            Else
                InsideSub = False
                Exit Sub

            End If
        End If
        InsideSub = False
    End Sub


    Private Sub lvCardshow_DblClick() Handles lvCardShow.DblClick
        ' Without a selected item the method only beeps.
        If lvCardShow.SelectedItem Is Nothing Then
            BeepZ()
            Exit Sub
        End If

        MousePointer = 11
        Dim VornameX As String = ""
        Dim NameX As String = ""
        Dim ZuodevDeviceX As Integer
        Dim StammNr As Integer
        Dim StammTyp As String = ""
        Dim sql As String = ""
        Dim needmorestuff As Boolean = False

        'Get stamm info
        With lvCardShow.SelectedItem
            ' The type code and serial are cut from the item key at positions 3-4 and 6-13 and
            ' quoted with AddHk for Get_StammInfo.
            NameX = AddHk(Mid(.Name, 3, 2))
            VornameX = AddHk(Mid(.Name, 6, 8))
        End With

        If Not Get_StammInfo("", NameX, VornameX, StammNr, StammTyp, sql, "", needmorestuff, ZuodevDeviceX) Then
            MsgBox1(LG(642), MsgBoxStyle.Information, "")
            MousePointer = 0
            Exit Sub
        End If

        ' An open record editor for a different StammTyp is unloaded before Edit_Stamm opens the
        ' selected record.
        If stammF_loaded Then
            If stamm.StammTyp.Value <> StammTyp Then
                stammF.Unload()
            End If
        End If

        ' ZuoDeviceNr passes the first tagged device into Edit_Stamm and is reset to 0 right
        ' after.
        stamm.ZuoDeviceNr = xdevice(1).DeviceNr
        Edit_Stamm(StammNr, StammTyp, False)
        stamm.ZuoDeviceNr = 0

        ' When sBits are shown, the row is always refreshed. Otherwise it is refreshed only if the
        ' editor is still loaded and its Tag is not "cancel".
        If SBitsVisible Then
            Refresh_Devices_Card(StammNr, lvCardShow.SelectedItem)
        Else
            If stammF_loaded Then
                If CStr(stammF.Tag) <> "cancel" Then
                    Refresh_Devices_Card(StammNr, lvCardShow.SelectedItem)
                End If
            End If
        End If

        MousePointer = 0
    End Sub

    Private Sub lvCardShow_KeyPressX(ByRef KeyAscii As Integer) Handles lvCardShow.KeyPressX
        Static InsideSub As Boolean

        ' Enter is consumed (KeyAscii set to 0) and handled as a double-click. The static flag
        ' stops a nested Enter while the editor runs.
        If KeyAscii = 13 Then
            KeyAscii = 0
            If InsideSub Then Exit Sub
            InsideSub = True
            lvCardshow_DblClick()
            InsideSub = False

        End If
    End Sub

    Private Sub lvCardShow_MouseDownX(ByVal mButton As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Handles lvCardShow.MouseDownX
        ' mButton 2 with Shift 0 marks a plain right-button press for the following ClickX.
        lvRightButton = (mButton = 2 And Shift = 0)
    End Sub


    Private Sub lvCardShow_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvCardShow.xStartFind
        ' Find_lv receives this form, f1 and the list view. findlvF_loaded is reported back to the
        ' caller as True.
        Find_lv(Me, f1, lvCardShow, FindNext)
        findlvF_loaded = True
    End Sub

	Public Sub mFile_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Exit.Click
        StartUnloadTimer()
	End Sub

    Public Sub mFile_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Print.Click
        MousePointer = 11
        Dim TmpDir As String = TS_SESSION_ID + "cardshow.$$$"
        Print_ListView_lv(Me, lvCardShow, LG(1075), lblTitle.Text, TmpDir, False)
        MousePointer = 0
    End Sub

	''' <summary>
	''' Runs the grant-edit dialog. The device count goes in through granteditF.Tag, and cmdOk.Tag
	''' starts as "Key_Devices". After OK, cmdOk.Tag is read back as the number of changed cards,
	''' and each selected row is refreshed. DisconnectQuadalin runs whether or not the connection
	''' succeeded.
	''' </summary>
	Private Sub mGrantsX_Edit_Click()
        Dim DialogResultX As System.Windows.Forms.DialogResult
        Dim changed As Integer
        Dim i As Integer
        Dim msg As String
        Dim StammNr As Integer

        MousePointer = 11
        If ConnectAsQuadalin() Then
            granteditF.Tag = CStr(TaggedDevices)
            granteditF.cmdOk.Tag = "Key_Devices"
            DialogResultX = granteditF.ShowDialog()
            DoEvents(False)

            If DialogResultX = Windows.Forms.DialogResult.OK Then
                changed = valI(CStr(granteditF.cmdOk.Tag))
                If changed > 0 Then
                    With lvCardShow
                        ' DoEvents every 20 rows keeps the window responsive. StammNr is taken
                        ' from the item key starting at character 15.
                        For i = 0 To .SelectCount - 1
                            If i Mod 20 = 0 Then Application.DoEvents()
                            StammNr = valI(Mid(.SelectedItems.Item(i).Name, 15))
                            Refresh_Devices_Card(StammNr, .SelectedItems.Item(i))
                        Next
                    End With

                    ' The message uses the singular text for one change and the counted text
                    ' otherwise.
                    If changed = 1 Then
                        msg = LG(1081) 'eine karte ist
                    Else
                        msg = using1I(LG(1082), changed) ' # karten sind 
                    End If
                Else
                    msg = LG(1083) 'keine karte wurde bearbeitet
                End If
                MsgBox1(msg, MsgBoxStyle.Information, "")
            End If

            granteditF.Unload()
        End If
        DisconnectQuadalin()
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Same flow as the grant edit, for the sBits dialog. "cancel" and "0" are preset, so a dialog
    ''' that writes nothing back counts as no change. Selected rows are found by scanning every
    ''' item.
    ''' </summary>
    Private Sub mGrantsX_SBits_Click()
        Dim DialogResultX As System.Windows.Forms.DialogResult
        Dim changed As Integer
        Dim i As Integer
        Dim msg As String
        Dim StammNr As Integer

        MousePointer = 11
        If Not ConnectAsQuadalin() Then
        Else
            grantsbitsF.Tag = "cancel"
            grantsbitsF.cmdOk.Tag = "0"
            DialogResultX = grantsbitsF.ShowDialog()
            DoEvents(False)

            If DialogResultX <> Windows.Forms.DialogResult.OK Then
                grantsbitsF.Unload()
            Else
                changed = valI(CStr(grantsbitsF.cmdOk.Tag))
                If changed > 0 Then
                    With lvCardShow
                        For i = 0 To .ListItems.Count - 1
                            If .ListItems(i).Selected Then
                                StammNr = valI(Mid(.ListItems(i).Name, 15))
                                Refresh_Devices_Card(StammNr, .ListItems(i))
                            End If
                        Next
                    End With

                    If changed = 1 Then
                        msg = LG(1081) 'eine karte ist
                    Else
                        msg = using1I(LG(1082), changed) ' # karten sind 
                    End If
                Else
                    msg = LG(1083) 'keine karte wurde bearbeitet
                End If
                MsgBox1(msg, MsgBoxStyle.Information, "")

                grantsbitsF.Unload()
            End If
        End If

        DisconnectQuadalin()
        MousePointer = 0
    End Sub


    ''' <summary>
    ''' Same flow for the AB dialog used with 4D/4F devices. It refreshes the selected rows when
    ''' changes are reported but shows no summary message.
    ''' </summary>
    Private Sub mGrantsX_AB_Click()
        Dim DialogResultX As System.Windows.Forms.DialogResult
        Dim changed As Integer
        Dim i As Integer
        Dim StammNr As Integer

        MousePointer = 11
        If Not ConnectAsQuadalin() Then
        Else
            grantabF.Tag = "cancel"
            grantabF.cmdOk.Tag = "0"
            DialogResultX = grantabF.ShowDialog()
            DoEvents(False)

            If DialogResultX <> Windows.Forms.DialogResult.OK Then
                grantabF.Unload()
            Else
                changed = valI(CStr(grantabF.cmdOk.Tag))
                If changed > 0 Then
                    With lvCardShow
                        For i = 0 To .ListItems.Count - 1
                            If .ListItems(i).Selected Then
                                StammNr = valI(Mid(.ListItems(i).Name, 15))
                                Refresh_Devices_Card(StammNr, .ListItems(i))
                            End If
                        Next
                    End With

                End If

                grantabF.Unload()

            End If
        End If

        DisconnectQuadalin()
        MousePointer = 0
    End Sub

    Public Sub mStamm_Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_Edit.Click
        ' Record editing reuses the double-click path.
        lvCardshow_DblClick()
    End Sub

    Public Sub mGrants_Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mGrants_Edit.Click
        ' Each command only records its number and starts Timer1 for 10 ms, so the dialog or
        ' delete runs from Timer1_Tick after this handler has returned.
        mGrantsIndex = 1
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Public Sub mGrants_SBits_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mGrants_SBits.Click
        mGrantsIndex = 2
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub


    Public Sub mGrants_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mGrants_Delete.Click
        mGrantsIndex = 3
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Public Sub cmsStamm_Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsStamm_Edit.Click
        lvCardshow_DblClick()
    End Sub

    Public Sub cmsGrants_Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsGrants_Edit.Click
        mGrantsIndex = 1
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Public Sub cmsGrants_SBits_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsGrants_SBits.Click
        mGrantsIndex = 2
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub
    Public Sub cmsGrants_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsGrants_Delete.Click
        mGrantsIndex = 3
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Public Sub mView_ListMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_ListMode.Click
        ' Index is the clicked entry's position in the control array. OldMode is the current view
        ' converted to the same 0-3 numbering.
        Dim Index As Short = mView_ListMode.GetIndex(CType(sender, ToolStripMenuItem))
        Dim OldMode As Integer = CToVb6LvView(lvCardShow.View)

        mView_ListMode(CShort(OldMode)).Checked = False
        ' View buttons sit at toolbar positions 4 to 7, so mode n maps to item n+4; details (3) is
        ' item 7.
        CType(tbToolBar.Items.Item(OldMode + 4), ToolStripButton).Checked = False

        lvCardShow.View = CToVb8LvView(Index)
        mView_ListMode(Index).Checked = True
        CType(tbToolBar.Items.Item(Index + 4), ToolStripButton).Checked = True
    End Sub

    Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click, _tbToolBar_Button9.Click, _tbToolBar_Button10.Click
        Dim Button As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        ' Buttons are dispatched by their Tag text. A Tag not listed here does nothing.
        Select Case CStr(Button.Tag)
            Case "Print"
                mFile_Print_Click(mFile_Print, New System.EventArgs())
            Case "Exit"
                mFile_Exit_Click(mFile_Exit, New System.EventArgs())
            Case "ViewLarge"
                mView_ListMode_Click(mView_ListMode(0), New System.EventArgs())
            Case "ViewSmall"
                mView_ListMode_Click(mView_ListMode(1), New System.EventArgs())
            Case "ViewList"
                mView_ListMode_Click(mView_ListMode(2), New System.EventArgs())
            Case "ViewDetails"
                mView_ListMode_Click(mView_ListMode(3), New System.EventArgs())
            Case "GrantsEdit"
                mGrants_Edit_Click(mGrants_Edit, New System.EventArgs())

        End Select
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling first makes each command run once per timer start.
        Timer1.Enabled = False
        If mGrantsIndex = 1 Then
            mGrantsX_Edit_Click()
        ElseIf mGrantsIndex = 2 Then
            ' Command 2 opens the AB dialog for 4D/4F devices and the sBits dialog otherwise.
            If IsProBSDevice Then
                mGrantsX_AB_Click()
            Else
                mGrantsX_SBits_Click()
            End If
        ElseIf mGrantsIndex = 3 Then
            ' Confirmation is asked only when more than one row is selected. Not ask is passed to
            ' Delete_Stamm, so that argument is True only for a single selection.
            Dim ask As Boolean = (lvCardShow.SelectCount > 1)
            Dim changed As Boolean
            Dim doScan As Boolean
            Dim selectcount As Integer
            Dim ItemCount As Integer
            Dim iOffset As Integer
            Dim Item As ListViewItem
            Dim Name As String

            If ask Then If MsgBox1(LG(1012), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then Exit Sub 'Wollen Sie wirklich alle selektierten Karten löschen.

            selectcount = lvCardShow.SelectCount
            ItemCount = lvCardShow.ListItems.Count
            ' With nothing selected or an empty list, the method beeps and stops.
            If selectcount = 0 Or ItemCount = 0 Then BeepZ() : Exit Sub

            With lvCardShow
                Do While True
                    ' The search restarts at offset 0 on each pass because removing a row shifts
                    ' the indices. The loop ends when no selected row remains or Delete_Stamm
                    ' returns False.
                    iOffset = 0
                    Item = lvCardShow.Get_NextSelected(iOffset)
                    If Item Is Nothing Then Exit Do

                    ' Delete_Stamm receives "S-XX-" followed by the StammNr taken from character
                    ' 15 of the item key.
                    Name = "S-XX-" & Mid(Item.Name, 15)
                    If Not Delete_Stamm(Name, Not ask, True, changed) Then Exit Do
                    If changed Then
                        lvCardShow.ListItems.RemoveAt(Item.Index)
                        Item = Nothing
                        doScan = True
                    End If
                Loop
            End With

            ' Commit runs only if at least one row was removed. If it fails, Rollback runs and the
            ' form closes.
            If doScan Then
                If Not Commit() Then
                    Rollback()
                    MousePointer = 0
                    StartUnloadTimer()
                    Exit Sub
                End If
            End If
        End If
    End Sub


    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' One-shot: the timer is disabled before Unload closes the form.
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
