Option Strict Off
Option Explicit On

' Loads the SPS page of deviceF for a chosen configuration (MFS, OEM, ACM), as
' Get_PTG_IO_Config_deviceF does for PTG: the input/output names of the configuration, the data
' cmdConfigSPS writes (lblSPS Tags) from the configuration's row and the device's parameters from
' its SPS assignment. With none chosen (newid 0) the page is only cleared.
Partial Module SPS1

    Public Sub Get_SPS_Config_deviceF(ByVal DeviceTyp As String, ByVal newid As Integer, ByRef SPS_ConfigNr As Integer, ByVal DeviceNr As Integer)
        Dim zx, n, found, cfgFound As Integer
        Dim t, tbl, src, w As String
        Dim DbError, more As Boolean
        Dim rec(,), cfg(,) As String
        Dim ACM As Boolean

        Select Case DeviceTyp
            Case "12" : n = 8 : tbl = "quadalin.MFS_SPS_Zuordnung"
            Case "15" : n = 4 : tbl = "quadalin.OEM_SPS_Zuordnung"
            Case "32", "34", "36", "3C", "3E", "3F" : n = 3 : tbl = "quadalin.ACM_SPS_Zuordnung" : ACM = True
            Case Else : Exit Sub
        End Select

        With deviceF
            ' all eight labels (and with newid 0 the five fields) cleared as Get_PTG_IO_Config_deviceF
            ' clears them, so the page keeps nothing of the door shown before
            For zx = 0 To 7
                t = ""
                If zx < n AndAlso newid <> 0 Then
                    t = Get_SPS_IO_Desc(DeviceTyp, newid, zx + 1, 0)
                    If InStr(t, " -> ") > 0 Then t = Left(t, InStr(t, " -> ") - 1)
                End If
                .lblSPS(zx).Text = t
                .ToolTip1.SetToolTip(.lblSPS(zx), "")
                .lblSPS(zx).Tag = ""
                If newid = 0 AndAlso zx < 5 Then .txtEdit(8 + zx).Text = "" : .txtEdit(8 + zx).Tag = ""
            Next zx
            If newid = 0 Then Exit Sub

            ' The Tags cmdConfigSPS writes from, out of the chosen configuration's row as
            ' Config_SPS_OEM_ACM and Config_SPS_MFS read it. ACM: 0 HexData, 1 Z66, 2 Z1_Edit..Z4_Edit,
            ' 3 ExternalReaders (the additional readers the module needs, checked against S8X), 4 the
            ' description as Q8 sends it (32 characters). OEM: 0 HexData, 3 and 7 ZM_Eingaenge and
            ' ZM_Ausgaenge (the inputs and outputs it needs of the access module). MFS: 0 TAB_VZ,
            ' 1 "00" TAB_UND TAB_UNDINV, 2 "01" TAB_ODER TAB_ODERINV.
            Select Case n
                Case 3 : src = "quadalin.SPS_Config_ACM" : t = "Z66,Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit,ExternalReaders,Beschreibung" : w = "where SPS_ConfigNr_ACM=" & newid
                Case 4 : src = "quadalin.SPS_Config_OEM" : t = "Z1,Z2,Z3,Z4,ZeitzonenNr,ZM_Eingaenge,ZM_Ausgaenge" : w = "where SPS_ConfigNr_OEM=" & newid
                Case Else : src = "quadalin.SPS_Config" : t = "TAB_VZ,TAB_UND,TAB_UNDINV,TAB_ODER,TAB_ODERINV" : w = "where SPS_ConfigNr=" & newid
            End Select
            ReDim rec(1, 7)
            If Not ReadXRowsXFields(src, t, w, "", UBound(Split(t, ",")) + 1, 1, rec, 100, found, more, 0, 0) Then Exit Sub
            If found > 0 Then
                Select Case n
                    Case 3
                        .lblSPS(1).Tag = rec(1, 1)
                        .lblSPS(2).Tag = rec(1, 2) & rec(1, 3) & rec(1, 4) & rec(1, 5)
                        .lblSPS(3).Tag = rec(1, 6)
                        .lblSPS(4).Tag = Left(rec(1, 7) & Space(MAX_SPS_OEM_ACM), MAX_SPS_OEM_ACM)
                    Case 4
                        .lblSPS(3).Tag = rec(1, 6)
                        .lblSPS(7).Tag = rec(1, 7)
                    Case Else
                        .lblSPS(0).Tag = rec(1, 1)
                        .lblSPS(1).Tag = "00" & rec(1, 2) & rec(1, 3)
                        .lblSPS(2).Tag = "01" & rec(1, 4) & rec(1, 5)
                End Select
                If n <> 8 AndAlso Read_BinData(src, "HexData", w, t, 4096, 0, more) Then .lblSPS(0).Tag = Remove0(t)
            End If

            cfg = rec : cfgFound = found
            ReDim rec(1, 5)
            If Not ReadXRowsXFields(tbl, If(ACM, "Z66", "Z1,Z2,Z3,Z4,ZeitzonenNr"), "where DeviceNr=" & DeviceNr, "", If(ACM, 1, 5), 1, rec, 100, found, more, 0, 0) Then Exit Sub
            ' ACM keeps them in Z66 as Insert_SPS_Config_Zuo writes it (hex at 1, 3, 7, 11, the time
            ' zone at SPS_ZZ_OFS_ACM; a time flagged "1" in Tag 2 as entered), the configuration's Z66
            ' until the device has one; OEM the configuration's times and time zone (kept as the
            ' assignment keeps them), MFS those in its TAB_VZ (times low byte first, the time zone
            ' at 17), until the device has its own
            If ACM Then w = If(found > 0, rec(1, 1), CStr(.lblSPS(1).Tag))
            If n = 4 AndAlso found = 0 Then rec = cfg : found = cfgFound
            If n = 8 AndAlso found = 0 AndAlso cfgFound > 0 Then
                w = CStr(.lblSPS(0).Tag) : found = 1
                For zx = 0 To 4 : rec(1, zx + 1) = CStr(valHexStrI(If(zx < 4, Mid(w, zx * 4 + 3, 2) & Mid(w, zx * 4 + 1, 2), Mid(w, 17, 2)))) : Next zx
            End If
            For zx = 0 To 4
                If ACM Then
                    t = CStr(valHexStrI(Mid(w, Choose(zx + 1, 1, 3, 7, 11, SPS_ZZ_OFS_ACM), If(zx = 0, 2, 4))))
                    If zx < 4 AndAlso Mid(CStr(.lblSPS(2).Tag), zx + 1, 1) <> "1" Then t = CStr(valI(t) \ 10)
                ElseIf found > 0 Then
                    t = rec(1, zx + 1)
                    ' Z1..Z4 are stored times 10 (Check_SPS_Config_deviceF)
                    If zx < 4 Then t = CStr(valI(t) \ 10)
                Else
                    t = ""
                End If
                .txtEdit(8 + zx).Text = t
                .txtEdit(8 + zx).Tag = t
                ' deviceF_Load locks them; open as Get_PTG_IO_Config_deviceF opens its own
                .txtEdit(8 + zx).Enabled = ZUGRIFFSRECHT(2) <> 1
                .txtEdit(8 + zx).BackColor = System.Drawing.ColorTranslator.FromOle(If(.txtEdit(8 + zx).Enabled, &HF0FFFF, &HC0FFFF))
            Next zx
        End With

        SPS_ConfigNr = Get_SPS_ConfigNr(DeviceTyp, DeviceNr, DbError)
    End Sub

End Module
