' Adds a user node to the tree and, when it is chosen, fills lv1 with short user entries and lv2
' with full ones, both through USER1. lv1.lKey controls the work: "tvlv-user" means the lists are
' already shown, "tvlv_slist" refills only lv1, and "tvlv_refresh" reloads both and restores the
' previous selection.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class UserCls
	
	Private Sub Show_User_lv(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
		Dim Refresh As Boolean
		Dim sel As String
		Dim SelKey As String
        
		sel = ""
		
        Refresh = (lv1.lKey = "tvlv_refresh")

        If (lv1.lKey = "tvlv-user") Then Exit Sub
        Dim LvClear As Boolean = (lv1.lKey <> "tvlv_slist")
				
        ' The selected name is taken before the second list is cleared and refilled.
        If (Refresh) AndAlso (lv2.SelectedItem IsNot Nothing) Then
            If lv2.SelectedItem.Selected Then
                sel = lv2.SelectedItem.Name
            End If
        End If
        If LvClear Then
            lv2.Clear(False)
            lv2.Refresh()
        End If

        If Not (USER1.Get_UsersShort_lv1(lv1)) Then Exit Sub

        ' With no lv2 to rebuild, the marker is set right after lv1 loads; a failed load above
        ' leaves it unchanged.
        If Not LvClear Then
            lv1.lKey = "tvlv-user"
            Exit Sub
        End If

        If Not (USER1.Get_Users_lv2(lv2, Refresh)) Then Exit Sub
        ' The saved lv2 name is reselected in lv2, and the key derived from it by
        ' TVLV_FCT.tvlvUserKey selects the matching lv1 entry; if nothing was selected, nothing is
        ' restored.
        If (Refresh) AndAlso (sel <> "") Then
            lv2.SelectKeyItem(sel, False, False, True)
            SelKey = TVLV_FCT.tvlvUserKey(sel)
            lv1.SelectKeyItem(SelKey, False, False, True)
        End If
        lv1.lKey = "tvlv-user"
    End Sub
	
    Sub ShowInLv(ByVal xNode As System.Windows.Forms.TreeNode, ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
        Dim sTmp As String
        Dim Sx() As String
        Const Sep As String = "_"

        Sx = Split(xNode.Name, Sep, -1, CompareMethod.Text)
        Select Case UBound(Sx)
            Case 0 'All Datensaetze anzeigen
                Show_User_lv(lv1, lv2)

            Case Else
                sTmp = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
                Err.Raise(10001, "UserCls.ShowInLv", sTmp)
        End Select
    End Sub

    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String)
        Dim nodx As System.Windows.Forms.TreeNode
		
        nodx = RootNode.Nodes.Add("tvlv-user", NodeDesc, 28)
        nodx.SelectedImageIndex = 28
    End Sub
End Class
