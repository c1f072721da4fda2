' What the skctrl4 stand-in controls (ctrl_cb, ctrl_lst, ctrl_lv, ctrl_rtb, ctrl_tv, ctrl_txt)
' share: the back colour swapped on Enter and Leave, the tooltip behind ToolTipText, and the VB6
' numbers of the Shift and Button arguments of their events.

Friend Module CtrlShared

    ''' <summary>Gives Ctl the back colour NewColor; Color.Empty (none set) leaves it as it is.</summary>
    Friend Sub UseBackColor(ByVal Ctl As Control, ByVal NewColor As Color)
        If NewColor <> Color.Empty Then Ctl.BackColor = NewColor
    End Sub

    ''' <summary>Shows Text as Ctl's tooltip; the ToolTip is made with the first text that isn't empty.</summary>
    Friend Sub ShowToolTip(ByVal Ctl As Control, ByRef Tip As ToolTip, ByVal Text As String)
        If Tip Is Nothing AndAlso Text <> "" Then Tip = New ToolTip
        If Tip IsNot Nothing Then Tip.SetToolTip(Ctl, Text)
    End Sub

    Friend Function VB6Shift(ByVal m As Keys) As Integer
        Dim s As Integer = 0
        If (m And Keys.Shift) = Keys.Shift Then s = s Or 1
        If (m And Keys.Control) = Keys.Control Then s = s Or 2
        If (m And Keys.Alt) = Keys.Alt Then s = s Or 4
        Return s
    End Function

    Friend Function VB6Button(ByVal b As MouseButtons) As Integer
        Select Case b
            Case MouseButtons.Left : Return 1
            Case MouseButtons.Right : Return 2
            Case MouseButtons.Middle : Return 4
        End Select
        Return 0
    End Function

End Module
