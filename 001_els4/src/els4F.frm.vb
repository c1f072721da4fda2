' Fills and handles the tree tv1 on demand, through two event handlers. When a node is expanded
' and its only child is a placeholder whose name ends in "_x", the placeholder is removed. The
' class for that category then loads its rows into lvX, and each row becomes a child node with an
' image index picked for that category. Dropped items arrive as strings in a file drop list; they
' are checked against access rights, mandant ownership and the target node's type, then handed to
' an assignment routine. Both handlers save MousePointer, set it to 11 and restore it at one
' shared exit label.
Partial Friend Class els4F
    Inherits System.Windows.Forms.Form

#Region "tv1 "

    ''' <summary>
    ''' Runs before tv1 shows a node's children, so children are built lazily. Node names are
    ''' underscore-separated keys; their leading segment picks the category branch, and later
    ''' segments pick type and subtype codes.
    ''' </summary>
    Private Sub tv1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv1.BeforeExpand
        'Methode: tv1_Expand
        'Zweck: Ausgeklappter Knoten der tv1
        'geändert: 16.12.08
        Dim gchangedTrsp As Boolean
        Dim ret As Boolean
        Dim HourGlassLast As Integer
        Dim xNode As System.Windows.Forms.TreeNode = Nothing 'TreeNode

        Dim xNodeNew As System.Windows.Forms.TreeNode = Nothing 'TreeNode
        Dim xTypStr As String
        Dim i As Integer
        Dim iImage As Integer
        Dim xItems() As String
        Dim xNodeKeys() As String

        xNode = e.Node

        'falls dies ein Zeilenknoten (Leerknoten der Ebene 1 oder auch Objektknoten)
        'is, wird die Zeile expandiert
        On Error GoTo TV1_Expand_Error
        ' Only a node holding exactly one child whose name ends in "_x" is filled. After the first
        ' fill the placeholder is gone, so every later expand of the same node leaves here without
        ' reloading.
        If Not (xNode.GetNodeCount(False) = 1 And Microsoft.VisualBasic.Right(xNode.FirstNode.Name, Len("_x")) = "_x") Then
            Exit Sub
        End If

        ' The previous cursor is kept so the exit label can restore it; 11 is the hourglass value
        ' of the VB6-style MousePointer.
        HourGlassLast = MousePointer
        MousePointer = 11
        ' The placeholder is removed before real children are added, so it never shows among them
        ' and the check above fails from now on.
        xNode.Nodes.RemoveAt(xNode.FirstNode.Index)

        ' Used only to tell whether the expanded node is a top-level category: "tvlv-geraet" gives
        ' one segment (UBound 0), while "tvlv-geraet_HX" gives UBound 1.
        xNodeKeys = Split(xNode.Name, "_", -1, CompareMethod.Text)

        ' InStr returning 1 means the name starts with the prefix, compared case-insensitively.
        ' Each branch sets lvX.lKey, lets the category class fill lvX (and lv2) for this node,
        ' then copies each list row's Name and Text into a child node.
        If InStr(1, xNode.Name, "tvlv-line", vbTextCompare) = 1 Then
            lvX.lKey = "tvlv_slist"
            clsLine.ShowInLv(xNode, lvX, lv2)
            With lvX
                For i = 0 To .ListItems.Count - 1
                    ' The same index is used for the normal and the selected image, so the icon
                    ' does not change when the node is selected.
                    xNodeNew = xNode.Nodes.Add(.ListItems(i).Name, .ListItems(i).Text, 33) ' Line
                    xNodeNew.SelectedImageIndex = 33
                Next
            End With
        ElseIf InStr(1, xNode.Name, "tvlv-area", vbTextCompare) = 1 Then
            lvX.lKey = "tvlv_slist"
            clsArea.ShowInLv(xNode, lvX, lv2)
            With lvX
                For i = 0 To .ListItems.Count - 1
                    ' Area children take each list row's own image index instead of a fixed one.
                    xNodeNew = xNode.Nodes.Add(.ListItems(i).Name, .ListItems(i).Text, .ListItems(i).ImageIndex) ' Area
                    xNodeNew.SelectedImageIndex = .ListItems(i).ImageIndex
                Next
            End With
        ElseIf InStr(1, xNode.Name, "tvlv-geraet", vbTextCompare) = 1 Then
            lvX.lKey = "tvlv_slist"
            clsGeraet.ShowInLv(xNode, False, lvX, lv2)
            With lvX
                For i = 0 To .ListItems.Count - 1
                    ' Segment 1 of a device row's name is its type and segment 2, if present, its
                    ' subtype. For example, segments (p, HX, 0E) give image 43, (p, HX, 35) give
                    ' 57 and (p, MX) give 17.
                    xItems = Split(.ListItems(i).Name, "_", -1, CompareMethod.Text)
                    xTypStr = xItems(1)
                    Select Case xTypStr
                        Case "HX"
                            iImage = 4
                            ' Without a subtype segment, the image depends only on the version
                            ' flags: 40 if any of the four is set, otherwise 4.
                            If UBound(xItems) > 1 Then
                                Select Case xItems(2)
                                    Case "08", "09"
                                        iImage = 40
                                    Case "0E"
                                        iImage = 43
                                    Case "31", "33", "35", "3D"
                                        iImage = 57
                                    Case Else
                                        iImage = 4
                                End Select
                            Else
                                'Geraet_HX hat kein Subtyp => immer als ELS-Line anzeigen
                                'wenn Uebertragung erlaubt
                                If ELS_4.OEM_VERSION Or ELS_4.BUT_VERSION Or ELS_4.ACM_VERSION Or ELS_4.PRO_VERSION Then
                                    iImage = 40
                                Else
                                    iImage = 4
                                End If
                            End If

                        Case "MX"  'ELS-IP-Manager
                            iImage = 17
                        Case "X1"  'Device-Typ Flex
                            iImage = 29
                        Case "X0"  'unbekannter-Subtyp
                            iImage = 30
                        Case Else
                            iImage = 7  'unbekannter Typ
                    End Select

                    xNodeNew = xNode.Nodes.Add(.ListItems(i).Name, .ListItems(i).Text, iImage)
                    xNodeNew.SelectedImageIndex = iImage

                    'Trspndrs hinzufügen, falls Subtyp 0A, 0B
                    'nur falls die Exp.Ebene nicht vorab expandiert wurde
                    If UBound(xNodeKeys) < 1 Then
                        xItems = Split(.ListItems(i).Name, "_", -1, CompareMethod.Text)
                        ret = False
                        ' The type is taken here from the last segment, not from segment 1. For
                        ' (p, HX) both are "HX", but for (p, HX, 08) the last segment is "08",
                        ' which matches no case, so ret stays False and no placeholder is added.
                        xTypStr = xItems(UBound(xItems))
                        Select Case xTypStr
                            Case "HX"
                                ' The result decides whether this device row gets a placeholder
                                ' child and can thus be expanded later; the list of quoted codes
                                ' differs between HX and MX.
                                ret = DeviceTypExists("'04','05','06','07','08','09'", gchangedTrsp)
                                If gchangedTrsp Then GoTo TV1_Expand_Exit
                            Case "MX"
                                ret = DeviceTypExists("'0A','0B'", gchangedTrsp)
                                If gchangedTrsp Then GoTo TV1_Expand_Exit
                        End Select
                        ' The placeholder's name is the row name plus "_x", which is exactly what
                        ' the check at the top of this handler recognises when that child is
                        ' expanded.
                        If ret Then  'Hat Eintrag
                            'unsichtbaren Leer-Knoten als MarkKnoten einhängen
                            xNodeNew.Nodes.Add(.ListItems(i).Name & "_x", "-")
                        End If
                    End If
                Next
            End With

        ElseIf InStr(1, xNode.Name, "tvlv-gruppe", vbTextCompare) = 1 Then
            lvX.lKey = "tvlv_slist"
            clsGruppe.ShowInLv(xNode, lvX, lv2)
            With lvX
                For i = 0 To .ListItems.Count - 1
                    xNodeNew = xNode.Nodes.Add(.ListItems(i).Name, .ListItems(i).Text, 18)   ' Gruppe
                    xNodeNew.SelectedImageIndex = 18
                Next
            End With
        ElseIf InStr(1, xNode.Name, "tvlv-ftagkl", vbTextCompare) = 1 Then
            lvX.lKey = "tvlv_slist"
            clsFtag.ShowInLv(xNode, lvX, lv2)
            With lvX
                For i = 0 To .ListItems.Count - 1
                    'Ftag
                    xNodeNew = xNode.Nodes.Add(.ListItems(i).Name, .ListItems(i).Text, 42)
                    xNodeNew.SelectedImageIndex = 42
                Next
            End With

        ElseIf InStr(1, xNode.Name, "tvlv-trspndr", vbTextCompare) = 1 Then
            lvX.lKey = "tvlv_slist"
            clsTrspndr.ShowInLv(xNode, False, lvX, lv2)
            With lvX
                For i = 0 To .ListItems.Count - 1
                    ' Select_Trsp_Icon is called with the same arguments for every row, so all
                    ' transponder children get one common image.
                    iImage = Select_Trsp_Icon("", False)
                    xNodeNew = xNode.Nodes.Add(.ListItems(i).Name, .ListItems(i).Text, iImage)
                    xNodeNew.SelectedImageIndex = iImage
                Next
            End With
        Else
            ' An unrecognised prefix leaves the node empty, since the placeholder was already
            ' removed; the exit code below then handles it as a node without children.
            MsgBoxDbg(using2S("Unknown xNode.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text), MsgBoxStyle.Exclamation, "")
        End If

' Reached after a normal fill, after the early jump from DeviceTypExists, and from the error
' handler.
TV1_Expand_Exit:
        If xNode IsNot Nothing Then
            'jetzt prüfen, ob nach dem Einfügen ein Expand möglich ist
            If xNode.GetNodeCount(False) = 0 Then
                tv1.ClearExpand()
            End If
        End If

        MousePointer = HourGlassLast
        Exit Sub

TV1_Expand_Error:
        ' Errors show a debug message and then resume at the exit label, so the cursor is restored
        ' in every case.
        MsgBoxDbg("Error in function: tv1_Expand()" & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume TV1_Expand_Exit
        Resume Next

    End Sub

    ''' <summary>
    ''' Custom tv1 event giving the target node, the drag data and the effect ByRef. Effect is set
    ''' to Copy only when an assignment reports a change; every refusal leaves it as passed in.
    ''' </summary>
    Private Sub tv1_xDragDrop(ByVal xNode As System.Windows.Forms.TreeNode, ByVal xData As System.Windows.Forms.DataObject, ByRef Effect As System.Windows.Forms.DragDropEffects) Handles tv1.xDragDrop
        'Zweck: Item(s) des ctrl_lv1.lv1 auf einen Knoten der tv1 zuordnen
        'Voraussetzung: ctrl_lv1.lv1 stellt die markierten Items zur Zuordnung bereit
        On Error GoTo TV1_xDragDrop_Error

        Dim xMsg As String
        Dim xTyp As String
        Dim xSubTyp As String
        Dim xLastKennung As String
        Dim xValue As String
        Dim ab As Boolean
        Dim bllVar As Boolean
        Dim bllVar2 As Boolean
        Dim bllNeedRef1 As Boolean
        Dim bllDevTyp As Boolean
        Dim gchangedTrsp As Boolean
        Dim lngHourGlassLast As Integer
        Dim i, j As Integer
        Dim xKeyItems() As String
        Dim xSql As String
        Dim iLastSI As Integer
        Dim xTrspNr As Integer
        Dim i_Mandant As Integer
        Dim ichDel As Integer
        Dim bllIsMandantTrsp As Boolean
        Dim xSQL_DevList As String
        Dim xOrgFlag As String
        Dim msgNr As String
        Dim xDropKey As String
        Dim DeviceNr As Integer

        lngHourGlassLast = MousePointer
        xValue = ""
        xLastKennung = ""

        'Container, ob das dropped Item enthält nur aktivieren,
        'falls original ListView-Item vorliegt
        If Not xData.ContainsFileDropList Then
            BeepZ()
            Exit Sub
        End If

        Dim xDragFiles As System.Collections.Specialized.StringCollection = xData.GetFileDropList
        Dim xDragCount As Integer = xDragFiles.Count

        If xDragCount < 1 Then
            BeepZ()
            Exit Sub
        End If

        ' The first key alone decides the source kind and the segment layout used for every
        ' dragged item below.
        Dim sDropKey As String = xDragFiles.Item(0)

        'bei "mandant" kann nichts per Drag&Drop zugeordnet werden
        If ShowMandant Then
            xMsg = LG(1102) & vbNewLine
            xMsg = xMsg & LG(1103)
            MsgBox1(xMsg, MsgBoxStyle.Information, "")
            Exit Sub
        End If

        ' A source whose segment 0 is "tvlv-trspndr" is checked against right 10 plus its
        ' transponder number. For example, segment 1 equal to "3" gives Check_Access(13, 4); any
        ' other source checks right 2.
        bllIsMandantTrsp = tvlv_SplitX(sDropKey, 0) = "tvlv-trspndr"
        If bllIsMandantTrsp Then
            xTrspNr = valI(tvlv_SplitX(sDropKey, 1))
            If Not Check_Access(10 + xTrspNr, 4) Then Exit Sub
        Else
            If Not Check_Access(2, 4) Then Exit Sub
        End If

        ' iLastSI is the index of the last segment of the first key. The checks below read segment
        ' iLastSI - 1 as the subtype code of each dragged item and segment iLastSI as its number;
        ' for a key with four segments these are indexes 2 and 3.
        xKeyItems = Split(sDropKey, "_", -1, CompareMethod.Text)
        iLastSI = UBound(xKeyItems)

        ' From here on every exit goes through CopyEnde, which restores the saved cursor.
        MousePointer = 11

        'in der Mandanten-Version prüfen, ob die gezogenen Einträge
        'einem externen Mandanten gehören
        If ELS_4.MANDANTEN_VERSION Then
            ' Each dragged key's last segment is a mandant number (transponder source) or a device
            ' number, and the one before it is passed as the flag for the message. When the lookup
            ' sets ab, the drop ends silently. A result of 0 stops at the first such item and
            ' shows the mandant message.
            For i = 1 To xDragCount
                xDropKey = xDragFiles.Item(i - 1)
                xKeyItems = Split(xDropKey, "_", -1, CompareMethod.Text)
                If bllIsMandantTrsp Then
                    j = UBound(xKeyItems)
                    i_Mandant = valI(xKeyItems(j))
                    ichDel = Get_Stamm_Mandant(i_Mandant, ab)
                    If ab Then GoTo CopyEnde
                    If ichDel = 0 Then
                        xOrgFlag = xKeyItems(j - 1)
                        msgNr = CStr(i_Mandant)
                        GoTo kopie_no_impex
                    End If
                Else
                    j = UBound(xKeyItems)
                    DeviceNr = valI(xKeyItems(j))
                    'Wg. Nachinstallationsproblem (Ticket 0809-0081)
                    ichDel = Get_Device_Mandant(DeviceNr, ab)
                    If ab Then GoTo CopyEnde

                    If ichDel = 0 Then
                        xOrgFlag = xKeyItems(j - 1)
                        msgNr = CStr(DeviceNr)
                        GoTo kopie_no_Device
                    End If
                End If
            Next
        End If

        ' For HX targets, name segments 2 and 3 are the device type and subtype. Types 06/07
        ' accept only subtype 14, 04/05 accept 11 to 13, and 08/09 accept codes depending on the
        ' target's PDA version. Any other type is refused with a beep.
        If InStr(1, xNode.Name, "tvlv-geraet_HX", vbTextCompare) = 1 Then
            xTyp = tvlv_SplitX(xNode.Name, 2)
            xSubTyp = tvlv_SplitX(xNode.Name, 3)
            If xTyp = "06" Or xTyp = "07" Then
                For i = 1 To xDragCount
                    'nur ExpertLine erlauben
                    xValue = tvlv_SplitX(xDragFiles.Item(i - 1), iLastSI - 1)
                    Select Case xValue
                        Case "14" 'ExpertLine
                        Case Else
                            GoTo Abbruch
                    End Select
                Next
            ElseIf xTyp = "04" Or xTyp = "05" Then
                For i = 1 To xDragCount
                    xValue = tvlv_SplitX(xDragFiles.Item(i - 1), iLastSI - 1)
                    Select Case xValue
                        Case "11" 'Expertline-Handterminal
                        Case "12" 'Expertline-MDE-3
                        Case "13" 'Expertline-MDE-4
                        Case Else
                            GoTo Abbruch
                    End Select
                Next
            ElseIf xTyp = "08" Or xTyp = "09" Then
                For i = 1 To xDragCount
                    xValue = tvlv_SplitX(xDragFiles.Item(i - 1), iLastSI - 1)
                    Select Case xValue
                        Case "15" 'Europa
                        Case "16" 'PDA-V4.0
                            ' The IsPda checks test the target node's subtype, not the dragged
                            ' item. For example, code "32" passes only if IsPdaV21 accepts the
                            ' target subtype.
                            If IsPdaV40(xSubTyp) Then
                                GoTo Abbruch
                            End If
                        Case "11", "12", "13" 'GermanXP, EnglishXP, ItalianXP
                            If IsPdaV40(xSubTyp) Then GoTo Abbruch
                            If Not IsPdaV21(xSubTyp) Then GoTo Abbruch
                        Case "20", "21", "22" 'German7.0, English7.0, Italian7.0
                            If Not IsPdaV41(xSubTyp) Then GoTo Abbruch
                        Case "32" 'XScale-V2.1 CE
                            If Not IsPdaV21(xSubTyp) Then GoTo Abbruch
                        Case "34" 'XScale-V2.2 CE
                            If Not IsPdaV22(xSubTyp) Then GoTo Abbruch
                        Case "36" 'XScale-V3.2 CE
                            If Not IsPdaV32(xSubTyp) Then GoTo Abbruch
                        Case "40", "41", "42", "49", "4B", "4D", "4F" 'alle Win32 Scans
                            If Not IsPdaV30(xSubTyp) Then GoTo Abbruch
                        Case Else 'unbekannt
                            GoTo Abbruch
                    End Select
                Next
            Else
                BeepZ()
                GoTo CopyEnde
            End If
            ' For a transponder source, a subquery replaces the "#" in "DeviceNr in (#)". With
            ' subtype "7" this gives "DeviceNr in (select DeviceNr from quadalin.Device_Zuordnung
            ' where HandheldNr=7)", which is passed to Execute_Accessdev. Since valI gives an
            ' integer, only digits enter the SQL text.
            If bllIsMandantTrsp Then
                'Trsp auf DevZ aufnehmen (DragDrop auf TrspNdr)
                xTrspNr = valI(xSubTyp)
                xSQL_DevList = "select DeviceNr from quadalin.Device_Zuordnung"
                xSQL_DevList = xSQL_DevList & " where HandheldNr=" & CStr(xTrspNr)
                xSql = using1S("DeviceNr in (#)", xSQL_DevList)
                Execute_Accessdev(xSql)
            Else
                ' HX and MX targets pass True as the last argument, while area targets pass False.
                gchangedTrsp = Device_Zuordnung_Aendern(xData, xTyp, xSubTyp, True)
            End If
        ElseIf InStr(1, xNode.Name, "tvlv-geraet_MX", vbTextCompare) = 1 Then
            xTyp = tvlv_SplitX(xNode.Name, 2)  'MX
            xSubTyp = tvlv_SplitX(xNode.Name, 3)  'MDT
            If bllIsMandantTrsp Then
                'Trsp auf DevZ aufnehmen (DragDrop auf TrspNdr)
                xTrspNr = valI(xSubTyp)
                xSQL_DevList = "select DeviceNr from quadalin.Device_Zuordnung"
                xSQL_DevList = xSQL_DevList & " where HandheldNr=" & CStr(xTrspNr)
                xSql = using1S("DeviceNr in (#)", xSQL_DevList)
                Execute_Accessdev(xSql)
            Else
                'prüfen, ob auf diesem Device bereits ein ExternMandant-Trsp codiert ist
                If ELS_4.MANDANTEN_VERSION Then
                    ichDel = Get_Device_Mandant(valI(xSubTyp), ab)
                    If ab Then GoTo CopyEnde
                    If ichDel = 0 Then
                        xOrgFlag = xTyp
                        msgNr = xSubTyp
                        GoTo kopie_no_Device
                    End If
                End If

                'diese Terminals können nicht auf ELS codiert werden
                For i = 1 To xDragCount
                    xValue = tvlv_SplitX(xDragFiles.Item(i - 1), iLastSI - 1)
                    Select Case xValue
                        Case "20", "21" 'MHDx_v2
                            GoTo Abbruch
                        Case "22" 'MHD_v3_<CE6
                            GoTo Abbruch
                        Case "36" 'EasyEntry_v2
                            GoTo Abbruch
                        Case "3C" 'EasyMem_v2
                            GoTo Abbruch
                        Case "3E" 'ELS_IP_Manager_v4.0.0.40
                            GoTo Abbruch
                        Case "3F" 'ELS-IP-Manager-v4.1.0.8
                            GoTo Abbruch
                        Case "40" 'LUP1001
                            GoTo Abbruch
                        Case "41" 'LUP1002
                            GoTo Abbruch
                        Case "42" 'MDT1
                            GoTo Abbruch
                        Case "49" 'ScanStore v2
                            GoTo Abbruch
                        Case "4B" 'ScanPlus
                            GoTo Abbruch
                        Case "4D" 'HGW v2
                            GoTo Abbruch
                        Case "4F" 'ScanStore v2
                            GoTo Abbruch
                    End Select
                Next

                gchangedTrsp = Device_Zuordnung_Aendern(xData, xTyp, xSubTyp, True)

                If gchangedTrsp Then
                    ' bllNeedRef1 makes the code after the branches remove the selected lv2 items
                    ' and refresh the lv2 title; this is skipped in the default version.
                    If Not ELS_4.DEFAULT_ELS_VERSION Then bllNeedRef1 = True
                End If
            End If

        ElseIf InStr(1, xNode.Name, "tvlv-area", vbTextCompare) = 1 Then
            xTyp = tvlv_SplitX(xNode.Name, 1) 'Area
            xSubTyp = tvlv_SplitX(xNode.Name, 2)
            If bllIsMandantTrsp Then
                'Trsp auf DevZ aufnehmen (DragDrop auf TrspNdr)
                xTrspNr = valI(xSubTyp)
                xSQL_DevList = "select DeviceNr from quadalin.Device_Zuordnung"
                xSQL_DevList = xSQL_DevList & " where HandheldNr=" & CStr(xTrspNr)
                xSql = using1S("DeviceNr in (#)", xSQL_DevList)
                Execute_Accessdev(xSql)
            Else
                'prüfen, ob auf diesem Device bereits ein ExternMandant-Trsp codiert ist
                If ELS_4.MANDANTEN_VERSION Then
                    ichDel = Get_Device_Mandant(valI(xSubTyp), ab)
                    If ab Then GoTo CopyEnde
                    If ichDel = 0 Then
                        xOrgFlag = xTyp
                        msgNr = xSubTyp
                        GoTo kopie_no_Device
                    End If
                End If

                'Typ der gezogenen Devices ermitteln
                Check_DeviceSourceTyp(sDropKey, False, xValue, xLastKennung, bllDevTyp)

                gchangedTrsp = Device_Zuordnung_Aendern(xData, xTyp, xSubTyp, False)
                If gchangedTrsp Then
                    If ELS_4.ELSLINE_ONLINE2 Then
                        'ELS-Line-Online
                        If xValue = "X0" Then
                            gchangedTrsp = False
                            If Not RefreshArea_lv1(lv1) Then GoTo CopyEnde
                        Else
                            bllNeedRef1 = True
                        End If

                    Else
                        'ELS-Line-Offline
                        If xValue = "X1" Then
                            gchangedTrsp = False
                            If Not RefreshArea_lv1(lv1) Then GoTo CopyEnde
                        Else
                            bllNeedRef1 = True
                        End If
                    End If

                End If
            End If

        ElseIf InStr(1, xNode.Name, "tvlv-gruppe", vbTextCompare) = 1 Then
            xSubTyp = tvlv_SplitX(xNode.Name, 1)  'Gruppe
            If bllIsMandantTrsp Then
                'Trsp auf DevZ aufnehmen (DragDrop auf TrspNdr)
                GRUPPE1.Execute_Groupdev(xSubTyp)
            Else
                ' CInt raises an error for a non-numeric group segment, which ends in the error
                ' handler's beep.
                gchangedTrsp = Gruppe_Zuordnung_Aendern(xData, CInt(xSubTyp))
                If gchangedTrsp Then
                    bllVar2 = InStr(1, sDropKey, "tvlv-geraet_X1", vbTextCompare) = 1
                End If

                ' In the group branch gchangedTrsp always ends False, so Effect is never set to
                ' Copy and lv2 is not trimmed.
                If gchangedTrsp Then
                    gchangedTrsp = False
                End If
            End If

        ElseIf InStr(1, xNode.Name, "tvlv-trspndr", vbTextCompare) = 1 Then
            xTyp = tvlv_SplitX(xNode.Name, 1)  'Trspndr
            If bllIsMandantTrsp Then
                'Kopie des trspndr in MandantenCluster aufnehmen
                Handle_Stamms(lv1, lv2, 2, xUsedStammTypNr, True)
                gchangedTrsp = Handle_Stamms(lv1, lv2, 4, valI(xTyp), True)
                bllNeedRef1 = gchangedTrsp
            Else
                ' A transponder target accepts only transponder sources; anything else is refused
                ' with a beep.
                BeepZ()
                GoTo CopyEnde
            End If

        ElseIf xNode.Name = "tvlv-geraet_X0" Then
            'Geraet_X0
            If bllIsMandantTrsp Then
                'Trsp auf DevZ aufnehmen (DragDrop auf TrspNdr)
                xSQL_DevList = SelectDevicesFromLvX(True)
                xSql = using1S("DeviceNr in (#)", xSQL_DevList)
                Execute_Accessdev(xSql)
            Else
                Check_DeviceSourceTyp(sDropKey, True, xValue, xLastKennung, bllDevTyp)
                ' The status passed is "0" for the X0 node and "1" for the X1 node; bllDevTyp is
                ' given for both of the last two parameters.
                gchangedTrsp = Device_Status_Aendern(lv2, xData, "0", xValue, xLastKennung, bllDevTyp, bllDevTyp)

                If gchangedTrsp Then
                    ' An "FF" source that is not a device type reloads all of lv2 instead of
                    ' removing only the selected items, and the Effect stays unchanged.
                    If xValue = "FF" And Not bllDevTyp Then  'Demo-TrspNr
                        gchangedTrsp = False
                        Refresh_Device_All_lv2(lv2)
                    ElseIf Not ELS_4.DEFAULT_ELS_VERSION Then
                        bllNeedRef1 = True
                    End If
                End If
            End If
        ElseIf xNode.Name = "tvlv-geraet_X1" Then
            'Geraet_X1 (Line)
            If bllIsMandantTrsp Then
                'Trsp auf DevZ aufnehmen (DragDrop auf TrspNdr)
                xSQL_DevList = SelectDevicesFromLvX(False)
                xSql = using1S("DeviceNr in (#)", xSQL_DevList)
                Execute_Accessdev(xSql)
            Else
                ' Online, each dragged code is checked: listed codes are refused, 22/4B/4F need
                ' AES_NetManager_PRO_OK for the device number in the last segment, and other codes
                ' are refused only when AES_NetManager_OK fails and sets bllVar.
                If ELS_4.ELSLINE_ONLINE2 Then
                    For i = 1 To xDragCount
                        xValue = tvlv_SplitX(xDragFiles.Item(i - 1), iLastSI - 1)
                        Select Case xValue
                            Case "20" 'XT-terminal
                                GoTo Abbruch
                            Case "21" 'ELS-IP-Manager-v2
                                GoTo Abbruch
                            Case "40" 'LUP1001
                                GoTo Abbruch
                            Case "41" 'LUP1002
                                GoTo Abbruch
                            Case "42" 'MDT1
                                GoTo Abbruch
                            Case "49" 'ScanStore
                                GoTo Abbruch
                            Case "4D" 'HGW v2
                                GoTo Abbruch
                            Case "22", "4B", "4F"
                                'Device mit eingeschränkter SubLizenz:
                                'nur mit PRO-Version erlaubt
                                If ELS_4.ELSLINE_ONLINE2 Then
                                    DeviceNr = valI(tvlv_SplitX(xDragFiles.Item(i - 1), iLastSI))
                                    gchangedTrsp = AES_NetManager_PRO_OK(DeviceNr, ab)
                                    If ab Then GoTo CopyEnde
                                    If Not gchangedTrsp Then GoTo Abbruch
                                End If
                            Case Else
                                If ELS_4.ELSLINE_ONLINE2 Then
                                    bllVar = False
                                    DeviceNr = valI(tvlv_SplitX(xDragFiles.Item(i - 1), iLastSI))
                                    gchangedTrsp = AES_NetManager_OK(DeviceNr, bllVar, ab)
                                    If ab Then GoTo CopyEnde
                                    If Not gchangedTrsp Then
                                        'prüfen, ob ES der Grund ist
                                        If bllVar Then GoTo Abbruch
                                    End If
                                End If
                        End Select
                    Next
                End If

                Check_DeviceSourceTyp(sDropKey, False, xValue, xLastKennung, bllDevTyp)
                gchangedTrsp = Device_Status_Aendern(lv2, xData, "1", xValue, xLastKennung, bllDevTyp, bllDevTyp)

                If gchangedTrsp Then
                    If xValue = "FF" And Not bllDevTyp Then  'Demo-TrspNr
                        gchangedTrsp = False
                        Refresh_Device_All_lv2(lv2)
                    ElseIf Not ELS_4.DEFAULT_ELS_VERSION Then
                        bllNeedRef1 = True
                    End If
                End If
            End If
        Else
            BeepZ()
            GoTo CopyEnde
        End If

        ' The dragged lv2 items are removed once they are assigned, and the title is updated to
        ' match.
        If bllNeedRef1 Then
            lv2.RemoveSelectedItems()
            lv2_RefreshTitle()
        End If

        If gchangedTrsp Then
            Effect = DragDropEffects.Copy
        End If

' Shared exit for success, refusal, message and error paths.
CopyEnde:
        MousePointer = lngHourGlassLast
        Exit Sub
Abbruch:
        ' The refusal text is LG(1105) formatted with LG(401).
        xMsg = Format2(LG(1105), LG(401))
        MsgBox1(xMsg, MsgBoxStyle.Exclamation, "")
        GoTo CopyEnde

' For the mandant messages, the failing flag and number come from the check that jumped here,
' together with the ab value from that check.
kopie_no_impex:
        xMsg = LG(1105)
        MandantStammErrInfo(xOrgFlag, msgNr, xMsg, ab)
        GoTo CopyEnde

kopie_no_Device:
        xMsg = LG(1105)
        MandantDeviceErrInfo(xOrgFlag, msgNr, xMsg, ab)
        GoTo CopyEnde


' Any runtime error only beeps and resumes at CopyEnde, so the cursor is restored and Effect is
' not set.
TV1_xDragDrop_Error:
        BeepZ()
        Resume CopyEnde
    End Sub

#End Region


End Class
