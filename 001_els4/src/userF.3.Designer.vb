Partial Class userF
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public WithEvents _lblEdit_1 As System.Windows.Forms.Label
	Public WithEvents _lblEdit_2 As System.Windows.Forms.Label
	Public WithEvents _lblEdit_3 As System.Windows.Forms.Label
	Public WithEvents _lblEdit_4 As System.Windows.Forms.Label
	Public WithEvents _lblEdit_0 As System.Windows.Forms.Label
	Public WithEvents lblLastChanged As System.Windows.Forms.Label
	Public WithEvents lblChanged As System.Windows.Forms.Label
	Public WithEvents Line1 As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents chkDevice As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Public WithEvents chkOther As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
#End Region 
End Class
