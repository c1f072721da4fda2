' Fills a tree control with the network's disk resources through the WNet_* enumeration wrappers.
' Get_Domains clears the tree, adds a root node and has enumNet walk containers recursively,
' adding one node per domain with a "-" child so it can be expanded later. Get_Server stores a
' target domain and server, then enumServer walks down to that domain and adds its servers under a
' given node, selecting the target server. Both entry points set the shared tvX before enumerating
' and clear it afterwards, so the private routines only work inside those calls.
Option Strict Off
Option Explicit On 

Imports skctrl4

Module ENUMNET1
	
	Private Const RESOURCE_CONNECTED As Integer = &H1
	Private Const RESOURCE_GLOBALNET As Integer = &H2
	Private Const RESOURCE_REMEMBERED As Integer = &H3
	Private Const RESOURCE_ENUM_ALL As Integer = &HFFFF
	Private Const RESOURCEDISPLAYTYPE_DOMAIN As Integer = &H1
	Private Const RESOURCEDISPLAYTYPE_FILE As Integer = &H4
	Private Const RESOURCEDISPLAYTYPE_GENERIC As Integer = &H0
	Private Const RESOURCEDISPLAYTYPE_GROUP As Integer = &H5
	Private Const RESOURCEDISPLAYTYPE_SERVER As Integer = &H2
	Private Const RESOURCEDISPLAYTYPE_SHARE As Integer = &H3
	Private Const RESOURCETYPE_ANY As Integer = &H0
	Private Const RESOURCETYPE_DISK As Integer = &H1
	Private Const RESOURCETYPE_PRINT As Integer = &H2
	Private Const RESOURCETYPE_UNKNOWN As Integer = &HFFFF
	Private Const RESOURCEUSAGE_ALL As Integer = &H0
	Private Const RESOURCEUSAGE_CONNECTABLE As Integer = &H1
	Private Const RESOURCEUSAGE_CONTAINER As Integer = &H2
	Private Const RESOURCEUSAGE_RESERVED As Integer = &H80000000
	
	
	''' <summary>
	''' Layout of one network resource record with its strings held as 32-bit pointers; it is passed
	''' in as the enumeration start, and NtResX receives each entry and is passed back in to
	''' enumerate that entry's children.
	''' </summary>
	Private Structure NETRESOURCE
		Dim dwScope As Integer
		Dim dwType As Integer
		Dim dwDisplayType As Integer
		Dim dwUsage As Integer
		Dim pLocalName As Integer
		Dim pRemoteName As Integer
		Dim pComment As Integer
		Dim pProvider As Integer
    End Structure
	
	''' <summary>
	''' Child keys are built as parent name &amp; "_" &amp; cleaned remote name, so each key carries
	''' its whole path from this root.
	''' </summary>
	Private Const key_root As String = "KeyRoot"
	''' <summary>
	''' Set only for the duration of Get_Domains or Get_Server; the recursive routines read it to
	''' re-sort and select nodes.
	''' </summary>
	Private tvX As CTRL_TV
	
	''' <summary>
	''' Target domain and server for enumServer, copied in by Get_Server before the recursion
	''' starts.
	''' </summary>
	Private xDomain As String
	Private xServer As String
	
	''' <summary>
	''' Drops spaces, hyphens and backslashes so remote names become key text, e.g. "\\SRV-01" gives
	''' "SRV01"; an empty name returns "".
	''' </summary>
	Private Function BuildKeyString(ByVal tvKey As String) As String
        Dim lgX As Integer
        Dim chrX, resStr As String

        resStr = ""
        lgX = Len(tvKey)
        If (lgX = 0) Then Return ""

        For i = 1 To lgX
            chrX = Mid(tvKey, i, 1)
            Select Case chrX
                Case " "
                Case "-"
                Case "\"
                Case Else : resStr = resStr & chrX
            End Select
        Next i

        Return resStr

    End Function

    ''' <summary>
    ''' Turns codes 0 to 31 into "." and wraps the result as " (text)", e.g. "Files" &amp; Tab gives
    ''' " (Files.)"; if no character is 32 or above, xoude stays False and "" is returned, so a
    ''' comment made only of control characters adds nothing.
    ''' </summary>
    Private Function BuildCommentString(ByVal xDesc As String) As String
        Dim lgX, charX As Integer
        Dim xoude As Boolean
        Dim resStr As String
        resStr = ""
        lgX = Len(xDesc)
        If lgX = 0 Then Return ""

        xoude = False
        For i = 1 To lgX
            charX = Asc(Mid(xDesc, i, 1))
            Select Case charX
                Case 0 To &H1F
                    resStr = resStr & "."
                Case Else
                    resStr = resStr & Chr(charX)
                    xoude = True
            End Select
        Next i

        If (xoude = False) Then Return ""

        Return " (" & resStr & ")"

    End Function



    ''' <summary>
    ''' IconIdx selects the level: 2 walks containers and recurses with 3 for domain-type entries,
    ''' while 3 adds one node per entry under ParentNode.
    ''' </summary>
    Private Sub enumNet(ByRef netres As NETRESOURCE, ByVal ParentNode As TreeNode, ByVal IconIdx As Integer)
        Dim buffer(511) As Byte
        Dim bytesIo, Scope, Rtype, Usage, retval As Integer
        Dim enumH, Entries As Integer
        Dim NtResX As NETRESOURCE
        Dim ComX As String
        Dim RemX As String
        Dim keynam As String
        Dim newNode As TreeNode
        Dim xIs As Boolean
        
        NtResX = New NETRESOURCE
        RemX = New String(Chr(0), 512)
        ComX = New String(Chr(0), 512)
        newNode = Nothing
        keynam = ""
        
        On Error GoTo errH
        
        Scope = RESOURCE_GLOBALNET
        Rtype = RESOURCETYPE_DISK

        If (IconIdx = 2) Then
            Usage = RESOURCEUSAGE_CONTAINER
        Else
            Usage = RESOURCEUSAGE_ALL
        End If

        ' If the enumeration cannot be opened there is no handle, so it returns without reaching
        ' the close at np_Exit.
        retval = WNet_OpenEnum(Scope, Rtype, Usage, netres, enumH)
        If (retval <> 0) Or (enumH = 0) Then Exit Sub

        ' One entry is requested per call, and the loop ends when the call fails or reports zero
        ' entries returned.
        Entries = 1

        Do While True
            ' bytesIo is reset before every call because it is passed in as the buffer size and
            ' can be changed by the call.
            bytesIo = buffer.Length
            retval = WNet_EnumResource(enumH, Entries, buffer(0), bytesIo, NtResX, RemX, RemX.Length, ComX, ComX.Length)

            If (retval <> 0) Or (Entries = 0) Then Exit Do

            Dim tvKey As String
            tvKey = DATABASE.remove0(RemX)

            keynam = ParentNode.Name & "_" & BuildKeyString(tvKey)
            If (IconIdx = 2) Then
                ' Once a domain-type entry is met, IconIdx becomes 3, and that entry is added and
                ' handled as a domain.
                If (NtResX.dwDisplayType = RESOURCEDISPLAYTYPE_DOMAIN) Then IconIdx = IconIdx + 1
            End If

            newNode = ParentNode.Nodes.Add(keynam, tvKey, IconIdx)
            newNode.SelectedImageIndex = IconIdx

            If (IconIdx = 2) Then
                enumNet(NtResX, newNode, 3)

                ' Switching sorting off and back on re-sorts the children that the recursive call
                ' has just added.
                tvX.NodeSorted(newNode, SortOrder.Ascending) = False
                tvX.NodeSorted(newNode, SortOrder.Ascending) = True

            ElseIf (IconIdx = 3) Then

                ' The "-" placeholder is skipped only when the lower-cased name contains both
                ' "services" and "novell"; every other domain gets a child so it shows as
                ' expandable.
                xIs = (InStr(1, LCase(tvKey), "services", CompareMethod.Text) > 0)
                If (xIs = True) Then xIs = InStr(1, LCase(tvKey), "novell", CompareMethod.Text) > 0

                If Not (xIs) Then
                    newNode.Nodes.Add(keynam & "_x", "-")
                End If
            End If
        Loop

        If ((IconIdx > 2) And (keynam <> "")) Then
            If Not (newNode Is Nothing) Then

                ' After the last domain is added it is scrolled into view, except that when its
                ' index is at or past PageCount - 1 (and PageCount exceeds 1), the sibling at
                ' PageCount - 2 is shown instead.
                If (newNode.Index >= (tvX.PageCount - 1)) And (tvX.PageCount > 1) Then
                    ParentNode.Nodes.Item(tvX.PageCount - 2).EnsureVisible()
                Else
                    newNode.EnsureVisible()
                End If
            End If
        End If

