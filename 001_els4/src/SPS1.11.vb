Option Strict Off
Option Explicit On

' Loads the SPS page of deviceF for a chosen configuration (MFS, OEM, ACM), as
' Get_PTG_IO_Config_deviceF does for PTG: the input/output names of the configuration and the
' device's parameters from its SPS assignment.
Partial Module SPS1

    Public Sub Get_SPS_Config_deviceF(ByVal DeviceTyp As String, ByVal newid As Integer, ByRef SPS_ConfigNr As Integer, ByVal DeviceNr As Integer)
        Dim zx, n, found As Integer
        Dim t, tbl As String
        Dim DbError, more As Boolean
        Dim rec(,) As String
        Dim ACM As Boolean

        Select Case DeviceTyp
            Case "12" : n = 8 : tbl = "quadalin.MFS_SPS_Zuordnung"
            Case "15" : n = 4 : tbl = "quadalin.OEM_SPS_Zuordnung"
            Case "32", "34", "36", "3C", "3E", "3F" : n = 3 : tbl = "quadalin.ACM_SPS_Zuordnung" : ACM = True
            Case Else : Exit Sub
        End Select

        With deviceF
            For zx = 0 To 7
                t = ""
                If zx < n Then
                    t = Get_SPS_IO_Desc(DeviceTyp, newid, zx + 1, 0)
                    If InStr(t, " -> ") > 0 Then t = Left(t, InStr(t, " -> ") - 1)
                End If
                .lblSPS(zx).Text = t
                .lblSPS(zx).Tag = ""
            Next zx

            If ACM Then
                ReDim rec(1, 1)
                If Not ReadXRowsXFields(tbl, "Z66", "where DeviceNr=" & DeviceNr, "", 1, 1, rec, 100, found, more, 0, 0) Then Exit Sub
                If found > 0 Then .lblSPS(1).Tag = rec(1, 1)
            Else
                ReDim rec(1, 5)
                If Not ReadXRowsXFields(tbl, "Z1,Z2,Z3,Z4,ZeitzonenNr", "where DeviceNr=" & DeviceNr, "", 5, 1, rec, 100, found, more, 0, 0) Then Exit Sub
                For zx = 0 To 4
                    If found > 0 Then
                        t = rec(1, zx + 1)
                        ' Z1..Z4 are stored times 10 (Check_SPS_Config_deviceF)
                        If zx < 4 Then t = CStr(valI(t) \ 10)
                    Else
                        t = ""
                    End If
                    .txtEdit(8 + zx).Text = t
                    .txtEdit(8 + zx).Tag = t
                Next zx
            End If
        End With

        SPS_ConfigNr = Get_SPS_ConfigNr(DeviceTyp, DeviceNr, DbError)
    End Sub

End Module
