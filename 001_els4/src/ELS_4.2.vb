Option Strict Off
Option Explicit On

' Start-up checks of els4F_Shown that no file held: every table and view of the table constants
' (CONSTS) must be there, and the PC clock is compared with the database's.
Partial Module ELS_4

    ''' <summary>
    ''' Reads no row from each table and view the program uses; a missing one is named and the
    ''' start stops.
    ''' </summary>
    Public Function Check_DatabaseTables() As Boolean
        Dim DbError As Boolean
        Dim tbl As String
        Dim tables() As String = New String() { _
            TABLE_MANDANTEN, TABLE_ZEITZONEN, TABLE_LINES, TABLE_ONLINESTAT, _
            TABLE_ONLINECMD, TABLE_ONLINECMD_FAILED, TABLE_DEVICES, VIEW_vDEVICES, _
            TABLE_DEVICES_DX, TABLE_DEVICE_TYPEN, TABLE_DEVICE_RECHTE, VIEW_vDEVICE_RECHTE, _
            TABLE_DEVICE_ZUORDNUNG, VIEW_vDEVICE_ZUORDNUNG, TABLE_DEVICE_HISTORY, TABLE_DEVICE_OTHERDATA, _
            TABLE_SPS_CONFIG, TABLE_MFS_SPS_ZUORDNUNG, TABLE_SPS_CONFIG_OEM, TABLE_OEM_SPS_ZUORDNUNG, _
            TABLE_SPS_CONFIG_ACM, TABLE_ACM_SPS_ZUORDNUNG, TABLE_GRUPPEN, VIEW_vGRUPPEN, _
            TABLE_GRUPPEN_ZUORDNUNG, VIEW_vGRUPPEN_ZUORDNUNG, TABLE_DEVICE_GPZUORDNUNG, VIEW_vDEVICE_GPZUORDNUNG, _
            VIEW_vSTAMMS_GPZUORDNUNG, VIEW_vDEVICE_BE_GPZUORDNUNG, VIEW_vSTAMMS_BE_GPZUORDNUNG, TABLE_FTAGKALENDER, _
            TABLE_FEIERTAGE, TABLE_FERIENTAGE, TABLE_USERS, VIEW_vUSERS, _
            TABLE_USER_OTHERDATA, TABLE_TRANSPONDER_TYPEN, TABLE_STAMMS, _
            TABLE_STAMM_TYPEN, VIEW_vSTAMMS, TABLE_AUFENTHALT, TABLE_STAMM_HISTORY, _
            TABLE_STAMM_OTHERDATA, TABLE_EREIGNISSE, VIEW_vEREIGNISSE, TABLE_EREIGNIS_INFOS, _
            TABLE_EREIGNIS_INFO_DEVICES, VIEW_vEREIGNIS_INFO_DEVICES, TABLE_EREIGNIS_LOCKNR, TABLE_JOURNAL, _
            TABLE_IO_DEVICE_ZUORDNUNG, VIEW_IO_DEVICE_ZUORDNUNG, TABLE_IO_ZE_DEVICE_ZUORDNUNG, TABLE_IO_DEVICE_INPUTDESC, _
            TABLE_IO_DEVICE_OUTPUTDESC, TABLE_STAMM_GUELTIGX, VIEW_vSTAMMS_GUELTIGX, TABLE_STAMM_BLACKLIST}

        For Each tbl In tables
            Get_Count(tbl, "where 1=0", 0, DbError)
            If DbError Then
                MsgBoxDbg(using1S(LG(1404), tbl), MsgBoxStyle.Critical)
                Exit Function
            End If
        Next
        Check_DatabaseTables = True
    End Function

    ''' <summary>
    ''' Warns when the PC clock and the database server's clock differ by more than 5 minutes.
    ''' </summary>
    Public Sub Check_ClientDateTime()
        Dim DbError As Boolean
        Dim diff As Integer
        diff = DATABASE.SelectMinutesToNow(DateTimeToDB(), DbError)
        If DbError Then Exit Sub
        If Math.Abs(diff) > 5 Then
            MsgBox1(using2S(LG(1403), DateTimeDbToGr(DateTimeToDB()), CStr(diff)), MsgBoxStyle.Exclamation, "")
        End If
    End Sub

End Module
