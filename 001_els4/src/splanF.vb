''' <summary>
''' Exports a permissions plan to an exccom4.splan object and writes an edited plan back into the
''' database. The Show button fills exccom1 in a fixed order (time zones, devices, card holders,
''' then each holder's device rights) and asks it to display the plan. On success it stores the
''' plan's date/time in the settings. The Update button passes the time zones again, registers a
''' fresh Clbk callback and fetches the plan with that saved date/time. CheckSPlanForChanges then
''' turns the callback data into one card block per device and writes it between an opening and a
''' closing Insert_CardBlock call. While either button is working, Frame1 is disabled, and
''' FormClosing refuses to close the form.
''' </summary>
Friend Class splanF
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' One row per card holder in CheckSPlanForChanges. StammNr stays 0 for a skipped holder, which
    ''' keeps that holder out of every card block. tTypSNr holds 5 characters built from 10 hex
    ''' digits, and zeNr holds one time zone character.
    ''' </summary>
    Private Structure ttDatenType
        Dim StammNr As Integer
        Dim tTypSNr As String    'tableID,SNrByte..
        Dim zeNr As String   '1 zeitzone byte
    End Structure
    ''' <summary>
    ''' Created in splanF_Shown through Create_ExcCom. Every exc* function and both button handlers
    ''' use it without checking for Nothing.
    ''' </summary>
    Private exccom1 As exccom4.splan
    ''' <summary>
    ''' Holds a Clbk only while cmdUpdate_Click runs. It is created, registered with exccom1 and
    ''' released there, and CheckSPlanForChanges reads it through a cast.
    ''' </summary>
    Private elsClbk As Object
    ''' <summary>
    ''' Loaded from the settings in splanF_Shown and passed to SchliessPlanHolen. It is empty after
    ''' a failed display, and then Update stays disabled.
    ''' </summary>
    Private SPlanDatumZeit As String
    ''' <summary>
    ''' Comma list of the DeviceNr values picked in the device dialog. Empty means no device
    ''' restriction. It is reset in excDevices and read by excStamm and excRechte.
    ''' </summary>
    Private DeviceList As String
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Makes splanF_Load run its body once. Disposed clears it, and Unload drops the component
    ''' references only while it is set.
    ''' </summary>
    Private FormLoaded As Boolean

    Public Sub Unload() 'External Unload
        ' Drops the references before Close. Close can still be cancelled by FormClosing while
        ' Frame1 is disabled.
        If FormLoaded Then
            If exccom1 IsNot Nothing Then exccom1 = Nothing
            If elsClbk IsNot Nothing Then elsClbk = Nothing
        End If

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Accepts only the codes 0, 11 and 13 and maps each to a cursor. Any other code raises error 5
    ''' after FormMousePtr has already been stored.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value

            Select Case FormMousePtr
                Case 0 '(VbMousePointerConstants.vbDefault)
                    Me.Cursor = System.Windows.Forms.Cursors.Default

                Case 11 '(VbMousePointerConstants.vbHourglass)
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                Case 13 '(VbMousePointerConstants.vbArrowHourglass)
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting

                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Private Sub Sb1Text(ByVal s As String)

        ' Clearing an already empty status item returns at once, which avoids the pause. Text is
        ' shown with trailing dots, and the form pauses after each change so the status item can
        ' repaint.
        If s = "" Then
            If sb1.Items(0).Text = "" Then Exit Sub
            sb1.Items(0).Text = "" : pause(100)
        Else
            sb1.Items(0).Text = s & " .........." : pause(200)
        End If

    End Sub

    '########################

    Private Function Create_ExcCom() As Boolean

        ' Any failure while creating the component shows the error description and returns False.
        ' splanF_Shown then closes the form.
        On Error GoTo err_handler
        exccom1 = New exccom4.splan
        Create_ExcCom = True

