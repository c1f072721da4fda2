' Holds shared helpers for the tree view and list views: ten category objects, key builders,
' search-dialog placement and list column handling. Add_RootItems creates the category objects
' once and initializes each under the given root node; Remove_RootClasses drops them, so the next
' Add_RootItems builds new ones. The key builders turn dash-separated record keys such as "Z-5"
' into underscore-separated node keys that begin with one of the tvlv prefix constants. tvlv_ListX
' reads the selected node's key back and sets the module-level Is... flags.
Imports HLI_Driver
Imports DB_AccessNet4
Imports skctrl4

Module TVLV_FCT
  ''' <summary>
  ''' Created together in Add_RootItems only when clsZzone is Nothing, and cleared together by
  ''' Remove_RootClasses.
  ''' </summary>
  Public clsZzone As ZzoneCls
  Public clsLine As LineCls
  Public clsHheld As HheldCls
  Public clsArea As AreaCls
  Public clsGeraet As GeraetCls
  Public clsGruppe As GruppeCls
  Public clsUser As UserCls
  Public clsFtag As FtagCls
  Public clsSzeit As SzeitCls
  Public clsTrspndr As TrspndrCls

  ''' <summary>
  ''' Node keys are built as prefix &amp; "_" &amp; parts, so tvlv_SplitX(key, 0) gives back the
  ''' prefix; "-" is not a separator there, so a prefix stays whole.
  ''' </summary>
  Public Const tvlv_root = "tvlv-root"
  Public Const tvlv_zzone = "tvlv-zzone"
  Public Const tvlv_line = "tvlv-line"
  Public Const tvlv_hheld = "tvlv-hheld"
  Public Const tvlv_area = "tvlv-area"
  Public Const tvlv_geraet = "tvlv-geraet"
  Public Const tvlv_gruppe = "tvlv-gruppe"
  Public Const tvlv_user = "tvlv-user"
  Public Const tvlv_ftagkl = "tvlv-ftagkl"
  Public Const tvlv_szeit = "tvlv-szeit"
  Public Const tvlv_trspndr = "tvlv-trspndr"
  Public Const tvlv_seltrspndr = "tvlv-seltrspndr"

  ''' <summary>
  ''' Each of these contains an underscore, so a key such as "tvlv-geraet_MX_0A_4" splits to
  ''' "tvlv-geraet" at index 0 and "MX" at index 1; that is why tvlv_ListX finds them under Case
  ''' tvlv_geraet.
  ''' </summary>
  Public Const tvlv_hheldX = "tvlv-geraet_HX"
  Public Const tvlv_modemX = "tvlv-geraet_MX"
  Public Const tvlv_offline = "tvlv-geraet_X0"
  Public Const tvlv_online = "tvlv-geraet_X1"

  Public Const tvlv_slist = "tvlv_slist"
  Public Const tvlv_refresh = "tvlv_refresh"

  Public Const tvlv_x = "_x"

  ''' <summary>
  ''' True only while Find_tv or Find_lv has its find dialog open modally.
  ''' </summary>
  Public findF_Active As Boolean

  ''' <summary>
  ''' Written by tvlv_ListX, which resets every flag to False on each call before setting any.
  ''' </summary>
  Public IsHheldTv As Boolean
  Public IsHheldList As Boolean

  Public IsAreaTv As Boolean
  Public IsAreaList As Boolean
  Public IsAreaDeviceList As Boolean

  Public IsModemTv As Boolean
  Public IsModemList As Boolean
  Public IsModemDeviceList As Boolean

  Public IsOfflineDeviceList As Boolean
  Public IsOnlineDeviceList As Boolean

  ''' <summary>
  ''' Removes the tree node and the list item with this key when the item is not to be shown; with
  ''' Visible True nothing changes.
  ''' </summary>
  Sub Check_RootItem(ByVal tvlvKey As String, ByVal Visible As Boolean, ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv)
    Dim Idx As Integer
    Dim Node As TreeNode

    If Visible Then Return

    Node = tv1.FindNode(tvlvKey)

    If Node IsNot Nothing Then
      Idx = Node.Index
      ' A node without a parent is top level and is left in the tree.
      If Node.Parent IsNot Nothing Then Node.Parent.Nodes.RemoveAt(Idx)
    End If

    If lv1.ItemExists(tvlvKey) Then
      Idx = lv1.ListItems(tvlvKey).Index
      lv1.ListItems.RemoveAt(Idx)
    End If
  End Sub

  ''' <summary>
  ''' Creates the category objects on the first call only, but re-runs Class_Init on every call with
  ''' captions taken from LG.
  ''' </summary>
  Public Sub Add_RootItems(ByVal RootNode As TreeNode)
    Dim AreaNode1 As String

    ' With USE_AREA_ZUO off the area caption passed to the device class is just "?".
    If USE_AREA_ZUO Then
      AreaNode1 = LG(1029)
    Else
      AreaNode1 = "?"
    End If

    ' clsZzone serves as the test for all ten, since they are always assigned and cleared
    ' together.
    If clsZzone Is Nothing Then
      clsZzone = New ZzoneCls
      clsLine = New LineCls
      clsHheld = New HheldCls
      clsArea = New AreaCls
      clsGeraet = New GeraetCls
      clsGruppe = New GruppeCls
      clsUser = New UserCls
      clsFtag = New FtagCls
      clsSzeit = New SzeitCls
      clsTrspndr = New TrspndrCls
    End If

    clsZzone.Class_Init(RootNode, LG(334))
    clsLine.Class_Init(RootNode, LG(1111))
    clsHheld.Class_Init(RootNode, LG(1056))
    clsArea.Class_Init(RootNode, LG(1042) & " (" & LG(67) & ")")

    ' The device class gets its texts through Language_Init before Class_Init, unlike the others,
    ' which take one caption in Class_Init.
    clsGeraet.Language_Init(LG(67), LG(1056), LG(811), _
                        LG(1021), LG(1025), _
                        LG(1023), LG(1027), AreaNode1)

    clsGeraet.Class_Init(RootNode)

    clsGruppe.Class_Init(RootNode, LG(901))
    clsUser.Class_Init(RootNode, LG(425))
    clsFtag.Class_Init(RootNode, LG(335))
    clsSzeit.Class_Init(RootNode, LG(460))
    clsTrspndr.Class_Init(RootNode, LG(1008))

    RootNode.EnsureVisible()
  End Sub

  ''' <summary>
  ''' Only drops the references; the next Add_RootItems then creates fresh instances.
  ''' </summary>
  Public Sub Remove_RootClasses()
    clsZzone = Nothing
    clsLine = Nothing
    clsArea = Nothing
    clsHheld = Nothing
    clsGeraet = Nothing
    clsGruppe = Nothing
    clsUser = Nothing
    clsFtag = Nothing
    clsSzeit = Nothing
    clsTrspndr = Nothing
  End Sub

  ''' <summary>
  ''' The find form is created lazily into the caller's ByRef fx and kept there for reuse. With
  ''' FindNext True and an existing form the search runs again without a dialog; the first call
  ''' forces FindNext to False so the dialog opens.
  ''' </summary>
  Sub Find_tv(ByVal f As Form, ByRef fx As findtvF, ByVal tvX As ctrl_tv, ByRef FindNext As Boolean)
    Dim p As Object
    Dim xLeft As Integer
    Dim xTop As Integer

    If fx Is Nothing Then
      fx = New findtvF
      fx.Set_TreeView(tvX)

      ' Screen position is the form's Left/Top plus the offsets of the tree view and each
      ' container up to the form; e.g. tree Left 10 in a panel at Left 100 on a form at Left 200
      ' gives xLeft 310.
      p = tvX.Parent
      xLeft = f.Left + tvX.Left
      xTop = f.Top + tvX.Top

      Do Until p Is Nothing
        If TypeOf p Is Form Then Exit Do
        xLeft = xLeft + CType(p, Control).Left
        xTop = xTop + CType(p, Control).Top
        p = CType(p, Control).Parent
      Loop

      ' The dialog is placed below the tree view, its height plus 44 under the control's top.
      fx.Set_ParentData(xLeft, xTop + tvX.Height + 44, f.Text)
      FindNext = False
    End If

    If FindNext Then
      fx.Tag = "update"
      fx.cmdSearchX()
      Exit Sub
    End If

    ' findF_Active stays True until ShowDialog has returned and DoEvents has run.
    findF_Active = True
    fx.Tag = "insert"
    fx.ShowDialog()
    DoEvents(False)
    findF_Active = False
  End Sub

  ''' <summary>
  ''' Same flow as Find_tv, but for a list view, with DisableBackColorAutoSet held on while the
  ''' dialog is open.
  ''' </summary>
  Sub Find_lv(ByVal f As Form, ByRef fx As findlvF, ByVal lvX As ctrl_lv, ByRef FindNext As Boolean)
    Dim p As Object
    Dim xLeft As Integer
    Dim xTop As Integer
    Dim DAE_Set As Boolean

    If fx Is Nothing Then
      fx = New findlvF
      fx.Set_ListView(lvX)

      p = lvX.Parent
      xLeft = f.Left + lvX.Left
      xTop = f.Top + lvX.Top

      Do Until p Is Nothing
        If TypeOf p Is Form Then Exit Do
        xLeft = xLeft + CType(p, Control).Left
        xTop = xTop + CType(p, Control).Top
        p = CType(p, Control).Parent
      Loop

      fx.Set_ParentData(xLeft, xTop + lvX.Height + 44, f.Text)
      FindNext = False
    End If

    If FindNext Then
      fx.Tag = "update"
      fx.cmdSearchX()
      Exit Sub
    End If

    findF_Active = True

    ' DAE_Set records that this call changed the setting, so a value already True is left True
    ' afterwards.
    If Not lvX.DisableBackColorAutoSet Then
      lvX.DisableBackColorAutoSet = True
      DAE_Set = True
    End If

    fx.Tag = "insert"
    fx.ShowDialog()
    DoEvents(False)

    If DAE_Set Then lvX.DisableBackColorAutoSet = False
    findF_Active = False
  End Sub

  ''' <summary>
  ''' Moves the form until it fits the screen: a negative Left becomes 0, otherwise Left steps back
  ''' by 20 until the right edge fits, e.g. Left 1900, Width 200, screen 2000 ends at 1800. Top
  ''' steps up by 20 in the same way.
  ''' </summary>
  Sub ValidateVisible(ByVal f As Form)
    Dim W As Integer
    Dim H As Integer
    Dim ScW As Integer
    Dim ScH As Integer

    W = f.Width
    H = f.Height

    ScW = ScreenWidth()
    ScH = ScreenHeight()

    If f.Left < 0 Then
      f.Left = 0
    Else
      Do Until f.Left + W <= ScW
        f.Left = f.Left - 20
      Loop
    End If

    Do Until f.Top + H <= ScH
      f.Top = f.Top - 20
    Loop
  End Sub

  ''' <summary>
  ''' Returns the Index-th part of an underscore key, or "" when Index is negative or past the end;
  ''' "tvlv-area_FF_3" with Index 1 gives "FF".
  ''' </summary>
  Function tvlv_SplitX(ByVal tvlvKey As String, ByVal Index As Integer) As String
    Dim buf() As String

    buf = Split(tvlvKey, "_", -1, CompareMethod.Text)
    If UBound(buf) >= Index Then
      If Index >= 0 Then
        Return buf(Index)
      End If
    End If
    Return ""
  End Function

  Sub lv12_SetItemForeColor(ByVal xColor As Integer, ByVal ItmLv1 As ListViewItem, ByVal ItmLv2 As ListViewItem)
    ' The colour arrives as an OLE colour integer and is converted for each item given.
    If ItmLv1 IsNot Nothing Then ItmLv1.ForeColor = System.Drawing.ColorTranslator.FromOle(xColor)
    If ItmLv2 IsNot Nothing Then ItmLv2.ForeColor = System.Drawing.ColorTranslator.FromOle(xColor)
  End Sub

  ''' <summary>
  ''' Finds the column by its tag in each list view and writes the text to that column of the
  ''' matching item; column 0 is the item text itself. Returns the index left in iX by the last
  ''' lookup that ran, 0 when no item is given.
  ''' </summary>
  Function lv12_SetColumnText(ByVal xTag As String, ByVal xText As String, _
      ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, _
      ByVal ItmLv1 As ListViewItem, ByVal ItmLv2 As ListViewItem) As Integer

    Dim iX As Integer

    If ItmLv1 IsNot Nothing Then
      If lv1.GetColumnTagIndex(xTag, iX) Then
        ' Pads with empty subitems so the index exists; an item with 2 subitems and iX 3 gets two
        ' added.
        While ItmLv1.SubItems.Count <= iX
          ItmLv1.SubItems.Add("")
        End While
        If iX = 0 Then
          ItmLv1.Text = xText
        Else
          ItmLv1.SubItems(iX).Text = xText
        End If
      End If
    End If

    If ItmLv2 IsNot Nothing Then
      If lv2.GetColumnTagIndex(xTag, iX) Then
        While ItmLv2.SubItems.Count <= iX
          ItmLv2.SubItems.Add("")
        End While
        If iX = 0 Then
          ItmLv2.Text = xText
        Else
          ItmLv2.SubItems(iX).Text = xText
        End If
      End If
    End If

    Return iX
  End Function

  ''' <summary>
  ''' Returns a part of a dash key, or "" past its end; "D-0A-12" with Index 2 gives "12".
  ''' </summary>
  Function lv2_Split(ByVal lv2Key As String, ByVal Index As Integer) As String
    Dim buf() As String

    buf = Split(lv2Key, "-", -1, CompareMethod.Text)

    If UBound(buf) >= Index Then
      Return buf(Index)
    End If

    Return ""
  End Function

  ''' <summary>
  ''' Classifies the selected node by its key. Flags are cleared first so nothing from an earlier
  ''' selection survives, and with USE_AREA_ZUO off all of them stay False. A selected node is
  ''' required.
  ''' </summary>
  Sub tvlv_ListX(ByVal tv1 As TreeView)
    Dim TagX As String
    Dim skey As String
    Dim sbuf As String

    IsHheldTv = False
    IsHheldList = False

    IsAreaTv = False
    IsAreaList = False
    IsAreaDeviceList = False

    IsModemTv = False
    IsModemList = False
    IsModemDeviceList = False

    IsOfflineDeviceList = False
    IsOnlineDeviceList = False

    If Not USE_AREA_ZUO Then Exit Sub

    skey = tv1.SelectedNode.Name
    sbuf = tvlv_SplitX(skey, 0)
    Select Case sbuf
      Case tvlv_hheld

        IsHheldTv = True
        IsHheldList = True

      Case tvlv_area

        ' A bare "tvlv-area" key means the list of areas; a key with further parts names one area
        ' and shows its devices.
        TagX = tvlv_SplitX(skey, 1)

        IsAreaTv = True
        IsAreaDeviceList = (TagX <> "")
        IsAreaList = (IsAreaDeviceList = False)

      Case tvlv_geraet

        ' InStr = 1 means the key starts with the modem prefix, not just contains it.
        IsModemTv = (InStr(1, skey, tvlv_modemX, CompareMethod.Text) = 1)

        If IsModemTv Then
          'Modem-Area ausgewählt ?
          TagX = tvlv_SplitX(skey, 2)
          IsModemDeviceList = (TagX <> "")
          IsModemList = (IsModemDeviceList = False)

        Else

          'Offline-Area ausgewählt ?
          IsOfflineDeviceList = (InStr(1, skey, tvlv_offline, CompareMethod.Text) = 1)

          If Not IsOfflineDeviceList Then

            'Online-Area ausgewählt ?
            IsOnlineDeviceList = (InStr(1, skey, tvlv_online, CompareMethod.Text) = 1)

          End If
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Like the other key builders, expects an exact part count and a fixed first part, beeping and
  ''' returning "" otherwise. Val normalises the number, so "Z-007" becomes "tvlv-zzone_7".
  ''' </summary>
  Function tvlvZzoneKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "Z" Then
      BeepZ()
      Return ""
    End If

    skey = tvlv_zzone & "_" & Val(buf(1))

    Return skey
  End Function

  Function tvlvLineKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "LINE" Then
      BeepZ()
      Return ""
    End If

    skey = tvlv_line & "_" & Val(buf(1))

    Return skey
  End Function

  ''' <summary>
  ''' "D-FF-n" is an area itself and maps straight to "tvlv-area_FF_n". Any other device is looked
  ''' up; only a device assigned to an area with DeviceNr above 0 gets a key, otherwise "" comes
  ''' back, with no beep on a database error.
  ''' </summary>
  Function tvlvAreaKey(ByVal xKey As String) As String
    Dim DbError As Boolean
    Dim Idx As Integer
    Dim Buf() As String
    Dim z1 As ZuoDeviceType

    z1.Initialize()

    Buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(Buf) <> 2 Then
      BeepZ()
      Return ""
    End If

    If Buf(0) <> "D" Then
      BeepZ()
      Return ""
    End If

    z1.IsArea = (Buf(1) = "FF")

    If z1.IsArea Then
      Return tvlv_area & "_" & Buf(1) & "_" & Buf(2)
    End If

    Idx = valI(Buf(2))

    Call Get_Device_Zuordnung(Idx, z1, DbError)

    If DbError Then
      Return ""
    End If

    If z1.IsArea And z1.DeviceNr > 0 Then
      ' The area's type and number come before the device's own parts, e.g. area type T number 3
      ' with "D-10-25" gives "tvlv-area_T_3_10_25".
      Return tvlv_area & "_" & z1.DeviceTyp.Value & "_" & z1.DeviceNr & "_" & Buf(1) & "_" & Buf(2)
    End If

    Return ""
  End Function

  Function tvlvGruppeKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "G" Then
      BeepZ()
      Return ""
    End If

    skey = tvlv_gruppe & "_" & Val(buf(1))

    Return skey
  End Function

  ''' <summary>
  ''' The parts are kept as text without Val, so "D-04-007" becomes "tvlv-hheld_04_007".
  ''' </summary>
  Function tvlvHheldKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 2 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "D" Then
      BeepZ()
      Return ""
    End If

    skey = tvlv_hheld & "_" & buf(1) & "_" & buf(2)

    Return skey
  End Function

  ''' <summary>
  ''' Chooses the prefix from the type code in part 1: the listed codes go to the handheld group,
  ''' 0A/0B to modems, FF to areas. Other codes depend on lv1Key: a group context, an online/offline
  ''' context, or else the device's assignment from the database.
  ''' </summary>
  Function tvlvDeviceKey(ByVal xKey As String, ByVal lv1Key As String, ByRef DbError As Boolean) As String
    Dim skey As String
    Dim idx As Integer
    Dim buf() As String
    Dim Status As Integer
    Dim z As ZuoDeviceType

    z.Initialize()

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 2 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "D" Then
      BeepZ()
      Return ""
    End If

    ' Every branch puts a prefix in front of this "_type_number" suffix.
    skey = "_" & buf(1) & "_" & buf(2)
    Select Case buf(1)

      Case "04", "05", "06", "07", "08", "09", "0E", "31", "33", "35", "3D"

        If DEFAULT_ELS_VERSION Then
          skey = tvlv_hheldX & skey
        Else
          skey = tvlv_hheld & skey
        End If

      Case "0A", "0B"

        skey = tvlv_modemX & skey
        
      Case "FF"

        skey = tvlv_area & skey

      Case Else

        idx = valI(buf(2))

        If InStr(1, lv1Key, tvlv_gruppe, CompareMethod.Text) = 1 Then
          ' In a group context the group key is the prefix; "tvlv-gruppe_5" with "D-10-25" gives
          ' "tvlv-gruppe_5_10_25".
          skey = lv1Key & skey
        ElseIf lv1Key = tvlv_offline Or lv1Key = tvlv_online Then

          Status = Get_Device_Status(idx, DbError)
          If DbError Then Return ""
          ' Status 0 means offline; any other value means online.
          If Status = 0 Then
            skey = tvlv_offline & skey
          Else
            skey = tvlv_online & skey
          End If

        Else
          ' bei modem-Root
          Call Get_Device_Zuordnung(idx, z, DbError)
          If DbError Then Return ""

          ' DeviceNr above 0 means the device is assigned; the modem check runs before the area
          ' check.
          If z.DeviceNr > 0 Then

            If z.IsModem Then

              skey = tvlv_modemX & "_" & z.DeviceTyp.Value & "_" & z.DeviceNr & skey

            ElseIf z.IsArea Then

              skey = tvlv_area & "_" & z.DeviceTyp.Value & "_" & z.DeviceNr & skey

            Else

              skey = tvlv_hheldX & "_" & z.DeviceTyp.Value & "_" & z.DeviceNr & skey

            End If

          Else

            ' An unassigned device falls back to the online/offline split by status.
            Status = Get_Device_Status(idx, DbError)
            If DbError Then Return ""
            If Status = 0 Then
              skey = tvlv_offline & skey
            Else
              skey = tvlv_online & skey
            End If

          End If
        End If
    End Select

    Return skey
  End Function

  Function tvlvUserKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "U" Then
      BeepZ()
      Return ""
    End If

    skey = tvlv_user & "_" & Val(buf(1))

    Return skey
  End Function

  Function tvlvFTagKlKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "FTKL" Then
      BeepZ()
      Return ""
    End If

    skey = tvlv_ftagkl & "_" & Val(buf(1))

    Return skey
  End Function

  ''' <summary>
  ''' Looks up the calendar that owns the holiday and builds "tvlv-ftagkl_calendar_holiday". DbError
  ''' is passed back to the caller, but the key is built anyway.
  ''' </summary>
  Function tvlvFtagKey(ByVal xKey As String, ByRef DbError As Boolean) As String
    Dim idx1 As Integer
    Dim idx2 As Integer
    Dim buf() As String
    Dim skey As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "FTAG" Then
      BeepZ()
      Return ""
    End If

    idx2 = valI(buf(1))

    idx1 = valI(Get_Field("quadalin.Feiertage", "FTagKalenderNr", "where FeiertagsNr=" & idx2, DbError, False))

    skey = tvlv_ftagkl & "_" & idx1 & "_" & idx2

    Return skey
  End Function

  Function tvlvSzeitKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "S" Then
      BeepZ()
      Return ""
    End If

    ' The number in the key is not used; every valid key maps to "tvlv-szeit_1".
    skey = tvlv_szeit & "_1"

    Return skey
  End Function

  Function tvlvStammKey(ByVal xKey As String, ByRef DbError As Boolean) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 2 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "S" Then
      BeepZ()
      Return ""
    End If

    ' The middle part of the key is replaced by the type read from the database for the number in
    ' part 2.
    buf(1) = Get_StammTyp(valI(buf(2)), DbError)
    If DbError Then Return ""

    skey = tvlv_trspndr & "_" & buf(1) & "_" & buf(2)

    Return skey
  End Function

  Function tvlvTransponderKey(ByVal xKey As String) As String
    Dim skey As String
    Dim buf() As String

    buf = Split(xKey, "-", -1, CompareMethod.Text)

    If UBound(buf) <> 1 Then
      BeepZ()
      Return ""
    End If

    If buf(0) <> "STYP" Then
      BeepZ()
      Return ""
    End If

    ' Part 1 is kept as text, so "STYP-07" gives "tvlv-trspndr_07".
    skey = tvlv_trspndr & "_" & buf(1)
    Return skey
  End Function

  ''' <summary>
  ''' Finds the source type and, where the assignment is to be deleted, the source device number
  ''' from a node key. idx is the part holding the type: 2 after the two-part handheld/modem
  ''' prefixes, 1 after single-part ones. E.g. "tvlv-geraet_MX_0A_4_10_25" gives SourceTyp "0A" and
  ''' SourceDeviceNr "4".
  ''' </summary>
  Sub Check_DeviceSourceTyp(ByVal tvlvKey As String, ByVal ZuoDestIsOffline As Boolean,
                           ByRef SourceTyp As String, ByRef SourceDeviceNr As String, ByRef DelDevZuo As Boolean)
    Dim idx As Integer

    SourceTyp = ""
    SourceDeviceNr = ""
    DelDevZuo = False

    idx = 0

    ' InStr > 0 matches anywhere in the key; a key with none of these prefixes, such as a group
    ' key, leaves all outputs empty and False.
    If InStr(1, tvlvKey, tvlv_hheldX, CompareMethod.Text) > 0 Then
      idx = 2
      DelDevZuo = True
    ElseIf InStr(1, tvlvKey, tvlv_modemX, CompareMethod.Text) > 0 Then
      idx = 2
      DelDevZuo = True
    ElseIf InStr(1, tvlvKey, tvlv_area, CompareMethod.Text) > 0 Then
      idx = 1
      ' For areas, the ELSLINE_ONLINE2 setting decides whether the assignment is deleted when the
      ' target is offline or when it is online.
      If ELSLINE_ONLINE2 Then
        DelDevZuo = Not ZuoDestIsOffline
      Else
        DelDevZuo = ZuoDestIsOffline
      End If
    ElseIf InStr(1, tvlvKey, tvlv_offline, CompareMethod.Text) > 0 Then
      idx = 1
    ElseIf InStr(1, tvlvKey, tvlv_online, CompareMethod.Text) > 0 Then
      idx = 1
    ElseIf InStr(1, tvlvKey, tvlv_trspndr, CompareMethod.Text) > 0 Then
      idx = 1
    End If

    If idx <> 0 Then
      SourceTyp = tvlv_SplitX(tvlvKey, idx)
      If DelDevZuo Then
        SourceDeviceNr = tvlv_SplitX(tvlvKey, idx + 1)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Rebuilds lvX's columns only when the count, a header text or a column tag differs from lvCol;
  ''' width and alignment differences alone do not cause a rebuild. Otherwise only Clear(False)
  ''' runs.
  ''' </summary>
  Public Sub CopyColumnHeaders(ByVal lvCol As ctrl_lv, ByRef lvX As ctrl_lv)
    Dim idx As Integer
    Dim setHeader As Boolean

    setHeader = (lvCol.ColumnHeaders.Count = lvX.ColumnHeaders.Count)

    If setHeader Then

      For idx = 0 To lvCol.ColumnHeaders.Count - 1

        If lvCol.ColumnHeaders(idx).Text <> lvX.ColumnHeaders(idx).Text Then
          setHeader = False
          Exit For
        ElseIf lvCol.GetColumnTag(idx) <> lvX.GetColumnTag(idx) Then
          setHeader = False
          Exit For
        End If

      Next
    End If

    If Not setHeader Then
      lvX.Clear(True)
      For idx = 0 To lvCol.ColumnHeaders.Count - 1
        lvX.ColumnHeaders.Add(lvCol.ColumnHeaders(idx).Text, lvCol.ColumnHeaders(idx).Width, lvCol.ColumnHeaders(idx).TextAlign)
        lvX.SetColumnTag(lvCol.GetColumnTag(idx))
      Next
    Else
      lvX.Clear(False)
    End If

    lvX.Refresh()
  End Sub

  ''' <summary>
  ''' In Details view only, makes rows before and after Index visible so Index ends up near the
  ''' middle of the page. With PageCount 10 and Index 50, rows 46 and 55; with 9, rows 46 and 54.
  ''' Indices are held within 0 and Count - 1.
  ''' </summary>
  Sub CenterListItemIndex(ByVal lvX As ctrl_lv, ByVal Index As Integer)
    Dim Cnt As Integer
    Dim vCnt As Integer
    Dim Mid As Integer
    Dim addI As Integer

    On Error GoTo ErrorHandler

    ' Any runtime error, such as with an empty list, ends the sub without a message through the
    ' handler.
    If lvX.View <> View.Details Then Exit Sub

    Cnt = lvX.Count
    vCnt = lvX.PageCount
    Mid = vCnt \ 2
    If vCnt Mod 2 = 0 Then addI = 1

    lvX.Items(MaxI(Index - (Mid - addI), 0)).EnsureVisible()
    lvX.Items(MinI(Index + Mid, Cnt - 1)).EnsureVisible()

ExitHere:
    Exit Sub

ErrorHandler:
    Resume ExitHere
  End Sub

End Module