np_Exit:
        ' Reached on both the normal path and from errH, so an open handle is closed either way.
        If (enumH <> 0) Then WNet_CloseEnum(enumH)
        Exit Sub

errH:
        MsgBoxDbg("ENUMNET1.enumNet()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume np_Exit

    End Sub
	
	Public Sub Get_Domains(ByVal tv1 As CTRL_TV)
		
		Dim NetResource As NETRESOURCE
		NetResource = New NETRESOURCE
		
		tvX = tv1
		tvX.nodes.Clear()
        Dim ParentNode As TreeNode = tvX.Nodes.Add(key_root, LG(1132), 1)
        ParentNode.SelectedImageIndex = 1
        tvX.SelectedNode = ParentNode
        ' Starts at level 2 so the first pass lists containers of the whole network.
        enumNet(NetResource, ParentNode, 2)
		
		tvX = Nothing
		
	End Sub
	
	''' <summary>
	''' Levels: 2 walks containers, 3 looks for the container named xDomain, 4 adds that container's
	''' servers. Every level attaches to the same ParentNode, because recursion passes ParentNode
	''' rather than a new node.
	''' </summary>
	Private Sub enumServer(ByRef netres As NETRESOURCE, ByVal ParentNode As TreeNode, ByVal IconIdx As Integer)
		Dim buffer(511) As Byte
		Dim bytesIo, Scope, Rtype, Usage, retval As Integer
		Dim enumH, Entries As Integer
		Dim NtResX As NETRESOURCE
        Dim xDom, xSrv As String
        Dim ComX As String
        Dim RemX As String
        Dim nodeText As String
        Dim keynam As String
        Dim newNode As TreeNode
        Dim ncNam As String
        Dim kpxyz As Boolean
        Dim i As Integer
        
        NtResX = New NETRESOURCE
        RemX = New String(Chr(0), 512)
        ComX = New String(Chr(0), 512)
        newNode = Nothing
        keynam = ""
        ncNam = ""
        
        On Error GoTo errH
        
        Scope = RESOURCE_GLOBALNET
        Rtype = RESOURCETYPE_DISK

        If (IconIdx = 2) Then
            Usage = RESOURCEUSAGE_CONTAINER
        Else
            Usage = RESOURCEUSAGE_ALL
        End If

        retval = WNet_OpenEnum(Scope, Rtype, Usage, netres, enumH)
        If (retval <> 0) Or (enumH = 0) Then Exit Sub

        Entries = 1
        Do While True
            bytesIo = buffer.Length
            retval = WNet_EnumResource(enumH, Entries, buffer(0), bytesIo, NtResX, RemX, RemX.Length, ComX, ComX.Length)

            If (retval <> 0) Or (Entries = 0) Then Exit Do

            xSrv = DATABASE.remove0(RemX)
            xDom = DATABASE.remove0(ComX)

            If (IconIdx = 2) Then
                If (NtResX.dwDisplayType = RESOURCEDISPLAYTYPE_DOMAIN) Then IconIdx = IconIdx + 1
            End If
            If (IconIdx = 2) Then
                enumServer(NtResX, ParentNode, 3)

            ElseIf (IconIdx = 3) Then

                ' The match with xDomain is exact; after enumerating the matching domain the scan
                ' stops, and other domains are skipped.
                If (xSrv = xDomain) Then
                    enumServer(NtResX, ParentNode, 4)
                    Exit Do
                Else
                    GoTo nxi
                End If

            ElseIf (IconIdx = 4) Then

                ' "\\FS1" with comment "Main" yields text "fs1 (Main)" and Tag "fs1"; the
                ' lower-cased name without the leading backslashes is kept in Tag for the later
                ' search.
                If (Left(xSrv, 2) = "\\") Then
                    ncNam = LCase(Mid(xSrv, 3))
                Else
                    ncNam = LCase(xSrv)
                End If

                If (xDom = "") Then
                    nodeText = ncNam
                Else
                    nodeText = ncNam & BuildCommentString(Trim(xDom))
                End If

                keynam = ParentNode.Name & "_" & BuildKeyString(xSrv)
                newNode = ParentNode.Nodes.Add(keynam, nodeText, IconIdx)
                newNode.SelectedImageIndex = IconIdx
                newNode.Tag = ncNam

                ' Remembers whether any added server matches xServer by StrEqual, which decides
                ' below whether a server or the domain node gets selected.
                If (StrEqual(ncNam, xServer) = True) Then kpxyz = True

            End If
nxi:
        Loop

        ' Only the level-4 call that actually added a node sorts and selects; the outer levels
        ' arrive here with IconIdx 2 or 3 and do nothing.
        If ((IconIdx = 4) And (keynam <> "")) Then
            If Not (newNode Is Nothing) Then

                tvX.NodeSorted(ParentNode, SortOrder.Ascending) = False
                tvX.NodeSorted(ParentNode, SortOrder.Ascending) = True

                If (kpxyz = True) Then
                    For i = 0 To ParentNode.Nodes.Count - 1
                        ' Takes the first child whose Tag equals xServer after sorting, scrolls to
                        ' it and selects it.
                        If (CStr(ParentNode.Nodes.Item(i).Tag) = xServer) Then
                            ParentNode.EnsureVisible()
                            ParentNode.Nodes.Item(i).EnsureVisible()
                            tvX.SelectedNode = ParentNode.Nodes.Item(i)
                            Exit For
                        End If
                    Next
                Else
                    ' With no matching server, the last added server is scrolled into view and the
                    ' domain node itself is selected.
                    newNode.EnsureVisible()
                    ParentNode.EnsureVisible()
                    tvX.SelectedNode = ParentNode
                End If
            End If
        End If

np_Exit:
        If (enumH <> 0) Then WNet_CloseEnum(enumH)
        Exit Sub

errH:
        MsgBoxDbg("ENUMNET1.enumServer()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume np_Exit

	End Sub
	
	Public Sub Get_Server(ByVal tv1 As CTRL_TV, ByVal xNode As TreeNode, ByVal Domain1 As String, ByVal Server1 As String)
		
		Dim NetResource As NETRESOURCE
		NetResource = New NETRESOURCE
		
		' Must be set before enumServer runs, because the recursive levels read these fields
		' rather than parameters.
		xDomain = Domain1
		xServer = Server1
		tvX = tv1
		
		enumServer(NetResource, xNode, 2)
		
		tvX = Nothing
		
	End Sub
End Module
