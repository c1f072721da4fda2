' Collects the Mandant helpers that the forms and data code share. They fill a combo box or the
' selection dialog from quadalin.VMandanten, look up which Mandant owns a device or a master
' record, and insert or delete rows in the MandantenStamm and MandantenDevice link tables. They
' also build WHERE fragments that limit a query to one Mandant. Most of the work depends on the
' globals HAENDLER_VERSION, ShowMandant, USE_FBSQL and mandant. MandantSelectX1 is the entry point
' that appends the fragment MandantSelectX builds, and Insert_MandantenHandheld0 copies a device's
' links through Insert_MandantenDevice.
Option Explicit On 

Imports skctrl4
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6

Module MANDANT1
    Public Mandant0_AllOk As Boolean


    ''' <summary>
    ''' Both lookups must succeed before anything is shown; on the first DbError the sub returns
    ''' silently and leaves DbError set for the caller. LG(1104) is added as a second paragraph only
    ''' for a DBA while mandant.MandantSel is set.
    ''' </summary>
    Public Sub MandantDeviceErrInfo(ByVal DeviceTyp As String, ByVal xDeviceNr As String,
                                    ByVal info1 As String, ByRef DbError As Boolean)
        Dim DeviceTypDesc As String = Get_DeviceTypDesc(DeviceTyp, DbError)
        If DbError Then Exit Sub
        Dim DeviceDesc As String = Get_DeviceDesc(xDeviceNr, DbError)
        If DbError Then Exit Sub
        Dim info As String = info1 & vbCrLf
        info = info & using2S(LG(1106), DeviceTypDesc, DeviceDesc)
        If UserIsDBA And mandant.MandantSel Then
            info = info & vbCrLf & vbCrLf & LG(1104)
        End If
        MsgBox1(info, MsgBoxStyle.Information, "")
    End Sub

    ''' <summary>
    ''' Same as MandantDeviceErrInfo for master records, except that the number arrives as text and
    ''' goes through valI before the description lookup.
    ''' </summary>
    Public Sub MandantStammErrInfo(ByVal StammTyp As String, ByVal xStammNr As String,
                                   ByVal info1 As String, ByRef DbError As Boolean)
        Dim StammTypDesc As String = Get_StammTypDesc(StammTyp, DbError)
        If DbError Then Exit Sub
        Dim StammDesc As String = Get_StammDesc(valI(xStammNr), DbError)
        If DbError Then Exit Sub
        Dim info As String = info1 & vbCrLf
        info = info & using2S(LG(1106), StammTypDesc, StammDesc)
        If UserIsDBA And mandant.MandantSel Then
            info = info & vbCrLf & vbCrLf & LG(1104)
        End If
        MsgBox1(info, MsgBoxStyle.Information, "")
    End Sub

    ''' <summary>
    ''' With ShowMandant the number comes from the item data of the combo's selection, and no
    ''' selection gives 0. Without ShowMandant the combo is ignored and the session's
    ''' mandant.MandantNr is returned.
    ''' </summary>
    Public Function Get_MandantNr_cb(ByVal cbMandant As ctrl_cb) As Integer
        Dim MandantNr As Integer

        If ShowMandant Then
            With cbMandant
                If .SelectedIndex = -1 Then
                    MandantNr = 0
                Else
                    MandantNr = GetItemData(cbMandant, .SelectedIndex)
                End If
            End With
        Else
            MandantNr = mandant.MandantNr
        End If

        Return MandantNr
    End Function

    ''' <summary>
    ''' Refills cb from quadalin.VMandanten and returns True after a successful read. On a read
    ''' failure it returns the default False, and cb has already been cleared.
    ''' </summary>
    Public Function Get_Mandanten_cb(ByVal xMandantNr As Integer,
                                     ByVal MinMandant As Integer,
                                     ByVal cb As ctrl_cb) As Boolean


        If cb.Items.Count > 0 Then
            cb.Items.Clear()
        End If

        Dim MandantNr, newIndex, index As Integer
        Dim cols As Integer = 2
        ' The buffer holds MAX_MANDANT rows, plus one when MinMandant is 0 so that Mandant 0 fits
        ' as well; with MAX_MANDANT = 10 that gives 11.
        Dim rows As Integer = MAX_MANDANT
        If MinMandant = 0 Then rows += 1
        Dim found As Boolean
        Dim rowcnt As Integer
        ' VB array bounds are upper indices, so rows and columns run 0..rows and 0..cols; the
        ' loops below use index 1 upward.
        Dim fields(rows, cols) As String
        Dim xtable, xfields, xwhere, xsort As String
        xtable = "quadalin.VMandanten"
        xfields = "MandantNr,Beschreibung"
        xwhere = "where MandantNr >=" & MinMandant
        xsort = ""

        If Not ReadXRowsXFields(xtable, xfields, xwhere, xsort,
                                cols, rows, fields, 100, rowcnt, found, 0, 0) Then
            fields = Nothing
            Exit Function
        End If

        For index = 1 To rowcnt
            MandantNr = valI(fields(index, 1))
            ' The shown text is the padded number followed by the description in parentheses. The
            ' number itself is kept separately as item data, which is what Get_MandantNr_cb reads
            ' back.
            newIndex = cb.Items.Add(using2S("# (#)",
                                            strSpaceS(fields(index, 1), 4),
                                            fields(index, 2)))

            SetItemData(cb, newIndex, MandantNr)
            ' The item whose number equals xMandantNr becomes selected. If xMandantNr is not among
            ' the rows, this loop selects nothing.
            If MandantNr = xMandantNr Then
                cb.SelectedIndex = newIndex
            End If
        Next

        fields = Nothing
        Get_Mandanten_cb = True

    End Function

    ''' <summary>
    ''' Counts the rights rows for the devices in xDevices that belong to MandantNr. xDevices is
    ''' pasted verbatim inside "in (...)", so it must already be a comma-separated list of numbers.
    ''' </summary>
    Public Function Get_Mandant_DeviceRechte(ByVal xDevices As String,
                                             ByVal MandantNr As Integer,
                                             ByRef found As Integer) As Boolean
        found = 0
        Dim cols As Integer = 1
        Dim rows As Integer = 1
        Dim dbErr As Boolean
        Dim rowcnt As Integer
        Dim fields(rows, cols) As String
        Dim xtable, xfields, xwhere, xsort As String
        xtable = "quadalin.VDevice_Rechte"
        xfields = "count(StammMandantNr)"
        xwhere = using2S("where DeviceNr in (#) and StammMandantNr=#", xDevices, CStr(MandantNr))
        xsort = ""

        If Not ReadXRowsXFields(xtable, xfields, xwhere, xsort,
                                cols, rows, fields, 100, rowcnt, dbErr, 0, 0) Then
            fields = Nothing
            Exit Function
        End If
        ' Returns True only when a count row came back, and then found holds that count. On any
        ' failure found stays 0 and the result is False.
        If rowcnt = 0 Then
            fields = Nothing
            Exit Function
        Else
            found = valI(fields(1, 1))
            fields = Nothing
            Get_Mandant_DeviceRechte = True
        End If

    End Function

    ''' <summary>
    ''' Lets the user pick a Mandant in selectF and returns the pick in MandantNr, which starts as
    ''' the session's number. A user with a personal Mandant list sees only those entries.
    ''' </summary>
    Public Function Select_Mandant(ByVal ShowMandant0 As Boolean, ByRef MandantNr As Integer) As Boolean
        Dim answer As DialogResult
        Dim list As String
        Dim index, cnt, xMandantNr As Integer
        Dim lvItem As ListViewItem
        Dim cols, rows As Integer
        Dim noMandantDesc As Boolean
        Dim fields(,) As String
        Dim MndtFilter As String = ""
        Dim MndtFound As Boolean
        Dim xtable As String
        Dim xfields As String
        Dim xwhere As String
        Dim xsort As String
        Dim dbErr As Boolean
        Dim key As String
        Dim text As String

        Dim OneMandantOnly As Boolean
        Dim Mandanten() As String
        Dim Mndt As String = ""

        Select_Mandant = False
        MandantNr = mandant.MandantNr

        ' When the user has a Mandant list, MndtFilter limits the query to it. If the current
        ' number is not in the list, the first listed number is preselected instead; for example,
        ' list "3,5" with current 4 gives 3. When no list is found and noMandantDesc is set, the
        ' function returns False at once.
        If USER1.SelectUserOtherData_xx5(bediener, Mndt, noMandantDesc) Then
            MndtFilter = using1S(" and MandantNr in (#)", Mndt)
            Mandanten = Split(Mndt, ",")
            If Mandanten.Length > 0 Then
                For index = 0 To Mandanten.Length - 1
                    If CStr(MandantNr) = Mandanten(index) Then
                        OneMandantOnly = True
                        Exit For
                    End If
                Next
                If Not OneMandantOnly Then
                    MandantNr = valI(Mandanten(0))
                End If
            End If
        ElseIf noMandantDesc Then
            Exit Function
        End If


        ' One row more than MAX_MANDANT leaves room for Mandant 0, which ShowMandant0 may include.
        rows = MAX_MANDANT + 1
        cols = 2
        ReDim fields(rows, cols)

        xtable = "quadalin.VMandanten"
        xfields = "MandantNr,Beschreibung"
        If ShowMandant0 Then
            xwhere = "where MandantNr >=0"
        Else
            xwhere = "where MandantNr >0"
        End If
        If MndtFilter <> "" Then
            xwhere &= MndtFilter
        End If
        xsort = ""

        MndtFound = ReadXRowsXFields(xtable, xfields, xwhere, xsort,
                                    cols, rows, fields, 100, cnt, dbErr, 0, 0)
        If Not MndtFound Then
            fields = Nothing
            Exit Function
        End If

        With selectF
            .Text = LG(441)
            .lblSelect.Text = LG(442)
        End With

        ' Each entry is built as a six-character key, "M-" plus the four-character number,
        ' directly followed by the display text. The second loop depends on that fixed layout to
        ' split the entry again by position.
        With selectF.lstSort
            .Items.Clear()
            For index = 1 To cnt
                xMandantNr = valI(fields(index, 1))
                key = "M-" & str0(xMandantNr, 4)
                text = Format2(fields(index, 1), fields(index, 2))
                .Items.Add(key & text)
            Next
        End With

        With selectF.lvSelect
            .Clear(True)
            .ColumnHeaders.Add(LG(211), CPixelsX(CTwipsX(.Width) - 345), HorizontalAlignment.Left)
            .MultiSelect = False
            For index = 1 To selectF.lstSort.Items.Count
                ' For an entry such as "M-0012Name", characters 3 to 6 give 12, characters 1 to 6
                ' give the key "M-0012", and everything from character 7 is the text.
                xMandantNr = valI(Mid(GetItemString(selectF.lstSort, index - 1), 3, 4))
                key = Mid(GetItemString(selectF.lstSort, index - 1), 1, 6)
                text = Mid(GetItemString(selectF.lstSort, index - 1), 7)
                lvItem = .ListItems.Add(key, text, 8)
                ' The row matching MandantNr, which may have been adjusted from the user list
                ' above, starts out selected.
                lvItem.Selected = (xMandantNr = MandantNr)
            Next
        End With
        selectF.lstSort.Items.Clear()
        fields = Nothing

        ScreenMousePointer = 0
        selectF.HelpContextID = 0
        answer = selectF.ShowDialog()
        DoEvents(False)
        ' A cancelled dialog returns False only when no user list applies. With a list, cancel
        ' still returns True, and MandantNr keeps the current or first allowed number.
        If answer <> Windows.Forms.DialogResult.OK Then
            If MndtFilter = "" Then
                Exit Function
            End If
        Else
            list = CStr(selectF.Tag)
            ' selectF.Tag holds the chosen key. Skipping the "M-" prefix parses the number, so
            ' "M-0012" becomes 12.
            MandantNr = valI(Mid(list, 3))
        End If
        Select_Mandant = True
    End Function

    Public Function Get_Mandant_Desc(ByVal MandantNr As Integer, ByRef DbError As Boolean) As String
        Return Get_Field("quadalin.VMandanten", "Beschreibung",
                         "where MandantNr=" & MandantNr, DbError, False)
    End Function

    ''' <summary>
    ''' Reads the MandantNr column of the device row as text and converts it with valI; DbError
    ''' reports the read.
    ''' </summary>
    Public Function Get_Device_Mandant(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim res As String = Get_Field("quadalin.Devices",
                                      "MandantNr",
                                      "where DeviceNr=" & CStr(DeviceNr),
                                      DbError, False)
        Return valI(res)
    End Function

    Public Function Get_Stamm_Mandant(ByVal StammNr As Integer, ByRef DbError As Boolean) As Integer
        Dim res As String = Get_Field("quadalin.Stamms",
                                      "MandantNr",
                                      "where StammNr=" & CStr(StammNr),
                                      DbError, False)
        Return valI(res)
    End Function

    ''' <summary>
    ''' Without HAENDLER_VERSION, only records owned by Mandant 0 pass. With it, a record that has
    ''' its own nonzero StammMndt must match MandantNr exactly. Only records with StammMndt 0 are
    ''' checked against the VMandantenStamm link view; for example, StammMndt 0 and MandantNr 5 with
    ''' a link row yields "5" and True. A read error returns False with DbError set.
    ''' </summary>
    Public Function Check_MandantenStamm(ByVal StammNr As Integer,
                                         ByVal StammMndt As Integer,
                                         ByVal MandantNr As Integer,
                                         ByRef DbError As Boolean) As Boolean
        DbError = False
        If Not HAENDLER_VERSION Then
            If StammMndt = 0 Then
                Return True
            End If
            Return False
        End If
        If StammMndt <> 0 Then
            Return (StammMndt = MandantNr)
        End If

        Dim res As String = Get_Field("quadalin.VMandantenStamm",
                                      "MandantNr",
                                      "where StammNr=" & CStr(StammNr) &
                                      " and MandantNr=" & CStr(MandantNr),
                                      DbError, False)
        If DbError Then
            Return False
        End If
        Return (res = CStr(MandantNr))

    End Function

    Public Function Insert_EreignisInfoDevice(ByVal EreignisInfoNr As Integer,
                                              ByVal DeviceNr As Integer,
                                              ByVal DoCommit As Boolean) As Boolean
        Dim sqlstr, value As String
        Dim orig As Boolean

        value = CStr(EreignisInfoNr) & ", " & CStr(DeviceNr)
        sqlstr = using2S("insert into # values(#)",
                         "quadalin.Ereignis_Info_Devices", value)
        ' The orig output of the insert is not looked at here; only the success of the call
        ' decides the result.
        If Not SQL_ExecInsertStatement("quadalin.Ereignis_Info_Devices", "", "",
                                       sqlstr, -193, orig, "", -1, DoCommit) Then
            Exit Function
        End If

        Return True
    End Function


    Public Function Insert_MandantenStamm(ByVal StammNr As Integer,
                             ByVal MandantNr As Integer,
                             ByVal DoCommit As Boolean,
                             ByRef MndtStammInsertDone As Boolean,
                             Optional ByVal DoJournal As Boolean = True) As Boolean
        Dim sqlstr, value, key As String
        Dim orig As Boolean
        MndtStammInsertDone = False
        ' Outside HAENDLER_VERSION, or for Mandant 0, no link row is written. The call still
        ' reports success, with MndtStammInsertDone False.
        If Not HAENDLER_VERSION Or MandantNr = 0 Then
            Return True
        End If

        value = CStr(StammNr) & ", " & CStr(MandantNr)
        sqlstr = using2S("insert into # values(#)",
                         "quadalin.MandantenStamm", value)
        key = Get_KartenName20(StammNr)
        ' The insert statement already contains the real number, so switching to -1 changes only
        ' the value handed to SQL_ExecInsertStatement alongside the key and bediener.
        If Not DoJournal Then MandantNr = -1

        If Not SQL_ExecInsertStatement(TBL_STAMMSATZ, "", key, sqlstr,
                                       -193, orig, bediener, MandantNr,
                                       DoCommit) Then
            Exit Function
        End If
        ' The insert counts as done only when orig comes back False.
        MndtStammInsertDone = Not orig
        Return True
    End Function

    Public Function Delete_MandantenStamm(ByVal StammNr As Integer,
                                          ByVal MandantNr As Integer,
                                          ByVal DoCommit As Boolean) As Boolean
        Dim sqlstr, where As String
        Dim orig As Boolean

        where = "where StammNr=" & CStr(StammNr)
        ' Mandant 0 widens the delete to every link row of the record, not just one pair.
        If MandantNr <> 0 Then
            where &= " and MandantNr=" & CStr(MandantNr)
        End If
        sqlstr = using2S("delete from # #",
                         "quadalin.MandantenStamm", where)
        If Not SQL_ExecDeleteStatement(TBL_STAMMSATZ, "", "",
                                       sqlstr, 100, orig, "", -1, DoCommit) Then
            Exit Function
        End If

        Return True
    End Function

    Public Function Insert_MandantenDevice(ByVal DeviceNr As Integer,
                                           ByVal MandantNr As Integer,
                                           ByVal DoCommit As Boolean,
                                           ByRef MndtDevInsertDone As Boolean) As Boolean
        Dim sqlstr, value, key, DeviceTypName As String
        Dim orig As Boolean
        MndtDevInsertDone = False
        If Not HAENDLER_VERSION Or MandantNr = 0 Then
            Return True
        End If

        value = CStr(DeviceNr) & ", " & CStr(MandantNr)
        sqlstr = using2S("insert into # values(#)",
                         "quadalin.MandantenDevice", value)
        key = Get_LeserName20(DeviceNr)
        ' orig first serves as the error flag of the device-type lookup. A failed lookup returns
        ' False before anything is inserted, and the same variable is then reused by the insert.
        DeviceTypName = Get_DeviceTyp(CStr(DeviceNr), orig)
        If orig Then
            Exit Function
        End If
        If Not SQL_ExecInsertStatement(TBL_LESER, DeviceTypName, key, sqlstr,
                                       -193, orig, bediener, MandantNr,
                                       DoCommit) Then
            Exit Function
        End If
        MndtDevInsertDone = Not orig
        Return True
    End Function

    ''' <summary>
    ''' Gives HandheldNr the same Mandant links that DeviceNr has, by reading DeviceNr's rows in
    ''' VMandantenDevice and inserting one link for each.
    ''' </summary>
    Public Function Insert_MandantenHandheld0(ByVal HandheldNr As Integer,
                                     ByVal DeviceNr As Integer,
                                     ByVal DoCommit As Boolean) As Boolean
        Dim orig, MndtDevInsertDone As Boolean
        Dim DevInterface As Integer

        If Not HAENDLER_VERSION Then
            Return True
        End If

        Dim lastCol, lastRow, rowcnt As Integer
        Dim index1 As Integer
        Dim fields(,) As String
        Dim xtable, xfields, xwhere As String
        Dim dbError As Boolean

        ' The read buffer is sized by the row count from Get_Count on quadalin.Devices.
        lastRow = Get_Count("quadalin.Devices", "", 1, orig)
        xtable = "quadalin.VMandantenDevice"
        xfields = "MandantNr"
        xwhere = "where DeviceNr=" & CStr(DeviceNr)
        lastCol = 1
        ReDim fields(lastRow, lastCol)

        If Not ReadXRowsXFields(xtable, xfields, xwhere, "", lastCol, lastRow, fields,
                                100, rowcnt, dbError, 0, 0) Then
            fields = Nothing
            Exit Function
        Else
            For index1 = 1 To rowcnt
                ' StringToInt yields 0 as the default, and values of 0 or below are skipped, so no
                ' link is attempted for them.
                DevInterface = StringToInt(fields(index1, 1), 0, 0, 0)
                If DevInterface > 0 Then
                    ' Each insert is passed the caller's DoCommit, so rows written before a failure
                    ' are committed only when DoCommit is True.
                    If Not Insert_MandantenDevice(HandheldNr, DevInterface, DoCommit, MndtDevInsertDone) Then
                        fields = Nothing
                        Exit Function
                    End If
                End If
            Next
            fields = Nothing
            Return True
        End If
    End Function


    ''' <summary>
    ''' As in Delete_MandantenStamm, Mandant 0 removes every link of the device.
    ''' </summary>
    Public Function Delete_MandantenDevice(ByVal DeviceNr As Integer,
                                           ByVal MandantNr As Integer,
                                           ByVal DoCommit As Boolean) As Boolean
        Dim sqlstr, where As String
        Dim orig As Boolean

        where = "where DeviceNr=" & CStr(DeviceNr)
        If MandantNr <> 0 Then
            where &= " and MandantNr=" & CStr(MandantNr)
        End If
        sqlstr = using2S("delete from # #",
                         "quadalin.MandantenDevice", where)
        If Not SQL_ExecDeleteStatement(TBL_LESER, "", "",
                                       sqlstr, 100, orig, "", -1, DoCommit) Then
            Exit Function
        End If

        Return True
    End Function

    ''' <summary>
    ''' Appends the Mandant restriction to xwhere with a leading " and ", so xwhere must already
    ''' hold a where clause. Nothing is added when MandantNr is 0 or below.
    ''' </summary>
    Public Sub MandantSelectX1(ByVal MandantNr As Integer,
                             ByVal xtable As String,
                             ByRef xwhere As String)
        If ShowMandant Then
            If MandantNr > 0 Then
                If HAENDLER_VERSION Then
                    If USE_FBSQL Then
                        ' xtable is ByVal, so stripping the prefix affects only the name passed to
                        ' MandantSelectX, which qualifies it again to match its Case labels.
                        xtable = Remove_QuadaLin(xtable)
                    End If
                    xwhere &= " and " & MandantSelectX(MandantNr, xtable)
                Else
                    ' Without HAENDLER_VERSION, rows of Mandant 0 are let through together with
                    ' the chosen one.
                    xwhere &= using1I(" and MandantNr in (0,#)", MandantNr)
                End If
            End If
        Else
            ' When ShowMandant is off, xwhere stays unchanged and only the global CheckMandant is
            ' set.
            CheckMandant = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the tenant condition for xtable. Under USE_FBSQL the name is first qualified with
    ''' "quadalin." so the Case labels match, and the prefix is stripped from the result again.
    ''' Tables not listed get mandant.MandantSel2 unchanged.
    ''' </summary>
    Public Function MandantSelectX(ByVal MandantNr As Integer,
                             ByVal xtable As String) As String

        Dim sqlstr, dx, _DeviceTbl_ As String

        ' When EvtConnected is set or outside HAENDLER_VERSION, the per-table logic is skipped and
        ' the prepared mandant.MandantSel2 is used.
        If EvtConnected Or Not HAENDLER_VERSION Then  ' Ereignis DB
            Return mandant.MandantSel2
        End If

        _DeviceTbl_ = "MandantNr=" & CStr(MandantNr)
        sqlstr = ""
        If USE_FBSQL Then
            sqlstr = "quadalin."
            ' A name that already carries the prefix is used as it is; in debug mode it also
            ' raises a warning box.
            If InStr(1, xtable, sqlstr,
                     CompareMethod.Text) = 1 Then
                If DO_DEBUGMODE Then
                    MsgBox1("MandantSelectX: " & xtable & " ('quadalin.table' not expected.!)", MsgBoxStyle.Exclamation, "DEBUG")
                End If
            Else
                Dim d As String = xtable
                xtable = sqlstr & d
            End If
        End If

        Select Case xtable
            Case "quadalin.Stamms", _
                 "quadalin.VStamms"
                dx = "StammNr in (select StammNr from quadalin.VMandantenStamm where " & _DeviceTbl_ & ")"
            Case "quadalin.Devices", _
                "quadalin.Devices dx", _
                "quadalin.VDevices", "quadalin.VDevice_Zuordnung", "quadalin.VDevice_Rechte"
                dx = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & _DeviceTbl_ & ")"
            Case "quadalin.VEreignisse", _
                 "quadalin.VEreignis_Info_Devices"
                dx = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & _DeviceTbl_ & ")"
            ' Event infos have no DeviceNr column, so they are reached through the info-to-device
            ' view whose devices are linked to the Mandant.
            Case "quadalin.Ereignis_Infos"
                Dim dx1 As String
                dx1 = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & _DeviceTbl_ & ")"
                dx = "EreignisInfoNr in (select EreignisInfoNr from quadalin.VEreignis_Info_Devices where " & dx1 & ")"
            Case Else
                MandantSelectX = mandant.MandantSel2
                Exit Function
        End Select

        Dim s As String = sqlstr
        ' A row qualifies either through its own MandantNr column or through the link table. For
        ' Mandant 5 and Stamms this gives "(MandantNr=5 or StammNr in (select StammNr from
        ' quadalin.VMandantenStamm where MandantNr=5))".
        sqlstr = "(" & _DeviceTbl_ & " or " & dx & ")"

        If USE_FBSQL Then
            ' Under USE_FBSQL every "quadalin." in the fragment is removed, including the ones
            ' inside the subqueries, so the result matches the unprefixed names used there.
            If InStr(1, sqlstr, s,
                     CompareMethod.Text) > 0 Then
                Dim b As String = sqlstr
                sqlstr = Replace(b, s, "",
                                 1, -1,
                                 CompareMethod.Text)
            End If
        End If
        Return sqlstr
    End Function


End Module
