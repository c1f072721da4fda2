' Holds the program's shared global state and the helpers most other code relies on: start-up,
' reading rights, configuration and license figures from the database, ini-file access, and small
' string, file and timer utilities. MainInit prepares the process. It parses the command line,
' fixes AppDir, loads the text table LG for the chosen language and starts the database; in
' /DBBACKUP mode it runs a backup instead and returns False. Get_ELS_Config works from the user in
' bediener and the stored option bits, and sets the many Boolean feature flags declared here. All
' database reads go through ReadXRowsXFields, which builds one SELECT and runs it through the
' fixed statement S1 and cursor C1 under a static busy flag, so reads cannot nest. CheckMandant
' and IgnoreRetOpenCursor are one-shot settings that the next read consumes and clears.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports skctrl4

Module ELS_4


    ''' <summary>
    ''' Application name used as the key for GetSetting and SaveSetting of the license values;
    ''' MainInit sets it, and switches it briefly while it looks for an already running instance.
    ''' </summary>
    Public AppTitle As String = ""
    ''' <summary>
    ''' AppDir0 is the working directory without a trailing backslash, and AppDir is the same with
    ''' one added by Add_BS. Every data file of the program (els4.ini, els4.lg, OEMANSI.DAT,
    ''' lg_xx.upd, help files) is built by plain concatenation onto AppDir.
    ''' </summary>
    Public AppDir0 As String
    Public AppDir As String
    ''' <summary>
    ''' Get_ELS_Config fills it, and it stays empty when neither the language help file nor the
    ''' fallback exists.
    ''' </summary>
    Public AppHelpFile As String

    ''' <summary>
    ''' Caption prefix of the main window; MainInit passes it to FindWindowByEnum to detect a second
    ''' start, and the non-breaking Chr(160) in it is part of the searched text.
    ''' </summary>
    Public ELS4_INFO As String
    ''' <summary>
    ''' Both files sit in AppDir; ELS4_Inifile is read through SearchIniString for most optional
    ''' settings.
    ''' </summary>
    Public ELS4_Inifile As String
    Public ELS4_DebugFile As String

    ''' <summary>
    ''' Highest index of LG, so the array holds MAX_SZ + 1 entries; LoadTextFile receives this
    ''' bound.
    ''' </summary>
    Public Const MAX_SZ As Integer = 1562

    ''' <summary>
    ''' DB_SERV is the server name, and DB_START joins it with the database name as server:database.
    ''' Both are fixed in MainInit, and DB_SERV also forms the directory name passed to
    ''' CheckOrInsertSQLANY1201.
    ''' </summary>
    Public DB_SERV As String
    Public DB_START As String
    Public PC_NAME As String

    ''' <summary>
    ''' Value names under AppTitle\Settings in the per-user settings store, where a license number
    ''' and name are kept for the demo upgrade in Get_ELS_Config.
    ''' </summary>
    Private Const LICENSE_NUMBER As String = "License_Number"
    Private Const LICENSE_NAME As String = "License_Name"


    Public Const AppVersionMajor As Integer = 4
    Public Const AppVersionMinor As Integer = 5
    Public Const AppVersionRevision As Integer = 2


    ''' <summary>
    ''' Login name of the current operator. Get_ELS_Config looks up its rights row by it, and it is
    ''' written into journal entries, into ELS_Config.Erstellt_von and into the $USERNAME
    ''' placeholder of Insert_LGTables.
    ''' </summary>
    Public bediener As String
    Public kennwort As String

    ''' <summary>
    ''' Global records created by ELS_4_Initialize, which are Nothing until that runs. device,
    ''' xxuser and stamm also get Initialize called, while mandant, feiertag and lic are only
    ''' constructed.
    ''' </summary>
    Public device As DeviceType
    Public xxuser As UserType

    Public stamm As StammType
    Public mandant As MandantType
    Public feiertag As FeiertagType

    ''' <summary>
    ''' Receives the figures parsed by Split_KSNr; DoSoftwareUpgrade writes them into ELS_Config.
    ''' </summary>
    Public lic As LicenseType


    ' Variable zur Steuerung von
    ' ----------------------------------------------------------------------------
    Public Last_Edit As String
    Public Last_EditTitle As String
    ''' <summary>
    ''' Key of the item to reselect when a list view is empty at step 1 of Handle_Refresh_lv2; the
    ''' value "multiselect" makes that routine use SelectedKeyMultiSel instead.
    ''' </summary>
    Public SelectedKey As String
    Public SelectedKeyMultiSel As String = ""
    '
    Public lvTagBefore As String
    Public lvTitleBefore As String
    '
    Public SelectResult As String
    ''' <summary>
    ''' Filled in MainInit from LG(225), with every semicolon turned into a space and the result
    ''' passed through CheckSql.
    ''' </summary>
    Public SekPkt As String


    ' Namen der ELS-Tabellen
    ' ----------------------------------------------------------------------------
    Public TBL_STAMMSATZ As String
    ''' <summary>
    ''' These table names are display texts taken from LG in MainInit, so they follow the chosen
    ''' language rather than being SQL identifiers.
    ''' </summary>
    Public TBL_ZEITZONE As String
    Public TBL_LESER As String
    Public TBL_BEDIENER As String
    '
    Public TBL_FTAGKALENDER As String
    Public TBL_FEIERTAG As String
    Public TBL_FERIEN As String
    Public TBL_SOMMERZEIT As String
    '
    Public TBL_ZUTRITTSRECHT As String
    Public TBL_AUFENTHALT As String
    Public TBL_GERAETEZUORDNUNG As String
    Public TBL_GRUPPENZUORDNUNG As String
    Public TBL_GRUPPE As String
    Public TBL_BILDDATEN As String
    Public TBL_EREIGNIS As String
    Public TBL_EREIGNISINFO As String
    Public TBL_ONLINE_CMD As String
    Public TBL_HANDHELD_CMD As String
    Public TBL_HANDHELD_STAMM As String
    Public TBL_SPSZUORDNUNG As String
    Public TBL_SPSCONFIG As String
    Public TBL_LINE As String


    ' Namen der Schreib- und Leseknöpfe
    ' ----------------------------------------------------------------------------
    Public DB_NAME As String
    ''' <summary>
    ''' Names of the write and read cards. In MainInit each is taken from LG, passed through
    ''' CheckSql and cut to 20 characters; Get_ELS_Config sets MASTER_CARD again at its end.
    ''' </summary>
    Public MASTER_CARD As String
    Public PROG_CARD As String
    Public READ_CARD As String
    Public HAND_HELD As String
    Public VALID_CHECK As String


    ' HINWEISTEXTE FUER de,fr,it,gr USW. + AUSWAHL EINER SPRACHE
    ' ---------------------------------------------------------------------------

    Public LG(MAX_SZ) As String
    ''' <summary>
    ''' LG is the text table of the chosen language, indexed by message number and filled by
    ''' LoadTextFile. xLG_xx holds the six two-letter language codes at indexes 1 to 6, and index 0
    ''' is unused. xLG_PG is the index chosen from els4.ini. xLG_DB selects the section that
    ''' Update_LGTables applies, and it is stored as S4 afterwards.
    ''' </summary>
    Public xLG_xx(6) As String
    Public xLG_PG As Integer
    Public xLG_DB As Integer


    ' Wochentage
    Public wTag(6) As String
    ''' <summary>
    ''' Short and full weekday names from LG. Get_Wt_DateTime indexes wTag with Weekday(..., Monday)
    ''' - 1, so index 0 is Monday.
    ''' </summary>
    Public wtagFull(6) As String


    '
    Public xFeld(4, 4) As String


    '
    Public ExcelCountryCode As Integer
    '
    Public karte As String
    Public leser As String
    Public gruppe As String


    Public StammTypMandant(4) As Integer

    ''' <summary>
    ''' Powers of two 1, 2, 4 ... 128, one per bit of a byte, filled in MainInit by doubling the
    ''' previous element.
    ''' </summary>
    Public xBit(7) As Integer


    Public MaxListEntries As Integer
    Public MaxListMonths As Integer
    Public MaxListTrspndr As Integer

    Public AutoDbMasterCard As Integer
    Public els4ClientCount As Integer


    ''' <summary>
    ''' Number of the SQLANY environment variable whose directory held the tools, set by
    ''' Check_SqlAny1xWin32Dir.
    ''' </summary>
    Public SQLANY1X As Integer


    ''' <summary>
    ''' Set by Check_KSNr from the first field of the serial. The leading hex digits give
    ''' ANLAGEN_NR, and the last four give DB_VERSION as two hex bytes joined by a dot.
    ''' </summary>
    Public ANLAGEN_NR As Integer
    Public DB_VERSION As String


    ''' <summary>
    ''' License figures read from VELS_Config by Get_ELS_Config, and Check_KSNr requires the serial
    ''' to carry exactly these values. OPTIONEN is a bit set that Get_ELS_Config turns into the
    ''' flags below.
    ''' </summary>
    Public MAX_PERSON As Integer
    Public MAX_USER As Integer
    Public MAX_MANDANT As Integer
    Public MAX_LESER As Integer
    Public OPTIONEN As Integer


    ''' <summary>
    ''' OBJECT_PWD holds the number stored under I4 in ELS_VarConfig, which Check_ObjectPWD creates
    ''' from the current time. OBJECT_ID6 is the six-place text of I7, or six dashes when I7 is not
    ''' positive.
    ''' </summary>
    Public OBJECT_PWD As Integer
    Public OBJECT_ID6 As String

    Public MASTERCARD_DELETE_1_OK As Boolean
    Public MASTERCARD_DELETE_ALL_OK As Boolean
    Public MASTERCARD_INSERT_OK As Boolean


    ''' <summary>
    ''' Derived from OPTIONEN in Get_ELS_Config; in the V10 branch they get fixed values instead of
    ''' option bits.
    ''' </summary>
    Public ELSDB_ONLINE1 As Boolean
    Public ELSLINE_ONLINE2 As Boolean
    Public AUSSENSTELLEN As Boolean
    '
    Public KOMGEH As Boolean
    Public EXTERN_KOMGEH As Boolean
    Public ELS_ZA_KOMGEH As Boolean


    ''' <summary>
    ''' Edition flags set by Get_ELS_Config. Outside V10 the checks run as a cascade: of PRO, ACM,
    ''' BUT and OEM the first whose bit is set wins, and ELS_VERSION is True when none is.
    ''' </summary>
    Public DEFAULT_ELS_VERSION As Boolean
    Public V10_VERSION As Boolean
    Public MANDANTEN_VERSION As Boolean
    Public HAENDLER_VERSION As Boolean
    Public ELS_VERSION As Boolean
    Public OEM_VERSION As Boolean
    Public BUT_VERSION As Boolean
    Public ACM_VERSION As Boolean
    Public PRO_VERSION As Boolean
    ''' <summary>
    ''' PRO_TRSMODE_INTELLIGENT comes from option bit 8192, and PRO_TRSMODE_INDIZIERT from bit 4096
    ''' when 8192 is clear. Check_ObjectPWD does its work only when one of them is True.
    ''' </summary>
    Public PRO_TRSMODE_INDIZIERT As Boolean
    Public PRO_TRSMODE_INTELLIGENT As Boolean
    Public RFNM_eXtendedDevices As Boolean
    Public RFNM_IOConfig As Boolean


    Public SQLCLIENT As Boolean
    Public SQLSERVER As Boolean


    ''' <summary>
    ''' Device families in use. Get_ELS_Config sets them from the edition and then lets the S5 value
    ''' force single families on or off.
    ''' </summary>
    Public XXX_ELS_DEVICES As Boolean
    Public XXX_V10_DEVICES As Boolean
    Public XXX_OEM_DEVICES As Boolean
    Public XXX_BUT_DEVICES As Boolean
    Public XXX_PTG_DEVICES As Boolean
    Public XXX_PG1_DEVICES As Boolean
    Public XXX_PDA_DEVICES As Boolean
    Public XXX_ACM_DEVICES As Boolean
    Public XXX_PRO_DEVICES As Boolean
    Public XXX_PRO_DEISTER As Boolean


    Public USE_AREA_ZUO As Boolean
    Public XXX_GRUPPEN As Boolean
    Public XXX_FEIERTAGE As Boolean
    Public XXX_TRANSPONDER As Boolean
    '
    Public XXX_BUT_LESER As Boolean
    Public XXX_ACM_LESER As Boolean


    ''' <summary>
    ''' Bit 0 comes from option bit 2048 and bit 1 from bit 4096. It is set only in the intelligent
    ''' PRO mode and is shown to the user as PRO_TRSCONFIG + 1.
    ''' </summary>
    Public PRO_TRSCONFIG As Byte


    Public BattDepassivParams4 As String

    Public IsQuadalinCon As Boolean
    Public IsRuntimeEngine As Boolean
    ''' <summary>
    ''' When IsRemoteApplication is True, ReadXRowsXFields leaves the mouse cursor alone. MainInit
    ''' may then also take the working directory from the ELS_WorkingDirectory environment variable
    ''' and honour /NOVISIBLE.
    ''' </summary>
    Public IsRemoteApplication As Boolean
    Public IsInsertFromExcel As Boolean
    '
    Public DO_EVENTX As Boolean
    ''' <summary>
    ''' DO_EVENTX comes from the /EVENTX switch. DO_DEBUGMODE is cleared in MainInit, and while it
    ''' is False MainInit waits out the splash time.
    ''' </summary>
    Public DO_DEBUGMODE As Boolean
    Public DO_SILENTMODE As Boolean

    ''' <summary>
    ''' True for a remote start with /NOVISIBLE; then no splash form is shown or waited for, and the
    ''' single-instance check is skipped.
    ''' </summary>
    Public ELS_NoVisible As Boolean

    ''' <summary>
    ''' Set by the /NET2ELS4 switch. The working directory then becomes three levels above the
    ''' executable, and a fixed SQLANY12 path is used.
    ''' </summary>
    Public IDE_ACTIVE As Boolean


    ''' <summary>
    ''' Character translation tables filled by InitOemAndAnsi from OEMANSI.DAT. Only indexes 128 to
    ''' 255 are loaded, and AnsiToOemBuff reads ansiX for characters in that range.
    ''' </summary>
    Private oemX(255) As Byte
    Private ansiX(255) As Byte

    ''' <summary>
    ''' Set by Check_KSNr: True exactly when the serial is "0-0-0", False for any other serial it
    ''' examines.
    ''' </summary>
    Public DEMO_VERSION As Boolean

    ''' <summary>
    ''' A hex time stamp plus underscore in a terminal-server session, empty otherwise; set in
    ''' MainInit.
    ''' </summary>
    Public TS_SESSION_ID As String

    Public Do_DbStop As Boolean
    ''' <summary>
    ''' CheckMandant is a one-shot request. The next ReadXRowsXFields adds the mandant filter when
    ''' mandant.MandantSel is True and then clears the flag. Get_FieldWithOrder and
    ''' Get_FieldWithOrderX set it when asked.
    ''' </summary>
    Public CheckMandant As Boolean
    Public UserIsQuadalin As Boolean
    ''' <summary>
    ''' A DBA skips the temporary quadalin connection in Write_VarConfig, and gets full rights in
    ''' Get_ELS_Config when no rights row exists.
    ''' </summary>
    Public UserIsDBA As Boolean
    ''' <summary>
    ''' True in a mandant version when the user has no fixed mandant, that is when MandantNr is
    ''' below 1.
    ''' </summary>
    Public ShowMandant As Boolean
    ''' <summary>
    ''' Get_ELS_Config sets it True from the person limit or from V10 devices, and leaves an
    ''' existing True in place.
    ''' </summary>
    Public CheckTransponder As Boolean

    ''' <summary>
    ''' PTG_CUSTOM_DATA is I6 as four hex digits, or 0 in hex when I6 is not positive.
    ''' KUNDEN_SERIENNR and KUNDEN_NAME come from VELS_Config.
    ''' </summary>
    Public PTG_CUSTOM_DATA As String
    Public KUNDEN_SERIENNR As String
    Public KUNDEN_NAME As String

    Public EventDeleteDone As Boolean

    ''' <summary>
    ''' True when I7 in ELS_VarConfig is positive.
    ''' </summary>
    Public ButIdProgOk As Boolean

    ''' <summary>
    ''' PentagonOnly means PTG devices with area assignment and no other device family.
    ''' PassControlOk needs PTG or ACM devices, EnablePassControl=1 in els4.ini and ELSLINE_ONLINE2.
    ''' </summary>
    Public PentagonOnly As Boolean
    Public PassControlOk As Boolean


    Public EngineSelection As Boolean

    Public mLineStartVisible As Boolean
    Public mConfigLineVisible As Boolean

    Public ExcelAvailable As Boolean

    Public TerminalServerSession As Boolean
    Public UserIsAdmin As Boolean

    Public SQLANY1201_OEM As Boolean
    ''' <summary>
    ''' MainInit sets this when /DBBACKUP carries both a password and a target, and then only runs
    ''' the backup and returns. ReadXRowsXFields and Check_ASANYservice behave differently while it
    ''' is True.
    ''' </summary>
    Public AUTO_DB_BACKUP As Boolean
    ''' <summary>
    ''' NEW_STANDARD_PROG is True when the license allows fewer than two mandants. Outside V10,
    ''' BEREICHGRUPPEN follows USE_AREA_ZUO.
    ''' </summary>
    Public NEW_STANDARD_PROG As Boolean
    Public BEREICHGRUPPEN As Boolean

    Public FENVOLIO_VERSION As Boolean


    Public modemconnectF_active As Boolean
    Public directconnectF_active As Boolean
    '
    Public els4F_loaded As Boolean
    Public loginF_loaded As Boolean
    Public selectF_loaded As Boolean
    Public geraetenrF_loaded As Boolean
    Public transpondernrF_loaded As Boolean
    Public deviceF_loaded As Boolean
    Public userF_loaded As Boolean
    Public stammF_loaded As Boolean
    Public funktionF_loaded As Boolean
    Public abteilungF_loaded As Boolean
    Public searchF_loaded As Boolean
    Public search1F_loaded As Boolean
    Public searchstammF_loaded As Boolean
    Public searchdeviceF_loaded As Boolean
    Public journalF_loaded As Boolean
    Public cardreadF_loaded As Boolean
    Public cardshowF_loaded As Boolean
    Public feiertagF_loaded As Boolean
    Public ferienF_loaded As Boolean
    Public sommerzeitF_loaded As Boolean
    Public zeitzoneF_loaded As Boolean
    Public handheldF_loaded As Boolean
    Public zeitauswF_loaded As Boolean
    Public gruppeF_loaded As Boolean
    Public backupF_loaded As Boolean
    Public debugF_loaded As Boolean
    Public blacklistF_loaded As Boolean


    ''' <summary>
    ''' Creates the shared records before other code uses them; MainInit calls it after the
    ''' single-instance check and before it fills the table names. Calling it again replaces all six
    ''' records with fresh ones.
    ''' </summary>
    Public Sub ELS_4_Initialize()
        device = New DeviceType
        device.Initialize()
        xxuser = New UserType
        xxuser.Initialize()
        stamm = New StammType
        stamm.Initialize()
        mandant = New MandantType
        feiertag = New FeiertagType
        lic = New LicenseType
    End Sub


    ''' <summary>
    ''' Replaces each character Windows forbids in file names (\ / : * ? " &lt; &gt; |) by "-" and
    ''' keeps the length, so "a:b?.txt" becomes "a-b-.txt". An empty or blank input returns the text
    ''' "Invalid filename", which is itself a usable name rather than an error flag.
    ''' </summary>
    Public Function ValidFileName(ByVal f As String) As String
        Dim x As String
        Dim xx As String
        Dim i As Integer
        If Trim(f) = "" Then
            ValidFileName = "Invalid filename"
            Exit Function
        End If
        x = f
        For i = 1 To Len(f)
            xx = Mid(f, i, 1)
            If ((xx = "\") Or _
                (xx = "/") Or _
                (xx = ":") Or _
                (xx = "*") Or _
                (xx = "?") Or _
                (xx = """") Or _
                (xx = "<") Or _
                (xx = ">") Or _
                (xx = "|")) Then
                Mid(x, i, 1) = "-"
            End If
        Next
        ValidFileName = x
    End Function


    ''' <summary>
    ''' Maps a device type code to an image-list index for the normal icon. The code is compared as
    ''' exact two-character uppercase text, so a lowercase code such as "0a" falls to the default 7.
    ''' IconIdx_Device_ZE0 has the same cases with a second set of indexes, so a new type needs an
    ''' entry in both.
    ''' </summary>
    Public Function IconIdx_Device(ByVal DeviceTyp As String) As Integer
        Dim xx As Integer
        '
        ' H6100-PZ
        ' H6101-PZE
        ' H6101-Temp
        ' H6102-PS/2
        ' H6103-DSÜ
        ' H6708(PG1)
        '
        ' H6110 Tagesmodul
        ' H6200 MOBY Intellitrace ID-LE (PG1)
        ' H6300 Leseterminal
        '
        ' H6140
        '
        ' H02 6900 Zeitschalter
        ' H02 6905 Cronos Plus
        ' H02 6510 Zeitschaltmodul
        ' H02 6911 Fahrzeitschalter
        ' H02 6301 Geräteteil Lesestation
        Select Case DeviceTyp
            Case "04", "05", "06", "07" : xx = 4
            Case "08", "09" : xx = 40
            Case "0A", "0B" : xx = 17
            Case "0E" : xx = 43
            Case "11" : xx = 3
            Case "12" : xx = 6
            Case "13" : xx = 20
            Case "14" : xx = 24
            Case "15" : xx = 38
            Case "16" : xx = 43
            Case "18" : xx = 48
                '
            Case "20", "21", "22" : xx = 69
                '
            Case "31", "33", "35" : xx = 57
            Case "32", "34", "36", "3C", "3E" : xx = 57
            Case "3F" : xx = 67

            Case "40", "41", "42", "49", "4B", "4D", "4F" : xx = 63

            Case "FF" : xx = 26
            Case Else : xx = 7
        End Select
        IconIdx_Device = xx
    End Function


    ''' <summary>
    ''' Same type codes as IconIdx_Device, with the indexes of the alternative icon set; unknown
    ''' codes give 8.
    ''' </summary>
    Public Function IconIdx_Device_ZE0(ByVal DeviceTyp As String) As Integer
        Dim xx As Integer
        Select Case DeviceTyp
            Case "04", "05", "06", "07" : xx = 16
            Case "08", "09" : xx = 41
            Case "0A", "0B" : xx = 36
            Case "0E" : xx = 44
            Case "11" : xx = 14
            Case "12" : xx = 15
            Case "13" : xx = 21
            Case "14" : xx = 25
            Case "15" : xx = 39
            Case "16" : xx = 44
            Case "18" : xx = 49
                '
            Case "20", "21", "22" : xx = 70
                '
            Case "31", "33", "35" : xx = 58
            Case "32", "34", "36", "3C", "3E" : xx = 58
            Case "3F" : xx = 68
            Case "40", "41", "42", "49", "4B", "4D", "4F" : xx = 64

            Case "FF" : xx = 35
            Case Else : xx = 8
        End Select
        IconIdx_Device_ZE0 = xx
    End Function

    ''' <summary>
    ''' Returns count(*) of xtable for xwhere. xwhere must carry its own "where" keyword, because
    ''' ReadXRowsXFields places it after the table name unchanged. A count of 0 and a failed read
    ''' both return DefaultValue, and only Get_CountError tells them apart; with DefaultValue 0 the
    ''' result is the true count.
    ''' </summary>
    Public Function Get_Count( _
                                ByVal xtable As String, _
                                ByVal xwhere As String, _
                                ByVal DefaultValue As Integer, _
                                ByRef Get_CountError As Boolean) As Integer
        Dim i1 As Integer
        Dim i1Max As Integer
        Dim r1 As Boolean
        Dim TotRecs2 As Integer
        Dim ret2 As Integer
        Dim xdest2(,) As String
        Dim xy As Integer
        Dim x As String
        Get_CountError = False
        x = "count(*)"
        i1Max = 1
        ' Row and column indexes are used from 1, so xdest2(1, 1) receives the single count value.
        ReDim xdest2(1, i1Max)
        '
        r1 = ReadXRowsXFields( _
                                xtable, _
                                x, _
                                xwhere, _
                                "", _
                                i1Max, _
                                1, _
                                xdest2, _
                                100, _
                                TotRecs2, _
                                Nothing, _
                                0, _
                                0)
        '
        If r1 = False Then
            Erase xdest2
            Get_CountError = True
            Get_Count = DefaultValue
            Exit Function
        End If
        ' A count of zero lands here as 0 and is replaced by DefaultValue. For example,
        ' Get_Count(t, w, 5, e) on an empty match gives 5 with e False.
        xy = valI(xdest2(1, 1))
        If xy = 0 Then
            Get_Count = DefaultValue
            Erase xdest2
            Exit Function
        End If

        Get_Count = xy
        Erase xdest2
    End Function


    ''' <summary>
    ''' Reads xfield of the first matching row as an integer via valI, and no row gives 0. A failed
    ''' read also leaves 0, the function's default value, but sets Get_ResultError. Only the first
    ''' column is copied, because maxcol is 1.
    ''' </summary>
    Public Function Get_Result( _
                                ByVal xtable As String, _
                                ByVal xfield As String, _
                                ByVal xwhere As String, _
                                ByRef Get_ResultError As Boolean) As Integer
        Dim i1 As Integer
        Dim i1Max As Integer
        Dim k As Integer
        Dim r1 As Boolean
        Dim TotRecs2 As Integer
        Dim ret2 As Integer
        Dim xdest2(,) As String
        Get_ResultError = False
        '
        i1Max = 1
        ReDim xdest2(1, i1Max)
        '
        r1 = ReadXRowsXFields( _
                                xtable, _
                                xfield, _
                                xwhere, _
                                "", _
                                i1Max, _
                                1, _
                                xdest2, _
                                100, _
                                TotRecs2, _
                                Nothing, _
                                0, _
                                0)

        If r1 = False Then
            Erase xdest2
            Get_ResultError = True
            Exit Function
        End If

        If TotRecs2 = 0 Then
            Get_Result = 0
        Else
            Get_Result = valI(xdest2(1, 1))
        End If
        Erase xdest2
    End Function


    ''' <summary>
    ''' Counts how many different values xfield has among the rows matching xwhere. It first takes
    ''' the row count with Get_Count to size the buffer, then reads all values and searches the
    ''' earlier ones for each; values A, B, A give 2. No rows or a failed count give 0. Rows added
    ''' between the two reads are not fetched, because maxrec is the earlier count.
    ''' </summary>
    Public Function Get_CountDistinctResult( _
                                        ByVal xtable As String, _
                                        ByVal xfield As String, _
                                        ByVal xwhere As String, _
                                        ByRef DbError As Boolean _
                                        ) As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim AnzMax As Integer
        Dim CountOfDistincValues As Integer
        Dim DistinctValuesFound As Boolean
        Dim r1 As Boolean
        Dim TotRecs2 As Integer
        Dim ret2 As Integer
        Dim xdest2(,) As String
        Dim ValueStr As String

        AnzMax = Get_Count(xtable, xwhere, 0, DbError)
        If ((AnzMax = 0) Or (DbError)) Then
            Exit Function
        End If
        ReDim xdest2(AnzMax, 1)
        '
        r1 = ReadXRowsXFields( _
                                xtable, _
                                xfield, _
                                xwhere, _
                                "", _
                                1, _
                                AnzMax, _
                                xdest2, _
                                100, _
                                TotRecs2, _
                                Nothing, _
                                0, _
                                0)
        '
        If r1 = False Then
            DbError = True
            Exit Function
        End If
        '
        ' distinct values checken
        '
        For i1 = 1 To TotRecs2
            ' Row i1 adds to the count only when none of rows 1 to i1-1 holds the same text; the
            ' text is compared exactly, and the work grows with the square of the row count.
            ValueStr = xdest2(i1, 1)
            If i1 = 1 Then
                CountOfDistincValues = 1
            Else
                DistinctValuesFound = False
                For i2 = 1 To (i1 - 1)
                    If xdest2(i2, 1) = ValueStr Then
                        DistinctValuesFound = True
                        Exit For
                    End If
                Next
                If Not DistinctValuesFound Then
                    incrI(CountOfDistincValues, 1)
                End If
            End If
        Next
        Erase xdest2
        Get_CountDistinctResult = CountOfDistincValues
    End Function


    ''' <summary>
    ''' Reads the first matching row and returns its columns joined without a separator. Several
    ''' columns are given separated by tabs; the tabs become commas for the SQL, and each one adds a
    ''' column to i2Max. Example: xfield "a" &amp; vbTab &amp; "b" is sent as "a,b", and values "x"
    ''' and "y" come back as "xy". Columns separated only by commas are not counted, so only the
    ''' first of them is returned.
    ''' </summary>
    Public Function Get_Field( _
                                ByVal xtable As String, _
                                ByVal xfield As String, _
                                ByVal xwhere As String, _
                                ByRef Get_FieldError As Boolean, _
                                Optional ByVal IgnoreValueTruncated As Boolean = False) As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i2Max As Integer = 1
        Dim TabStop As Integer
        Dim t As Boolean
        Dim r1 As Boolean
        Dim TotRecs2 As Integer
        Dim ret2 As Integer
        Dim xdest2(,) As String
        Dim ss As String
        Get_FieldError = False

        TabStop = InStr(1, xfield, vbTab, CompareMethod.Text)
        If (TabStop > 0) Then
            Mid(xfield, TabStop, 1) = ","
            ' Each pass turns the next tab into a comma and counts one more column, continuing the
            ' search after the tab just replaced.
            Do
                incrI(i2Max, 1)
                i1 = TabStop + 1

                TabStop = InStr(i1, xfield, vbTab, CompareMethod.Text)
                If TabStop = 0 Then
                    Exit Do
                End If
                Mid(xfield, TabStop, 1) = ","
            Loop
            '
        End If

        i1 = 1
        ReDim xdest2(1, i2Max)
        ' The truncation message is suppressed for this read only. The setting is reset before the
        ' result is checked, so it is also cleared after a failure.
        DATABASE.NoTruncatedMsg = IgnoreValueTruncated
        r1 = ReadXRowsXFields( _
                                xtable, _
                                xfield, _
                                xwhere, _
                                "", _
                                i2Max, _
                                1, _
                                xdest2, _
                                100, _
                                TotRecs2, _
                                Nothing, _
                                0, _
                                0)
        DATABASE.NoTruncatedMsg = False

        If r1 = False Then
            Erase xdest2
            Get_FieldError = True
            Get_Field = ""
            Exit Function
        End If
        '
        If TotRecs2 = 0 Then
            ' No row and a row with an empty value both give "" with the error flag False; only a
            ' failed read sets the flag.
            ss = ""
        Else
            ss = xdest2(1, 1)
            For i2 = 2 To i2Max
                ss = ss & xdest2(1, i2)
            Next
        End If
        Get_Field = ss
        Erase xdest2
    End Function


    ''' <summary>
    ''' Like Get_Field, but appends xorder, including its "order by" keyword, and can restrict the
    ''' read to the current mandant. It therefore returns the first row of the sorted result; for
    ''' example, xorder "order by Nr desc" gives the row with the highest Nr.
    ''' </summary>
    Public Function Get_FieldWithOrder( _
                                        ByVal xtable As String, _
                                        ByVal xfield As String, _
                                        ByVal xwhere As String, _
                                        ByVal xorder As String, _
                                        ByVal MandantCheckOk As Boolean, _
                                        ByRef DbError As Boolean) As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i2Max As Integer = 1
        Dim TabStop As Integer
        Dim t As Boolean
        Dim r1 As Boolean
        Dim TotRecs2 As Integer
        Dim ret2 As Integer
        Dim xdest2(,) As String
        Dim ss As String
        DbError = False

        TabStop = InStr(1, xfield, vbTab, CompareMethod.Text)
        If (TabStop > 0) Then
            Mid(xfield, TabStop, 1) = ","
            Do
                incrI(i2Max, 1)
                i1 = TabStop + 1
                TabStop = InStr(i1, xfield, vbTab, CompareMethod.Text)
                If TabStop = 0 Then
                    Exit Do
                End If
                Mid(xfield, TabStop, 1) = ","
            Loop
            '
        End If
        '
        i1 = 1
        ReDim xdest2(1, i2Max)
        ' Sets the one-shot CheckMandant that ReadXRowsXFields consumes; a False argument leaves
        ' an already set flag as it is.
        If MandantCheckOk Then
            CheckMandant = True
        End If
        r1 = ReadXRowsXFields( _
                                xtable, _
                                xfield, _
                                xwhere, _
                                xorder, _
                                i2Max, _
                                1, _
                                xdest2, _
                                100, _
                                TotRecs2, _
                                Nothing, _
                                0, _
                                0)

        If r1 = False Then
            Erase xdest2
            DbError = True
            Get_FieldWithOrder = ""
            Exit Function
        End If
        '
        If TotRecs2 = 0 Then
            ss = ""
        Else
            ss = xdest2(1, 1)
            For i2 = 2 To i2Max
                ss = ss & xdest2(1, i2)
            Next
        End If
        Get_FieldWithOrder = ss
        Erase xdest2
    End Function

    ''' <summary>
    ''' Returns up to Count rows in one string, in xorder order: rows are separated by Chr(16) and
    ''' the columns of a row by tab. Example: two rows with columns a,b and c,d give "a" Tab "b"
    ''' Chr(16) "c" Tab "d". Count above 100 is cut to 100, and moredata reports that more rows
    ''' matched than were returned.
    ''' </summary>
    Public Function Get_FieldWithOrderX( _
                                        ByVal xtable As String, _
                                        ByVal xfield As String, _
                                        ByVal xwhere As String, _
                                        ByVal xorder As String, _
                                        ByVal MandantCheckOk As Boolean, _
                                        ByRef DbError As Boolean, _
                                        ByVal Count As Integer, _
                                        ByRef moredata As Boolean) As String
        Dim i, i1 As Integer
        Dim i2 As Integer
        Dim i2Max As Integer = 1
        Dim TabStop As Integer
        Dim t As Boolean
        Dim r1 As Boolean
        Dim TotRecs2 As Integer
        Dim ret2 As Integer
        Dim xdest2(,) As String
        Dim ss As String
        DbError = False
        moredata = False

        TabStop = InStr(1, xfield, vbTab, CompareMethod.Text)
        If (TabStop > 0) Then
            Mid(xfield, TabStop, 1) = ","
            Do
                incrI(i2Max, 1)
                i1 = TabStop + 1
                TabStop = InStr(i1, xfield, vbTab, CompareMethod.Text)
                If TabStop = 0 Then
                    Exit Do
                End If
                Mid(xfield, TabStop, 1) = ","
            Loop
        End If
        '
        If Count > 100 Then Count = 100
        ' xdest2 is dimensioned (Count, i2Max) and passed with maxrec Count, so ReadXRowsXFields
        ' stays within it.
        ReDim xdest2(Count, i2Max)
        If MandantCheckOk Then
            CheckMandant = True
        End If
        r1 = ReadXRowsXFields( _
                                xtable, _
                                xfield, _
                                xwhere, _
                                xorder, _
                                i2Max, _
                                Count, _
                                xdest2, _
                                100, _
                                TotRecs2, _
                                moredata, _
                                0, _
                                0)

        If r1 = False Then
            Erase xdest2
            DbError = True
            Get_FieldWithOrderX = ""
            Exit Function
        End If
        '
        ss = ""
        If TotRecs2 > 0 Then

            For i = 1 To TotRecs2
                If ss = "" Then
                    ss = xdest2(i, 1)
                Else
                    ss = ss & Chr(16) & xdest2(i, 1)
                End If

                For i2 = 2 To i2Max
                    ss = ss & vbTab & xdest2(i, i2)
                Next
            Next
        End If
        Get_FieldWithOrderX = ss
        Erase xdest2
    End Function


    ''' <summary>
    ''' Runs one SELECT and copies up to maxrec rows of maxcol columns into dest(row, column), both
    ''' counted from 1, so dest must be at least that large. It prepares statement S1 from the built
    ''' text, declares cursor C1 on it, opens it and fetches, then closes C1 and drops S1. recfound
    ''' gets the number of stored rows, and moredata tells whether a further row existed. A failure
    ''' of prepare, declare or open returns False with recfound 0.
    ''' </summary>
    Public Function ReadXRowsXFields( _
                        ByVal xtable As String, _
                        ByVal xfield As String, _
                        ByVal xwhere As String, _
                        ByVal xorder As String, _
                        ByVal maxcol As Integer, _
                        ByVal maxrec As Integer, _
                        ByRef dest(,) As String, _
                        ByVal IgnoreRet As Integer, _
                        ByRef recfound As Integer, _
                        ByRef moredata As Boolean, _
                        Optional ByVal lfdnr As Integer = 0, _
                        Optional ByVal SqlMaxRows As Integer = 0 _
                                    ) As Boolean

        ' Shared by every call, because S1 and C1 have fixed names. A second read started while
        ' one runs, for instance from an event processed by the Application.DoEvents below, is
        ' refused with a message and returns False. In that case CheckMandant and
        ' IgnoreRetOpenCursor stay as they were.
        Static xTimer_Busy As Boolean
        Dim r1, r2 As Boolean
        Dim xsqlerror As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim xAnzahlDerElemente As Integer
        '
        Dim xZerr As Boolean
        Dim xPr As Integer
        Dim xBusy As Boolean
        Dim NoLfdNr As Boolean
        '
        '
        recfound = 0
        moredata = False
        '
        Dim xcur As Cursor = Nothing
        If xTimer_Busy Then
            MsgBoxDbg("<Can't execute read(X)>" & vbNewLine & "<last reading from database still " & _
                           "in progress>", MsgBoxStyle.Exclamation, "")
            Exit Function
        End If
        xTimer_Busy = True
        xcur = Nothing

        ' The wait cursor is shown only in a local, interactive run, when a form is active and its
        ' cursor is the default one. xBusy records that the cursor must be restored, and xcur
        ' keeps the old one.
        If (IsRemoteApplication = False) Then
            If AUTO_DB_BACKUP = False Then
                If Not (Form.ActiveForm Is Nothing) Then
                    xcur = Form.ActiveForm.Cursor
                    If (xcur Is Cursors.Default) Then
                        Form.ActiveForm.Cursor = Cursors.WaitCursor
                        Application.DoEvents()
                        xBusy = True
                    End If
                End If
            End If
        End If

        ' Field and where texts go through Check_SQLSyntax for both MSSQL and Firebird, and the
        ' table name only for Firebird.
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then
                xtable = Check_SQLSyntax(xtable)
            End If
        End If

        Dim xerror As Boolean
        Dim LineBuffer(maxcol) As String

        ' With ODBC and SqlMaxRows above 0, the row limit goes into the SQL. Firebird gets "first
        ' n"; other servers get "top n" and, when no order is given, an order by the field list.
        ' Example for a non-Firebird server: xfield "Name", SqlMaxRows 10 and no order give
        ' "prepare S1 from select top 10 Name from t ... order by Name".
        Dim StatementString As String = "prepare S1 from select "
        If (USE_ODBC = True) And (SqlMaxRows > 0) Then
            If USE_FBSQL Then
                StatementString = StatementString & "first " & SqlMaxRows & " " & xfield
            Else
                StatementString = StatementString & "top " & SqlMaxRows & " " & xfield

                If xorder = "" Then
                    xorder = "order by " & xfield
                End If
            End If
        Else
            StatementString = StatementString & xfield
        End If

        ' The pieces are joined as select fields [from table] [where text] [mandant filter] [order
        ' text]; xwhere and xorder must carry their own keywords.
        If (xtable <> "") Then
            StatementString = StatementString & " from " & xtable
        End If
        If (xwhere <> "") Then
            StatementString = StatementString & " " & xwhere
        End If

        ' The mandant filter joins with " where " when xwhere is empty and with " and " otherwise,
        ' so a non-empty xwhere must already start with where. The flag is cleared whether or not
        ' MandantSel added a filter.
        If CheckMandant = True Then
            If mandant.MandantSel = True Then
                If xwhere = "" Then
                    StatementString = StatementString & " where "
                Else
                    StatementString = StatementString & " and "
                End If
                StatementString = StatementString & MandantSelectX(mandant.MandantNr, xtable)
            End If
            CheckMandant = False
        End If


        If xorder <> "" Then
            StatementString = StatementString & " " & xorder
        End If

        r1 = SendWsqlExec(StatementString, xsqlerror, 1, xZerr, "")
        If (r1 = False) Then
            GoTo Rek1
        End If

        r1 = SendWsqlExec("DECLARE C1 CURSOR FOR S1", xsqlerror, 0, xZerr, "")
        If r1 = False Then
            GoTo Rek1
        End If

        ' When IgnoreRetOpenCursor is set, it is passed as the return code OPEN may give without
        ' failing. If OPEN reports that code via xZerr, the read counts as successful with no rows
        ' and DATABASE.IgnoreOpenCursorDone is set; CLOSE and DROP are then skipped. The value is
        ' reset to 0 at the end, so it covers one read only.
        If IgnoreRetOpenCursor <> 0 Then
            DATABASE.IgnoreOpenCursorDone = False
            r1 = SendWsqlExec("OPEN C1", xsqlerror, IgnoreRetOpenCursor, xZerr, "")
            If r1 = False Then
                GoTo Rek1
            End If
            If xZerr Then
                DATABASE.IgnoreOpenCursorDone = True
                ReadXRowsXFields = True
                GoTo Rek1
            End If
        Else
            r1 = SendWsqlExec("OPEN C1", xsqlerror, 0, xZerr, StatementString)
            If r1 = False Then
                GoTo Rek1
            End If
        End If

        ' With lfdnr above 0, each fetch gets a running number starting at the given value. It is
        ' lowered by one here and raised before every fetch, so lfdnr 5 gives 5, 6 and 7 for three
        ' fetches.
        If lfdnr > 0 Then
            decrI(lfdnr, 1)
            NoLfdNr = True
        End If

        ' One fetch more than maxrec is made to detect further rows. For that extra fetch
        ' IgnoreRet is forced to 100 and LastFetchError is saved, so a failing extra fetch
        ' restores LastFetchError. Example with maxrec 2: three matching rows store two and set
        ' moredata, while exactly two rows end on the failed third fetch with moredata False.
        ' recfound is 2 in both cases.
        Do
            xAnzahlDerElemente = xAnzahlDerElemente + 1
            If (xAnzahlDerElemente > maxrec) Then
                xPr = LastFetchError
                IgnoreRet = 100
            End If
            If NoLfdNr Then
                lfdnr = lfdnr + 1
            End If
            r1 = FetchSqlDb(maxcol, LineBuffer, 1, IgnoreRet, xZerr, lfdnr)
            ' A failed fetch, which normally marks the end of the rows, takes back the count for
            ' that attempt, so recfound equals the number of rows stored.
            If (r1 = False) Then
                If (xAnzahlDerElemente > maxrec) Then
                    LastFetchError = xPr
                End If
                xAnzahlDerElemente = xAnzahlDerElemente - 1
                Exit Do
            End If
            If (xAnzahlDerElemente > maxrec) Then
                xAnzahlDerElemente = xAnzahlDerElemente - 1
                moredata = True
                Exit Do
            End If

            ' Columns 1 to maxcol of LineBuffer go to the row just counted; LineBuffer(0) is not
            ' used.
            For i1 = 1 To maxcol
                dest(xAnzahlDerElemente, i1) = LineBuffer(i1)
            Next i1
        Loop

        ' The results of CLOSE and DROP are not checked; once the fetch loop has run, the read
        ' reports success.
        r2 = SendWsqlExec("CLOSE C1", xsqlerror, 0, xerror, "")
        ' cursor zumachen

        r2 = SendWsqlExec("DROP STATEMENT S1", xsqlerror, 0, xerror, "")
        ' STATEMENT freigeben

        recfound = xAnzahlDerElemente
        ReadXRowsXFields = True
' Every path after the busy flag was set ends here. The saved cursor is put back, with errors
' ignored if the form has gone, IgnoreRetOpenCursor is reset and the busy flag is released.
Rek1:

        If xBusy Then
            On Error Resume Next
            Form.ActiveForm.Cursor = xcur
            On Error GoTo 0
        End If

        If Not (xcur Is Nothing) Then
            xcur = Nothing
        End If

        IgnoreRetOpenCursor = 0
        xTimer_Busy = False

    End Function


    ''' <summary>
    ''' Reads the minimum and maximum of mmfield over the whole table into xMin and xMax. On a
    ''' database error both keep the placeholder text, and the function returns False. An empty
    ''' minimum, as from an empty table, sets both to DateToDB() plus a space and returns True. The
    ''' maximum is read only when a minimum exists.
    ''' </summary>
    Public Function Get_MinMaxDatum(ByVal xtable As String, ByVal mmfield As String, _
                                    ByRef xMin As String, ByRef xMax As String) As Boolean

        Dim DbError As Boolean
        Dim i As Integer
        Dim x As String
        xMin = "JJJJ-MM-TT?"
        xMax = xMin
        '
        x = "min(" & mmfield & ")"
        xMin = Get_Field(xtable, x, "", DbError)
        If DbError = True Then
            Exit Function
        End If

        If xMin = "" Then
            ' Null Datum
            xMin = DateToDB() & " "
            xMax = xMin
            Get_MinMaxDatum = True
            Exit Function
        End If

        x = "max(" & mmfield & ")"
        xMax = Get_Field(xtable, x, "", DbError)
        If DbError = True Then
            Exit Function
        End If

        Get_MinMaxDatum = True
    End Function


    ''' <summary>
    ''' Returns True when preparing, or with ODBC opening, the test query returns -148. MSSQL and
    ''' Firebird return False at once, and any other result also gives False.
    ''' </summary>
    Public Function CheckForRuntime() As Boolean
        Dim ret As Integer
        Dim sqlret As String
        '
        Dim r1, r2 As Boolean
        '
        If (USE_MSSQL Or USE_FBSQL) Then
            Exit Function
        End If
        ret = HLI.wsqlexec("prepare S1 from select user_name()")
        If (ret = -148) Then
            '   wsqlexec (<sqlerror>)
            '    ist keine Berechtigung vorhanden
            CheckForRuntime = True
            Exit Function
        End If
        '
        If USE_ODBC = True Then
            ' With ODBC the cursor is also declared and opened, and -148 from OPEN counts as well;
            ' C1 and S1 are closed and dropped only when OPEN returned 0.
            ret = HLI.wsqlexec("declare C1 cursor for S1")
            ret = HLI.wsqlexec("open C1")
            If ret <> 0 Then
                sqlret = StringS(" ", 514)
                HLI.wsqllasterror(sqlret, Len(sqlret) - 2, 0)
            End If
            If (ret = -148) Then
                '   wsqlexec (<sqlerror>)
                '    ist keine Berechtigung vorhanden
                CheckForRuntime = True
                Exit Function
            End If
            If ret = 0 Then
                ret = HLI.wsqlexec("close C1")
                ret = HLI.wsqlexec("drop statement S1")
            End If
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Reads one column of quadalin.ELS_VarConfig with no where clause, so the first row serves as
    ''' the settings row. A result of "" with Get_FieldError False means no row or an empty value.
    ''' </summary>
    Public Function Read_VarConfig(ByVal xfield As String, ByRef Get_FieldError As Boolean) As String
        Read_VarConfig = Get_Field("quadalin.ELS_VarConfig", xfield, "", Get_FieldError, False)
    End Function

    ''' <summary>
    ''' xvalue is put into the SQL as it stands, so text values must arrive already quoted. A user
    ''' who is not DBA and not yet connected as quadalin is connected for this write only and
    ''' disconnected afterwards.
    ''' </summary>
    Public Function Write_VarConfig(ByVal xfield As String, ByVal xvalue As String, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim Dummy As Boolean
        Dim r1 As Boolean
        Dim Temp_not_DBA_Connect As Boolean
        Dim xset As String
        Dim xtable As String
        '
        If UserIsDBA = False Then
            ' The temporary connection is opened only when neither IsQuadalinCon nor
            ' QuadalinConnected holds. The same flag decides the disconnect at the end, so a
            ' quadalin connection that existed before is kept.
            Temp_not_DBA_Connect = Not (IsQuadalinCon Or QuadalinConnected)
            If Temp_not_DBA_Connect Then
                r1 = ConnectAsQuadalin()
                If r1 = False Then
                    ' DisconnectQuadalin runs even after a failed connect, before the function
                    ' returns False.
                    DisconnectQuadalin()
                    Exit Function
                End If
            End If
        End If
        '
        xtable = "quadalin.ELS_VarConfig"
        ' The update has no where clause and applies to every row of ELS_VarConfig. Example:
        ' Write_VarConfig("S4", "2") sends "update quadalin.ELS_VarConfig set S4=2".
        xset = "update " & xtable & " set " & xfield & "=" & xvalue
        r1 = SQL_ExecUpdateStatement(xtable, "", "", xset, 0, Dummy, "", -1, DoCommit)
        If r1 = False Then
        Else
            Write_VarConfig = True
        End If
        '
        If UserIsDBA = False Then
            If Temp_not_DBA_Connect Then
                DisconnectQuadalin()
            End If
        End If

    End Function


    ''' <summary>
    ''' Wraps GetPrivateProfileString with a 256-character buffer. The API returns the number of
    ''' characters copied, so longer values come back cut to 255. A missing key or section returns
    ''' DefaultString, and the code here uses values such as "@" as a not-set marker.
    ''' </summary>
    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim defaultstring0 As String
        Dim buffersz0 As Integer
        Dim ret0 As Integer
        Dim retbuf0 As String
        Dim section0 As String
        Dim searchstring0 As String
        Dim inifile0 As String
        section0 = section & vbNullChar
        searchstring0 = SearchString & vbNullChar
        defaultstring0 = DefaultString & vbNullChar
        buffersz0 = 256
        retbuf0 = New String(vbNullChar, buffersz0)
        inifile0 = Inifile & vbNullChar

        ret0 = GetPrivateProfileString(section0, searchstring0, defaultstring0, retbuf0, buffersz0, inifile0)
        SearchIniString = Mid(retbuf0, 1, ret0)
    End Function

    ''' <summary>
    ''' Writes the key; the API creates the section and file when needed. The call's result is not
    ''' checked.
    ''' </summary>
    Public Sub WriteIniString(ByVal Inifile As String, ByVal section As String, ByVal KeyString As String, ByVal WriteString As String)
        Dim section0 As String
        Dim WriteBuffer0 As String
        Dim KeyString0 As String
        Dim inifile0 As String
        section0 = section & vbNullChar
        KeyString0 = KeyString & vbNullChar
        WriteBuffer0 = WriteString & vbNullChar
        inifile0 = Inifile & vbNullChar
        Call WritePrivateProfileString(section0, KeyString0, WriteBuffer0, inifile0)
    End Sub

    ''' <summary>
    ''' Writes only when the stored value differs, so an unchanged ini file is not touched.
    ''' GetPrivateProfileString strips surrounding quotes when reading, so the current value is also
    ''' compared after AddChr34. Check_SqlAny1xWin32Dir writes its path that way, and without this
    ''' comparison the path would be rewritten on every start.
    ''' </summary>
    Public Sub WriteIniStringIfNotEqual(ByVal Inifile As String, ByVal section As String, ByVal KeyString As String, ByVal WriteString As String)
        Dim section0 As String
        Dim WriteBuffer0 As String
        Dim KeyString0 As String
        Dim inifile0 As String
        Dim curVal As String
        '
        curVal = SearchIniString(Inifile, section, KeyString, "")
        '
        If curVal = WriteString Then
            Exit Sub
        End If
        If AddChr34(curVal) = WriteString Then
            Exit Sub
        End If
        '
        section0 = section & vbNullChar
        KeyString0 = KeyString & vbNullChar
        WriteBuffer0 = WriteString & vbNullChar
        inifile0 = Inifile & vbNullChar
        Call WritePrivateProfileString(section0, KeyString0, WriteBuffer0, inifile0)
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash (or "/"), or the whole input when there is none. Example:
    ''' "C:\a\b.txt" gives "b.txt".
    ''' </summary>
    Public Function Extract_FileName(ByVal dd As String) As String
        Dim i As Integer
        Dim n As Integer
        n = Len(dd)
        If n = 0 Then
            Extract_FileName = ""
            Exit Function
        End If
        For i = n To 1 Step -1
            If Mid(dd, i, 1) = "\" Or Mid(dd, i, 1) = "/" Then
                Extract_FileName = Mid(dd, i + 1)
                Exit Function
            End If
        Next
        Extract_FileName = dd
    End Function

    ''' <summary>
    ''' Returns the text before the last backslash (or "/"). It gives "" without one and for a
    ''' backslash at position 1. Example: "C:\a\b.txt" gives "C:\a".
    ''' </summary>
    Public Function Extract_Pathname(ByVal f As String) As String
        Dim i As Integer
        Dim j As Integer
        j = Len(f)
        For i = j To 1 Step -1
            If Mid(f, i, 1) = "\" Or Mid(f, i, 1) = "/" Then
                If i > 1 Then
                    Extract_Pathname = Mid(f, 1, i - 1)
                Else
                    Extract_Pathname = ""
                End If
                Exit Function
            End If
        Next
        Extract_Pathname = ""
    End Function

    ''' <summary>
    ''' Tests existence by opening the file for shared reading and closing it again, so a file that
    ''' exists but cannot be opened for reading also gives False. With DisplayErrMsg, the error
    ''' number and text are shown using LG(715).
    ''' </summary>
    Public Function FileExists(ByVal filename As String, Optional ByVal DisplayErrMsg As Boolean = False) As Boolean
        Dim xFileNr As Integer
        Dim xMsg As String
        xFileNr = FreeFile()
        On Error GoTo BadFile
        FileOpen(xFileNr, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(xFileNr)
        FileExists = True
ExitFile:
        Exit Function
BadFile:
        If DisplayErrMsg Then
            xMsg = Format2(Err().Number, Err.Description)
            Call MsgBoxDbg(using2S(LG(715), xMsg, filename), MsgBoxStyle.Exclamation, "")
        End If
        Resume ExitFile
    End Function

    ''' <summary>
    ''' Tries to open the file while denying others read access. Only VB error 75, the path or file
    ''' access error, counts as locked, so a missing file (error 53) or any other error gives False.
    ''' When the open succeeds, the file is closed again at once.
    ''' </summary>
    Public Function FileIsLocked(ByVal filename As String, ByVal DisplayErrMsg As Boolean) As Boolean
        Dim xFileNr As Integer
        Dim xMsg As String
        xFileNr = FreeFile()
        On Error GoTo BadFile
        FileOpen(xFileNr, filename, OpenMode.Input, OpenAccess.Read, OpenShare.LockRead)
        FileClose(xFileNr)
Exitfile:
        Exit Function
BadFile:
        If Err().Number = 75 Then
            If DisplayErrMsg Then
                xMsg = Format2(Err().Number, Err.Description)
                Call MsgBox1(using2S(LG(715), xMsg, filename), MsgBoxStyle.Exclamation, "")
            End If
            FileIsLocked = True
        End If
        Resume Exitfile
    End Function


    ''' <summary>
    ''' Appends one backslash unless the text already ends in one, so "C:\els" gives "C:\els\". An
    ''' empty text stays empty, so an unset directory does not turn into the root.
    ''' </summary>
    Public Function Add_BS(ByVal f As String) As String
        If f = "" Then
            Add_BS = ""
            Exit Function
        End If
        If Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f & "\"
        End If
    End Function

    ''' <summary>
    ''' Deletes f and returns True also when the file did not exist (error 53). Any other error
    ''' shows LG(714) with the file name and the error text and number, and returns False.
    ''' </summary>
    Public Function KillX(ByVal f As String) As Boolean
        Dim xerr As Integer
        Dim xerrS As String
        xerrS = ""
        On Error Resume Next
        Kill(f)
        xerr = Err().Number
        If xerr <> 0 Then
            xerrS = ErrorToString(xerr) & using1I(" - (#)", xerr)
        End If
        On Error GoTo 0
        If xerr <> 0 Then
            If xerr <> 53 Then
                Call MsgBoxDbg(using1S(LG(714), f) & vbNewLine & vbNewLine & xerrS, MsgBoxStyle.Exclamation, "")
                Exit Function
            End If
        End If
        KillX = True
    End Function


    ''' <summary>
    ''' A polling timer with its own static state. Mode 1 stores the current tick count and msec;
    ''' mode 2 returns True once msec have passed and re-arms from that moment. Example: started at
    ''' tick 1000 with 300, a check at 1200 gives False and a check at 1300 gives True, and the next
    ''' period runs from 1300. A tick count lower than the start, as after a wrap, also counts as
    ''' expired, and any other mode returns False.
    ''' </summary>
    Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '
        Static Timer_Count1 As Integer
        Static TimerTimer1 As Integer
        Dim xactime As Integer
        '
        Select Case mode
            Case 1  'start timer
                Timer_Count1 = Get_TickCount()
                TimerTimer1 = msec
            Case 2
                xactime = Get_TickCount()
                If (Timer_Count1 > xactime) OrElse ((xactime - Timer_Count1) >= TimerTimer1) Then
                    Timer_Count1 = xactime
                    xTimer1 = True
                    Exit Function
                End If
        End Select
    End Function

    ''' <summary>
    ''' Same as xTimer1 with separate state, so the timers never disturb each other; starting this
    ''' one also runs DoEvents(False) first. MainInit uses it for the two-second minimum of the
    ''' splash form.
    ''' </summary>
    Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '
        Static Timer_Count2 As Integer
        Static TimerTimer2 As Integer
        Dim xactime2 As Integer
        '
        Select Case mode
            Case 1  'start timer
                DoEvents(False)
                Timer_Count2 = Get_TickCount()
                TimerTimer2 = msec
            Case 2
                xactime2 = Get_TickCount()
                If (Timer_Count2 > xactime2) OrElse ((xactime2 - Timer_Count2) >= TimerTimer2) Then
                    Timer_Count2 = xactime2
                    xTimer2 = True
                    Exit Function
                End If
        End Select
    End Function

    ''' <summary>
    ''' Third independent copy of the same timer, which also calls DoEvents(False) on start.
    ''' </summary>
    Public Function xTimer3(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '
        Static Timer_Count3 As Integer
        Static TimerTimer3 As Integer
        Dim xactime3 As Integer
        '
        Select Case mode
            Case 1  'start timer
                DoEvents(False)
                Timer_Count3 = Get_TickCount()
                TimerTimer3 = msec
            Case 2
                xactime3 = Get_TickCount()
                If (Timer_Count3 > xactime3) OrElse ((xactime3 - Timer_Count3) >= TimerTimer3) Then
                    Timer_Count3 = xactime3
                    xTimer3 = True
                    Exit Function
                End If
        End Select
    End Function


    ''' <summary>
    ''' Excel application object, held only during ExcelOk and ExcelBusyCheck and set to Nothing
    ''' before they return.
    ''' </summary>
    Private xlApp As Object

    ''' <summary>
    ''' Finds out whether Excel can be used through COM. A running Excel, found by its main window
    ''' class XLMAIN, is attached to; otherwise a new instance is created and given 300 ms. Errors
    ''' are passed over, so the decision rests on the text ExcelVersion returns, where "0.0" means
    ''' no usable Excel. The country code is stored when a version was read. Without
    ''' CheckExcelVersion, the result is simply whether a version was read.
    ''' </summary>
    Public Function ExcelOk(ByVal CheckExcelVersion As Boolean) As Boolean
        Static ExcelVersionWarnExecuted As Boolean
        Dim wnd As Integer
        Dim xmsg As String
        Dim xver As String
        On Error Resume Next
        Dim xkey As String
        xkey = "XLMAIN"
        wnd = FindClassWindow(xkey, 0)
        If (wnd = 0) Then
            xlApp = CreateObject("Excel.Application")
            pause(300)
        Else
            xlApp = GetObject(, "Excel.Application")
            ExcelOk = True
        End If
        xver = ExcelVersion(xlApp)
        If xver <> "0.0" Then
            ExcelCountryCode = ExcelInternational1(xlApp)
        End If
        xlApp = Nothing
        If CheckExcelVersion = False Then
            If xver = "0.0" Then
                Exit Function
            End If
            ExcelOk = True
            Exit Function
        End If
        ' Versions 8 to 12 and 14 are accepted without any message.
        If xver.Length > 2 Then
            Select Case Left(xver, 2)
                Case "8.", "9."
                    ExcelOk = True
                    Exit Function
            End Select
            Select Case Left(xver, 3)
                Case "10.", "11."
                    ExcelOk = True
                    Exit Function
                Case "12."
                    ExcelOk = True
                    Exit Function
                Case "14."
                    ExcelOk = True
                    Exit Function
            End Select
        End If
        ' In the remaining cases, "0." warns that Excel is missing; this happens on every call,
        ' because the warning flag is set only in the last branch. Versions 1 to 7 are refused
        ' with a message. Anything else, such as "16.0", is accepted after an information message
        ' shown once per process.
        Select Case Left(xver, 2)
            Case "0."
                If ExcelVersionWarnExecuted = False Then
                    xmsg = LG(1262) & "!" & vbNewLine & "<!> Microsoft Excel <!>"
                    Call MsgBox1(xmsg, MsgBoxStyle.Exclamation, "")
                End If
                ExcelOk = False
            Case "1.", "2.", "3.", "4.", "5.", "6.", "7."
                xmsg = LG(1360) & " :" & vbNewLine
                xmsg = xmsg & using2S(LG(1361), xver, "Microsoft Excel")
                Call MsgBox1(xmsg, MsgBoxStyle.Exclamation, "")
                ExcelOk = False
            Case Else
                ' >= Version 8.0 ist OK
                If ExcelVersionWarnExecuted = False Then
                    xmsg = LG(1360) & vbNewLine & vbNewLine
                    xmsg = xmsg & using2S(LG(1362), xver, "Microsoft Excel") & vbNewLine
                    xmsg = xmsg & LG(1363)
                    Call MsgBox1(xmsg, MsgBoxStyle.Information, "")
                    ExcelVersionWarnExecuted = True
                End If
                ExcelOk = True
        End Select
    End Function

    ''' <summary>
    ''' Attaches to a running Excel and times how long counting its workbooks takes. It returns True
    ''' when that call needed 1000 ms or more, meaning Excel is slow to respond. Without an Excel
    ''' window it returns False at once.
    ''' </summary>
    Public Function ExcelBusyCheck() As Boolean
        Dim wnd As Integer
        On Error Resume Next
        Dim xkey As String
        xkey = "XLMAIN"
        wnd = FindClassWindow(xkey, 0)
        If (wnd = 0) Then
            Exit Function
        End If
        xlApp = GetObject(, "Excel.Application")
        Dim k As Integer
        xTimer1(1000, 1)
        k = ExcelWorkBooksCount(xlApp)
        If (xTimer1(0, 2)) Then
            ExcelBusyCheck = True
        End If
        xlApp = Nothing
    End Function

    ''' <summary>
    ''' Drops every "&amp;", so menu captions with accelerator marks become plain text: "&amp;Datei"
    ''' gives "Datei", and "A&amp;&amp;B" gives "AB".
    ''' </summary>
    Public Function RemoveShortCut(ByVal s1 As String) As String
        Dim i As Integer
        Dim ss As String
        ss = ""
        For i = 1 To Len(s1)
            If Mid(s1, i, 1) = "&" Then
                'NOP
            Else
                ss = ss & Mid(s1, i, 1)
            End If
        Next
        RemoveShortCut = ss
    End Function

    ''' <summary>
    ''' Removes line breaks at both ends and collapses blank lines to a single break, repeating
    ''' until no doubled vbCrLf is left. Example: vbCrLf &amp; "a" &amp; three vbCrLf &amp; "b"
    ''' &amp; vbCrLf first loses its outer breaks. The first replace then gives "a" &amp; two vbCrLf
    ''' &amp; "b", and the next pass gives "a" &amp; vbCrLf &amp; "b". An empty string comes back
    ''' empty.
    ''' </summary>
    Public Function RemoveDblCrLf(ByVal s As String) As String
        Dim x As String
        Dim xs As String
        Dim xt As String
        xs = vbCrLf & vbCrLf
        xt = s
        Do While True
            If Left(xt, 2) = vbCrLf Then
                x = xt
                xt = Mid(x, 3)
            Else
                Do While True
                    If Right(xt, 2) <> vbCrLf Then
                        Exit Do
                    End If
                    x = xt
                    xt = Mid(x, 1, Len(x) - 2)
                Loop
                If InStr(1, xt, xs, vbTextCompare) = 0 Then
                    Exit Do
                End If
                x = xt
                xt = Replace(x, xs, vbCrLf, 1, -1, CompareMethod.Text)
            End If
        Loop
        RemoveDblCrLf = xt
    End Function


    ''' <summary>
    ''' Turns a string of three-digit groups into text. xx holds three characters, so each Mid is
    ''' cut to one group; group j is read as a number, reduced by 100 + 3 * j and taken as a
    ''' character code. Example: "168" is one group, and 168 - 100 - 3 = 65 gives "A". A length that
    ''' is not a multiple of three, or a code outside 32 to 255, gives "".
    ''' </summary>
    Private Function PassgenDecode(ByVal s1 As String) As String
        Dim sz As Integer
        Dim i As Integer
        Dim j As Integer
        Dim xx As FixedLengthString
        xx = New FixedLengthString(3)
        Dim v As Integer
        Dim result As String
        sz = Len(s1)
        If sz Mod 3 <> 0 Then
            PassgenDecode = ""
            Exit Function
        End If
        i = sz \ 3
        result = StringS(" ", i)
        For j = 1 To i
            v = (j - 1) * 3 + 1
            xx.Value = Mid(s1, v)
            v = valI(xx.Value)
            v = v - 100 - (j * 3)
            If ((v < 32) Or (v > 255)) Then
                PassgenDecode = ""
                Exit Function
            End If
            Mid(result, j) = Chr(v)
        Next
        PassgenDecode = result
    End Function


    ''' <summary>
    ''' Loads the operator's rights and mandant and the license figures, checks the serial, and
    ''' derives the global feature flags; it returns True only when every step succeeded. The VUsers
    ''' row of bediener gives 60 access-right levels. The VELS_Config row gives the serial, limits
    ''' and OPTIONEN, which Check_KSNr must confirm. The OPTIONEN bits, the ELS_VarConfig values S5,
    ''' I7 and I6 and the device types in the database then set the device and edition flags. Any
    ''' failure exits with False and leaves the flags partly set.
    ''' </summary>
    Public Function Get_ELS_Config() As Boolean

        Dim xval As Integer
        Dim xki As String
        Dim t As Boolean
        Dim XXX As String
        Dim fdummy As Boolean
        Dim indummy As String
        Dim i As Integer
        Dim SerialNr As String
        Dim UserName As String
        Dim xErr As Integer

        ' Spezielle Variable für Sybase - Abfragen
        ' ----------------------------------------------------------------------------
        Dim retsql As Boolean
        Dim dbsql As String
        Dim dbfields As String
        Dim dbwhere As String
        Dim dborder As String
        Dim anzsql As Integer
        Dim rowsql As Integer
        Dim moresql As Boolean
        Dim xdest(,) As String
        '
        ' Zugriffsrechte und Mandant des Bedieners
        ' ----------------------------------------------------------------------------
        dbsql = "quadalin.VUsers"
        dbfields = "Beschreibung,Zugriffsrechte,MandantNr,MNDT_Beschreibung"
        dbwhere = "where user_name=" & AddHk(bediener)
        dborder = ""
        anzsql = 4
        ReDim xdest(1, anzsql)
        retsql = ReadXRowsXFields(dbsql, dbfields, dbwhere, dborder, anzsql, 1, xdest, 100, rowsql, moresql, 0, 0)
        If retsql = False Then
            Erase xdest
            Exit Function
        End If
        '
        If rowsql = 0 Then
            ' With no rights row, a non-DBA is refused after the message. A DBA continues with
            ' full rights 15 at every position and mandant -1, which later keeps MandantSel False.
            Call MsgBoxDbg(using2S(LG(741), dbwhere, Remove_QuadaLin(dbsql)), MsgBoxStyle.Critical, "")
            If UserIsDBA = False Then
                Erase xdest
                Exit Function
            End If
            xdest(1, 3) = "-1"
            xdest(1, 4) = "<Unknown User>"
            For i = 1 To 60
                ZUGRIFFSRECHT(i) = 15
            Next
        Else
            ' Each of the 60 characters holds one level as its character code minus 64, so "@" is
            ' 0, "A" is 1 and "O" is 15. Any other character stops the configuration with a
            ' message.
            For i = 1 To 60
                xki = Mid(xdest(1, 2), i, 1)
                xval = Asc(xki) - 64
                Select Case xval
                    Case 0 To 15
                        ZUGRIFFSRECHT(i) = xval
                    Case Else
                        BeepZ()
                        Call MsgBoxDbg(using2S(LG(742), xki, Remove_QuadaLin(dbsql)), MsgBoxStyle.Critical, "")
                        Exit Function
                End Select
            Next
        End If
        mandant.MandantNr = valI(xdest(1, 3))
        mandant.MandantDesc = xdest(1, 4)
        '
Rek0:
        ' Target of the upgrade path below, which jumps back here to read the configuration again
        ' after DoSoftwareUpgrade has rewritten it.
        dbsql = "quadalin.VELS_Config"
        dbfields = "kunden_seriennr,kunden_name,max_personen,max_user," & _
                   "max_mandanten,max_geraete,optionen"
        dbwhere = ""
        dborder = ""
        anzsql = 7
        ReDim xdest(1, anzsql)
        retsql = ReadXRowsXFields(dbsql, dbfields, dbwhere, dborder, anzsql, 1, xdest, 0, rowsql, moresql, 0, 0)
        '
        ' keine Zugriffsrechte gefunden
        '
        If retsql = False Then
            Erase xdest
            Exit Function
        End If
        '
        If rowsql = 0 Then
            dbsql = "ELS_Config"
            Call MsgBoxDbg(using1S(LG(743), dbsql), MsgBoxStyle.Critical, "")
            Erase xdest
            Exit Function
        End If
        KUNDEN_SERIENNR = xdest(1, 1)
        KUNDEN_NAME = xdest(1, 2)
        MAX_PERSON = valI(xdest(1, 3))
        MAX_USER = valI(xdest(1, 4))
        MAX_MANDANT = valI(xdest(1, 5))
        MAX_LESER = valI(xdest(1, 6))
        OPTIONEN = valI(xdest(1, 7))
        Erase xdest
        '
        '............................................................................
        '
        If Check_KSNr(KUNDEN_SERIENNR, xErr) = False Then
            XXX = using1S(LG(478), KUNDEN_SERIENNR) & vbNewLine
            XXX = XXX & using1I(LG(479), xErr)
            Call MsgBoxDbg(XXX, MsgBoxStyle.Critical, "")
            Exit Function
        End If
        ' DEMO_VERSION was just set by Check_KSNr, together with ANLAGEN_NR and DB_VERSION. A demo
        ' runs with fixed OPTIONEN. For a DBA, a license number of more than five characters
        ' stored under AppTitle\Settings is parsed by Split_KSNr, and with a non-empty license
        ' name the values are written by DoSoftwareUpgrade. The stored number is then replaced by
        ' "....." so that it is not applied again, and the configuration is read anew.
        If (DEMO_VERSION = True) Then
            OPTIONEN = 2080
            If (UserIsDBA = True) Then
                SerialNr = GetSetting(AppTitle, "Settings", LICENSE_NUMBER, "")
                If Len(SerialNr) > 5 Then
                    indummy = ""
                    If Split_KSNr(SerialNr, xErr, indummy) Then
                        UserName = CheckSql(GetSetting(AppTitle, "Settings", LICENSE_NAME, ""), True)
                        If UserName = "" Then
                        Else
                            lic.xKUNDEN_SERIENNR = SerialNr
                            lic.xKUNDEN_NAME = UserName
                            If DoSoftwareUpgrade() Then
                                SaveSetting(AppTitle, "Settings", LICENSE_NUMBER, ".....")
                                GoTo Rek0
                            End If
                        End If
                    End If
                End If
            End If
        End If
        '............................................................................
        '
        ' ----------------------------------------------------------------------------
        ' die optionen aus der db interpretieren
        ' ----------------------------------------------------------------------------
        BEREICHGRUPPEN = False
        ' The flags are reset first, so that a repeated pass through Rek0 or a second call starts
        ' from a known state.
        XXX_PG1_DEVICES = False
        XXX_PDA_DEVICES = False
        XXX_ELS_DEVICES = False
        XXX_V10_DEVICES = False
        XXX_OEM_DEVICES = False
        XXX_BUT_DEVICES = False
        XXX_ACM_DEVICES = False
        XXX_BUT_LESER = False
        XXX_ACM_LESER = False
        XXX_PRO_DEVICES = False

        PRO_TRSMODE_INDIZIERT = False
        PRO_TRSMODE_INTELLIGENT = False
        PRO_TRSCONFIG = 0
        OBJECT_PWD = 0

        ' Bit 64 selects the V10 edition. There, bits 1, 2 and 4 set XXX_GRUPPEN, XXX_FEIERTAGE
        ' and XXX_TRANSPONDER instead of their usual meaning. XXX_TRANSPONDER can also be switched
        ' on by DisplayTransponder=1 in els4.ini, and otherwise follows XXX_GRUPPEN.
        V10_VERSION = ((OPTIONEN And 64) = 64)
        If V10_VERSION Then
            ELSDB_ONLINE1 = True
            ELSLINE_ONLINE2 = False
            KOMGEH = False
            EXTERN_KOMGEH = False
            ELS_ZA_KOMGEH = False
            AUSSENSTELLEN = False
            XXX_V10_DEVICES = True
            HAENDLER_VERSION = False
            OEM_VERSION = False
            BUT_VERSION = False
            ACM_VERSION = False
            PRO_VERSION = False
            USE_AREA_ZUO = True
            XXX_GRUPPEN = ((OPTIONEN And 1) = 1)
            XXX_FEIERTAGE = ((OPTIONEN And 2) = 2)
            XXX_TRANSPONDER = ((OPTIONEN And 4) = 4)
            If XXX_TRANSPONDER = False Then
                XXX_TRANSPONDER = (SearchIniString(ELS4_Inifile, "Settings", _
                            "DisplayTransponder", "@") = "1")
            End If
            If XXX_TRANSPONDER = False Then
                XXX_TRANSPONDER = XXX_GRUPPEN
            End If
        Else
            ' bis 28.9.2003 gültig
            ELSDB_ONLINE1 = Not (DEMO_VERSION)
            ELSLINE_ONLINE2 = ((OPTIONEN And 2) = 2)
            KOMGEH = ((OPTIONEN And 12) > 0)
            EXTERN_KOMGEH = ((OPTIONEN And 8) = 8)
            ELS_ZA_KOMGEH = ((OPTIONEN And 12) = 12)
            AUSSENSTELLEN = ((OPTIONEN And 16) = 16)
            USE_AREA_ZUO = ((OPTIONEN And 32) = 32)
            HAENDLER_VERSION = ((OPTIONEN And 128) = 128)
            '
            PRO_VERSION = ((OPTIONEN And 8192) = 8192)
            ' The edition is chosen in falling bit order 8192, 4096, 2048, 1024, 512, 256, and
            ' each later test runs only while no earlier one matched. 8192 gives the intelligent
            ' PRO mode, with PRO_TRSCONFIG built from bits 2048 and 4096; for example, OPTIONEN
            ' 8192 + 4096 gives PRO_TRSCONFIG 2. 4096 without 8192 gives the indexed mode. Both
            ' modes need Check_ObjectPWD to succeed, and that call creates an I4 value when none
            ' exists.
            If PRO_VERSION Then
                PRO_TRSMODE_INTELLIGENT = True
                XXX_PDA_DEVICES = True
                XXX_PRO_DEVICES = True
                XXX_ACM_DEVICES = True
                XXX_ACM_LESER = True
                If ((OPTIONEN And 2048) = 2048) Then PRO_TRSCONFIG = 1
                If ((OPTIONEN And 4096) = 4096) Then PRO_TRSCONFIG = PRO_TRSCONFIG Or 2
                If Check_ObjectPWD(False) = False Then
                    Return False
                End If
            End If
            '
            If PRO_VERSION = False Then
                PRO_VERSION = ((OPTIONEN And 4096) = 4096)
                If PRO_VERSION Then
                    PRO_TRSMODE_INDIZIERT = True
                    XXX_PDA_DEVICES = True
                    XXX_PRO_DEVICES = True
                    XXX_ACM_DEVICES = True
                    XXX_ACM_LESER = True
                    If Check_ObjectPWD(False) = False Then
                        Return False
                    End If
                End If
            End If
            '
            If PRO_VERSION = False Then
                PRO_VERSION = ((OPTIONEN And 2048) = 2048)
                If PRO_VERSION Then
                    XXX_PDA_DEVICES = True
                    XXX_PRO_DEVICES = True
                    XXX_ACM_DEVICES = True
                End If
            End If
            '
            If PRO_VERSION = False Then
                ACM_VERSION = ((OPTIONEN And 1024) = 1024)
                If ACM_VERSION Then
                    XXX_PDA_DEVICES = True
                    XXX_ACM_DEVICES = True
                End If
            End If
            '
            If ((PRO_VERSION = False) And ACM_VERSION = False) Then
                BUT_VERSION = ((OPTIONEN And 512) = 512)
                If BUT_VERSION Then
                    XXX_PDA_DEVICES = True
                    XXX_BUT_DEVICES = True
                End If
            End If
            '
            If ((PRO_VERSION = False) And (ACM_VERSION = False) And (BUT_VERSION = False)) Then
                OEM_VERSION = ((OPTIONEN And 256) = 256)
                If OEM_VERSION Then
                    XXX_PDA_DEVICES = True
                    XXX_OEM_DEVICES = True
                End If
            End If
            ' ELS_VERSION is the fallback when none of the four editions matched, and it brings
            ' PG1, PDA and ELS devices.
            ELS_VERSION = ((OEM_VERSION = False) And _
                            (BUT_VERSION = False) And _
                            (ACM_VERSION = False) And _
                            (PRO_VERSION = False))
            If ELS_VERSION Then
                XXX_PG1_DEVICES = True
                XXX_PDA_DEVICES = True
                XXX_ELS_DEVICES = True
            End If
            XXX_GRUPPEN = True
            BEREICHGRUPPEN = USE_AREA_ZUO
            XXX_FEIERTAGE = True
            XXX_TRANSPONDER = True
        End If

        If CheckTransponder = False Then
            ' Transponder checking starts above 300 persons in intelligent PRO mode and above 500
            ' otherwise; the test runs only while the flag is still False.
            If PRO_TRSMODE_INTELLIGENT = True Then
                CheckTransponder = (MAX_PERSON > 300)
            Else
                CheckTransponder = (MAX_PERSON > 500)
            End If
        End If
        '
        ' ----------------------------------------------------------------------------
        '   result:   MANDANTEN_VERSION gesetzt
        '             mandant.MandantNr gesetzt
        ' ----------------------------------------------------------------------------
        '
        If (MAX_MANDANT < 2) Then
            ' A license with fewer than two mandants always uses mandant 1 without a filter.
            ' Otherwise a user with MandantNr 1 or more gets MandantSel and the filter text
            ' MandantSel2; for example, MandantNr 3 gives "(MandantNr=0 or MandantNr=3)". A
            ' MandantNr below 1, as for a DBA without a rights row, means no filter and sets
            ' ShowMandant.
            mandant.MandantNr = 1
        End If
        If ((mandant.MandantNr < 1) Or (MAX_MANDANT < 2)) Then
            mandant.MandantSel = False
            mandant.MandantSel2 = ""
        Else
            mandant.MandantSel = True
            mandant.MandantSel2 = using1I("(MandantNr=0 or MandantNr=#)", mandant.MandantNr)
        End If
        MANDANTEN_VERSION = (MAX_MANDANT > 1)
        If HAENDLER_VERSION Then HAENDLER_VERSION = MANDANTEN_VERSION
        ShowMandant = (MANDANTEN_VERSION And (mandant.MandantNr < 1))
        NEW_STANDARD_PROG = (MANDANTEN_VERSION = False)
        '
        ' ----------------------------------------------------------------------------
        '
        If V10_VERSION Then
            DEFAULT_ELS_VERSION = False
        Else
            DEFAULT_ELS_VERSION = (USE_AREA_ZUO = False)
        End If
        ' The help file is els4 plus the language code plus .chm. For the first language (xLG_PG
        ' 1) a missing file is reported and there is no fallback. For the other languages the file
        ' is checked quietly, and els4uk.chm is used instead when it exists.
        Dim HelpFile1 As String
        Dim HelpFile2 As String

        HelpFile1 = AppDir & using1S("els4#.chm", xLG_xx(xLG_PG))
        HelpFile2 = AppDir & "els4uk.chm"
        t = (xLG_PG = 1)
        If FileExists(HelpFile1, t) Then
            AppHelpFile = HelpFile1
        Else
            If (t = False) Then
                If FileExists(HelpFile2, t) Then
                    AppHelpFile = HelpFile2
                End If
            End If
        End If
        '
        ' ----------------------------------------------------------------------------
        ' Versionen festlegen
        ' ----------------------------------------------------------------------------
        Dim ff As Integer
        ' S5 overrides device families. Paired bits switch a family on and off, and since the off
        ' test runs second it wins when both are set, so ff 3 leaves XXX_ELS_DEVICES False. Bits
        ' 4, 8, 32, 4096 and 8192 only switch on. With ff 0 the ACM readers follow the PRO
        ' devices, and any non-zero ff sets XXX_ACM_DEVICES exactly from bit 16. A demo uses a
        ' fixed ff, and a read error stops the configuration.
        ff = valI(Read_VarConfig("S5", fdummy))
        If fdummy Then
            Exit Function
        End If
        If DEMO_VERSION Then
            ff = 13629
        End If
        '
        If (ff And 1) <> 0 Then XXX_ELS_DEVICES = True
        If (ff And 2) <> 0 Then XXX_ELS_DEVICES = False
        '
        If (ff And 256) <> 0 Then XXX_PG1_DEVICES = True
        If (ff And 512) <> 0 Then XXX_PG1_DEVICES = False
        '
        If (ff And 1024) <> 0 Then XXX_PDA_DEVICES = True
        If (ff And 2048) <> 0 Then XXX_PDA_DEVICES = False
        '
        If (ff And 4096) <> 0 Then XXX_BUT_LESER = True
        If (ff And 8192) <> 0 Then XXX_ACM_LESER = True
        '
        If (ff And 4) <> 0 Then XXX_OEM_DEVICES = True
        If (ff And 8) <> 0 Then XXX_BUT_DEVICES = True
        '
        If (ff = 0) Then
            If (XXX_ACM_LESER = False) Then
                XXX_ACM_LESER = XXX_PRO_DEVICES
            End If
        Else
            XXX_ACM_DEVICES = ((ff And 16) <> 0)
        End If
        If (ff And 32) <> 0 Then XXX_PRO_DEVICES = True
        '
        If XXX_V10_DEVICES = False Then
            ' V10 devices are also shown when DisplayV10Devices=1 in els4.ini, or when devices of
            ' the listed types exist in the database.
            XXX_V10_DEVICES = (SearchIniString(ELS4_Inifile, _
                        "Settings", "DisplayV10Devices", "@") = "1")
            If XXX_V10_DEVICES = False Then
                XXX = "'06','07','14'"
                XXX_V10_DEVICES = DeviceTypExists(XXX, fdummy)
                If fdummy Then
                    Exit Function
                End If
            End If
        End If
        '
        ' ----------------------------------------------------------------------------
        '
        If XXX_V10_DEVICES Then
            CheckTransponder = True
        End If

        ' ----------------------------------------------------------------------------
        '
        xval = valI(Read_VarConfig("I7", fdummy))
        ' An I7 above 0 allows ID programming, and OBJECT_ID6 is made from it by str0 with six
        ' places; otherwise OBJECT_ID6 is six dashes.
        If fdummy Then
            Exit Function
        End If
        ButIdProgOk = (xval > 0)
        If ButIdProgOk Then
            OBJECT_ID6 = str0(xval, 6)
        Else
            OBJECT_ID6 = StringS("-", 6)
        End If

        ' A positive I6 enables PTG devices and PRO_DEISTER and gives PTG_CUSTOM_DATA as four hex
        ' digits; ZEITZONE1.ZE32_xwhere then limits time zones to numbers below 32. Unless S5 bit
        ' 1 forced them on, ELS devices depend on whether devices of the listed types exist. With
        ' I6 not positive, an existing device of type "18" stops the configuration with an error
        ' message.
        xval = valI(Read_VarConfig("I6", fdummy))
        If fdummy Then
            Exit Function
        End If
        XXX_PTG_DEVICES = (xval > 0)
        XXX_PRO_DEISTER = XXX_PTG_DEVICES
        PentagonOnly = False
        PassControlOk = False
        ZEITZONE1.ZE32_xwhere = ""
        If XXX_PTG_DEVICES Then
            PTG_CUSTOM_DATA = hex0(xval, 4)
            If (ff And 1) = 0 Then
                XXX = "'04','05','11','12','13'"
                XXX_ELS_DEVICES = DeviceTypExists(XXX, fdummy)
                If fdummy Then
                    Exit Function
                End If
            End If
            If (USE_AREA_ZUO = True) Then
                PentagonOnly = ((XXX_ELS_DEVICES Or _
                                 XXX_V10_DEVICES Or _
                                 XXX_OEM_DEVICES Or _
                                 XXX_BUT_DEVICES Or _
                                 XXX_ACM_DEVICES Or _
                                 XXX_PRO_DEVICES) = False)
            End If
            ZEITZONE1.ZE32_xwhere = "where ZeitzonenNr < 32"
        Else
            PTG_CUSTOM_DATA = hex0(0, 4)
            XXX = AddHk("18")
            XXX_PTG_DEVICES = DeviceTypExists(XXX, fdummy)
            If fdummy Then
                Exit Function
            End If
            If (XXX_PTG_DEVICES = True) Then
                Call MsgBoxDbg("Pentagon reader found, but Pentagon is not initialized.!", MsgBoxStyle.Critical, "")
                Exit Function
            End If
        End If
        ' Pass control needs PTG or ACM devices and EnablePassControl=1 in els4.ini, and it stays
        ' on only with ELSLINE_ONLINE2.
        If ((XXX_PTG_DEVICES Or XXX_ACM_DEVICES)) Then
            PassControlOk = (SearchIniString(ELS4_Inifile, "Settings", "EnablePassControl", "@") = "1")
            If (PassControlOk) Then
                PassControlOk = ELSLINE_ONLINE2
            End If
        End If
        '
        XXX = LG(729)
        ' The master card label is LG(729), or LG(1236) in angle brackets when BUT devices are on
        ' and ELS, V10, OEM, ACM and PRO devices are all off. Either way it is passed through
        ' CheckSql and cut to 20 characters.
        If XXX_BUT_DEVICES Then
            If ((XXX_ELS_DEVICES Or XXX_V10_DEVICES Or _
                XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or _
                XXX_PRO_DEVICES) = False) Then
                XXX = "<" & LG(1236) & ">"
            End If
        End If
        ' ----------------------------------------------------------------------------
        ' die variablen initialisieren
        ' ----------------------------------------------------------------------------
        '
        MASTER_CARD = StringMaxChars(CheckSql(XXX, True), 20)
        Get_ELS_Config = True
    End Function


    ''' <summary>
    ''' Applies the section of lg_xx.upd whose header is "[n]" for the current database language.
    ''' Inside the section, "table X" selects a table, each further line is appended to "update
    ''' quadalin.X", and an empty line ends the table.
    ''' </summary>
    Public Sub Update_LGTables()
        Dim FileName As String
        Dim r1 As Boolean
        Dim MatchOKFound As Boolean
        Dim TableFound As Boolean
        Dim UpdOk As Boolean
        Dim Dummy As Boolean
        '
        Dim xline As String
        Dim fNr As Integer
        Dim UpdTable As String
        Dim UpdSql As String
        Dim UpdSqlStmt As String
        '
        UpdTable = ""
        FileName = AppDir & "lg_xx.upd"
        If FileExists(FileName, True) = False Then
            Exit Sub
        End If
        '
        r1 = ConnectAsQuadalin()
        ' The updates need the quadalin connection, which is closed again at the end whatever the
        ' outcome.
        If r1 = False Then
            DisconnectQuadalin()
            Exit Sub
        End If
        '
        UpdSql = using1I("[#]", xLG_DB)
        ' Headers are compared on their first three characters, so only "[0]" to "[9]" can match;
        ' xLG_DB 2 matches "[2]". The first header after the matching section ends the reading.
        fNr = FreeFile()
        FileOpen(fNr, FileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)

        Do While EOF(fNr) = False
            xline = LineInput(fNr)
            '
            If (xline = "") Then
                ' An empty line ends the current table, so each block of statements needs its own
                ' "table" line. Lines between a header and the first "table" line are skipped.
                UpdTable = ""
                TableFound = False
            ElseIf (Mid(xline, 1, 1) = "[") Then
                If (MatchOKFound) Then Exit Do
                If Mid(xline, 1, 3) = UpdSql Then
                    MatchOKFound = True
                End If
            ElseIf ((MatchOKFound)) Then
                ' Statements run without commit and are committed together at the end, while the
                ' first failure rolls back and stops. S4 in ELS_VarConfig records xLG_DB only
                ' after a successful commit, and only if at least one statement ran.
                If TableFound Then
                    UpdSqlStmt = "update quadalin." & UpdTable & " " & xline
                    r1 = SQL_ExecUpdateStatement(UpdTable, "", "", UpdSqlStmt, 100, Dummy, "", -1, False)
                    If r1 = False Then
                        DATABASE.Rollback()
                        UpdOk = False
                        Exit Do
                    End If
                    UpdOk = True
                Else
                    If Mid(xline, 1, 6) = "table " Then
                        UpdTable = Mid(xline, 7)
                        TableFound = True
                    End If
                End If
            End If
        Loop
        FileClose(fNr)
        If UpdOk = True Then
            If DATABASE.Commit() Then
                r1 = Write_VarConfig("S4", CStr(xLG_DB), True)
            Else
                DATABASE.Rollback()
            End If
        End If
        DisconnectQuadalin()
    End Sub

    ''' <summary>
    ''' Same file layout and section choice as Update_LGTables, but for the file UpdFile and
    ''' language lgNr; each statement line becomes "insert into quadalin.&lt;table&gt;
    ''' &lt;line&gt;". The first "$USERNAME" in a line, matched without regard to case, is replaced
    ''' by the quoted login name cut to 20 characters. All inserts are committed together, and S4 is
    ''' not written.
    ''' </summary>
    Public Sub Insert_LGTables(ByVal lgNr As Integer, ByVal UpdFile As String)
        Dim FileName As String
        Dim r1 As Boolean
        Dim MatchOKFound As Boolean
        Dim TableFound As Boolean
        Dim UpdOk As Boolean
        Dim Dummy As Boolean
        '
        Dim xline As String
        Dim fNr As Integer
        Dim UpdTable As String
        Dim UpdSql As String
        Dim InsStr As String
        Dim UpdSqlStmt As String
        '
        UpdTable = ""
        FileName = AppDir & UpdFile
        If FileExists(FileName, True) = False Then Exit Sub
        '
        r1 = ConnectAsQuadalin()
        If r1 = False Then
            DisconnectQuadalin()
            Exit Sub
        End If
        '
        InsStr = AddHk(StringMaxChars(bediener, 20))
        UpdSql = using1I("[#]", lgNr)
        fNr = FreeFile()
        FileOpen(fNr, FileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Do While EOF(fNr) = False
            xline = LineInput(fNr)
            '
            If (xline = "") Then
                UpdTable = ""
                TableFound = False
            ElseIf (Mid(xline, 1, 1) = "[") Then
                If ((MatchOKFound)) Then Exit Do
                If Mid(xline, 1, 3) = UpdSql Then
                    MatchOKFound = True
                End If
            ElseIf ((MatchOKFound)) Then
                If TableFound Then
                    UpdSqlStmt = Replace(xline, "$USERNAME", InsStr, 1, 1, CompareMethod.Text)
                    r1 = SQL_ExecUpdateStatement(UpdTable, "", "", "insert into quadalin." & UpdTable & " " & UpdSqlStmt, -193, Dummy, "", -1, False)
                    If r1 = False Then
                        DATABASE.Rollback()
                        UpdOk = False
                        Exit Do
                    End If
                    UpdOk = True
                Else
                    If Mid(xline, 1, 6) = "table " Then
                        UpdTable = Mid(xline, 7)
                        TableFound = True
                    End If
                End If
            End If
        Loop
        FileClose(fNr)
        If UpdOk = True Then
            If DATABASE.Commit() = False Then
                DATABASE.Rollback()
            End If
        End If
        DisconnectQuadalin()
    End Sub


    ' Extra-Pro Trs - enthält true, wenn er schon vorhanden ist
    ' oder neu erstellt wurde, ansonsten false
    Public Function Check_ObjectPWD(ByVal CreateNewObjectPWD As Boolean) As Boolean
        ' Returns True at once unless a PRO transponder mode is active. An existing I4 value is
        ' loaded into OBJECT_PWD and kept, unless CreateNewObjectPWD is set for a DBA who confirms
        ' the question, whose default answer is No. To create a value, the code first clears
        ' dependent columns of the person records, then stores the current time as the new I4. It
        ' then reports the counts, writes a journal entry and, when asked, flags devices of the
        ' listed types for programming.
        Dim r1 As Boolean
        Dim t As Boolean
        Dim xval As Integer
        Dim x, xx, xex As String
        Dim xwh, xtb, xset As String
        Dim xcount As Integer
        Dim xcount0 As Integer
        Dim d As Date
        Dim dummy As Boolean
        Dim Ttiel As String
        '
        If (PRO_TRSMODE_INDIZIERT = False) And (PRO_TRSMODE_INTELLIGENT = False) Then
            Return True
        End If
        '
        If (PRO_TRSMODE_INDIZIERT = True) Then
            Ttiel = LG(1372)
        Else
            Ttiel = LG(1373)
        End If
        '
        xex = Read_VarConfig("I4", r1)
        ' r1 is the error flag of Read_VarConfig here. An empty I4 means no value exists yet, so
        ' one is created even when CreateNewObjectPWD is False.
        If (r1 = True) Then
            Return False
        End If
        '
        If (xex <> "") Then   ' wert <> 0
            OBJECT_PWD = valI(xex)
            If CreateNewObjectPWD And UserIsDBA Then
                x = LG(517) & vbNewLine
                x = x & AddHdLR(Ttiel)
                If PRO_TRSMODE_INTELLIGENT Then
                    x = x & " <" & CStr(PRO_TRSCONFIG + 1) & ">"
                    x = x & " <" & CStr(Get_MaxGroupIDs()) & "/" & CStr(Get_MaxSingleIDs()) & ">"
                End If
                x = x & vbNewLine & vbNewLine
                x = x & LG(1438) & vbNewLine
                x = Format2(x, LG(1439))
                If MsgBox1(x, MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                    Return False
                End If
            Else
                Return True
            End If
        End If

        ' In indexed mode, person rows with an ST_S2 of 0 or more lose ST_S2, ST_T1 and ST_T2, and
        ' every StammIndexNrX row gets IndexNr -1. In intelligent mode the whole blacklist is
        ' deleted, and rows with ST_S2 -1 and both times set lose ST_T1 and ST_T2. Each statement
        ' commits by itself, so an error returns False with the earlier steps already stored.
        If PRO_TRSMODE_INDIZIERT Then
            xwh = "quadalin.Stamms"
            xtb = "where ST_S2 >=0"
            xcount = Get_Count(xwh, xtb, 0, r1)
            If (xcount > 0) Then
                xset = using1S("update # set ST_S2=null, ST_T1=null, ST_T2=null ", xwh)
                xset = xset & xtb
                r1 = SQL_ExecUpdateStatement(xwh, "", "", xset, 0, dummy, "", -1, True)
                If (r1 = False) Then Return False
            End If
            xset = "update quadalin.StammIndexNrX set IndexNr=-1"
            r1 = SQL_ExecUpdateStatement(xwh, "", "", xset, 0, dummy, "", -1, True)
            If (r1 = False) Then Return False
        Else
            xwh = "quadalin.Stamm_Blacklist"
            xcount0 = Get_Count(xwh, "", 0, r1)
            If xcount0 > 0 Then
                xset = using1S("delete from #", xwh)
                r1 = SQL_ExecDeleteStatement(xwh, "", "", xset, 0, dummy, "", -1, True)
                If (r1 = False) Then Return False
            End If

            xwh = "quadalin.Stamms"
            xtb = "where ST_S2=-1 and not (ST_T1 is null or ST_T2 is null)"
            xcount = Get_Count(xwh, xtb, 0, r1)
            If (xcount > 0) Then
                xset = using1S("update # set ST_T1=null, ST_T2=null ", xwh)
                xset = xset & xtb
                r1 = SQL_ExecUpdateStatement(xwh, "", "", xset, 0, dummy, "", -1, True)
                If (r1 = False) Then Return False
            End If
        End If

        ' The new value is the current time as an integer from DateTimeToInteger, stored as text
        ' in I4 and committed.
        d = Now
        OBJECT_PWD = DateTimeToInteger(d)
        xex = CStr(OBJECT_PWD)
        r1 = Write_VarConfig("I4", xex, True)
        If (r1 = False) Then Return False

        x = LG(517) & vbNewLine
        x = x & AddHdLR(Ttiel)
        If PRO_TRSMODE_INTELLIGENT Then
            x = x & " <" & CStr(PRO_TRSCONFIG + 1) & ">"
            x = x & " <" & CStr(Get_MaxGroupIDs()) & "/" & CStr(Get_MaxSingleIDs()) & ">"
        End If
        x = x & vbNewLine & vbNewLine
        x = x & LG(1440) & Space(16)
        ' The counts are listed when something was cleared or a new value was requested. The
        ' blacklist count appears only in intelligent mode, where xcount0 is set.
        If (xcount0 > 0) Or (xcount > 0) Or CreateNewObjectPWD Then
            x = x & vbNewLine & vbNewLine
            If PRO_TRSMODE_INTELLIGENT Then
                xx = "Blacklist"
                x = x & Format2(LG(429), xx) & ": " & CStr(xcount0) & vbNewLine
            End If
            x = x & Format2(LG(428), LG(523)) & ": " & CStr(xcount) & vbNewLine & vbNewLine
            x = x & LG(1439)
            If ELSLINE_ONLINE2 Then
                x = x & vbNewLine & vbNewLine
                x = x & using1S(LG(788), AddHk("ELS4 LINE"))
            End If
        End If
        Call MsgBox1(x, MsgBoxStyle.Information, "")

        xtb = LG(517) & " " & AddHdLR(Ttiel)
        xx = UCase("o")
        r1 = Write_Journal(xx, xtb, "", LG(1440), bediener, 0, True)
        If (r1 = False) Then
            Return False
        End If

        ' Marks for programming the devices whose numbers the given select returns; the type list
        ' is used as it stands.
        If CreateNewObjectPWD Then
            xex = using2S("select DeviceNr from # where DeviceTyp in (#)", _
                          "quadalin.Devices", _
                          "'21','22','36','3F','41','49','4B','4D','4F'")
            r1 = Write_ProgFlag(0, xex, True)
            If (r1 = False) Then Return False
        End If
        '
        Return True
    End Function

    ''' <summary>
    ''' Checks a serial of four dash-separated fields against the license figures already read from
    ''' the database. xErr gets the step that failed, from 1 to 13, or -1 on a runtime error.
    ''' "0-0-0" is accepted as the demo serial. Field 1 holds the installation number with the
    ''' database version in its last four hex digits. Field 2 gives the digit layout, field 3 the
    ''' limits, and field 4 the options in hex followed by a two-character checksum. Only a full
    ''' match returns True.
    ''' </summary>
    Private Function Check_KSNr(ByVal ksNr As String, ByRef xErr As Integer) As Boolean
        Dim tmpKSNr As String
        Dim tmpCheck As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim i4 As Integer
        Dim i5 As Integer
        Dim x1 As String
        Dim xc As Integer
        Dim xFelder() As String
        ReDim xFelder(4)

        If (ksNr = "0-0-0") Then
            DEMO_VERSION = True
            xErr = 0
            Return True
        End If
        DEMO_VERSION = False
        xErr = 1
        On Error GoTo rek1
        i1 = 1
        ' Exactly three dashes are required: a fourth one fails at once, and fewer fail at the end
        ' of the text. The last field is the rest after the third dash.
        Do
            i2 = InStr(i1, ksNr, "-", CompareMethod.Text)
            If i2 = 0 Then
                If xc = 3 Then GoTo rek2
                Exit Function
            End If
            xc = xc + 1
            If xc = 4 Then Exit Function
            ' xFelder(4) zwingend kein Minus als Trennzeichen.
            ' muss sich also abzgl. 2 Bytes aus Verschlüsselungsausstiegs-Code errechnen lassen!
            xFelder(xc) = Mid(ksNr, i1, i2 - i1)
            i1 = i2 + 1
        Loop
rek2:   xFelder(4) = Mid(ksNr, i1)
        ' A single code is widened to a four-digit layout by Expand_KSNrFormat, while a field that
        ' is already a layout passes through.
        xFelder(2) = Expand_KSNrFormat(xFelder(2))

        xErr = 2 ' Anlagennummer - Format
        If Len(xFelder(1)) < 5 Then Exit Function
        xErr = 3 ' defaults 1 Format
        If Len(xFelder(2)) < 4 Then Exit Function
        xErr = 4 ' defaults 2-5 Format
        If Len(xFelder(3)) < 5 Then Exit Function
        xErr = 5 ' Optionen - Format
        If Len(xFelder(4)) < 4 Then Exit Function

        ' A six-character field 4 carries four hex option digits, and any other length two. The
        ' last two characters are always the checksum over fields 1 to 3 and the option digits,
        ' joined without dashes.
        If Len(xFelder(4)) = 6 Then
            i4 = 4           ' 3-stellig
        Else
            i4 = 2           ' 2-stellig
        End If
        xErr = 6 ' checksum
        tmpCheck = Right(xFelder(4), 2)
        x1 = xFelder(1)
        tmpKSNr = x1 & xFelder(2) & xFelder(3) & Left(xFelder(4), i4)
        If Add_Check(tmpKSNr) <> tmpCheck Then
            Exit Function
        End If
        '
        ' Auswertung des Gesamtstrings
        '
        i2 = Len(xFelder(1))
        ANLAGEN_NR = valHexStrI(Left(xFelder(1), i2 - 4))
        xErr = 7
        x1 = Right(xFelder(1), 4)
        i3 = valHexStrI(Left(x1, 2))
        i5 = valHexStrI(Right(x1, 2))
        DB_VERSION = CStr(i3) & "." & CStr(i5)
        ' Versions above 4.5 are refused, that is a major above 4, or 4 with a minor above 5.
        If (i3 > 4) Then
            Exit Function
        End If
        If (i3 = 4) Then
            If (i5 > 5) Then
                Exit Function
            End If
        End If
        ' The layout digits are read from the right, each giving how many characters to take from
        ' the right end of field 3. They give MAX_LESER, then MAX_MANDANT, MAX_USER and finally
        ' MAX_PERSON through ExpandRightTo0, and the consumed part is cut off after each step.
        ' Example: layout "3112" and field 3 "5001116" give 16 readers, 1 mandant, 1 user and
        ' "500" for the persons.
        i3 = 0
        For i1 = Len(xFelder(2)) To 1 Step -1
            i2 = valI(Mid(xFelder(2), i1, 1))
            x1 = Right(xFelder(3), i2)
            i3 = i3 + 1
            Select Case i3
                Case 1 'Leser
                    If valL(x1) <> MAX_LESER Then
                        xErr = 8
                        Exit Function
                    End If
                Case 2 ' Anzahl der Mandanten
                    If valL(x1) <> MAX_MANDANT Then
                        xErr = 9
                        Exit Function
                    End If
                Case 3 ' Anzahl der User
                    If valL(x1) <> MAX_USER Then
                        xErr = 10
                        Exit Function
                    End If
                Case 4 ' Geräte - Codes
                    If ExpandRightTo0(i2, x1) <> MAX_PERSON Then
                        xErr = 11
                        Exit Function
                    Else : GoTo rek3
                    End If
                Case Else
                    xErr = 12
                    Exit Function
            End Select
            xFelder(3) = Left(xFelder(3), Len(xFelder(3)) - i2)
        Next
' The option digits must equal OPTIONEN; rek3 is reached right after the person check.
rek3:   xErr = 13
        i2 = valHexStrI(Left(xFelder(4), i4))
        If (i2 = OPTIONEN) Then
            Check_KSNr = True
        End If
rek4:
        Exit Function
rek1:
        xErr = -1 ' unbekannter Fehler
        Resume rek4
    End Function

    ''' <summary>
    ''' Builds an eight-character text from nr with two places and ANLAGEN_NR with six, both made by
    ''' str0. If the two together exceed eight characters, an internal error is shown, xANr keeps
    ''' eight zeros and False is returned.
    ''' </summary>
    Public Function Build_AnlagenNrHex(ByVal nr As Byte, ByRef xANr As String) As Boolean
        xANr = StringS("0", 8)
        Dim ss1 As String
        Dim ss2 As String
        Dim i As Integer
        Dim j As Integer
        ss1 = str0(nr, 2)
        ss2 = str0(ANLAGEN_NR, 6)
        i = Len(ss1)
        j = Len(ss2)
        If (i + j) > 8 Then
            Call MsgBoxDbg(using2I("Internal error in Function: Build_AnlagenNrHex(#.#)", nr, ANLAGEN_NR), MsgBoxStyle.Critical, "")
        Else
            xANr = ss1 & ss2
            Build_AnlagenNrHex = True
        End If
    End Function

    ''' <summary>
    ''' Parses a serial with the same layout as Check_KSNr, but stores the parts in lic instead of
    ''' comparing them with the database. It accepts only database version 4.5, and limits of at
    ''' most 9999 readers, 200 mandants, 200 users and 32000 persons; on failure it sets xErr and
    ''' ErrDesc. "0-0-0" returns False with xErr 0. Field 1 and the layout digits are converted with
    ''' CInt and CShort, so invalid characters end in the error handler with xErr -1.
    ''' </summary>
    Public Function Split_KSNr(ByVal ksNr As String, ByRef xErr As Integer, ByRef ErrDesc As String) As Boolean
        Dim tmpKSNr As String
        Dim tmpCheck As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim i4 As Integer
        Dim i5 As Integer
        Dim i6 As Integer
        Dim wauthKS As String
        Dim xc As Integer
        Dim xFelder() As String
        Dim xxx As String
        Dim DbVersionOk As Boolean
        ReDim xFelder(4)
        ErrDesc = ""
        If (ksNr = "0-0-0") Then
            xErr = 0
            Exit Function
        End If
        xErr = 1
        On Error GoTo rek1
        i1 = 1
        Do
            i2 = InStr(i1, ksNr, "-", CompareMethod.Text)
            If i2 = 0 Then
                If xc = 3 Then GoTo rek2
                Exit Function
            End If
            xc = xc + 1
            If xc = 4 Then Exit Function
            ' xFelder(4) zwingend kein Minus als Trennzeichen.
            ' muss sich also abzgl. 2 Bytes aus Verschlüsselungsausstiegs-Code errechnen lassen!
            xFelder(xc) = Mid(ksNr, i1, i2 - i1)
            i1 = i2 + 1
        Loop
rek2:   xFelder(4) = Mid(ksNr, i1)
        xFelder(2) = Expand_KSNrFormat(xFelder(2))

        xErr = 2 ' Anlagennummer - Format
        If Len(xFelder(1)) < 5 Then Exit Function
        xErr = 3 ' defaults 1 Format
        If Len(xFelder(2)) < 4 Then Exit Function
        xErr = 4 ' defaults 2-5 Format
        If Len(xFelder(3)) < 5 Then Exit Function
        xErr = 5 ' Optionen - Format
        If Len(xFelder(4)) < 4 Then Exit Function

        If Len(xFelder(4)) = 6 Then
            i4 = 4           ' 3-stellig
        Else
            i4 = 2           ' 2-stellig
        End If
        xErr = 6 ' checksum
        tmpCheck = Right(xFelder(4), 2)
        wauthKS = xFelder(1)
        tmpKSNr = wauthKS & xFelder(2) & xFelder(3) & Left(xFelder(4), i4)
        If Add_Check(tmpKSNr) <> tmpCheck Then
            Exit Function
        End If
        '
        ' Auswertung des Gesamtstrings
        '
        i2 = Len(wauthKS)
        lic.xANLAGEN_NR = CInt("&H" & Left(wauthKS, i2 - 4))
        xErr = 7
        ErrDesc = LG(207)
        xxx = Right(wauthKS, 4)
        i5 = valHexStrB(Left(xxx, 2))
        i6 = valHexStrB(Right(xxx, 2))
        lic.xDB_VERSION = CStr(i5) & "." & CStr(i6)
        DbVersionOk = (i5 = 4) And (i6 = 5)
        If (DbVersionOk = False) Then
            Exit Function
        End If
        ErrDesc = "Overflow"
        i3 = 0
        For i1 = Len(xFelder(2)) To 1 Step -1
            i2 = CShort(Mid(xFelder(2), i1, 1))   ' imer 1, 2 oder 3 !!
            '
            xxx = Right(xFelder(3), i2)
            i3 = i3 + 1
            Select Case i3
                Case 1 'Leser
                    i5 = valI(xxx)
                    If i5 > 9999 Then
                        xErr = 8
                        Exit Function
                    End If
                    lic.xMAX_LESER = i5
                Case 2 ' Anzahl der Mandanten
                    i5 = valI(xxx)
                    If i5 > 200 Then
                        xErr = 9
                        Exit Function
                    End If
                    lic.xMAX_MANDANT = i5
                Case 3 ' Anzahl der User
                    i5 = valI(xxx)
                    If i5 > 200 Then
                        xErr = 10
                        Exit Function
                    End If
                    lic.xMAX_USER = i5
                Case 4 ' Geräte - Codes
                    i5 = ExpandRightTo0(i2, xxx)
                    If i5 > 32000 Then
                        xErr = 11
                        Exit Function
                    End If
                    lic.xMAX_PERSON = i5
                    GoTo rek3
                Case Else
                    xErr = 12
                    Exit Function
            End Select
            '
            xFelder(3) = Left(xFelder(3), Len(xFelder(3)) - i2)
        Next
rek3:
        lic.xOPTIONEN = valHexStrI(Left(xFelder(4), i4))
        Split_KSNr = True
rek4:
        Exit Function
rek1:
        xErr = -1 ' unbekannter Fehler
        Resume rek4
    End Function


    ''' <summary>
    ''' Writes the figures in lic into quadalin.ELS_Config with an update that has no where clause,
    ''' so every row changes, and stamps the creation time and creator. Single quotes are doubled in
    ''' the serial and the login name. The change is committed directly, and the function returns
    ''' False when the statement fails.
    ''' </summary>
    Public Function DoSoftwareUpgrade() As Boolean
        Dim X As String
        Dim dbsql As String
        Dim dummy As Boolean
        X = "Kunden_SerienNr=" & "'" & Replace(lic.xKUNDEN_SERIENNR, "'", "''") & "', "
        X = X & "Kunden_Name=" & "'" & lic.xKUNDEN_NAME & "', "
        X = X & "Max_Personen=" & CStr(lic.xMAX_PERSON) & ", "
        X = X & "Max_User=" & CStr(lic.xMAX_USER) & ", "
        X = X & "Max_Mandanten=" & CStr(lic.xMAX_MANDANT) & ", "
        X = X & "Max_Geraete=" & CStr(lic.xMAX_LESER) & ", "
        X = X & "Optionen=" & CStr(lic.xOPTIONEN) & ", "
        X = X & "Erstellt_am=now(*), "
        X = X & "Erstellt_von=" & "'" & Replace(bediener, "'", "''") & "'"
        dbsql = "quadalin.ELS_Config"
        dbsql = using2S("update # set #", dbsql, X)
        X = LG(493)
        dummy = SQL_ExecUpdateStatement(LG(494), "", X, dbsql, 0, Nothing, bediener, 0, True)
        If dummy = False Then
            Exit Function
        End If
        DoSoftwareUpgrade = True
    End Function


    ''' <summary>
    ''' Widens a one-character layout code to the four layout digits used by Check_KSNr and
    ''' Split_KSNr. Any other text is returned unchanged, so a full layout can also be given.
    ''' </summary>
    Public Function Expand_KSNrFormat(ByVal fm1 As String) As String
        Select Case fm1
            Case "0" : Expand_KSNrFormat = "3111"
            Case "1" : Expand_KSNrFormat = "3112"
            Case "2" : Expand_KSNrFormat = "3113"
            Case "3" : Expand_KSNrFormat = "3211"
            Case "4" : Expand_KSNrFormat = "3212"
            Case "5" : Expand_KSNrFormat = "3213"
            Case "6" : Expand_KSNrFormat = "4112"
            Case "7" : Expand_KSNrFormat = "4113"
            Case "8" : Expand_KSNrFormat = "4212"
            Case "9" : Expand_KSNrFormat = "4213"
            Case "A" : Expand_KSNrFormat = "4214"
            Case "B" : Expand_KSNrFormat = "5213"
            Case "C" : Expand_KSNrFormat = "5214"
            Case "D" : Expand_KSNrFormat = "4223"
            Case "E" : Expand_KSNrFormat = "5224"
            Case "F" : Expand_KSNrFormat = "5234"
            Case "G" : Expand_KSNrFormat = "3223"
            Case Else : Expand_KSNrFormat = fm1
        End Select
    End Function


    ''' <summary>
    ''' Checksum over the character codes: their sum modulo 256, as two hex digits. Example: "AB" is
    ''' 65 + 66 = 131, giving "83".
    ''' </summary>
    Public Function Add_Check(ByVal s As String) As String
        Dim i As Integer
        Dim bval As Integer
        For i = 1 To Len(s)
            bval = bval + Asc(Mid(s, i, 1))
        Next
        bval = bval Mod 256
        Add_Check = hex0(bval, 2)
    End Function


    ''' <summary>
    ''' Gives the number in sx for a field of xLen digits. When sx is exactly xLen long it is read
    ''' as is. When it is shorter, its last digit (1 to 4) is the number of zeros that replace it,
    ''' and the result must then be xLen long. Example: xLen 4 with "53" gives "5000", that is 5000,
    ''' while "52" gives only three digits and returns 0. A longer sx, or any other last character,
    ''' also returns 0.
    ''' </summary>
    Public Function ExpandRightTo0(ByVal xLen As Integer, ByVal sx As String) As Integer
        Dim ch As String
        Dim sy As String
        Dim i1 As Integer
        i1 = Len(sx)
        If xLen < i1 Then Exit Function
        If xLen = i1 Then
            ExpandRightTo0 = valI(sx)
            Exit Function
        End If
        ch = Right(sx, 1)
        Select Case ch
            Case "1", "2", "3", "4"
                i1 = Len(sx) - 1
                sy = Left(sx, i1) & StringS("0", valI(ch))
                i1 = Len(sy)
                If i1 = xLen Then
                    ExpandRightTo0 = valI(sy)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Integer text as eight hex digits via hex0.
    ''' </summary>
    Public Function IntStringToHex8(ByVal s As String) As String
        Dim ax As Integer
        ax = valI(s)
        IntStringToHex8 = hex0(ax, 8)
    End Function

    ''' <summary>
    ''' Integer text as four hex digits with the two bytes swapped, low byte first: "4660" is hex
    ''' 1234 and gives "3412".
    ''' </summary>
    Public Function IntStringToHexLoHi(ByVal s As String) As String
        Dim s1 As String
        Dim ax As Integer
        ax = valI(s)
        s1 = hex0(ax, 4)
        IntStringToHexLoHi = Mid(s1, 3, 2) & Mid(s1, 1, 2)
    End Function

    ''' <summary>
    ''' Byte text as two hex digits via hex0.
    ''' </summary>
    Public Function ByteStringToHex(ByVal s As String) As String
        Dim y As Integer
        y = valB(s)
        ByteStringToHex = hex0(y, 2)
    End Function

    ''' <summary>
    ''' Turns pairs of hex digits into characters, so "4142" gives "AB". An odd length is returned
    ''' unchanged, and "" stays "".
    ''' </summary>
    Public Function Hex2StringToString(ByVal h2 As String) As String
        Dim i As Integer
        Dim j As Integer
        Dim xcval As String
        Dim cval As Byte
        Dim s As String
        s = ""
        i = Len(h2)
        If i = 0 Then
            Hex2StringToString = ""
            Exit Function
        End If
        If ((i Mod 2) = 1) Then
            Hex2StringToString = h2
            Exit Function
        End If
        For j = 1 To i Step 2
            xcval = Mid(h2, j, 2)
            cval = valHexStrB(xcval)
            s = s & Chr(cval)
        Next
        Hex2StringToString = s
    End Function


    ''' <summary>
    ''' Prepares xwhere for the next condition: "" becomes "where ", and anything else gets " and "
    ''' appended, so "where a=1" becomes "where a=1 and ".
    ''' </summary>
    Public Sub WhereOrAnd(ByRef xwhere As String)
        If xwhere = "" Then
            xwhere = "where "
        Else
            xwhere = xwhere & " and "
        End If
    End Sub


    ''' <summary>
    ''' Left-pads with zeros to stellen after trimming, so ("42", 5) gives "00042". A text already
    ''' stellen long or longer is returned untouched, spaces included.
    ''' </summary>
    Public Function str0S(ByVal s As String, ByVal stellen As Integer) As String
        If Len(s) >= stellen Then
            str0S = s
        Else
            str0S = Right(StringS("0", stellen) & Trim(s), stellen)
        End If
    End Function

    ''' <summary>
    ''' Joins with ", ", except after a text ending in " : ", where s2 follows directly. An empty s1
    ''' returns s2 alone.
    ''' </summary>
    Public Function AddByComma(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByComma = s2
        Else
            If Right(s1, 3) = " : " Then
                AddByComma = s1 & s2
            Else
                AddByComma = s1 & ", " & s2
            End If
        End If
    End Function

    ''' <summary>
    ''' Same without the " : " rule, and with a bare comma.
    ''' </summary>
    Public Function AddByComma1(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByComma1 = s2
        Else
            AddByComma1 = s1 & "," & s2
        End If
    End Function


    ''' <summary>
    ''' Selects the whole text of the box, and skips the update when the selection length already
    ''' equals the text length.
    ''' </summary>
    Public Sub SetSelTxt(ByVal t As ctrl_txt)
        Dim l As Integer
        l = Len(t.Text)
        If l = t.SelLength Then
            Exit Sub
        End If
        t.SelStart = 0
        t.SelLength = l
    End Sub

    ''' <summary>
    ''' Four-character binary text of 0 to 15, most significant bit first; other values give
    ''' "&lt;??&gt;".
    ''' </summary>
    Public Function bin4(ByVal x As Integer) As String
        Select Case x
            Case 0 : bin4 = "0000"
            Case 1 : bin4 = "0001"
            Case 2 : bin4 = "0010"
            Case 3 : bin4 = "0011"
            Case 4 : bin4 = "0100"
            Case 5 : bin4 = "0101"
            Case 6 : bin4 = "0110"
            Case 7 : bin4 = "0111"
            Case 8 : bin4 = "1000"
            Case 9 : bin4 = "1001"
            Case 10 : bin4 = "1010"
            Case 11 : bin4 = "1011"
            Case 12 : bin4 = "1100"
            Case 13 : bin4 = "1101"
            Case 14 : bin4 = "1110"
            Case 15 : bin4 = "1111"
            Case Else : bin4 = "<??>"
        End Select
    End Function

    ''' <summary>
    ''' The table gives the bits of x inverted and in reverse order, lowest bit first, so 1 gives
    ''' "0111". Only the first two characters are kept and "xx" is appended, so 1 returns "01xx".
    ''' </summary>
    Public Function bin4revers(ByVal x As Integer) As String
        Dim t As String
        Select Case x
            Case 0 : t = "1111"
            Case 1 : t = "0111"
            Case 2 : t = "1011"
            Case 3 : t = "0011"
            Case 4 : t = "1101"
            Case 5 : t = "0101"
            Case 6 : t = "1001"
            Case 7 : t = "0001"
            Case 8 : t = "1110"
            Case 9 : t = "0110"
            Case 10 : t = "1010"
            Case 11 : t = "0010"
            Case 12 : t = "1100"
            Case 13 : t = "0100"
            Case 14 : t = "1000"
            Case 15 : t = "0000"
            Case Else
                bin4revers = "<??>"
                Exit Function
        End Select
        bin4revers = Mid(t, 1, 2) & "xx"
    End Function


    ''' <summary>
    ''' Keeps the selection of a list view across a refill, in three calls that share static state.
    ''' Step 1, before refilling, records the name to reselect. Step 2, for each item added,
    ''' remembers the index of the first item with that name. Step 3 afterwards focuses that item
    ''' and centres it. Step 1 can set IsRefresh False, which makes the later steps do nothing, and
    ''' only one list can be refreshed at a time.
    ''' </summary>
    Public Sub Handle_Refresh_lv2(ByVal xStep As Integer, ByVal lv2 As ctrl_lv, ByVal ItmLv2 As ListViewItem, ByRef IsRefresh As Boolean)
        Static SelIndex As Integer
        Static SelFound As Boolean
        Static SelName As String
        Dim itm As ListViewItem
        '
        If IsRefresh = False Then
            Exit Sub
        End If
        Select Case xStep
            Case 1
                SelName = ""
                SelIndex = -1
                SelFound = False
                ' From a filled list the selected item is taken; with nothing selected but a sort
                ' key set, the refresh handling is switched off. An empty list falls back to
                ' SelectedKey, where "" switches it off and "multiselect" uses
                ' SelectedKeyMultiSel.
                If lv2.Count > 0 Then
                    itm = Nothing
                    If lv2.SelectCount > 0 Then
                        itm = lv2.SelectedItem
                    ElseIf lv2.SortKey >= 0 Then
                        IsRefresh = False
                    End If
                    If Not (itm Is Nothing) Then
                        SelName = itm.Name
                        itm = Nothing
                    End If
                Else
                    Select Case SelectedKey
                        Case ""
                            IsRefresh = False
                        Case "multiselect"
                            If SelectedKeyMultiSel <> "" Then
                                SelName = SelectedKeyMultiSel
                            Else
                                IsRefresh = False
                            End If
                        Case Else
                            SelName = SelectedKey
                    End Select
                End If
            Case 2
                If SelFound = False Then
                    SelFound = (ItmLv2.Name = SelName)
                    If SelFound Then
                        SelIndex = ItmLv2.Index
                    End If
                End If
            Case 3
                ' Errors here are passed over, for example an index no longer present in the list.
                If SelIndex >= 0 Then
                    If SelFound Then
                        On Error Resume Next
                        If Not lv2.ListItems(SelIndex).Selected Then
                            lv2.ListItems(SelIndex).Focused = True
                        End If
                        CenterListItemIndex(lv2, SelIndex)
                        On Error GoTo 0
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Fits s into exactly w characters: shorter text is padded with spaces, and longer text is cut
    ''' and marked with dots. Example: ("Hallo Welt", 6) gives "Hal...", ("ab", 4) gives "ab  ", and
    ''' a width of 2 keeps one character plus ".".
    ''' </summary>
    Public Function fmStrL(ByVal s As String, ByVal w As Integer) As String
        Dim l As Integer
        l = Len(s)
        If l = w Then
            fmStrL = s
        ElseIf l > w Then
            Select Case w
                Case 0 : fmStrL = ""
                Case 1 : fmStrL = Mid(s, 1, 1)
                Case 2 : fmStrL = Mid(s, 1, 1) & "."
                Case 3 : fmStrL = Mid(s, 1, 2) & "."
                Case 4 : fmStrL = Mid(s, 1, 2) & ".."
                Case Else : fmStrL = Mid(s, 1, w - 3) & "..."
            End Select
        Else
            fmStrL = Left(s & Space(w), w)
        End If
    End Function

    ''' <summary>
    ''' Replaces each space with Chr(160), the non-breaking space, so the text is not wrapped or
    ''' trimmed at those places.
    ''' </summary>
    Public Function fmStr160(ByVal s As String) As String
        Dim i As Integer
        Dim x As String
        x = s
        For i = 1 To Len(s)
            If Mid(s, i, 1) = " " Then
                Mid(x, i, 1) = Chr(160)
            End If
        Next
        fmStr160 = x
    End Function


    ''' <summary>
    ''' Joins the two parts as "na, vn"; a blank vn leaves na alone.
    ''' </summary>
    Public Function NameVorname(ByVal na As String, ByVal vn As String) As String
        If Trim(vn) <> "" Then
            NameVorname = na & ", " & vn
        Else
            NameVorname = na
        End If
    End Function

    ''' <summary>
    ''' Joins with a line break; an empty s1 returns s2 alone.
    ''' </summary>
    Public Function AddByVbCrLf(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByVbCrLf = s2
        Else
            AddByVbCrLf = s1 & vbNewLine & s2
        End If
    End Function

    ''' <summary>
    ''' Selects the first item whose text equals s exactly. When none matches, DefaultIndex is used
    ''' if it lies within the list. An empty s leaves nothing selected and ignores DefaultIndex.
    ''' </summary>
    Public Sub Select_cb(ByVal cb As ctrl_cb, ByVal s As String, Optional ByVal DefaultIndex As Integer = -1)
        Dim i As Integer
        cb.SelectedIndex = -1
        If (s = "") Then Exit Sub
        For i = 0 To (cb.Items.Count - 1)
            If GetItemString(cb, i) = s Then
                cb.SelectedIndex = i
                Exit Sub
            End If
        Next
        '
        If (DefaultIndex >= 0) And (DefaultIndex < cb.Items.Count) Then
            cb.SelectedIndex = DefaultIndex
        End If

    End Sub

    ''' <summary>
    ''' Text of the selected item, or "" when nothing is selected.
    ''' </summary>
    Public Function Selected_cb(ByVal cb As ctrl_cb) As String
        If (cb.SelectedIndex = -1) Then
            Selected_cb = ""
            Exit Function
        End If
        Selected_cb = GetItemString(cb, cb.SelectedIndex)
    End Function


    ''' <summary>
    ''' UBound of ar, or -1 when the array was never dimensioned and UBound raises an error.
    ''' </summary>
    Public Function UBoundS(ByRef ar() As String) As Integer
        Dim xax As Integer
        On Error GoTo rek1
        xax = UBound(ar)
rek2:   UBoundS = xax
        Exit Function
rek1:   xax = -1
        Resume rek2
    End Function

    ''' <summary>
    ''' Converts s with CShort and uses DefaultValue on failure. The result, default included, is
    ''' clamped to MinValue..MaxValue unless both are 0. Example: ("9", 5, 0, 5) gives 5, ("x", 5,
    ''' 0, 0) gives 5, and ("3", 5, 0, 0) gives 3.
    ''' </summary>
    Public Function StringToInt16(ByVal s As String, ByVal DefaultValue As Short, ByVal MinValue As Short, ByVal MaxValue As Short) As Short
        Dim x As Short
        On Error GoTo rek1
        x = CShort(s)
rek2:
        If (MinValue = 0) And (MaxValue = 0) Then
            StringToInt16 = x
        Else
            StringToInt16 = MinI16(MaxI16(x, MinValue), MaxValue)
        End If
        Exit Function
rek1:   x = DefaultValue
        Resume rek2
    End Function


    ''' <summary>
    ''' Integer version of StringToInt16 with the same rules; MainInit reads DoorContactMFS through
    ''' it.
    ''' </summary>
    Public Function StringToInt(ByVal s As String, ByVal DefaultValue As Integer, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Integer
        Dim x As Integer
        On Error GoTo rek1
        x = CInt(s)
rek2:
        If (MinValue = 0) And (MaxValue = 0) Then
            StringToInt = x
        Else
            StringToInt = MinI(MaxI(x, MinValue), MaxValue)
        End If
        Exit Function
rek1:   x = DefaultValue
        Resume rek2
    End Function

    ''' <summary>
    ''' Converts characters 128 to 255 with the ansiX table from InitOemAndAnsi; other characters
    ''' and an empty text pass unchanged.
    ''' </summary>
    Public Function WinToOem(ByVal win1 As String) As String
        Dim s As String
        If win1 = "" Then
            WinToOem = ""
            Exit Function
        End If
        s = win1
        AnsiToOemBuff(s, s, Len(s))
        WinToOem = s
    End Function


    ''' <summary>
    ''' Loads the two translation tables from OEMANSI.DAT in AppDir and returns the path in dd. A
    ''' first plain open turns a missing or unreadable file into its error number in ret. The file
    ''' must then be exactly 256 bytes long, else ret is -1. Bytes 1 to 128 fill oemX(128..255), and
    ''' bytes 129 to 256 fill ansiX(128..255). The function returns True only after both are loaded.
    ''' </summary>
    Public Function InitOemAndAnsi(ByRef dd As String, ByRef ret As Integer) As Boolean
        dd = AppDir & "OEMANSI.DAT"
        Dim fNr As Integer
        Dim t As Boolean
        Dim i As Integer
        Dim b As Byte
        fNr = FreeFile()
        On Error Resume Next
        FileOpen(fNr, dd, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ret = Err().Number
        On Error GoTo 0
        If ret <> 0 Then
            Exit Function
        End If
        FileClose(fNr)
        '
        fNr = FreeFile()
        FileOpen(fNr, dd, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, 1)
        If LOF(fNr) <> 256 Then
            FileClose(fNr)
            ret = -1
            Exit Function
        End If
        For i = 1 To 128
            FileGet(fNr, b, i)
            oemX(i + 127) = b
        Next i
        For i = 128 To 255
            FileGet(fNr, b, i + 1)
            ansiX(i) = b
        Next i
        FileClose(fNr)
        InitOemAndAnsi = True
    End Function

    ''' <summary>
    ''' Translates in place: OemStr must be at least AnsiLen characters long, and only characters
    ''' 128 to 255 are replaced.
    ''' </summary>
    Public Sub AnsiToOemBuff(ByVal AnsiStr As String, ByRef OemStr As String, ByVal AnsiLen As Integer)
        Dim ltr As Integer
        Dim i As Integer

        For i = 1 To AnsiLen
            ltr = Asc(Mid(AnsiStr, i, 1))
            If ltr > 127 And ltr < 256 Then
                Mid(OemStr, i, 1) = Chr(ansiX(ltr))
            End If
        Next

    End Sub

    'space-first !!
    Public Function strSpace(ByVal x As Integer, ByVal stellen As Integer) As String
        ' Right-aligns the number in stellen characters with leading spaces, so (42, 5) gives "
        ' 42"; a longer number is returned whole.
        Dim S As String
        S = CStr(x)
        If Len(S) >= stellen Then
            strSpace = S
        Else
            strSpace = Right(StringS(" ", stellen) & S, stellen)
        End If
    End Function

    'space-first !!
    Public Function strSpaceS(ByVal s As String, ByVal stellen As Integer) As String
        ' Same for text, trimmed first. A stellen below 1, or a text at least stellen long,
        ' returns s untouched.
        If ((Len(s) >= stellen) Or (stellen < 1)) Then
            strSpaceS = s
        Else
            strSpaceS = Right(StringS(" ", stellen) & Trim(s), stellen)
        End If
    End Function

    ''' <summary>
    ''' Builds "&lt;weekday&gt; dd.MM.yyyy hh:mm:ss" from DateString, which is month-day-year, and
    ''' TimeString. A leading zero of day and hour is shown as a space, so day "05" appears as " 5".
    ''' wTag is indexed from 0 for Monday.
    ''' </summary>
    Public Function Get_Wt_DateTime() As String
        Dim wtt As Integer
        Dim wds As String
        Dim tms As String
        Dim comb As String
        wtt = Weekday(Now, FirstDayOfWeek.Monday) - 1
        wds = DateString
        tms = TimeString
        If Mid(wds, 4, 1) = "0" Then Mid(wds, 4, 1) = " "
        If Mid(tms, 1, 1) = "0" Then Mid(tms, 1, 1) = " "
        comb = wTag(wtt) & " " & Mid(wds, 4, 2) & "." & Mid(wds, 1, 2) & "." & Mid(wds, 7, 4) & " " & tms
        Get_Wt_DateTime = comb
    End Function

    ''' <summary>
    ''' Copies the loaded image into a new Bitmap and disposes the original, so the file that
    ''' Image.FromFile holds open is released. A missing file shows LG(716). Load errors are passed
    ''' over and leave the picture box as it was.
    ''' </summary>
    Public Sub Load_Bitmap(ByVal filename As String, ByVal img As PictureBox)
        If FileExists(filename, False) = False Then
            Call MsgBoxDbg(using1S(LG(716), filename), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If
        On Error Resume Next
        Dim t1 As Bitmap
        t1 = CType(Global.System.Drawing.Image.FromFile(filename), Bitmap)
        img.Image = New Bitmap(CType(t1, Image))
        If Not (t1 Is Nothing) Then t1.Dispose()
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Looks for the database tools. Of the environment variables ASANY6 to ASANY9, or only
    ''' ASANY&lt;nr&gt;, the first whose win32 folder holds both dbbackup.exe and dbstop.exe becomes
    ''' SybaseWin32Dir; otherwise SybaseWin32Dir stays "".
    ''' </summary>
    Public Sub Check_Sybase6789Win32Dir(ByVal nr As Integer)
        Dim xname As String
        Dim dirname As String
        Dim fexists As String
        Dim i As Integer
        Dim smin As Integer
        Dim smax As Integer
        SybaseWin32Dir = ""
        If nr = 0 Then
            smin = 6
            smax = 9
        Else
            smin = nr
            smax = nr
        End If
        '
        Dim Vv As String

        For i = smin To smax
            xname = using1I("ASANY#", i)
            Vv = Environ(xname)
            If Vv <> "" Then
                ' C:\Programme\Sybase 8\Sybase\ASANY60
                dirname = (Vv) & "\win32\"
                fexists = dirname & "dbbackup.exe"
                If FileExists(fexists, False) Then
                    fexists = dirname & "dbstop.exe"
                    If FileExists(fexists, False) Then
                        SybaseWin32Dir = dirname
                        Exit Sub
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same search for SQLANY10 to SQLANY12, or only SQLANY&lt;nr&gt;. It uses the win32 folder for
    ''' 10 and Bin32 for the others, and records the number in SQLANY1X. Only for nr 12 with no
    ''' environment variable is a bundled copy used: the IDE path, else SQLAnywhere12 from els4.ini
    ''' if that folder exists, else AppDir\sqlany12. That choice is written back quoted and
    ''' SQLANY1201_OEM is set, which on success also runs CheckOrInsertSQLANY1201.
    ''' </summary>
    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
        Dim xname As String
        Dim dirname As String
        Dim fexists As String
        Dim i As Integer
        Dim smin As Integer
        Dim smax As Integer
        Dim ret As Boolean
        SybaseWin32Dir = ""
        SQLANY1201_OEM = False
        If nr = 0 Then
            smin = 10
            smax = 12
        Else
            smin = nr
            smax = nr
        End If
        '
        Dim Vv As String
        Dim di As System.IO.DirectoryInfo
        Dim OemDirName As String

        For i = smin To smax
            xname = using1I("SQLANY#", i)
            Vv = Environ(xname)
            If Vv Is Nothing Then
                Vv = ""
            End If
            If Vv = "" Then
                If nr = 12 Then
                    If IDE_ACTIVE Then
                        Vv = "D:\VB-NET2\sqlany12"
                    Else
                        Vv = SearchIniString(ELS4_Inifile, "Settings", "SQLAnywhere12", "")
                        If Vv = "" Then
                            Vv = AppDir & "sqlany12"
                        Else
                            di = New IO.DirectoryInfo(Vv)
                            If Not (di.Exists) Then
                                Vv = AppDir & "sqlany12"
                            End If
                        End If
                    End If
                    WriteIniStringIfNotEqual(ELS4_Inifile, "Settings", "SQLAnywhere12", AddChr34(Vv))
                    SQLANY1201_OEM = True
                End If
            End If
            If (Vv <> "") Then
                '  C:\Programme\SQLANY11
                ' oder C:\Programme\Sybase 8\Sybase\ASANY60
                If (i = 10) Then
                    dirname = (Vv) & "\win32\"
                Else
                    dirname = (Vv) & "\Bin32\"
                End If
                fexists = dirname & "dbbackup.exe"
                If FileExists(fexists, False) Then
                    fexists = dirname & "dbstop.exe"
                    If FileExists(fexists, False) Then
                        SybaseWin32Dir = dirname
                        SQLANY1X = i
                        If SQLANY1201_OEM Then
                            OemDirName = DB_SERV & "-els4"
                            CheckOrInsertSQLANY1201(OemDirName, _
                                                    DB_SERV, _
                                                    "els4", ret)
                        End If
                        Exit Sub
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the database service and starts it if needed, reporting in DbServiceStatus. The status
    ''' is 4 when the lookup returned 4 and nothing was started, and 2 after a successful start. It
    ''' is 0 when no service is used, and also after a failed start, which shows a message.
    ''' DisableService=1 in els4.ini, or a non-NT platform, skips all of it. The default service
    ''' name falls back to a second name, which is then saved in the ini file. In backup mode a
    ''' start is tried only when TaskbarExists is True.
    ''' </summary>
    Public Sub Check_ASANYservice(ByRef DbServiceStatus As Integer)
        Dim ret As Integer
        Dim retErr As Integer
        Dim retErr2 As Integer
        Dim xmsg As String
        Dim isRunning As Boolean
        Dim xNoStart As String
        ASANYServiceFound = False
        DbServiceStatus = 0
        xNoStart = SearchIniString(ELS4_Inifile, "Settings", _
                                            "DisableService", "0")
        If xNoStart = "1" Then
            Exit Sub
        End If
        If Not (IsWinNT()) Then
            Exit Sub
        End If
        ASANYServiceName = SearchIniString(ELS4_Inifile, "Settings", _
                                            "ServiceName", "ASANYs_els4dbsvc")
        ret = SP_FindInstalledService(ASANYServiceName, retErr)
        If (ret = 0) Then
            If (ASANYServiceName = "ASANYs_els4dbsvc") Then
                ASANYServiceName = "SQLANYs_els4dbsvc"
                ret = SP_FindInstalledService(ASANYServiceName, retErr)
                If (ret <> 0) Then
                    WriteIniString(ELS4_Inifile, "Settings", "ServiceName", "SQLANYs_els4dbsvc")
                End If
            End If
        End If
        If ret <> 0 Then
            ASANYServiceFound = True
            If AUTO_DB_BACKUP Then
                isRunning = TaskbarExists()
            Else
                isRunning = True
            End If
            If isRunning Then
                If (ret = 4) Then
                    DbServiceStatus = 4
                Else
                    ret = StartInstalledService(ASANYServiceName, retErr2)
                    If ret <> 0 Then
                        DbServiceStatus = 2
                    Else
                        xmsg = "Start Service: " & Chr(34) & _
                                    ASANYServiceName & Chr(34) & vbNewLine
                        xmsg = xmsg & Get_ApiErrMsg(retErr2)
                        Call MsgBoxDbg(xmsg, MsgBoxStyle.Exclamation, "")
                    End If
                End If
            End If
        End If
    End Sub


    Public Sub DisplayDebug(ByVal s As String)
    End Sub

    ''' <summary>
    ''' True on Windows NT-family platforms, read from Environment.OSVersion.
    ''' </summary>
    Friend Function IsWinNT() As Boolean
        Dim tt As PlatformID
        tt = System.Environment.OSVersion.Platform
        IsWinNT = (tt = PlatformID.Win32NT)
    End Function

    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' A form icon made from the bitmap. It is a copy, so the native icon that GetHicon makes is
    ''' freed at once; only Windows has DestroyIcon in user32, elsewhere the call would throw.
    ''' </summary>
    Friend Function IconOfBitmap(ByVal bmp As Bitmap) As System.Drawing.Icon
        Dim hIcon As IntPtr = bmp.GetHicon
        IconOfBitmap = CType(System.Drawing.Icon.FromHandle(hIcon).Clone(), System.Drawing.Icon)
        If IsWinNT() Then DestroyIcon(hIcon)
    End Function

    ''' <summary>
    ''' Checks the Administrators role of the current Windows identity; if that check raises an
    ''' error, the error is shown and True is returned.
    ''' </summary>
    Private Function IsUserAnAdmin() As Boolean
        Dim identity As System.Security.Principal.WindowsIdentity
        Dim principal As System.Security.Principal.WindowsPrincipal
        On Error GoTo excerr
        identity = System.Security.Principal.WindowsIdentity.GetCurrent()
        principal = New System.Security.Principal.WindowsPrincipal(identity)
        IsUserAnAdmin = principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
        principal = Nothing
        identity = Nothing
        Exit Function
excerr:
        Display_ErrMsg(Err(), "ELS_4", "IsUserAnAdmin", "", False)
        IsUserAnAdmin = True
    End Function


    ''' <summary>
    ''' Prepares the process and returns True when the program may start normally. It parses the
    ''' command line, sets the working directory and language, and loads LG. Then it either runs an
    ''' automatic database backup and returns False, or checks for a running instance, shows the
    ''' splash form, fills the global names, loads the translation tables and ini settings, and
    ''' starts the database. Every failure after the splash appears returns False through Rek1.
    ''' </summary>
    Public Function MainInit(Optional ByVal xpara As String = "") As Boolean
        Dim i, j As Integer
        Dim t As Boolean
        Dim c As Boolean
        Dim xb As Boolean
        Dim wnd As Integer
        Dim xmsg As String
        Dim xval As String, xv As String
        Dim xch As String
        Dim xLG_SET As FixedLengthString
        Dim obackup As String
        Dim passwd As String
        Dim sInfoPath As String
        Dim zz As String
        Dim DbBackupUser As String

        obackup = ""
        passwd = ""
        '
        xLG_SET = New FixedLengthString(2)

        Dim DbServiceStatus As Integer

        AppTitle = "DOM ELS4"
        ELS4_INFO = "ELS4 -" & Chr(160)

        ' Switches are searched as " /NAME " in the uppercased command line plus xpara. The text
        ' is padded with a space at each end, so the first and last switch match too.
        sInfoPath = Command()
        If sInfoPath = "" Then
            sInfoPath = " " & UCase(xpara) & " "
        Else
            sInfoPath = " " & UCase(sInfoPath & " " & xpara) & " "
        End If

        DO_DEBUGMODE = False


        ' Stoppen der Datenbank nach Backupausführung
        ' -------------------------------------------

        i = InStr(sInfoPath, " /DBBACKUP ")
        ' /DBBACKUP is followed by two quoted texts, the password and the backup target. c tracks
        ' whether the scan is inside quotes, and xb whether the first text is done. Example:
        ' /DBBACKUP "pw" "d:\bak" gives passwd "PW" and obackup "D:\BAK", since the whole line was
        ' uppercased. An empty first pair of quotes ends the scan with no password.
        If i > 0 Then
            i = i + 9
            Do
                xch = Mid(sInfoPath, i, 1)
                If xch = "" Then Exit Do
                If (xch = """") Then
                    c = Not (c)
                    If (c = False) Then
                        If (passwd = "") Or (xb) Then Exit Do
                        xb = True
                    End If
                    i = i + 1
                Else
                    If (c) Then
                        If (xb) Then
                            obackup = obackup & Mid(sInfoPath, i, 1)
                        Else
                            passwd = passwd & Mid(sInfoPath, i, 1)
                        End If
                    End If
                    i = i + 1
                End If
            Loop
            AUTO_DB_BACKUP = (passwd <> "") And (Trim(obackup) <> "")
        End If


        PRINT_LV.PrinterDeviceName = PRINT_LV.Get_Printer_DeviceName()
        '

        TerminalServerSession = Windows.Forms.SystemInformation.TerminalServerSession
        TS_SESSION_ID = ""
        If TerminalServerSession Then
            TS_SESSION_ID = hex0(DateTimeToInteger(Now), 8) & "_"
        End If

        UserIsAdmin = IsUserAnAdmin()

        ' /NET2ELS4 marks a start from the development environment, and the working directory then
        ' becomes three levels above the executable's folder. A remote start may take the
        ' directory from ELS_WorkingDirectory instead.
        If InStr(1, sInfoPath, " /NET2ELS4 ", CompareMethod.Text) > 0 Then
            IDE_ACTIVE = True
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\..\..")
            AppDir0 = CurDir()
        Else
            AppDir0 = My.Application.Info.DirectoryPath
            If IsRemoteApplication Then
                zz = Environ("ELS_WorkingDirectory")
                If zz <> "" Then
                    AppDir0 = zz
                End If
            End If
        End If
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a drive only where paths have one (not on Mono/Linux)
        ChDir(AppDir0)
        AppDir = Add_BS(AppDir0)
        ELS4_DebugFile = AppDir & "els4.err"
        ELS4_Inifile = AppDir & "els4.ini"
        xLG_xx(1) = "gr"
        xLG_xx(2) = "uk"
        xLG_xx(3) = "nl"
        xLG_xx(4) = "fr"
        xLG_xx(5) = "sp"
        xLG_xx(6) = "it"
        ' Only the first two characters of the Language setting count. Codes 2 to 6 select their
        ' index, and anything else, including a missing key, selects the first language.
        xLG_SET.Value = SearchIniString(ELS4_Inifile, "Settings", "Language", "@@")
        xv = LCase(xLG_SET.Value)
        Select Case xv
            Case xLG_xx(2) : xLG_PG = 2
            Case xLG_xx(3) : xLG_PG = 3
            Case xLG_xx(4) : xLG_PG = 4
            Case xLG_xx(5) : xLG_PG = 5
            Case xLG_xx(6) : xLG_PG = 6
            Case Else
                xLG_SET.Value = xLG_xx(1)
                xLG_PG = 1
        End Select
        xv = AppDir & "els4.lg"
        ' Without els4.lg there are no texts, so the message is built here, in German for the
        ' first language and in English otherwise, and MainInit returns False.
        If FileExists(xv, False) = False Then
            Select Case LCase(xLG_SET.Value)
                Case xLG_xx(1) : xmsg = using1S("Textfile: # nicht gefunden !", AddChr34(xv))
                Case Else : xmsg = using1S("Language file: # not found !", AddChr34(xv))
            End Select
            Call MsgBoxDbg(xmsg, MsgBoxStyle.Critical, AppTitle)
            Exit Function
        End If
        t = LoadTextFile(xv, xLG_SET.Value, MAX_SZ)
        If t = False Then
            Exit Function
        End If
        DB_SERV = "els4db"
        DB_START = DB_SERV & ":els4"
        PC_NAME = Get_ComputerName()
        '======================================================================
        If AUTO_DB_BACKUP Then
            ' Backup mode starts the database and connects as the backup user with the password
            ' from the command line. That user is "backup", or "BackupUser" on MSSQL, unless
            ' BackupUser in els4.ini names another. The code then runs the backup, stops the
            ' database and returns False without opening the user interface.
            Check_ASANYservice(DbServiceStatus)

            t = Start_els4db(DbServiceStatus)

            DbBackupUser = "backup"
            If USE_MSSQL Then
                DbBackupUser = "BackupUser"
            End If
            xv = SearchIniString(ELS4_Inifile, "Settings", "BackupUser", "")
            If xv <> "" Then
                DbBackupUser = xv
            End If
            UserConnName = ConnectionName()
            If ConnectAsUser(DbBackupUser, _
                                passwd, _
                                0, _
                                c) Then
                If Get_DB_I8_VERSION() Then
                    If USE_MSSQL Then
                        Call MS_AutoDbBackup(DbBackupUser, passwd, obackup)
                    Else
                        Call AutoDbBackup("els4", DbBackupUser, passwd, obackup)
                    End If
                End If
                DisconnectUser()
            End If
            t = Stop_els4db()
            Exit Function
        End If

        ' Unless /NOCHECK is given, a window found by FindWindowByEnum for ELS4_INFO means the
        ' program already runs. That window is restored (9) or shown (5) and brought to the front,
        ' and this start returns False. AppTitle is switched during the search and reset
        ' afterwards.
        ELS_NoVisible = ((IsRemoteApplication) And (InStr(sInfoPath, " /NOVISIBLE ") > 0))
        If ELS_NoVisible Then
            ELS4_INFO = "ELS4 - "
        Else
            i = InStr(sInfoPath, " /NOCHECK ")
            If (i = 0) Then
                AppTitle = "ELS4-MAIN"
                xmsg = ELS4_INFO
                If FindWindowByEnum(xmsg, wnd, False) Then
                    If IsIconic(wnd) <> 0 Then
                        t = ShowWindow(wnd, 9)
                    Else
                        t = ShowWindow(wnd, 5)
                    End If
                    If (t <> 0) Then
                        SetForegroundWindow(wnd)
                    End If
                    Exit Function
                End If
            End If
            AppTitle = "DOM ELS4"
            ' The splash form appears here, and xTimer2 starts a 2000 ms minimum that is waited
            ' out before MainInit finishes.
            loadinfoF.Show()
            Application.DoEvents()

            xTimer2(2000, 1)
        End If

        ' Runs only after the single-instance check, so a refused second start creates none of the
        ' shared records.
        ELS_4_Initialize()


        ' Namen der ELS-Tabellen
        ' ----------------------------------------------------------------------------
        TBL_ZEITZONE = LG(119)
        ' The table display names come from LG, so they follow the chosen language.
        TBL_LESER = LG(720)
        TBL_BEDIENER = LG(65)
        '
        TBL_FTAGKALENDER = LG(1190)
        TBL_FEIERTAG = LG(133)
        TBL_FERIEN = LG(1224)
        TBL_SOMMERZEIT = LG(460)
        '
        TBL_STAMMSATZ = LG(721)
        TBL_ZUTRITTSRECHT = LG(1076)
        TBL_GRUPPE = LG(899)
        TBL_GRUPPENZUORDNUNG = LG(528)
        TBL_AUFENTHALT = LG(722)
        TBL_GERAETEZUORDNUNG = LG(195)
        TBL_BILDDATEN = LG(723)
        '
        TBL_EREIGNIS = LG(93)
        TBL_EREIGNISINFO = LG(724)
        '
        TBL_ONLINE_CMD = LG(725)
        TBL_HANDHELD_CMD = LG(726)
        TBL_HANDHELD_STAMM = LG(727)
        TBL_SPSZUORDNUNG = LG(728)
        TBL_SPSCONFIG = LG(212)
        TBL_LINE = LG(1113)
        '
        ' Namen der Schreib- und Leseknöpfe
        ' ----------------------------------------------------------------------------
        MASTER_CARD = StringMaxChars(CheckSql(LG(729), True), 20)
        PROG_CARD = StringMaxChars(CheckSql(LG(730), True), 20)
        READ_CARD = StringMaxChars(CheckSql(LG(731), True), 20)
        HAND_HELD = StringMaxChars(CheckSql(LG(732), True), 20)
        VALID_CHECK = StringMaxChars(CheckSql(LG(733), True), 20)
        '
        wTag(0) = LG(734)
        wTag(1) = LG(735)
        wTag(2) = LG(736)
        wTag(3) = LG(737)
        wTag(4) = LG(738)
        wTag(5) = LG(739)
        wTag(6) = LG(740)
        '
        wtagFull(0) = LG(126)
        wtagFull(1) = LG(127)
        wtagFull(2) = LG(128)
        wtagFull(3) = LG(129)
        wtagFull(4) = LG(130)
        wtagFull(5) = LG(131)
        wtagFull(6) = LG(132)
        '
        SekPkt = CheckSql(Replace(LG(225), ";", " ", 1, -1, CompareMethod.Text), True)
        '
        HISTORY1.xLfdNr = -1
        '
        xBit(0) = 1
        For i = 1 To 7
            xBit(i) = xBit(i - 1) + xBit(i - 1)
        Next i
        '
        ' ----------------------------------------------------------------------------
        HISTORY1.komgehRec.Initialize()
        HISTORY1.komgehRec.tserv = "1"c
        HISTORY1.komgehRec.sep0 = "|"c
        HISTORY1.komgehRec.sep1 = HISTORY1.komgehRec.sep0
        HISTORY1.komgehRec.sep2 = HISTORY1.komgehRec.sep0
        HISTORY1.komgehRec.sep3 = HISTORY1.komgehRec.sep0
        HISTORY1.komgehRec.sep4 = HISTORY1.komgehRec.sep0
        HISTORY1.komgehRec.sep5 = HISTORY1.komgehRec.sep0
        '
        HISTORY1.komgehRec.CrLf.Value = vbNewLine
        '
        ' ----------------------------------------------------------------------------
        '
        xval = SearchIniString(ELS4_Inifile, "Settings", "ZutrittLogPath", AppDir)
        ' The access log files go to ZutrittLogPath from els4.ini, with a backslash added, or to
        ' AppDir when that key is unset or empty.
        If xval = "" Then
            xval = AppDir
        Else
            xval = Add_BS(xval)
        End If
        '
        HISTORY1.ZUTRITT_LOGFILE = xval & "ZUTRITT.LOG"
        HISTORY1.ZUTRITT_X_LOGFILE = xval & "ZUTRITTx.LOG"

        '
        ' ----------------------------------------------------------------------------
        '
        If (InitOemAndAnsi(xval, j) = False) Then
            ' xval and j return the path and the error of the table load. j below 0 means a wrong
            ' length; otherwise j is a runtime error number. Either way start-up ends with False.
            If (j < 0) Then
                Call MsgBoxDbg(xval & " hat nicht die vorgeschriebene Länge von 256 Bytes!", MsgBoxStyle.Exclamation, "")
            Else
                Call MsgBoxDbg(xval & vbNewLine & ErrorToString(j), MsgBoxStyle.Exclamation, "")
            End If
            GoTo Rek1
        End If
        '
        xval = SearchIniString(ELS4_Inifile, "Settings", "DoorContactMFS", "@")
        ' DoorContactMFS is applied only for values 1 to 4. StringToInt clamps to 0..5 and maps
        ' unreadable text to 5, which is then ignored, while "3" sets 3.
        If xval <> "@" Then
            j = StringToInt(xval, 5, 0, 5)
            If (j > 0) And (j < 5) Then
                DEVICE1.DoorContactMFS = j
            End If
        End If
        ' AddTimeout is clamped to -500..10000 and cut to a multiple of 10 towards zero, so 1234
        ' gives 1230 and -25 gives -20.
        xval = SearchIniString(ELS4_Inifile, "Settings", "AddTimeout", "0")
        AddTimeout2 = valI(xval)
        If (AddTimeout2 < -500) Then
            AddTimeout2 = -500
        ElseIf (AddTimeout2 > 10000) Then
            AddTimeout2 = 10000
        End If
        If (AddTimeout2 <> 0) Then
            AddTimeout2 = (AddTimeout2 \ 10) * 10 ' auf 10 runden
        End If
        '
        ExcelAvailable = ExcelOk(False)
        '
        Check_ASANYservice(DbServiceStatus)
        '
        t = Start_els4db(DbServiceStatus)
        ' Excel is checked without a version test, which attaches to or starts Excel through COM.
        ' A failed database start then ends start-up through Rek1.
        If t = False Then
            GoTo Rek1
        End If
        ' Unlike the other switches, /EVENTX is searched without a leading space.
        DO_EVENTX = (InStr(sInfoPath, "/EVENTX ") > 0)
        If (ELS_NoVisible = False) Then
            If DO_DEBUGMODE = False Then
                ' Waits out the rest of the splash minimum while processing events.
                Do While xTimer2(0, 2) = False
                    DoEvents(True)
                Loop
            End If
        End If
        '
        xmsg = LG(1033)
        xmsg = LG(1266)
        xmsg = LG(1267)
        xmsg = LG(1268)
        xmsg = LG(1269)
        xmsg = LG(1270)
        xmsg = LG(1271)
        xmsg = LG(1272)
        xmsg = LG(1274)
        xmsg = LG(1507)
        '
        MainInit = True
' Every exit after the splash was shown passes here, so the splash is closed on success and
' failure alike; the earlier exits all happen before it is shown.
Rek1:
        If (ELS_NoVisible = False) Then
            loadinfoF.Close()
        End If
    End Function

End Module