EX:     Exit Function
err_handler:
        Dim s As String = Err.Description
        MsgBoxDbg(using2S(LG(851), "splan", "exccom4.dll") & vbCrLf & "(" & s & ")", MsgBoxStyle.Exclamation) 'zu laden.
        Resume EX
    End Function

    Private Function excZeitzonen() As Boolean
        Dim n As Integer, NoData As Boolean
        Const MAX_ZONEN = 32
        Dim MAX_FIELDS As Integer = 3
        Dim tablename, fieldList, where, order As String
        ' The rows are read 1-based, so index 0 is unused and up to MAX_ZONEN rows fit.
        Dim zLines(MAX_ZONEN, MAX_FIELDS) As String
        Dim countLines As Integer
        tablename = "quadalin.Zeitzonen"
        fieldList = "ZeitzonenNr,Beschreibung,ZeitenString"
        where = ZEITZONE1.ZE32_xwhere
        order = "order by ZeitzonenNr asc"
        ' A failed read returns False, and cmdShow_Click or cmdUpdate_Click then stops.
        If Not ELS_4.ReadXRowsXFields(tablename, fieldList, where, order, _
                MAX_FIELDS, MAX_ZONEN, zLines, 100, countLines, NoData, 0, 0) Then  'skipAnzahl=0, xLineScroll=0
            Erase zLines : Exit Function
        End If
        With exccom1
            ' Each zone row becomes number, description and time string, in the order requested in
            ' fieldList.
            For n = 1 To countLines
                .SetZeitzone(valB(zLines(n, 1)), zLines(n, 2), zLines(n, 3))
            Next
        End With
        Erase zLines
        excZeitzonen = True
    End Function

    Private Function excDevices(ByRef MandantNr As Integer) As Boolean
        Dim n As Integer, NoData As Boolean
        Dim MaxCount As Integer, countlines As Integer, MAX_FIELDS As Integer
        Dim tablename As String, whereX As String, fieldnames As String, orderby As String
        Dim UsedMandant As Boolean
        Dim savedMousePtr As Integer
        Dim TagCount As Integer
        Dim s As String
        Dim dLines(,) As String

        ' MandantNr is ByRef, so the caller gets the client chosen here and passes it on to
        ' excStamm and to the title.
        MandantNr = mandant.MandantNr

        tablename = "quadalin.Devices" : whereX = ""
        ' The client is asked for only when the Devices table holds more than one distinct
        ' MandantNr. Cancelling that dialog aborts the export. The mouse pointer is saved and
        ' restored around the dialog.
        If ShowMandant Then
            fieldnames = "MandantNr"
            MaxCount = Get_CountDistinctResult(tablename, fieldnames, whereX, NoData)
            If NoData Then  'error
                Exit Function 'error
            ElseIf MaxCount > 1 Then
                savedMousePtr = ScreenMousePointer
                If Not MANDANT1.Select_Mandant(False, MandantNr) Then Exit Function
                ScreenMousePointer = savedMousePtr
                UsedMandant = True
            End If
        End If

        tablename = "quadalin.Devices"
        ' This fixed list of device types also appears in excRechte. That function sizes its
        ' rights buffer by the count of the same filter, so both lists must stay identical.
        whereX = using1S("where DeviceTyp in (#)", _
                            "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
        Call MandantSelectX1(MandantNr, tablename, whereX)
        MaxCount = Get_Count(tablename, whereX, 1, NoData) 'einfach zählen
        If NoData Then  'error
            Exit Function 'error
        Else
            DeviceList = ""
            ' The device dialog opens when there are more than 25 devices or any of the version
            ' flags is set. It reports the number picked through cmdShow.Tag and the list through
            ' Me.Tag.
            If MaxCount > 25 Or V10_VERSION Or OEM_VERSION Or _
                                     BUT_VERSION Or ACM_VERSION Then
                savedMousePtr = ScreenMousePointer
                If Not DEVICE1.Execute_ShowCards(True, UsedMandant, MandantNr) Then Exit Function
                ScreenMousePointer = savedMousePtr

                TagCount = valI(cmdShow.Tag)
                ' The query is narrowed only when fewer devices were picked than exist. Example:
                ' with 40 devices and 3 picked, TagCount is 3 and whereX becomes "where DeviceNr
                ' in (list)". If all 40 are kept, DeviceList stays empty.
                If TagCount <> MaxCount Then
                    MaxCount = TagCount
                    DeviceList = Me.Tag
                    whereX = "where DeviceNr in (" & DeviceList & ")"
                End If
            End If
            MAX_FIELDS = 3
            ' Sized to MaxCount rows, so the read can return at most as many devices as were
            ' counted or picked.
            ReDim dLines(MaxCount, MAX_FIELDS)
            tablename = "quadalin.Devices"
            fieldnames = "DeviceNr,LeserNr,Beschreibung"
            orderby = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
            If Not UsedMandant Then CheckMandant = True
            If Not ELS_4.ReadXRowsXFields(tablename, fieldnames, whereX, orderby, _
                MAX_FIELDS, MaxCount, dLines, 100, _
                            countlines, NoData, 0, 0) Then  'skipAnzahl=0, xLineScroll=0
                Erase dLines
                Exit Function
            Else
                With exccom1
                    ' The count is set before the SetDevice calls, which fill slots 1 to
                    ' countlines. excRechte later maps DeviceNr values back to these slot numbers.
                    .DeviceNrAnz = countlines
                    For n = 1 To countlines
                        s = "'" & dLines(n, 3)
                        .SetDevice(n, valI(dLines(n, 1)), dLines(n, 2), s)
                    Next
                End With
                Erase dLines
                excDevices = True
            End If
        End If
    End Function

    Private Function excStamm(ByVal MandantNr As Integer) As Boolean
        Dim CardIsLocked As Boolean, NoData As Boolean
        Dim xkey As Double, ykey As Double
        Dim uTim As Double
        Dim n As Integer, MaxCount As Integer, countlines As Integer, MAX_FIELDS As Integer
        Dim tablename As String, whereX As String, fieldnames As String, orderby As String
        Dim sLines(,) As String
        Dim s1 As String, NoRecs As Boolean

        tablename = "quadalin.Stamms"
        ' The whole Stamms table is counted with no filter, so the buffer is an upper bound for
        ' the filtered read below.
        MaxCount = Get_Count(tablename, "", 1, NoData)

        If NoData Then  'error
            Exit Function 'error
        Else
            MAX_FIELDS = 7
            ReDim sLines(MaxCount, MAX_FIELDS)
            fieldnames = "StammNr,KartenNr,Name,Vorname,Gesperrt,Gueltig_von,Gueltig_bis"
            whereX = STAMM1.Get_STyp_Select()
            WhereOrAnd(whereX)
            ' Holders whose TransponderTyp is FF are always excluded.
            whereX = whereX & using1S("not (TransponderTyp='#')", "FF")  'kein FF_FF_
            If Not MANDANTEN_VERSION Then
                ' Any answer other than Yes limits the export to holders with at least one row in
                ' Device_Rechte. When DeviceList is set, those rights must also lie on the picked
                ' devices.
                If MsgBox1(LG(342), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then
                    whereX = whereX & using1S(" and StammNr in (select distinct StammNr from #", _
                                                "quadalin.Device_Rechte")
                    If DeviceList = "" Then
                        whereX = whereX & ")"
                    Else
                        whereX = whereX & using1S(" where DeviceNr in (#))", DeviceList)
                    End If
                End If
            End If
            MandantSelectX1(MandantNr, tablename, whereX)
            orderby = "order by Name,Vorname"
            If Not ReadXRowsXFields(tablename, fieldnames, whereX, orderby, MAX_FIELDS, _
                            MaxCount, sLines, 100, countlines, NoRecs, 0, 0) Then  'skipAnzahl=0, xLineScroll=0
                Erase sLines
                Exit Function
            Else
                ' Builds the current moment as the date integer followed by the time padded to 4
                ' digits. Example: a time of 930 becomes "0930" appended to the date. The validity
                ' values below must use the same layout for the comparison to hold.
                uTim = Val(DateToInteger() & str0(TimeToInteger, 4)) 'value for sLines(i,5)

                ' More than 250 holders switch an unchecked compact option to Indeterminate.
                ' cmdShow_Click treats any state other than Unchecked as compact.
                If countlines > 250 Then
                    If chkStammInRows.CheckState = Windows.Forms.CheckState.Unchecked Then
                        chkStammInRows.CheckState = Windows.Forms.CheckState.Indeterminate
                    End If
                End If
                '-----------------------                
                With exccom1
                    .StammNrAnz = countlines
                    For n = 1 To countlines
                        ' A holder counts as locked when Gesperrt is not "0", or when the current
                        ' moment lies outside the range from Gueltig_von to Gueltig_bis. Only von
                        ' <= uTim <= bis leaves a card unlocked.
                        CardIsLocked = (sLines(n, 5) <> "0")
                        If Not CardIsLocked Then
                            xkey = DateTimeDbToDouble(sLines(n, 6)) 'gültigVon
                            ykey = DateTimeDbToDouble(sLines(n, 7)) 'gültigBis

                            CardIsLocked = Not (xkey <= uTim And ykey >= uTim)
                        End If

                        s1 = "'" & NameVorname(sLines(n, 3), sLines(n, 4))

                        .SetStamm(n, CardIsLocked, valI(sLines(n, 1)), sLines(n, 2), s1)
                    Next
                End With
                Erase sLines

                excStamm = True
            End If
        End If
    End Function

    ''' <summary>
    ''' For every holder slot d in exccom1, reads that holder's rows from Device_Rechte and finds
    ''' each DeviceNr in the exported device slots. The time zone is then stored with
    ''' SetDeviceRechte(d, n, zone). Rights on devices that were not exported are ignored.
    ''' </summary>
    Private Function excRechte() As Boolean
        Dim NoData As Boolean, NoRecs As Boolean
        Dim MaxCount As Integer, countlines As Integer
        Dim au As Integer, am As Integer, ad As Integer, MAX_FIELDS As Integer
        Dim tablename As String, whereX As String, fieldnames As String, orderby As String
        Dim sLines(,) As String
        Dim a As Integer, d As Integer, n As Integer
        Dim Zeitzone As Byte
        Dim ProMilleOld As Byte
        Dim xProMille As Integer
        Dim devList() As Integer
        Dim condAdd, txt2 As String
        condAdd = ""

        tablename = "quadalin.Devices"
        whereX = using1S("where DeviceTyp in (#)", _
                            "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
        ' This count sizes the per-holder rights buffer, so one holder can have at most that many
        ' rights rows.
        MaxCount = Get_Count(tablename, whereX, 1, NoData) 'einfach zählen
        If NoData Then  'error
            Exit Function 'error
        End If

        With exccom1
            au = .DeviceNrAnz
            ' No exported devices means there are no rights to set, and the function reports
            ' success.
            If au = 0 Then excRechte = True : Exit Function

            ' devList(a) caches the DeviceNr of slot a, so the inner search avoids calling into
            ' the component again.
            ReDim devList(au)
            For a = 1 To au
                devList(a) = .GetDeviceNr(a)
            Next
        End With

        MAX_FIELDS = 2
        ReDim sLines(MaxCount, MAX_FIELDS)
        tablename = "quadalin.Device_Rechte"
        fieldnames = "DeviceNr,ZeitzonenNr"
        orderby = ""

        If DeviceList <> "" Then condAdd = " and DeviceNr in (" & DeviceList & ")"
        ' The current status text becomes a template that shows the progress in parentheses.
        txt2 = using1S("# ( # % )", sb1.Items(0).Text)
        sb1.Items(0).Text = using1I(txt2, xProMille)

        With exccom1
            am = .StammNrAnz
            For d = 1 To am
                whereX = "where StammNr=" & .GetStammNr(d) & condAdd
                If Not ReadXRowsXFields(tablename, fieldnames, whereX, orderby, MAX_FIELDS, _
                                MaxCount, sLines, 100, countlines, NoRecs, 0, 0) Then  'skipAnzahl = 0, xLineScroll = 0
                    Erase devList : Erase sLines
                    Exit Function
                End If
                For a = 1 To countlines
                    ad = valI(sLines(a, 1))
                    Zeitzone = valB(sLines(a, 2))

                    For n = 1 To au
                        If devList(n) = ad Then
                            .SetDeviceRechte(d, n, Zeitzone) 'exccom1
                            Exit For
                        End If
                    Next
                Next
                ' This is a whole-number percentage. Example: with am = 400 holders, d = 3 gives 0
                ' and d = 4 gives 1. The status is rewritten only when the value changes, which
                ' gives at most about 101 updates.
                xProMille = ((d * 100) \ am)
                If xProMille <> ProMilleOld Then
                    sb1.Items(0).Text = using1I(txt2, xProMille) : ProMilleOld = xProMille
                End If
            Next
        End With
        Erase devList : Erase sLines
        excRechte = True
    End Function

    '################################################################

    Private Function CheckSPlanForChanges() As Boolean
        Dim s As String, str As String
        Dim tc As Integer, tt As Integer, tz As Integer, t4 As Integer, tu As Integer
        Dim t1 As String
        Dim n As Integer
        Dim NoData As Boolean
        Dim tablename As String, whereX As String, fieldnames As String
        Dim CardBlock As String
        Dim DevConst As CONSTS.DeviceType = Nothing : DevConst.Initialize()
        Dim des As ttDatenType()
        Dim bediener As String
        Dim err1 As String

        With CType(elsClbk, Clbk)
            ' If either count is zero there is nothing to write, and the function returns success.
            If .DeviceNrAnz = 0 Or .StammNrAnz = 0 Then CheckSPlanForChanges = True : Exit Function
            ' More than 10000 holder-device pairs require a confirmation. Example: 120 devices
            ' times 100 holders gives 12000, so the user is asked.
            n = .DeviceNrAnz * .StammNrAnz
            Select Case n
                Case Is <= 10000
                Case Else
                    If MsgBox1(using1I(LG(956), n), MsgBoxStyle.OkCancel Or MsgBoxStyle.Information) = MsgBoxResult.Cancel Then Exit Function
            End Select

            Sb1Text(using1S(LG(861), LG(1091))) ' "Stammkartendaten werden gelesen ..."

            tablename = "quadalin.Stamms"
            fieldnames = "TransponderTyp" & vbTab & "TransponderSNr"

            ReDim des(.StammNrAnz)
            For n = 1 To .StammNrAnz
                ' Prefilled so that a skipped holder still has values of fixed length.
                des(n).tTypSNr = StringC(Chr(0), 5) : des(n).zeNr = StringC(Chr(0), 1)

                t4 = .GetStamm(n)
                whereX = "where StammNr=" & t4

                s = Get_Field(tablename, fieldnames, whereX, NoData)
                ' A database error aborts. An empty value asks the user: Cancel aborts, OK skips
                ' the holder and leaves its StammNr at 0.
                If NoData Then ReDim des(0) : Exit Function
                If s = "" Then
                    t1 = LG(522) & ": " & t4
                    str = using1S(LG(357), t1)
                    If MsgBox1(str, MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Question) = _
                            MsgBoxResult.Cancel Then ReDim des(0) : Exit Function
                    GoTo SCN0
                End If

                des(n).StammNr = t4

                For tu = 1 To 5
                    ' Two hex digits make one character. For example, tu = 1 reads characters 1–2
                    ' of s, and tu = 5 reads characters 9–10.
                    Mid(des(n).tTypSNr, tu, 1) = Chr(CByte("&H" & Mid(s, 2 * tu - 1, 2)))
                Next
SCN0:       Next
            ' The card read form is unloaded before any card block is written.
            If cardreadF_loaded Then
                cardreadF.Unload()
                pause(100)
            End If
            ' The operator name is cut to 12 characters before the suffix is added, and the same
            ' value goes to all three kinds of Insert_CardBlock call.
            bediener = StringMaxChars(ELS_4.bediener, 12) & " <Excel>"

            ' This opening call with an empty block has the fifth flag set. The closing call
            ' further down has the sixth flag set, and the per-device calls come between them.
            If Not STAMM1.Insert_CardBlock(DevConst, False, "", bediener, True, False) Then ReDim des(0) : Exit Function

            '*******************************************
            With CType(elsClbk, Clbk)
                For tz = 1 To .DeviceNrAnz
                    tt = .GetDevice(tz)
                    str = LG(204) & ": " & tt  'Gerät:
                    Sb1Text(str)

                    tc = 1
                    ' A tc of 0 after the call means the device was not found, and the user may
                    ' skip it. After that, xdevice(1) is used as the target device.
                    If Not DEVICE1.Get_TaggedDevices("" & tt, tc, False, False, NoData, False) Then
                        ReDim des(0) : Exit Function
                    ElseIf tc = 0 Then
                        s = using1S(LG(357), str) 'Der Parameter '<~>' konnte nicht aus der Datenbank eingelesen werden.
                        If MsgBox1(s, MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Question) = _
                                MsgBoxResult.Cancel Then ReDim des(0) : Exit Function
                        GoTo SCN1
                    End If

                    CardBlock = ""

                    ' Each included holder adds 6 characters: 5 serial characters and 1 zone
                    ' character. Example: 3 included holders give an 18-character block.
                    For n = 1 To .StammNrAnz
                        If des(n).StammNr > 0 Then
                            des(n).zeNr = CStr(Chr(CByte(.GetDeviceRechte(n, tz))))
                            CardBlock = CardBlock & des(n).tTypSNr & des(n).zeNr
                        End If
                    Next
                    err1 = lesername20(xdevice(1).DeviceNr, xdevice(1).LeserNr, xdevice(1).DeviceDesc, xdevice(1).DeviceTyp.Value) & " : "

                    Sb1Text(err1 & LG(671)) ' Kartendaten werden eingelesen ...

                    If Not STAMM1.Insert_CardBlock(xdevice(1), False, CardBlock, bediener, False, False) Then ReDim des(0) : Exit Function
SCN1:           Next
            End With
            '*******************************************

            'final call()
            Sb1Text("")
            ' Closing call after all devices. des is released on every exit path.
            If Not STAMM1.Insert_CardBlock(DevConst, False, "", bediener, False, True) Then ReDim des(0) : Exit Function
            CheckSPlanForChanges = True
            ReDim des(0)
        End With
    End Function

    Private Sub chkProtect_CheckStateChanged(sender As Object, e As EventArgs) Handles chkProtect.CheckStateChanged
        ' The password field and its label are enabled only while protection is checked.
        txtPassword.Enabled = (chkProtect.CheckState = Windows.Forms.CheckState.Checked)
        lblPassword.Enabled = Me.txtPassword.Enabled
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' Setting DialogResult closes a modal form, but FormClosing still blocks while Frame1 is
        ' disabled.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShow.Click
        Dim xit As Boolean
        Dim MandantNr As Integer
        Dim n As Integer
        Dim s As String

        ' A local alias of exccom1 that is released at out0.
        Dim xls As exccom4.splan : xls = exccom1

        MousePointer = CType(VbMousePointerConstants.vbHourglass, Integer)
        ScreenMousePointer = VbMousePointerConstants.vbHourglass
        Frame1.Enabled = False

        If ExcelBusyCheck() Then
            MsgBox1(LG(269), MsgBoxStyle.Information)  'Microsoft Excel ist zur Zeit beschäftigt.
        Else
            With xls
                ' Counts are reset first so that data from an earlier run is not carried into this
                ' plan.
                .StammNrAnz = 0 'intern gespeichert
                .DeviceNrAnz = 0 'intern gespeichert
                .Titel = els4F.Text
                .SchliessPlanName = LG(380)  '"Berechtigungsplan"
                .ZeitzonenPlanName = LG(334)  '        ="Zeitzonenplan"
                .StammsatzID = LG(522)         '        ="Kartennummer:"
                .KartenNr = ELS_4.karte
                .Gesperrt = LG(858)       '    ="Gesperrt"
                .GeraeteID = LG(204)    '='Geräte-ID'
                .LeserNr = ELS_4.leser ' "Leser"
                .Protect = Trim(txtPassword.Text)
                ' Seven day captions, the last of which joins three texts.
                .SetTage(LG(126), LG(127), LG(128), LG(129), LG(130), LG(131), _
                        LG(133) & ", " & LG(1224) & ", " & LG(132))

                .ZeitzonenNr = LG(119) '"Zeitzonen-Nr."
                Sb1Text(LG(334))
                If Not excZeitzonen() Then GoTo out0

                Sb1Text(LG(67))
                If Not excDevices(MandantNr) Then GoTo out0

                ' With clients enabled, the title becomes the chosen client's description. xit
                ' aborts the export.
                If MANDANTEN_VERSION Then
                    .Titel = MANDANT1.Get_Mandant_Desc(MandantNr, xit) & " - " & KUNDEN_NAME
                    If xit Then GoTo out0
                End If

                Sb1Text(ELS_4.LG(1008)) 'Stammkartendaten werden gelesen ...

                If Not excStamm(MandantNr) Then GoTo out0
                ' The compact layout is refused when more than 250 devices were exported.
                If chkStammInRows.CheckState <> Windows.Forms.CheckState.Unchecked Then
                    If exccom1.DeviceNrAnz > 250 Then
                        MsgBox1(LG(1093) & vbCrLf & LG(315), MsgBoxStyle.Exclamation)
                        GoTo out0
                    End If
                End If

                Sb1Text(LG(380))
                If Not excRechte() Then GoTo out0

                Sb1Text(RemoveShortCut(cmdShow.Text) & " [Microsoft Excel]")
                ' The three flags are, in order: password protection, read-only when editing is
                ' not allowed, and compact layout.
                If .SchliessPlanAnzeigen(chkProtect.CheckState = Windows.Forms.CheckState.Checked, _
                        chkEnableEdit.CheckState = Windows.Forms.CheckState.Unchecked, _
                        chkStammInRows.CheckState <> Windows.Forms.CheckState.Unchecked) Then

                    ' This date/time is what cmdUpdate_Click later passes back. Update becomes
                    ' enabled only if splanF_Load stored "1" in its Tag.
                    SPlanDatumZeit = .SPlanDatumZeit
                    SaveSetting("EXCCOM", "Settings", "SPlanDatumZeit", SPlanDatumZeit)
                    cmdUpdate.Enabled = (CStr(cmdUpdate.Tag) = "1") 'UserIsDBA = High
                Else
                    SPlanDatumZeit = ""
                    SaveSetting("EXCCOM", "Settings", "SPlanDatumZeit", "") 'delete last datum
                    cmdUpdate.Enabled = False
                    ' Error 10001 gets its own message, and every other code shows its number and
                    ' description.
                    n = .ErrNumber
                    Select Case n
                        Case 10001   'excel-user hat makrofenster geschlossen  <CallBackObject not found in T4Exc.dll>
                            MsgBox1(LG(1098), MsgBoxStyle.Information)
                        Case Else
                            s = using1I(LG(772), n) & vbCrLf & .ErrDescription
                            MsgBoxDbg(s, MsgBoxStyle.Exclamation)
                    End Select
                End If
            End With
        End If
' Every path reaches here, including early failures. The data is released, and Frame1 is
' re-enabled so the form can close again.
out0:   xls.DeviceNrAnz = 0 : xls.StammNrAnz = 0 'Release Data
        Sb1Text("")
        Frame1.Enabled = True
        ScreenMousePointer = VbMousePointerConstants.vbDefault
        MousePointer = CType(VbMousePointerConstants.vbDefault, Integer)
        xls = Nothing
    End Sub

    Private Sub cmdUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdate.Click
        Dim DbRecs As Boolean
        Dim CBType As Integer
        Dim s As String

        MousePointer = CType(VbMousePointerConstants.vbHourglass, Integer)
        ScreenMousePointer = VbMousePointerConstants.vbHourglass
        Frame1.Enabled = False

        If ExcelBusyCheck() Then
            BeepZ()
            MsgBox1(LG(269), MsgBoxStyle.Information)  'Microsoft Excel ist zur Zeit beschäftigt.
            GoTo SCN9
        End If
        ' The current time zones are passed before the plan is fetched.
        If Not excZeitzonen() Then GoTo SCN9     'übergebe current definierte Zeitzonen

        With exccom1
            ' A fresh callback object is made for each run and released at SCN1.
            elsClbk = New Clbk : .SetCallBackObject(elsClbk)
            .SchliessPlanName = LG(380)  '"Berechtigungsplan"

            Dim xBezPtkt As String, BezeichnungPtkt As String
            xBezPtkt = LG(862)
            BezeichnungPtkt = "DOM ELS4"

SCN0:
            Sb1Text(LG(1078))
            ' Fetches the plan for the saved date/time, limited by MAX_LESER and MAX_PERSON. On
            ' success the callback holds the data that CheckSPlanForChanges reads.
            DbRecs = .SchliessPlanHolen(SPlanDatumZeit, xBezPtkt, _
                           BezeichnungPtkt, MAX_LESER, MAX_PERSON)
            Sb1Text("")
            If DbRecs Then
                ' IsInsertFromExcel is True only while the card blocks are being written.
                IsInsertFromExcel = True
                DbRecs = CheckSPlanForChanges()
                Sb1Text("")
                IsInsertFromExcel = False

            Else  ' not .SchliessPlanHolen(...
                CBType = .ErrNumber
                Select Case CBType
                    Case 10011     ' {Err.description='<CallBack-Object not found in T4Exc.dll>'
                        MsgBox1(LG(857), MsgBoxStyle.Information)

                    Case 10012
                        MsgBox1(LG(1095), MsgBoxStyle.Information)  ' "Die letzte ELS4 Anwendung ist bereits terminiert!"

                    Case 10013
                        MsgBox1(LG(1096), MsgBoxStyle.Information)  ' "Die letzte ELS4 Anwendung wird soeben terminiert!"

                    Case 10014 'CallbackObject der Exccom ist nicht mehr vorhanden --> Exccom ist terminiert worden, aber nicht durch ELS4 !
                        MsgBoxDbg("<Callback-Object not found in EXCCOM>", MsgBoxStyle.Critical)

                    ' Code 10015 is passed over without a message.
                    Case 10015

                    Case 10020
                        MsgBox1(LG(1094), MsgBoxStyle.Information)

                    Case 10009 ' <Database has no change - will not overwrite the Database>:
                        s = LG(1097)
                        s = s & vbCrLf & LG(859)
                        MsgBox1(s, MsgBoxStyle.Information)

                    ' The component reports the date/time it found in ErrDescription. Yes adopts
                    ' and saves it, then fetches again from SCN0. Any other answer goes straight
                    ' to the release.
                    Case 10010     ' {Err.description='<Datum/Zeit nicht in lokaler Datenbank gefunden!>'
                        Dim tit As String
                        tit = .ErrDescription
                        s = using1S(LG(1099), tit)
                        s = s & vbCrLf & LG(860) & vbCrLf & vbCrLf '"Das Vorhandene Datum/Zeit der Stammdaten wird bevorzugt!"
                        s = s & LG(1100)
                        If MsgBox1(s, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then GoTo SCN1
                        SPlanDatumZeit = tit    'neues Datum berechnen bzw. datum des letzten Eintrags übernehmen
                        SaveSetting("EXCCOM", "Settings", "SPlanDatumZeit", SPlanDatumZeit)  'last datum saved
                        GoTo SCN0

                    Case Else
                        s = using1I(LG(772), CBType) & vbCrLf & .ErrDescription
                        MsgBoxDbg(s, MsgBoxStyle.Exclamation)

                End Select
            End If 'If Not .SchliessPlanHolen...
' Every branch falls through to here, so the callback is always cleared and unregistered once it
' has been created.
SCN1:       'release Clbk
            CType(elsClbk, Clbk).DeviceNrAnz = 0 : CType(elsClbk, Clbk).StammNrAnz = 0
            elsClbk = Nothing : .SetCallBackObject(elsClbk)
        End With 'exccom1

' Early failures jump here, past the release, because no callback exists yet at that point.
SCN9:   Frame1.Enabled = True
        ScreenMousePointer = VbMousePointerConstants.vbDefault
        MousePointer = CType(VbMousePointerConstants.vbDefault, Integer)

        ' After a successful write, if the card read form is loaded with Tag "ok", that form is
        ' shown and this one closes.
        If DbRecs AndAlso cardreadF_loaded AndAlso CStr(cardreadF.Tag) = "ok" Then
            cardreadF.Show()
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub splanF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only an unmodified F1 opens help.
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(6560) 'Excel
        End Select
    End Sub

    Private Sub splanF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        MousePointer = CType(VbMousePointerConstants.vbHourglass, Integer)

        ' If the component cannot be created, the form closes before any button can be used.
        Refresh() : If Not Create_ExcCom() Then Me.Close() : Exit Sub

        SPlanDatumZeit = GetSetting("EXCCOM", "Settings", "SPlanDatumZeit", "")

        cmdShow.Enabled = True
        ' Update needs both the rights stored in the Tag and a saved date/time from an earlier
        ' successful display.
        cmdUpdate.Enabled = (CStr(cmdUpdate.Tag) = "1" _
                             And SPlanDatumZeit <> "")  'last datum saved <> ""

        MousePointer = CType(VbMousePointerConstants.vbDefault, Integer)
        els4F.MousePointer = CType(VbMousePointerConstants.vbDefault, Integer)
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub splanF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If FormLoaded Then Exit Sub
        FormLoaded = True 'nur einmal laden....
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Me.CenterToParent() : Me.Text = RemoveShortCut(els4F.mExcCom_ShowCards.Text) 'Excel-Übersicht

        'Daten-Group
        chkStammInRows.Text = LG(853) '"Tag_Person kompakt"
        chkEnableEdit.Text = LG(854) '"Plan bearbeiten erlauben"
        ' The rights are also stored as text in the Tag, which cmdShow_Click and splanF_Shown
        ' compare to "1".
        cmdUpdate.Enabled = (ZUGRIFFSRECHT(23) = 15)
        cmdUpdate.Tag = CBoolToAbsS(cmdUpdate.Enabled)
        ' Each option depends on the one before: editing needs update rights, and protection needs
        ' DBA rights plus editing.
        Me.chkEnableEdit.Enabled = cmdUpdate.Enabled
        If Not chkEnableEdit.Enabled Then chkEnableEdit.CheckState = CheckState.Unchecked

        chkProtect.Text = LG(855) '"Plan kennwortgeschützt"
        chkProtect.Enabled = UserIsDBA And chkEnableEdit.Enabled
        If chkProtect.Enabled Then
            txtPassword.Text = kennwort
        Else
            ' Without protection, a fixed value goes into the disabled field, and cmdShow_Click
            ' still passes it as Protect.
            txtPassword.Text = "2197"
            txtPassword.Enabled = False
            lblPassword.Enabled = False
        End If
        lblPassword.Text = LG(4)

        cmdShow.Text = LG(1092) '"Berechtigungsplan anzeigen"

        cmdUpdate.Text = LG(856) '"ELS4 aktualisieren"
        cmdEsc.Text = LG(6)
    End Sub

    Private Sub splanF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A disabled Frame1 means Show or Update is still running, so closing is refused with a
        ' beep.
        If Frame1.Enabled = False Then
            BeepZ() : e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub splanF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clears the guard so that splanF_Load runs its body again for a new load.
        FormLoaded = False
    End Sub

End Class
