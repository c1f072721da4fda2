' Adds a time zone node unless USER1.DisplayUserOnly is set, and fills both list views through
' ZEITZONE1 when the node is chosen. lv1.lKey "tvlv-zzone" marks the lists as loaded, so choosing
' the node again does nothing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class ZzoneCls
	
	Private Sub Show_Zeitzonen_lv(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
		If lv1.lKey = "tvlv-zzone" Then Exit Sub
		
		' In "tvlv_slist" mode nothing loads but the marker is still set; a failed load leaves it
		' unchanged so it can be retried.
		If (lv1.lKey <> "tvlv_slist") Then
			If Not ZEITZONE1.Get_Zeitzonen_lv12(lv1, lv2, -1, False) Then Exit Sub
		End If
		
		lv1.lKey = "tvlv-zzone"
		
	End Sub
	
	Sub ShowInLv(ByVal xNode As System.Windows.Forms.TreeNode, ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
		Dim sTmp As String
		Dim Sx() As String
		Const Sep As String = "_"
		
		Sx = Split(xNode.Name, Sep, -1, CompareMethod.Text)
		Select Case UBound(Sx)
			Case 0 'All Zeitzonen
				Show_Zeitzonen_lv(lv1, lv2)
			Case Else
				sTmp = using2S("Unknown Node.Key: ""#"" in ""#"".!", xNode.Name, xNode.Text)
				Err.Raise(10001, "ZzoneCls.ShowInLv", sTmp)
		End Select
	End Sub

    Public Sub Class_Init(ByVal RootNode As System.Windows.Forms.TreeNode, ByVal NodeDesc As String) 
        Dim nodx As System.Windows.Forms.TreeNode
        If USER1.DisplayUserOnly Then Exit Sub

        nodx = RootNode.Nodes.Add("tvlv-zzone", NodeDesc, 2)
        nodx.SelectedImageIndex = 2
    End Sub
End Class
