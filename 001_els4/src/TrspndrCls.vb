' Adds a transponder node to the tree and fills two list views when a node is chosen. A node name
' without an underscore lists the permitted master types, and a name with a single underscore
' lists the records of the type after it. Class_Init must run first, since it stores the column
' header text. lv1.lKey marks what lv1 currently shows, so repeated selections return early.
Option Strict Off
Option Explicit On
Friend Class TrspndrCls
	
	Private TrspndrDesc As String
	
	''' <summary>
	''' True only when Stamm_Typen has a non-empty description for the type; after a database error
	''' the result stays False.
	''' </summary>
	Function StammTyp_Exists(ByVal sTyp As String, ByRef DbError As Boolean) As Boolean
		Dim sx As String
        Dim XTable As String = "quadalin.Stamm_Typen"
        Dim Felder As String = "Beschreibung"
        Dim where As String = using1S("where StammTyp=#", AddHk(sTyp))
		
		sx = Get_Field(XTable, Felder, where, DbError, False)
		If DbError Then
		Else
			StammTyp_Exists = sx <> ""
		End If
	End Function
	
	''' <summary>
	''' Only a two-character type filters the count; any other length leaves the where clause empty.
	''' DbError is passed back unchecked for the caller to test.
	''' </summary>
	Function Get_StammTypCount(ByVal sTyp As String, ByRef DbError As Boolean) As Integer
		Dim iCount As Integer
		Dim Xtable As String = "quadalin.Stamms"
        Dim Felder As String = "count(*)"
		Dim where As String = ""
		If Len(sTyp) = 2 Then
            where = using1S("where StammTyp=#", AddHk(sTyp))
		End If
		CheckMandant = True
		iCount = Get_Result(XTable, Felder, where, DbError)
		Get_StammTypCount = iCount
	End Function
	
	Private Sub Show_StammTypen_lv(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
		Dim i As Integer
		Dim DbError As Boolean
		Dim LvClear As Boolean
		Dim TypExists As Boolean
		Dim sTyp As String
		Dim Desc As String
		Dim NodeKey As String
		Dim itm As System.Windows.Forms.ListViewItem
		Dim lv As skctrl4.ctrl_lv
		Dim IconIndex As Integer
		If lv1.lKey = "tvlv-trspndr" Then Exit Sub
		
		' In "tvlv_slist" mode lv2 is kept and lKey stays unchanged; otherwise lv2 is emptied now
		' and refilled last.
		LvClear = lv1.lKey <> "tvlv_slist"
		If LvClear Then
			lv2.Clear(False)
			lv2.Refresh()
		End If
		
		lv = lv1
		With lv
			.Clear(True) 
			' The column is the view width minus 360 twips, but never narrower than 1000 twips.
			.ColumnHeaders.Add(TrspndrDesc, CPixelsX(MaxI(1000, CTwipsX(.Width) - 360))) 
			
			IconIndex = STAMM1.Select_Trsp_Icon("", False)
			For i = 0 To 4
				' Types 0 to 4 map to access rights 10 to 14, e.g. i = 3 needs ZUGRIFFSRECHT(13)
				' to be non-zero.
				If USER1.ZUGRIFFSRECHT(10 + i) <> 0 Then
					'Für Feld im Benutzerkontext vorhanden 
					sTyp = str0(i, 2)
					
					TypExists = StammTyp_Exists(sTyp, DbError)
					
					' Stops midway, leaving a partial lv1 and lKey unchanged so the next call
					' loads again.
					If DbError Then Exit Sub
					
					If TypExists Then
						NodeKey = "tvlv-trspndr_" & sTyp
						
						Desc = xFeld(i, 4)
						itm = .ListItems.Add(NodeKey, CStr(Desc), IconIndex) 'Image
					End If
				End If
			Next 
            If .View = System.Windows.Forms.View.List Then .Columns.Item(0).Width = (MaxI(140, .Width \ 2) - 40)
		End With 'lv
		itm = Nothing
		
		If LvClear Then
			If Not STAMM1.Get_StammTypen_lv2(lv2) Then Exit Sub
			lv1.lKey = "tvlv-trspndr"
		End If
	End Sub
	
	Private Sub Show_StammTyp_lv(ByVal StammTyp As String, ByVal NodeKey As String, ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
		Dim iTyp As Integer
		If lv1.lKey = "tvlv-seltrspndr" Then Exit Sub
		If lv1.lKey = NodeKey Then Exit Sub
		
		iTyp = valI(StammTyp)
		If Not STAMM1.Get_Stamms_lv12(lv1, lv2, iTyp, False) Then Exit Sub
		
        lv1.lKey = NodeKey
	End Sub
	
	Sub ShowInLv(ByVal xNode As System.Windows.Forms.TreeNode, ByVal SearchInLv2 As Boolean, ByVal lv1 As skctrl4.ctrl_lv, ByRef lv2 As skctrl4.ctrl_lv)
		Dim sTmp As String
		Dim Sx() As String
		Const Sep As String = "_"
		
		' E.g. "tvlv-trspndr_12" splits into two parts and shows type "12"; the hyphen is not a
		' separator.
		Sx = Split(xNode.Name, Sep, -1, CompareMethod.Text)
		Select Case UBound(Sx)
			Case 0 'All Trspndr
				Show_StammTypen_lv(lv1, lv2)
				
			Case 1 'Spezielle Stammtyp
				Show_StammTyp_lv(Sx(1), xNode.Name, lv1, lv2)
				
			Case Else
				sTmp = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
				Err.Raise(10001, "TrspndrCls.ShowInLv", sTmp)
		End Select
    End Sub
	
	Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String) 
		Dim nodx As System.Windows.Forms.TreeNode
		Const Key As String = "tvlv-trspndr"
		If USER1.DisplayUserOnly Then Exit Sub
        If Not (XXX_TRANSPONDER) Then Exit Sub

        TrspndrDesc = NodeDesc
        Dim iiT As Integer = STAMM1.Select_Trsp_Icon("", False)
        nodx = RootNode.Nodes.Add(Key, TrspndrDesc, iiT)
        nodx.SelectedImageIndex = iiT
        nodx.Nodes.Add(Key & "_x", "-") 'Dummy-Sub
    End Sub
End Class
