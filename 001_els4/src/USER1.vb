' Manages database logins and the application's user records. It lists users into list views,
' creates and deletes them, checks DBA status, reads the journal, and turns per-area rights into
' grant and revoke statements. Three backends are handled side by side: the USE_MSSQL flag (with
' its MSSQL_2005 variant), the USE_FBSQL flag, and a third branch that reads sys.sysuserperms.
' ZUGRIFFSRECHT holds the current operator's rights as one bit mask per area; Check_Access tests
' it before inserts and deletes, and the Grant functions intersect it with what the dialog asks
' for. Where MSSQL_2005 applies and the operator is not a DBA, the public wrappers open the
' quadalin connection around the X variants and close it afterwards. Firebird user management goes
' through the service manager with the SYSDBA password held in sysdbaPwd, which Get_UserX_DBAauth
' loads or stores.
Option Strict Off
Option Explicit On

Imports skctrl4
Imports Microsoft.VisualBasic.Compatibility

Module USER1
#Const NO_PROD_FREIGABE = True
    Private Const MODULE_NAME As String = "USER1"
    '-----------------------------------------------------------------------------
    '->Access Functions
    '-----------------------------------------------------------------------------
    Public Const MAX_FETCH_ROWCOUNT As Integer = 32000
    ''' <summary>
    ''' Number of right areas. ZUGRIFFSRECHT runs from index 0 to this value. On Firebird a DBA is
    ''' recognised by an access string of exactly this many capital O's, while new users start with
    ''' this many '@' characters.
    ''' </summary>
    Public Const MAX_ZUGRIFFSRECHTE As Integer = 60
    Public Const ACCESS_OFFSET As Integer = 64
    ''' <summary>
    ''' Current operator's rights, one bit mask per area, indexed by the ZGR_ constants and built
    ''' from the ACCESS_ bits below, so 5 means select and update. Check_Access, the user lists
    ''' (index 3) and both Grant functions read it.
    ''' </summary>
    Public ZUGRIFFSRECHT(MAX_ZUGRIFFSRECHTE) As Integer
    ''' <summary>
    ''' Bit values for the masks in ZUGRIFFSRECHT; ACCESS_ALL is their union, 15, and the Grant
    ''' functions compare against it to choose "all".
    ''' </summary>
    Public Const ACCESS_NONE As Integer = 0
    Public Const ACCESS_SELECT As Integer = 1
    Public Const ACCESS_INSERT As Integer = 2
    Public Const ACCESS_UPDATE As Integer = 4
    Public Const ACCESS_DELETE As Integer = 8
    Public Const ACCESS_ALL = ACCESS_SELECT Or _
                              ACCESS_INSERT Or _
                              ACCESS_UPDATE Or _
                              ACCESS_DELETE
    ''' <summary>
    ''' Area indexes into ZUGRIFFSRECHT. Grant_Tb_Access receives them through a tool strip's Tag
    ''' and Grant_Chk_Access through a check box's Tag. Values 10 to 14 form one group whose rights
    ''' are collected across consecutive calls.
    ''' </summary>
    Public Const ZGR_ZEITZONEN As Integer = 1
    Public Const ZGR_GERAETE As Integer = 2
    Public Const ZGR_BEDIENER As Integer = 3
    Public Const ZGR_FEIERTAGE As Integer = 4
    Public Const ZGR_SOMMERZEIT As Integer = 5
    Public Const ZGR_STAMMTYP_0 = 10
    Public Const ZGR_STAMMTYP_1 = 11
    Public Const ZGR_STAMMTYP_2 = 12
    Public Const ZGR_STAMMTYP_3 = 13
    Public Const ZGR_STAMMTYP_4 = 14
    Public Const ZGR_PROGDEV As Integer = 20
    Public Const ZGR_EVENTDEV As Integer = 21
    Public Const ZGR_HISTORY As Integer = 22
    Public Const ZGR_CARDDEV As Integer = 23
    Public Const ZGR_CARDSHOW As Integer = 24
    Public Const ZGR_COMPORT As Integer = 25
    Public Const ZGR_HISTORY_ZUTRITT As Integer = 26
    Public Const ZGR_JOURNAL As Integer = 30
    Public Const ZGR_ZEITAUSW As Integer = 31
    ''' <summary>
    ''' Tests whether the operator's mask for area zgr shares any bit with xAccess; for example a
    ''' mask of 5 with ACCESS_UPDATE gives True. With no shared bit it beeps, shows LG(418) and
    ''' returns the default False, so callers simply exit.
    ''' </summary>
    Public Function Check_Access(ByVal zgr As Integer, _
                                 ByVal xAccess As Integer) As Boolean
        If (ZUGRIFFSRECHT(zgr) And xAccess) = ACCESS_NONE Then
            BeepZ()
            MsgBox1(LG(418), MsgBoxStyle.Information, "")
        Else
            Check_Access = True
        End If
    End Function
    ''' <summary>
    ''' Doubles single quotes for a '...' SQL literal, so a'b becomes a''b.
    ''' </summary>
    Private Function SqlLiteral(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function
    ''' <summary>
    ''' Doubles double quotes for a "..." quoted identifier or value, so a"b becomes a""b.
    ''' </summary>
    Private Function SqlQuotedName(ByVal value As String) As String
        Return Replace(value, """", """""")
    End Function
    ''' <summary>
    ''' Looks the name up in the backend's user catalogue and returns True when the first row's name
    ''' equals Username exactly. On Firebird a mismatch falls back to SearchFbUser, whose result is
    ''' also written to InSecurityFdbFound; on the other backends that flag is left untouched. When
    ''' the read itself fails the result is False and there is no fallback.
    ''' </summary>
    Public Function Check_Username(ByVal Username As String, _
                                   ByVal Password As String, _
                                   ByRef InSecurityFdbFound As Boolean) As Boolean
        Dim XField As String
        Dim XTable As String
        Dim YAnzahl, YAnzFld As Integer
        Dim ReadDBerror As Boolean
        Dim DBErrNumber As Integer
        Dim XSuchbegriff As String
        Dim XSortierfolge As String
        Dim xx As String
        Check_Username = False
        YAnzFld = 1
        YAnzahl = 1
        ' Rows and fields are addressed from 1, so a one-row, one-field read fills arrUser(1, 1).
        Dim arrUser(YAnzahl, YAnzFld) As String

        ' Catalogue table and column differ per backend; Firebird keeps the user_name column but
        ' reads the users table.
        If USE_MSSQL Then
            XTable = "sysusers"
            XField = "name"
            XSuchbegriff = "where name='" & Replace(Username, "'", "''") & "'"
        Else
            XTable = "sys.sysuserperms"
            XField = "user_name"
            XSuchbegriff = "where user_name='" & Replace(Username, "'", "''") & "'"
            If USE_FBSQL Then
                XTable = "users"
            End If
        End If
        XSortierfolge = ""

        ' DBErrNumber receives the number of rows read, as the loops running from 1 to DBErrNumber
        ' elsewhere show. A True return with 0 rows means no match.
        If Not ReadXRowsXFields(XTable, XField, XSuchbegriff, XSortierfolge, _
                                YAnzFld, YAnzahl, arrUser, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrUser

        Else
            xx = arrUser(1, 1)
            Erase arrUser
            If xx = Username Then
                Check_Username = True
            ElseIf USE_FBSQL Then
                ' SearchFbUser returns True only when the name is on the server's user list and
                ' the call made with Password fails.
                InSecurityFdbFound = SearchFbUser(Username, Password)
                Check_Username = InSecurityFdbFound
            End If
        End If
    End Function
    ''' <summary>
    ''' Deletes the quadalin.Users row by name and journals it under TBL_BEDIENER with the given
    ''' operator uid and mandant. Unlike Delete_User, it revokes no login.
    ''' </summary>
    Public Function Delete_Username(ByVal Username As String, ByVal uid As String, ByVal MandantNr As Integer) As Boolean
        Dim XTable As String
        Dim XWhere As String
        Dim XSqlStatement As String
        Dim SqlErr As Boolean
        XTable = "quadalin.Users"
        XWhere = "where user_name=" & AddHk(Username)
        XSqlStatement = using2S("DELETE FROM # #", XTable, XWhere)
        Return SQL_ExecDeleteStatement(TBL_BEDIENER, "", Username, _
                                       XSqlStatement, 0, SqlErr, uid, MandantNr, True)
    End Function
    ''' <summary>
    ''' Deletes one user given its list key; the number starts at the third character, so "U-12"
    ''' gives 12. It refuses with a message when the row is gone, when it is the logged-in operator,
    ''' or when restricted for a non-DBA. It then asks if abfragen is set, revokes the login over
    ''' the quadalin connection, removes Firebird privileges, and finally deletes and journals the
    ''' Users row. It returns True only when that last delete succeeds.
    ''' </summary>
    Public Function Delete_User(ByVal xKey As String, ByVal abfragen As Boolean) As Boolean
        Dim DeleteOK As Boolean
        Dim XSqlStatement As String
        Dim SqlErr, ReadDBerror As Boolean
        Dim XWhereNoExisting As String
        Dim DBErrNumber, YuserNr As Integer
        Dim YAnzahl, YAnzFld As Integer
        Dim arrUser(,) As String
        Dim XTable, XField, XWhere, XSortierfolge As String
        Dim NewLine As String
        YuserNr = valI(Mid(xKey, 3))
        YAnzFld = 4
        YAnzahl = 1
        ' Fields are read as UserNr, user_name, Beschreibung, MandantNr, so below arrUser(1, 2) is
        ' the name and arrUser(1, 4) the mandant.
        ReDim arrUser(YAnzahl, YAnzFld)
        XTable = "quadalin.Users"
        XField = "UserNr,user_name,Beschreibung,MandantNr"
        XWhere = using1I("where UserNr=#", YuserNr)
        XSortierfolge = ""
        If Not ReadXRowsXFields(XTable, XField, XWhere, XSortierfolge, _
                                YAnzFld, YAnzahl, arrUser, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrUser

        ElseIf DBErrNumber = 0 Then
            XWhereNoExisting = using1S(LG(136), XWhere)
            MsgBoxDbg(XWhereNoExisting, MsgBoxStyle.Exclamation, "")
            Erase arrUser

        ElseIf arrUser(1, 2) = bediener Then
            NewLine = using1S(LG(419), bediener) & vbNewLine
            NewLine = NewLine & LG(420)
            MsgBox1(NewLine, MsgBoxStyle.Information, "")
            Erase arrUser

        Else
            ' Restrictions for a non-DBA operator. A DBA target is refused. In the mandant version
            ' without ShowMandant, so is a user whose mandant field is "0". Both cases show
            ' LG(421).
            If Not UserIsDBA Then
                If Get_User_DBAauth(arrUser(1, 2), True) Then
                    NewLine = using1S(LG(421), arrUser(1, 2)) & vbNewLine
                    MsgBox1(NewLine, MsgBoxStyle.Information, "")
                    Erase arrUser
                    Exit Function
                ElseIf MANDANTEN_VERSION Then
                    If Not ShowMandant Then
                        If arrUser(1, 4) = "0" Then
                            NewLine = using1S(LG(421), arrUser(1, 2)) & vbNewLine
                            MsgBox1(NewLine, MsgBoxStyle.Information, "")
                            Erase arrUser
                            Exit Function
                        End If
                    End If
                End If
            End If
            If abfragen Then
                Dim sFormatUser As String
                ' Format2 joins name and description for the confirmation text; the same pair
                ' names the journal entry further down.
                sFormatUser = Format2(arrUser(1, 2), arrUser(1, 3))
                NewLine = using2S(LG(422), arrUser(1, 1), sFormatUser)
                If MsgBox1(NewLine, _
                           MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                    Erase arrUser
                    Exit Function
                End If
            End If
            ' On a failed connect the quadalin connection is still closed before returning False.
            If Not ConnectAsQuadalin() Then
                DisconnectQuadalin()
                Erase arrUser
                Exit Function
            End If
            ' If the login cannot be revoked the Users row is kept and the result is False.
            If Not Revoke_Connect(Nothing, arrUser(1, 2)) Then
                DisconnectQuadalin()
                Exit Function
            End If
            ' Firebird keeps grants in rdb$user_privileges by user name, so they are deleted
            ' explicitly. The outcome does not stop the process, because DeleteOK is overwritten
            ' by the final delete.
            If USE_FBSQL Then
                Dim XWherePriv As String
                XTable = "rdb$user_privileges"
                XWherePriv = "where rdb$user=" & AddHk(arrUser(1, 2))
                XSqlStatement = using2S("DELETE FROM # #", XTable, XWherePriv)
                DeleteOK = SQL_ExecDeleteStatement("", "", "", XSqlStatement, 100, SqlErr, "", -1, True)
            End If

            ' The quadalin connection is closed before the Users row is deleted. The delete is
            ' journalled with the operator and the user's mandant.
            DisconnectQuadalin()
            XTable = "quadalin.Users"
            XSqlStatement = using2S("DELETE FROM # #", XTable, XWhere)
            Dim me2 As String
            me2 = Format2(arrUser(1, 2), arrUser(1, 3))
            ' The journal entry carries the current operator and the deleted user's own mandant
            ' number.
            DeleteOK = SQL_ExecDeleteStatement(TBL_BEDIENER, "", me2, _
                                               XSqlStatement, 0, SqlErr, bediener, valI(arrUser(1, 4)), True)
            Erase arrUser
        End If
        Return DeleteOK
    End Function
    ''' <summary>
    ''' Deletes the selected users of lv2, along with their lv1 and tree entries through
    ''' els4F.Remove_lv1tv1, using the key from tvlvUserKey. A single selection gets Delete_User's
    ''' own confirmation. Several get one group confirmation and are then deleted without further
    ''' questions, stopping at the first failure. With nothing selected it only beeps.
    ''' </summary>
    Public Function Delete_Users_lv2(ByVal lv2 As ctrl_lv) As Boolean
        Dim YteilSelected As Integer
        Dim ListTilEntry, yDeleteOK As Boolean
        Dim xNr As Integer
        Dim YKeyLv2 As String
        Dim YKeyLv1 As String
        With lv2
            ' This first pass only counts the selection to choose between the three cases.
            For xNr = 0 To .ListItems.Count - 1

                If .ListItems.Item(xNr).Selected Then
                    YteilSelected = YteilSelected + 1
                End If
            Next
        End With
        Select Case YteilSelected
            Case 0
                BeepZ()
            Case 1
                YKeyLv2 = lv2.SelectedItem.Name
                YKeyLv1 = tvlvUserKey(YKeyLv2)
                If Delete_User(YKeyLv2, True) Then
                    els4F.Remove_lv1tv1(YKeyLv1)
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                    ListTilEntry = True
                End If
            Case Else
                Dim XInfo As String
                XInfo = using1S(LG(423), els4F.lblTitle.Text)
                If MsgBox1(XInfo, _
                            MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                    Exit Function
                End If
                With lv2
                    xNr = -1
                    ' An index loop instead of For, because removing an item shifts the later ones
                    ' down by one.
                    Do
                        xNr = xNr + 1
                        If xNr >= .ListItems.Count Then
                            Exit Do
                        End If
                        If .ListItems.Item(xNr).Selected Then
                            YKeyLv2 = .ListItems.Item(xNr).Name
                            YKeyLv1 = tvlvUserKey(YKeyLv2)
                            If Not Delete_User(YKeyLv2, False) Then
                                Exit Do
                            Else
                                els4F.Remove_lv1tv1(YKeyLv1)
                                .ListItems.RemoveAt(.ListItems.Item(xNr).Index)
                                ' Steps back so the item that moved into this slot is tested next.
                                ' With items 2 and 3 selected, deleting 2 moves the former 3 to
                                ' index 2, which is then checked again.
                                xNr = xNr - 1
                                ListTilEntry = True
                            End If
                        End If
                    Loop
                End With
        End Select
        ' After any delete the title returns to the user list and SelectedKey is cleared. A
        ' following edit request in Handle_Users then beeps until something is selected again.
        If ListTilEntry Then
            els4F.lblTitle.Text = LG(424)
            Last_Edit = UCase$(LG(425))
            Last_EditTitle = els4F.lblTitle.Text
            SelectedKey = ""
        End If

    End Function
    ''' <summary>
    ''' Returns the lowest positive number not yet used in quadalin.Users, as text. Numbers 1, 2, 4
    ''' give "3"; 1, 2, 3 give "4"; no numbers give "1". On a read error it returns "null", which
    ''' Get_User_Desc puts into its insert as it stands.
    ''' </summary>
    Public Function Get_FirstFree_UserNr() As String
        Dim YAnzahl, YAnzFld As Integer
        Dim YuserNr As Integer
        Dim ReadDBerror As Boolean
        Dim DBErrNumber As Integer
        Dim XTable, XField, XWhere As String
        Dim XSortierfolge As String
        Dim XCntRet As Integer
        Dim xResult As String
        XTable = "quadalin.Users"
        XWhere = "where UserNr >0"
        YAnzFld = 1
        XCntRet = Get_Count(XTable, XWhere, MAX_USER, ReadDBerror)
        If ReadDBerror Then
            Return "null"
        End If
        ' One array row per counted user, so the read below can return all of them.
        Dim arrUser(XCntRet, YAnzFld) As String
        XField = "UserNr"
        XSortierfolge = "order by UserNr"
        If Not ReadXRowsXFields(XTable, XField, XWhere, XSortierfolge, _
                                YAnzFld, XCntRet, arrUser, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrUser
            Return "null"
        End If
        ' A successful read with no rows means no positive number is taken.
        If DBErrNumber = 0 Then
            Erase arrUser
            Return "1" 'Assumption: no user erfasst
        End If
        Dim xNr As Integer
        ' YuserNr counts the rows read. Because the numbers arrive sorted ascending and are
        ' positive, the first row whose number is larger than its position shows that its position
        ' number is free. Without such a gap, the number after the last one is returned.
        For xNr = 1 To DBErrNumber
            incrI(YuserNr, 1)
            If valI(arrUser(xNr, 1)) > YuserNr Then
                Return CStr(YuserNr)
            End If
        Next
        ' Val gives a Double; assigning it to the String result turns 4 + 1 into "5".
        xResult = Val(arrUser(DBErrNumber, 1)) + 1
        Erase arrUser
        Return xResult
    End Function
    ''' <summary>
    ''' Turns a string of hex digits, each valued by valHexStrI, into a comma list of positions.
    ''' Each digit covers four positions: bit 8 marks the first, 4 the second, 2 the third and 1 the
    ''' fourth. A first digit of value 10 (bits 8 and 2) adds 1 and 3; a second digit of value 1
    ''' adds 8. An empty input gives an empty string.
    ''' </summary>
    Private Function HexToSqlInSelect(ByVal xx As String) As String
        Dim xzeichen As String
        Dim i, ii, xLen As Integer
        Dim HexStr As String
        Dim current_access As Integer
        xLen = Len(xx)
        If xLen = 0 Then
            Return ""
        End If
        HexStr = ""
        current_access = 0
        For i = 1 To xLen
            xzeichen = Mid$(xx, i, 1)
            ii = valHexStrI(xzeichen)
            If ii And 8 Then
                HexStr = AddByComma1(HexStr, current_access + 1)
            End If
            If ii And 4 Then
                HexStr = AddByComma1(HexStr, current_access + 2)
            End If
            If ii And 2 Then
                HexStr = AddByComma1(HexStr, current_access + 3)
            End If
            If ii And 1 Then
                HexStr = AddByComma1(HexStr, current_access + 4)
            End If
            ' Each digit moves the base on by four, so digit n covers positions 4n-3 to 4n.
            current_access = current_access + 4
        Next
        Return HexStr
    End Function
    ''' <summary>
    ''' Reverse of HexToSqlInSelect. Each position p sets bit 8, 4, 2 or 1 (for (p-1) Mod 4 being 0,
    ''' 1, 2, 3) in digit (p-1) \ 4 + 1 of a 128-digit buffer, so "1,3" gives "A". The result is cut
    ''' after the digit of the last list entry. Lists are therefore expected in ascending order, as
    ''' HexToSqlInSelect produces them.
    ''' </summary>
    Public Function SqlInSelectToHex(ByVal InSelect As String) As String
        Dim xzeichen, i, ii, xLen As Integer
        Dim HexStr As String
        Dim current_access, XpoHex, pos As Integer
        xLen = Len(InSelect)
        If xLen = 0 Then
            Return ""
        End If
        Dim InArr() As String
        InArr = Split(InSelect, ",")
        If InArr.Length = 0 Then
            Return ""
        End If
        ' 128 digits hold positions 1 to 512. The Mid$ assignment below replaces a single digit in
        ' place.
        HexStr = StringS("0", 128)
        For i = 0 To InArr.Length - 1
            xzeichen = valI(InArr(i)) - 1
            XpoHex = xzeichen \ 4 + 1
            pos = xzeichen Mod 4
            Select Case pos
                Case 0 : current_access = 8
                Case 1 : current_access = 4
                Case 2 : current_access = 2
                Case Else : current_access = 1
            End Select
            ii = valHexStrI(Mid$(HexStr, XpoHex, 1))
            Mid$(HexStr, XpoHex, 1) = Hex(ii Or current_access)
        Next
        Return Mid$(HexStr, 1, XpoHex)
    End Function
    ''' <summary>
    ''' Set by Check_User_OtherData. While it is False, SelectUserOtherData_xx5 returns False
    ''' without reading, so mandant lists count as absent.
    ''' </summary>
    Private UserOtherDataOk As Boolean
    ''' <summary>
    ''' In the mandant version only, probes once whether the operator may read
    ''' quadalin.User_OtherData; a DBA is taken as able to. The flag is set True first because
    ''' SelectUserOtherData_xx5 returns early while it is False. PermissionSelectCheck is raised
    ''' only around the probe read, and a read error turns the flag off.
    ''' </summary>
    Public Sub Check_User_OtherData()
        If Not MANDANTEN_VERSION Then
            Exit Sub
        End If
        If UserIsDBA Then
            UserOtherDataOk = True
            Exit Sub
        End If
        Dim DbError As Boolean
        Dim XSelect As String = ""
        UserOtherDataOk = True
        PermissionSelectCheck = True
        ' The fixed user name only serves the probe; just the error flag is used, not the returned
        ' list.
        Call SelectUserOtherData_xx5("lakfhsakldfh", XSelect, DbError)
        PermissionSelectCheck = False
        If DbError Then
            UserOtherDataOk = False
        End If
    End Sub
    ''' <summary>
    ''' Reads the user's xx5 hex string and returns it in MndtSelect as a comma list of mandant
    ''' numbers, using HexToSqlInSelect. It returns False with an empty list in four cases: a DBA
    ''' asking about its own name, the probe flag off, a read error (DbError set), or an empty xx5.
    ''' Callers tell errors apart by DbError.
    ''' </summary>
    Public Function SelectUserOtherData_xx5(ByVal uid As String, ByRef MndtSelect As String, ByRef DbError As Boolean) As Boolean
        Dim fxx5 As String
        Dim XField, XTable, XWhere As String
        MndtSelect = ""
        If UserIsDBA Then
            If StrEqual(uid, bediener) Then
                Return False
            End If
        End If
        If Not UserOtherDataOk Then
            Return False
        End If
        XTable = "quadalin.User_OtherData"
        XField = "xx5"
        XWhere = "where user_name=" & AddHk(uid)
        fxx5 = Get_Field(XTable, XField, XWhere, DbError, False)
        If DbError Then
            Exit Function
        End If
        If fxx5 = "" Then
            Exit Function
        End If
        MndtSelect = HexToSqlInSelect(fxx5)
        Return True
    End Function
    ''' <summary>
    ''' Firebird only. Reads xx1 for the user; when it holds exactly 32 characters, decrypts it with
    ''' AES128 and ELS2Key back to the password, trimming the padding InsertUserOtherData_xx1 adds.
    ''' Returns True only in that case; otherwise pwd keeps its old value.
    ''' </summary>
    Private Function SelectUserOtherData_xx1(ByVal uid As String, ByRef pwd As String) As Boolean
        Dim DbError As Boolean
        Dim aes As AES128
        Dim fpwd, fxx1 As String
        Dim XField, XTable, XWhere As String
        If Not USE_FBSQL Then
            Exit Function
        End If
        XTable = "User_OtherData"
        XField = "xx1"
        XWhere = "where user_name=" & AddHk(uid)
        fxx1 = Get_Field(XTable, XField, XWhere, DbError, False)
        If DbError Then
            Exit Function
        End If
        If Len(fxx1) = 32 Then
            aes = New AES128
            fpwd = RTrim(Hex2StringToString(aes.Decrypt4_32(fxx1, aes.ELS2Key)))
            aes = Nothing
            pwd = fpwd
            Return True
        End If
    End Function
    ''' <summary>
    ''' Firebird only. Keeps the encrypted password in User_OtherData.xx1 in step with pwd, then
    ''' makes pwd the SYSDBA password for service calls and adds or modifies the DOMELSDBA server
    ''' user. A missing row is inserted, a row whose xx1 is not 32 characters or decrypts to
    ''' something else is updated, and a matching row is left alone. Every path that writes
    ''' successfully ends at LabelDomelsDBA1Ok; True comes only when the server user call succeeds.
    ''' </summary>
    Private Function InsertUserOtherData_xx1(ByVal uid As String, ByVal pwd As String) As Boolean
        Dim DbError As Boolean
        Dim aes As AES128
        Dim fpwd, fxx1 As String
        Dim xChar As New VB6.FixedLengthString(16)
        Dim xData As New VB6.FixedLengthString(32)
        Dim fOther, XField, XTable, XWhere As String
        Dim XSqlStatement As String
        Dim sx, ax As String
        If Not USE_FBSQL Then
            Exit Function
        End If
        XTable = "User_OtherData"
        XField = "user_name"
        XWhere = "where user_name=" & AddHk(uid)
        fOther = Get_Field(XTable, XField, XWhere, DbError, False)
        If DbError Then
            Exit Function
        End If
        If fOther = "" Then
            GoTo LabelInsSysdbaFromSdbaFromDomelsBase1
        End If
        XField = "xx1"
        fxx1 = Get_Field(XTable, XField, XWhere, DbError, False)
        If DbError Then
            Exit Function
        End If
        If Len(fxx1) <> 32 Then
            GoTo LabelUpdSysdbaFromSdbaFromDomelsBase1
        End If
        aes = New AES128
        fpwd = RTrim(Hex2StringToString(aes.Decrypt4_32(fxx1, aes.ELS2Key)))
        aes = Nothing
        If fpwd <> pwd Then
            GoTo LabelUpdSysdbaFromSdbaFromDomelsBase1
        End If
LabelDomelsDBA1Ok:
        ' sysdbaPwd must be set before SearchFbUser and HandleFbUsers run, since both log in to
        ' the service manager as SYSDBA with it.
        sysdbaPwd = pwd
        sx = "" : ax = ""
        ' GDNP fills sx and ax, which HandleFbUsers receives as the user name and password.
        GDNP(sx, ax)
        ' Not found by SearchFbUser leads to an add, found leads to a modify. HandleFbUsers also
        ' retries an add as a modify for one specific error pair.
        If Not SearchFbUser("DOMELSDBA", "") Then
            If Not HandleFbUsers(iscAction_AddUser, sx, ax) Then
                Exit Function
            End If
        ElseIf Not HandleFbUsers(iscAction_ModifyUser, sx, ax) Then
            Exit Function
        End If
        InsertUserOtherData_xx1 = True
        Exit Function
LabelInsSysdbaFromSdbaFromDomelsBase1:
        ' FixedLengthString(16) pads a shorter password with spaces and cuts a longer one to 16
        ' characters before the hex conversion into the 32-character xData. Readers check the
        ' stored value for 32 characters and trim the padding.
        xChar.Value = pwd
        xData.Value = StringToHex2x(xChar.Value, False)
        aes = New AES128
        fxx1 = aes.Encrypt4_32(xData.Value, aes.ELS2Key)
        aes = Nothing
        ' The user name is escaped with SqlLiteral, fxx1 is the cipher text, and xx2 is set to 1
        ' just as in the update below.
        XSqlStatement = using2S("insert into User_OtherData (user_name,xx1,xx2) values ('#','#',1)", SqlLiteral(uid), fxx1)
        If SQL_ExecInsertStatement("", "", "", XSqlStatement, 0, DbError, "", -1, True) Then
            GoTo LabelDomelsDBA1Ok
        End If
        Exit Function
LabelUpdSysdbaFromSdbaFromDomelsBase1:
        xChar.Value = pwd
        xData.Value = StringToHex2x(xChar.Value, False)
        aes = New AES128
        fxx1 = aes.Encrypt4_32(xData.Value, aes.ELS2Key)
        aes = Nothing
        ' XWhere still selects the row by user_name from the lookups above.
        XSqlStatement = using2S("update # set xx1='#',xx2=1 " & XWhere, XTable, fxx1)
        If SQL_ExecUpdateStatement("", "", "", XSqlStatement, 0, DbError, "", -1, True) Then
            GoTo LabelDomelsDBA1Ok
        End If
    End Function
    ''' <summary>
    ''' When a non-DBA checks another user on SQL Server 2005, the check runs over the quadalin
    ''' connection. That connection is closed afterwards, also when connecting failed.
    ''' </summary>
    Public Function Get_User_DBAauth(ByVal Username As String, ByVal CheckAnotherUser As Boolean) As Boolean
        If CheckAnotherUser And MSSQL_2005 And Not UserIsDBA Then
            If Not ConnectAsQuadalin() Then
                DisconnectQuadalin()
                Exit Function
            End If
        End If
        ' The flag DisplayUserOnly and the Firebird password handling are set inside
        ' Get_UserX_DBAauth, between the connect and disconnect.
        Get_User_DBAauth = Get_UserX_DBAauth(Username, CheckAnotherUser)
        If CheckAnotherUser And MSSQL_2005 And Not UserIsDBA Then
            DisconnectQuadalin()
        End If
    End Function
    ''' <summary>
    ''' Cleared at the start of every Get_UserX_DBAauth call. Set only when SYSDBA checks itself on
    ''' Firebird and is found to be a DBA.
    ''' </summary>
    Public DisplayUserOnly As Boolean
    ''' <summary>
    ''' Decides DBA status from one catalogue row, per backend. On SQL Server 2005 groupuid must be
    ''' "16384"; on older SQL Server the low bit of the first two hex characters of roles decides.
    ''' On Firebird the access string must be MAX_ZUGRIFFSRECHTE capital O's; otherwise dbaauth must
    ''' be "Y". No row or a failed read gives False. When the operator checks itself on Firebird, it
    ''' also stores or loads the SYSDBA password.
    ''' </summary>
    Public Function Get_UserX_DBAauth(ByVal Username As String, ByVal CheckAnotherUser As Boolean) As Boolean
        Dim XSuchbegriff As String
        Dim YAnzahl, YAnzFld As Integer
        Dim ReadDBerror As Boolean
        Dim DBErrNumber As Integer
        Dim xx As String
        Dim Y1() As Char
        Dim XField, XTable, XSortierfolge As String
        DisplayUserOnly = False
        YAnzFld = 1
        YAnzahl = 1
        Dim arrSysusersPerms(YAnzahl, YAnzFld) As String
        XSuchbegriff = "where user_name=" & AddHk(Username)
        XSortierfolge = ""
        If USE_MSSQL Then
            If MSSQL_2005 Then
                XTable = "quadalin.VBediener2"
                XField = "groupuid"
            Else
                XTable = "sysusers"
                XField = "roles"
            End If
            ' SQL Server catalogues key on name instead of user_name, so the where clause is
            ' rebuilt.
            XSuchbegriff = "where name=" & AddHk(Username)
        ElseIf USE_FBSQL Then
            XTable = "quadalin.VUsers"
            XField = "Zugriffsrechte"
        Else
            XTable = "sys.sysuserperms"
            XField = "dbaauth"
        End If
        If Not ReadXRowsXFields(XTable, XField, XSuchbegriff, XSortierfolge, _
                                YAnzFld, YAnzahl, arrSysusersPerms, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrSysusersPerms
            Exit Function
        End If
        If DBErrNumber = 0 Then
            Erase arrSysusersPerms
            Exit Function
        End If
        If USE_MSSQL Then
            If MSSQL_2005 Then
                Get_UserX_DBAauth = arrSysusersPerms(1, 1) = "16384"
            Else
                Dim bytWert As Byte
                bytWert = valHexStrB(Mid$(arrSysusersPerms(1, 1), 1, 2))
                ' Assigning the And result to the Boolean makes any set low bit True; a first byte
                ' of 3 gives True, 2 gives False.
                Get_UserX_DBAauth = bytWert And 1
            End If
        ElseIf USE_FBSQL Then
            Get_UserX_DBAauth = arrSysusersPerms(1, 1) = StringS(UCase$("o"), MAX_ZUGRIFFSRECHTE)
            If Not CheckAnotherUser Then
                ' For the operator's own check, a SYSDBA login that is DBA writes its password
                ' (kennwort) into User_OtherData and takes it as sysdbaPwd. Any other login loads
                ' sysdbaPwd from User_OtherData once, while it is still empty.
                If Get_UserX_DBAauth And Username = "SYSDBA" Then
                    InsertUserOtherData_xx1(bediener, kennwort)
                    DisplayUserOnly = True
                ElseIf sysdbaPwd = "" Then
                    SelectUserOtherData_xx1("SYSDBA", sysdbaPwd)
                End If
            End If
        Else
            Get_UserX_DBAauth = arrSysusersPerms(1, 1) = "Y"
        End If
        Erase arrSysusersPerms
    End Function
    ''' <summary>
    ''' Fills info(1) to info(6) with UserNr, Beschreibung, change date, changed by, MandantNr and
    ''' mandant description from quadalin.VUsers. Callers list a user only when this returns True
    ''' and info(1) is not "0". A "0" in info(1) reports a missing record or a user outside the
    ''' current mandant. On the backend that is neither SQL Server nor Firebird, a DBA operator
    ''' creates the missing Users row on the fly and reads it again.
    ''' </summary>
    Private Function Get_User_Desc(ByVal user_name As String, ByVal IsDBA As Boolean, ByRef info() As String) As Boolean
        Dim DBErrNumber, i As Integer
        Dim YAnzahl, YAnzFld, ykennwort As Integer
        Dim ReadDBerror, DbErr As Boolean
        Dim XField, XTable, XSuchbegriff, XSortierfolge As String
        Dim me2 As String
        Dim xString As String
        Dim mndtsel As String
        Dim XSqlStatement As String
        YAnzFld = 6
        YAnzahl = 1
        Dim arrUser(YAnzahl, YAnzFld) As String
        XTable = "quadalin.VUsers"
        XField = "UserNr,Beschreibung,LetzteAenderung_am,LetzteAenderung_von,MandantNr,MNDT_Beschreibung"
        XSuchbegriff = "where user_name='" & Replace(user_name, "'", "''") & "'"
        XSortierfolge = ""
        If Not ReadXRowsXFields(XTable, XField, XSuchbegriff, XSortierfolge, _
                                YAnzFld, YAnzahl, arrUser, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrUser
        ElseIf DBErrNumber = 0 Then
            If UserIsDBA And Not (USE_MSSQL Or USE_FBSQL) Then
                XTable = "quadalin.Users"

                ' The insert names no columns, so the values must follow the column order of
                ' quadalin.Users: number, name, description, access string, change date, changed
                ' by, mandant.
                xString = Get_FirstFree_UserNr() & ", '"
                xString = xString & SqlLiteral(user_name) & "', '"
                xString = xString & "..........', '"
                ' The operator's own row gets an access string of O's, any other user one of '@'
                ' characters.
                If user_name = bediener Then
                    xString = xString & New String("O"c, MAX_ZUGRIFFSRECHTE) & "', "
                Else
                    xString = xString & New String("@"c, MAX_ZUGRIFFSRECHTE) & "', "
                End If
                xString = xString & "now(*), '" & SqlLiteral(bediener) & "', "
                Dim xMandant As Integer
                ' With MandantNr -1 the new row gets 0 when ShowMandant is set and 1 otherwise;
                ' any other value is used as it stands.
                If mandant.MandantNr = -1 Then 'Select
                    If ShowMandant Then
                        xMandant = 0
                    Else
                        xMandant = 1
                    End If
                Else
                    xMandant = mandant.MandantNr
                End If
                '----------------------------
                me2 = Format2(user_name, "..........")
                xString = xString & xMandant
                XSqlStatement = using2S("insert into # values(#)", XTable, xString)
                ' The insert is journalled under TBL_BEDIENER with name and placeholder
                ' description, the operator and the chosen mandant. A failure ends with False.
                If Not SQL_ExecInsertStatement(TBL_BEDIENER, "", me2, XSqlStatement, 0, DbErr, bediener, xMandant, True) Then
                    Erase arrUser
                    Exit Function
                End If
                '----------------------------
                XTable = "quadalin.VUsers"
                ' Read again so info holds what the view supplies, including the mandant
                ' description.
                If Not ReadXRowsXFields(XTable, XField, XSuchbegriff, XSortierfolge, _
                                        YAnzFld, YAnzahl, arrUser, 100, _
                                        DBErrNumber, ReadDBerror, 0, 0) Then
                    Erase arrUser
                    Exit Function
                End If
                For i = 1 To 6
                    info(i) = arrUser(1, i)
                Next
            Else
                ' Without a row the user is reported with info(1) "0" and skipped by the list
                ' builders, although the function returns True.
                info(1) = "0" 'MandantNr
                Erase arrUser
            End If
            Get_User_Desc = True
        Else
            For i = 1 To 6
                info(i) = arrUser(1, i)
            Next
            ' Mandant filtering applies only in the mandant version. Without a selected mandant, a
            ' non-DBA user of mandant 0 shows its xx5 list in place of the mandant, such as "1,
            ' 3". With a selected mandant, users outside it are reported with info(1) "0".
            If MANDANTEN_VERSION Then
                If Not mandant.MandantSel Then
                    If info(5) = "0" And Not IsDBA Then 'Not DBA 
                        xString = ""
                        If SelectUserOtherData_xx5(user_name, xString, DbErr) Then
                            info(5) = Replace(xString, ",", ", ")
                            info(6) = ""
                        ElseIf DbErr Then
                            info(1) = "0" 'MandantNr Error
                            Exit Function
                        End If
                    End If
                End If
                If mandant.MandantSel Then
                    Dim MandantFound As Boolean
                    ' A mandant-0 user other than the operator must list the current mandant in
                    ' xx5. Current mandant 3 with list "1,3" passes, with "1,2" it is dropped. A
                    ' user without an xx5 entry passes, while a read error drops it.
                    If info(5) = "0" Then
                        If StrEqual(user_name, bediener) Then
                        Else
                            xString = ""
                            If SelectUserOtherData_xx5(user_name, xString, DbErr) Then
                                Dim arrString() As String
                                Dim i1 As Integer
                                arrString = Split(xString, ",")
                                If arrString.Length > 0 Then
                                    For i1 = 0 To arrString.Length - 1
                                        If CStr(mandant.MandantNr) = arrString(i1) Then
                                            MandantFound = True
                                            Exit For
                                        End If
                                    Next
                                End If

                            Else
                                If DbErr Then
                                    info(1) = "0" 'MandantNr Error
                                    Exit Function
                                End If
                                MandantFound = True
                            End If
                            If Not MandantFound Then
                                info(1) = "0" 'MandantNr Error
                                Erase arrUser
                                Exit Function
                            End If
                        End If
                    End If
                    ' A user bound to one mandant is kept only when that is the selected mandant;
                    ' both sides are compared as text, so 3 matches "3".
                    If info(5) <> "0" Then
                        If CStr(mandant.MandantNr) <> info(5) Then
                            info(1) = "0" 'MandantNr Error
                            Erase arrUser
                            Exit Function
                        End If
                    End If
                End If
            End If
            Erase arrUser
            Get_User_Desc = True
        End If
    End Function
    ''' <summary>
    ''' Fills lv1 with journal rows filtered by operator uid, by the date range from search1F, and
    ''' by action codes 1 to 4, which select SQL_Aktion letters I, U, D and O. It counts matching
    ''' rows first, caps the read at MaxListEntries, and reports shown against counted rows in the
    ''' status strip. The title of journalF lists the active filters.
    ''' </summary>
    Public Function Get_Journal_lv1(ByVal lv1 As ctrl_lv, _
                                    ByVal uid As String, _
                                    ByVal aktion As Integer, _
                                    ByVal sb As StatusStrip) As Boolean
        Dim ReadyOk As Boolean
        Dim dxItem As ListViewItem
        Dim DBErrNumber, ZeilenNummer, XAnzRow As Integer
        Dim YAnzahl As Integer
        Dim YAnzFld As Integer
        Dim XSqlStatement As String
        Dim arrVzItm(0) As String
        Dim arrRowCnt, DSelect As Integer
        Dim arrJournal(,) As String
        Dim XField, XTable, XWhere, XSortierfolge As String
        Dim XjLfdNr As String
        Dim TxtAktion As String = ""
        Dim XjDatumVon, XjDatumBis, XjDatum As String
        Dim XjVorgang As String
        Dim q_sa As String = ""
        XjDatumVon = ""
        XjDatumBis = ""
        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
            lv1.Refresh()
        End If
        lv1.SortKey = -1
        If sb.Items.Item(0).Text <> "" Then
            sb.Items.Item(0).Text = ""
        End If
        ' An empty uid means all operators; otherwise the where clause starts with the operator
        ' filter and WhereOrAnd joins later conditions.
        Select Case uid
            Case ""
                XjDatumVon = ""
                XjDatumBis = ""
                XSqlStatement = ""
                q_sa = ""
                arrVzItm(0) = LG(426)
            Case Else
                XSqlStatement = using1S("where Bediener='#'", SqlLiteral(uid))
                arrVzItm(0) = LG(65) & " :" & uid
        End Select
        '---- 13.01.04 ----
        'call form function which refresh DateFrom, DateTo
        search1F.Get_DateSelect(DSelect, XjDatumVon, XjDatumBis)
        ' DSelect is a bit set from the search form: bit 1 adds a lower date bound, bit 2 an upper
        ' one, and 3 gives both.
        If DSelect And 1 Then
            WhereOrAnd(XSqlStatement)
            XSqlStatement = XSqlStatement & "Datum >= " & Convert_DateTime(XjDatumVon)
        End If
        If DSelect And 2 Then
            WhereOrAnd(XSqlStatement)
            XSqlStatement = XSqlStatement & "Datum <= " & Convert_DateTime(XjDatumBis)
        End If
        Select Case aktion
            Case 1 : q_sa = "I" : TxtAktion = LG(427)
            Case 2 : q_sa = "U" : TxtAktion = LG(428)
            Case 3 : q_sa = "D" : TxtAktion = LG(429)
            Case 4 : q_sa = "O" : TxtAktion = LG(527)
            Case Else : TxtAktion = ""
        End Select
        If q_sa <> "" Then
            WhereOrAnd(XSqlStatement)
            XSqlStatement = XSqlStatement & "SQL_Aktion=" & AddHk(q_sa)
        End If
        If DSelect <> 0 Then
            arrVzItm(0) = arrVzItm(0) & using2S(" (# - #)", DateTimeDbToGr(XjDatumVon), DateTimeDbToGr(XjDatumBis))
        End If
        If TxtAktion <> "" Then
            arrVzItm(0) = arrVzItm(0) & " (" & TxtAktion & ")"
        End If
        journalF.lblTitle.Text = arrVzItm(0) & " ..."
        pause(100)
        '---- 13.01.04 ----

        XTable = "quadalin.Journal"

        ' The count uses MAX_FETCH_ROWCOUNT as its limit; a result of 32001 is treated below as
        ' more than that limit.
        If Not Read_RowCount(XTable, "LfdNr", XSqlStatement, _
                             MAX_FETCH_ROWCOUNT, XAnzRow) Then
            Exit Function
        End If
        ' At most MaxListEntries rows are read; with 500 matches and a limit of 200 the array gets
        ' 200 rows.
        arrRowCnt = MinI(XAnzRow, MaxListEntries)
        If arrRowCnt = 0 Then
            ' Without any filter an empty journal shows no message. Quadalin users see the where
            ' clause in the message.
            If XSqlStatement <> "" Then 'Only Select
                If UserIsQuadalin Then
                    MsgBox1(using1S(LG(430), XSqlStatement), MsgBoxStyle.Information, "")
                Else
                    MsgBox1(LG(431), MsgBoxStyle.Information, "")
                End If
            End If
            Erase arrJournal
            sb.Items.Item(0).Text = LG(432)
            Get_Journal_lv1 = True
            Exit Function
        End If
        ' Rows come newest first and each is inserted at index 0, so the list ends in ascending
        ' order with the newest entry last.
        XSortierfolge = "order by LfdNr desc"
        XField = "LfdNr,Datum,Vorgang,Bediener,MandantNr"
        YAnzFld = 5
        ReDim arrJournal(arrRowCnt, YAnzFld)
        CheckMandant = True
        If Not ReadXRowsXFields(XTable, XField, XSqlStatement, XSortierfolge, _
                                YAnzFld, arrRowCnt, arrJournal, 100, _
                                DBErrNumber, ReadyOk, 0, MaxListEntries) Then
            Erase arrJournal
            Exit Function
        End If

        For ZeilenNummer = 1 To DBErrNumber
            XjLfdNr = "J-" & str0S(arrJournal(ZeilenNummer, 1), ZGR_STAMMTYP_0)
            ' Keys are "J-" plus the running number formatted by str0S. The running number column
            ' appears only for a DBA and the mandant column only with ShowMandant, so the subitems
            ' depend on the same flags as the headers.
            dxItem = lv1.ListItems.Insert(0, XjLfdNr, DateTimeDbToGrSS(arrJournal(ZeilenNummer, 2)), 0)
            dxItem.SubItems.Add(arrJournal(ZeilenNummer, 3))
            dxItem.SubItems.Add(arrJournal(ZeilenNummer, 4))
            If UserIsDBA Then
                dxItem.SubItems.Add(arrJournal(ZeilenNummer, 1))
            End If
            If ShowMandant Then
                dxItem.SubItems.Add(arrJournal(ZeilenNummer, 5))
            End If
        Next
        Erase arrJournal
        If lv1.ListItems.Count > 0 Then
            ' The last item, which is the newest row, gets the focus.
            xSetFocused(lv1.ListItems.Item(lv1.ListItems.Count - 1), False)
        End If
        ' Fewer items than counted rows means the cap was hit. The status then shows shown against
        ' counted rows, or against ">32000" when the count was 32001.
        If lv1.ListItems.Count < XAnzRow Then
            If XAnzRow = 32001 Then
                sb.Items.Item(0).Text = using2S(LG(433), CStr(lv1.ListItems.Count), ">" & CStr(MAX_FETCH_ROWCOUNT))
            Else
                sb.Items.Item(0).Text = using2I(LG(433), lv1.ListItems.Count, XAnzRow)
            End If
        Else
            sb.Items.Item(0).Text = using1I(LG(76), lv1.ListItems.Count)
        End If
        Get_Journal_lv1 = True
    End Function
    ''' <summary>
    ''' Same quadalin connection wrapping as Get_User_DBAauth, for the short user list.
    ''' </summary>
    Public Function Get_UsersShort_lv1(ByVal lv1 As ctrl_lv) As Boolean
        If MSSQL_2005 And Not UserIsDBA Then
            If Not ConnectAsQuadalin() Then
                DisconnectQuadalin()
                Exit Function
            End If
        End If
        Get_UsersShort_lv1 = Get_UsersShortX_lv1(lv1)
        If MSSQL_2005 And Not UserIsDBA Then
            DisconnectQuadalin()
        End If
    End Function
    ''' <summary>
    ''' Builds the short user list in lv1 with name, description, mandant when ShowMandant is set,
    ''' and a DBA column for DBA operators. The catalogue is counted first, then read sorted by
    ''' name. Each name goes through Get_User_Desc, which may drop it for mandant reasons. Item keys
    ''' are "tvlv-user_" plus the user number.
    ''' </summary>
    Public Function Get_UsersShortX_lv1(ByVal lv1 As ctrl_lv) As Boolean
        Dim ZeilenNummer, xAnzahl, DBErrNumber As Integer
        Dim YnurDBA As Boolean
        Dim XField As String
        Dim xUserIsDba As Boolean
        Dim userData() As String
        Dim XAccess As String
        Dim dxItem As ListViewItem
        Dim YAnzahl As Integer
        Dim YAnzFld, ykennwort As Integer
        Dim ReadDBerror, CheckMndt As Boolean
        Dim arrRowCnt As Integer
        Dim arrSysusersPerms(,) As String
        ' Index 3 is ZGR_BEDIENER; with no rights there the operator sees only its own row and no
        ' count is made.
        YnurDBA = (ZUGRIFFSRECHT(3) = 0)
        ' Headers are prepared on els4F.lvCol and copied to lv1, so the columns set here must
        ' match the subitems added per row below.
        With els4F.lvCol
            .Clear(True) '15.02.04
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(435), CPixelsX(2000))
            .ColumnHeaders.Add(LG(409)) 'Beschreibung
            If ShowMandant Then
                .ColumnHeaders.Add(LG(211), CPixelsX(1885)) 'Mandant_Nr
            End If
            If UserIsDBA Then
                .ColumnHeaders.Add("DBA", CPixelsX(1000), HorizontalAlignment.Center)
            End If
            .FitColumnWidth1(2, 1500)
        End With
        CopyColumnHeaders(els4F.lvCol, lv1)
        Dim XSortierfolge, XSqlStatement As String
        Dim XTable As String
        If USE_MSSQL Then
            If MSSQL_2005 Then
                XTable = "quadalin.VBediener2"
            Else
                XTable = "sysusers"
            End If
        ElseIf USE_FBSQL Then
            XTable = "users"
        Else
            XTable = "sys.SysUserPerms" 'must be first authorisation systemtable !
        End If
        If YnurDBA Then
            If USE_MSSQL Then
                XSqlStatement = "where name=" & AddHk(bediener)
            Else
                XSqlStatement = "where user_name=" & AddHk(bediener)
            End If
            xAnzahl = 1
        Else
            XField = "count(*)"
            Dim xUser As String
            ' System, service and built-in accounts are left out. SQL Server 2005 also drops
            ' INFORMATION_SCHEMA and keeps only useruid below 16384.
            xUser = "'sys','dba','public','dbo','quadalin','elsline','elsza','sa'"
            xUser = AddByComma1(xUser, AddHk("SYSDBA")) '26.09.06
            xUser = AddByComma1(xUser, AddHk("DOMELSDBA")) '26.09.06
            xUser = AddByComma1(xUser, "'EXTENV_MAIN','EXTENV_WORKER'")
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    xUser = AddByComma1(xUser, "'INFORMATION_SCHEMA'")
                    XSqlStatement = "where (useruid < 16384) and not name in(" & xUser & ")"
                Else
                    XSqlStatement = "where not (name IN (" & xUser & "))"
                    XSqlStatement = XSqlStatement & " and not (status = 0)"
                End If
            ElseIf USE_FBSQL Then
                XSqlStatement = "where not (user_name IN (" & xUser & "))"
            Else
                XSqlStatement = "where (user_group = 'N') and not (user_name IN (" & xUser & "))"     'a.4
            End If
            XSortierfolge = ""
            arrRowCnt = 1
            xAnzahl = 1
            ReDim arrSysusersPerms(xAnzahl, arrRowCnt)
            ' This first read returns count(*) in arrSysusersPerms(1, 1); that value sizes the
            ' array for the second read.
            If Not ReadXRowsXFields(XTable, XField, XSqlStatement, XSortierfolge, _
                                    arrRowCnt, xAnzahl, arrSysusersPerms, 100, _
                                    DBErrNumber, ReadDBerror, 0, 0) Then
                Erase arrSysusersPerms
                Exit Function
            End If
            ' A count of 0 is a success with an empty list.
            xAnzahl = valI(arrSysusersPerms(1, 1))
            If xAnzahl = 0 Then
                Erase arrSysusersPerms
                Get_UsersShortX_lv1 = True
                Exit Function
            End If
        End If
        If USE_MSSQL Then
            If MSSQL_2005 Then
                XField = "name,groupuid"
            Else
                XField = "name,roles"
            End If
            XSortierfolge = "order by name"
        ElseIf USE_FBSQL Then
            XField = "user_name,Zugriffsrechte"
            XSortierfolge = "order by user_name"
        Else
            XField = "user_name,dbaauth"
            XSortierfolge = "order by user_name"
        End If
        ' Two fields per row: the name and the backend's DBA indicator.
        arrRowCnt = 2
        ReDim arrSysusersPerms(xAnzahl, arrRowCnt)
        If Not ReadXRowsXFields(XTable, XField, XSqlStatement, XSortierfolge, _
                                arrRowCnt, xAnzahl, arrSysusersPerms, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrSysusersPerms
            Exit Function
        End If
        For ZeilenNummer = 1 To DBErrNumber
            xUserIsDba = False
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    Dim bytWert As Byte
                    ' The comparison yields a Boolean that Option Strict Off converts to Byte.
                    ' True becomes 255, whose low bit is set, and False becomes 0.
                    bytWert = arrSysusersPerms(ZeilenNummer, 2) = "16384"
                    If bytWert And 1 Then
                        XAccess = LG(70) 'Ja
                        xUserIsDba = True
                    Else
                        XAccess = "---"
                    End If
                Else
                    Dim bytWert As Byte
                    bytWert = valHexStrB(Mid$(arrSysusersPerms(ZeilenNummer, 2), 1, 2))
                    If bytWert And 1 Then
                        XAccess = LG(70) 'Ja
                        xUserIsDba = True
                    Else
                        XAccess = "---"
                    End If
                End If
            ElseIf USE_FBSQL Then
                If arrSysusersPerms(ZeilenNummer, 2) = StringS(UCase$("o"), MAX_ZUGRIFFSRECHTE) Then
                    XAccess = LG(70) 'Ja
                    xUserIsDba = True
                Else
                    XAccess = "---"
                End If
            Else
                If arrSysusersPerms(ZeilenNummer, 2) = "Y" Then
                    XAccess = LG(70) 'Ja
                    xUserIsDba = True
                Else
                    XAccess = "---"
                End If
            End If
            ' ReDim gives fresh indexes 0 to 6 for each row, so no values carry over;
            ' Get_User_Desc fills 1 to 6.
            ReDim userData(6)
            ' xUserIsDba lets Get_User_Desc skip the xx5 lookup for DBA users.
            If Get_User_Desc(arrSysusersPerms(ZeilenNummer, 1), xUserIsDba, userData) Then
                If userData(1) <> "0" Then
                    Dim ulvTag As String
                    ulvTag = "tvlv-user_" & userData(1)
                    dxItem = lv1.ListItems.Add(ulvTag, arrSysusersPerms(ZeilenNummer, 1), 5)
                    dxItem.SubItems.Add(userData(2))
                    If ShowMandant Then
                        dxItem.SubItems.Add(Format2(userData(5), userData(6))) 'XMandant
                    End If
                    If UserIsDBA Then
                        dxItem.SubItems.Add(XAccess)
                    End If
                End If
            End If
        Next
        Erase arrSysusersPerms
        Get_UsersShortX_lv1 = True
    End Function
    ''' <summary>
    ''' Same quadalin connection wrapping as Get_User_DBAauth, for the full user list.
    ''' </summary>
    Public Function Get_Users_lv2(ByVal lv2 As ctrl_lv, _
                                  ByVal IsRefresh As Boolean) As Boolean
        If MSSQL_2005 And Not UserIsDBA Then
            If Not ConnectAsQuadalin() Then
                DisconnectQuadalin()
                Exit Function
            End If
        End If
        Get_Users_lv2 = Get_UsersX_lv2(lv2, IsRefresh)
        If MSSQL_2005 And Not UserIsDBA Then
            DisconnectQuadalin()
        End If
    End Function
    ''' <summary>
    ''' Builds the full user list in lv2 like Get_UsersShortX_lv1, adding number, DBA flag, mandant
    ''' and last-change columns. It also resets the title, status text and help context. Keys are
    ''' "U-" plus the user number formatted by str0S; Delete_User and Handle_Users read the number
    ''' back from the third character. When no user is found a message is shown.
    ''' </summary>
    Public Function Get_UsersX_lv2(ByVal lv2 As ctrl_lv, _
                                  ByVal IsRefresh As Boolean) As Boolean
        Dim ZeilenNummer, DBErrNumber, xAnzahl As Integer
        Dim YnurDBA As Boolean
        Dim XField, xString As String
        Dim uItm As ListViewItem
        Dim XkeyTvLv As String
        Dim xUserIsDba, ProcOK As Boolean
        Dim userData() As String
        Dim XAccess As String
        Dim YAnzahl As Integer
        Dim YAnzFld, ykennwort As Integer
        Dim ReadDBerror, CheckMndt As Boolean
        Dim arrRowCnt As Integer
        Dim arrSysusersPerms(,) As String
        ' Without rights on area 3 the title uses a different text and only the operator's own row
        ' is listed.
        YnurDBA = (ZUGRIFFSRECHT(3) = 0)
        els4F.lv2_ClearTitle(True)
        lv2.Tag = "Key_Users"
        If YnurDBA Then
            els4F.lblTitle.Text = LG(434)
        Else
            els4F.lblTitle.Text = LG(424)
        End If
        Last_EditTitle = els4F.lblTitle.Text
        Last_Edit = UCase$(LG(425))
        els4F.sb2.Items.Item(0).Text = Last_Edit
        els4F.HelpContextID = 4310
        ' Columns run name, number, description, DBA, mandant, changed on, changed by. The
        ' subitems below are added in the same order and under the same conditions.
        With els4F.lvCol
            .Clear(True) '15.02.04
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(435), CPixelsX(2000))
            .ColumnHeaders.Add(LG(436), CPixelsX(685), HorizontalAlignment.Center) 'UserNr
            .ColumnHeaders.Add(LG(409)) 'Beschreibung
            If UserIsDBA Then
                .ColumnHeaders.Add("DBA", CPixelsX(1085), HorizontalAlignment.Center)
            End If
            If ShowMandant Then
                .ColumnHeaders.Add(LG(211), CPixelsX(1885)) 'Mandant_Nr
            End If
            .ColumnHeaders.Add(LG(150), CPixelsX(1545)) 'LetzteAenderung_am
            .ColumnHeaders.Add(LG(151), CPixelsX(1685)) 'LetzteAenderung_von
            .FitColumnWidth1(3, 1500)
        End With
        CopyColumnHeaders(els4F.lvCol, lv2)
        Dim XSortierfolge, XSqlStatement As String
        Dim XTable As String
        If USE_MSSQL Then
            If MSSQL_2005 Then
                XTable = "quadalin.VBediener2"
            Else
                XTable = "sysusers"
            End If
        ElseIf USE_FBSQL Then
            XTable = "users"
        Else
            XTable = "sys.SysUserPerms" 'must be first authorisation systemtable !
        End If
        If YnurDBA Then
            If USE_MSSQL Then
                XSqlStatement = "where name=" & AddHk(bediener)
            Else
                XSqlStatement = "where user_name=" & AddHk(bediener)
            End If
            xAnzahl = 1
        Else
            XField = "count(*)"
            Dim xUser As String
            xUser = "'sys','dba','public','dbo','quadalin','elsline','elsza','sa'"
            xUser = AddByComma1(xUser, AddHk("SYSDBA")) '26.09.06
            xUser = AddByComma1(xUser, AddHk("DOMELSDBA")) '26.09.06
            xUser = AddByComma1(xUser, "'EXTENV_MAIN','EXTENV_WORKER'")
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    xUser = AddByComma1(xUser, "'INFORMATION_SCHEMA'")
                    XSqlStatement = "where (useruid < 16384) and not name in(" & xUser & ")"
                Else
                    XSqlStatement = "where not (name IN (" & xUser & "))"
                    XSqlStatement = XSqlStatement & " and not (status = 0)"
                End If
            ElseIf USE_FBSQL Then
                XSqlStatement = "where not (user_name IN (" & xUser & "))"
            Else
                XSqlStatement = "where (user_group = 'N') and not (user_name IN (" & xUser & "))"     'a.4
            End If
            XSortierfolge = ""
            arrRowCnt = 1
            xAnzahl = 1
            ReDim arrSysusersPerms(xAnzahl, arrRowCnt)
            ProcOK = ReadXRowsXFields(XTable, XField, XSqlStatement, XSortierfolge, _
                                      arrRowCnt, xAnzahl, arrSysusersPerms, 100, _
                                      DBErrNumber, ReadDBerror, 0, 0)
            If Not ProcOK Then
                Erase arrSysusersPerms
                Exit Function
            End If
            xAnzahl = valI(arrSysusersPerms(1, 1))
            If xAnzahl = 0 Then
                MsgBox1(LG(437), MsgBoxStyle.Information, "")
                Erase arrSysusersPerms
                Get_UsersX_lv2 = True
                Exit Function
            End If
        End If
        If USE_MSSQL Then
            If MSSQL_2005 Then
                XField = "name,groupuid"
            Else
                XField = "name,roles"
            End If
            XSortierfolge = "order by name"
        ElseIf USE_FBSQL Then
            XField = "user_name,Zugriffsrechte"
            XSortierfolge = "order by user_name"
        Else
            XField = "user_name,dbaauth"
            XSortierfolge = "order by user_name"
        End If
        arrRowCnt = 2
        ReDim arrSysusersPerms(xAnzahl, arrRowCnt)
        If Not ReadXRowsXFields(XTable, XField, XSqlStatement, XSortierfolge, _
                                arrRowCnt, xAnzahl, arrSysusersPerms, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrSysusersPerms
            Exit Function
        End If
        For ZeilenNummer = 1 To DBErrNumber
            xUserIsDba = False
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    Dim bytWert As Byte
                    bytWert = arrSysusersPerms(ZeilenNummer, 2) = "16384"
                    If bytWert And 1 Then
                        XAccess = LG(70) 'Ja
                        xUserIsDba = True
                    Else
                        XAccess = "---"
                    End If
                Else
                    Dim bytWert As Byte
                    bytWert = valHexStrB(Mid$(arrSysusersPerms(ZeilenNummer, 2), 1, 2))
                    If bytWert And 1 Then
                        XAccess = LG(70) 'Ja
                        xUserIsDba = True
                    Else
                        XAccess = "---"
                    End If
                End If
            ElseIf USE_FBSQL Then
                If arrSysusersPerms(ZeilenNummer, 2) = StringS(UCase$("o"), MAX_ZUGRIFFSRECHTE) Then
                    XAccess = LG(70) 'Ja
                    xUserIsDba = True
                Else
                    XAccess = "---"
                End If
            Else
                If arrSysusersPerms(ZeilenNummer, 2) = "Y" Then
                    XAccess = LG(70) 'Ja
                    xUserIsDba = True
                Else
                    XAccess = "---"
                End If
            End If
            ReDim userData(6)
            If Get_User_Desc(arrSysusersPerms(ZeilenNummer, 1), xUserIsDba, userData) Then
                If userData(1) <> "0" Then
                    XkeyTvLv = "U-" & str0S(userData(1), 3)
                    uItm = lv2.ListItems.Add(XkeyTvLv, arrSysusersPerms(ZeilenNummer, 1), 5)
                    uItm.SubItems.Add(userData(1)) 'UserNr
                    uItm.SubItems.Add(userData(2)) 'Beschreibung
                    If UserIsDBA Then
                        uItm.SubItems.Add(XAccess)
                    End If
                    If ShowMandant Then
                        uItm.SubItems.Add(Format2(userData(5), userData(6))) 'XMandant
                    End If
                    uItm.SubItems.Add(DateTimeDbToSort(userData(3))) 'LetzteAenderung_am
                    uItm.SubItems.Add(userData(4)) 'LetzteAenderung_von
                End If
            End If
        Next
        Erase arrSysusersPerms
        Get_UsersX_lv2 = True
    End Function
    ''' <summary>
    ''' Offers every number from 1 to MAX_USER not yet used in quadalin.Users. It then opens userF in
    ''' insert mode for the chosen number and afterwards selects the new user in lv2.
    ''' </summary>
    Private Sub Insert_User(ByVal lv2 As ctrl_lv)
        Dim YAnzahl, YAnzFld As Integer
        Dim nicht_gefunden As Boolean
        Dim ReadDBerror, CheckMndt As Boolean
        Dim DBErrNumber As Integer
        Dim XFree_User_Part1, XFree_User_Part2 As String
        Dim gefunden As Boolean
        Dim arrUser(,) As String
        Dim yRet As Integer

        els4F.lv12_Unselect(False)
        Dim ybtnResult As DialogResult
        With selectF
            .Text = LG(438) 'Neue Nummer erfassen         
            .lblSelect.Text = LG(439) 'freie Nummer auswählen
            .lvSelect.Clear(True) '15.02.04
            .lvSelect.ColumnHeaders.Add(LG(440), CPixelsX(CTwipsX(.lvSelect.Width) - 345), HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False
        End With
        Dim i1, i2 As Integer
        YAnzFld = 1
        YAnzahl = MAX_USER
        ReDim arrUser(YAnzahl, YAnzFld)
        If Not ReadXRowsXFields("quadalin.Users", "UserNr", "where UserNr >0", "order by UserNr asc", _
                                YAnzFld, YAnzahl, arrUser, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase arrUser
            Exit Sub
        End If
        ' Every number from 1 to MAX_USER is compared as text with the numbers read. With 1, 2 and
        ' 4 taken and a limit of 5, numbers 3 and 5 are offered.
        For i1 = 1 To MAX_USER
            gefunden = False
            For i2 = 1 To DBErrNumber
                If arrUser(i2, 1) = CStr(i1) Then
                    gefunden = True
                    Exit For
                End If
            Next i2
            If Not gefunden Then
                ' The number is later read from the third character of selectF.Tag, so the "U-"
                ' plus number form of the key must be kept.
                XFree_User_Part1 = using1S("U-#", str0(i1, 4))
                selectF.lvSelect.ListItems.Add(XFree_User_Part1, LG(65) & ":" & Str(i1), ACCESS_ALL)
            End If
        Next
        Erase arrUser
        selectF.HelpContextID = 4310
        ybtnResult = selectF.ShowDialog()
        DoEvents(False)
        If ybtnResult <> DialogResult.OK Then
            Exit Sub
        End If
        ' xxuser hands userF the new user's number and empty defaults, with access starting as
        ' MAX_ZUGRIFFSRECHTE '@' characters.
        xxuser.UserNr = valI(Mid(CStr(selectF.Tag), 3))
        xxuser.UserDesc.Value = ""
        xxuser.Username.Value = ""
        xxuser.UserAccess.Value = StringS("@", MAX_ZUGRIFFSRECHTE)
        ' From here on, errors go to err_handler, which stores the error number in yRet and
        ' resumes. A non-zero yRet after the dialog unloads userF and counts as Abort.
        On Error GoTo err_handler
        userF.Tag = "insert"
        ybtnResult = userF.ShowDialog()
        DoEvents(False)
        If yRet <> 0 Then
            userF.Unload()
            ybtnResult = DialogResult.Abort
        End If
        ' After OK the list is reloaded, then the new user is found by the number in its key and
        ' selected.
        If ybtnResult = DialogResult.OK Then
            pause(100) 'wait sql-server
            Get_Users_lv2(lv2, False)
            Dim xNr As Integer
            With lv2
                For xNr = 0 To .ListItems.Count - 1
                    If valI(Mid(.ListItems.Item(xNr).Name, 3)) = xxuser.UserNr Then
                        .ListItems.Item(xNr).EnsureVisible()
                        .ListItems.Item(xNr).Selected = True '13.02.04
                        els4F.lv2_RefreshTitle()
                        els4F.Refresh_tv1(True, False, False)
                        Exit For
                    End If
                Next
            End With
        End If
        Exit Sub
err_handler:
        yRet = Err.Number
        Display_ErrMsg(Err, MODULE_NAME, "Insert_Users", "", False)
        Resume Next
    End Sub
    ''' <summary>
    ''' Firebird only. Asks the service manager, logged in as SYSDBA with sysdbaPwd, for its
    ''' tab-separated user list. Returns True only when uid appears in that list and a second call
    ''' as uid with pwd fails. A listed user whose call succeeds, an unlisted user and a failed
    ''' first call all give False; the first call's failure is shown with its codes.
    ''' </summary>
    Public Function SearchFbUser(ByVal uid As String, _
                                 ByVal pwd As String) As Boolean
        Dim sName As String
        Dim ISC_ErrCode, OSErrCode As Integer
        Dim x, XErrMsg, XSqlStatement As String
        Dim arrS() As String
        Dim xx As Integer
        Dim Uinfo As String
        Uinfo = ""
        XErrMsg = ""
        If Not USE_FBSQL Then
            Exit Function
        End If
        Dim FbSvcMGr As New FbSvcMGrCls
        FbSvcMGr.ISC_ServerName = SelectFbServerName()
        '-----
        If Not FbSvcMGr.ISC_HandleUserInfo("SYSDBA", sysdbaPwd, Uinfo) Then
            FbSvcMGr.ISC_ErrorMessage(OSErrCode, ISC_ErrCode, XErrMsg)
            XSqlStatement = "SQL Returncode: " & CStr(OSErrCode) & vbNewLine
            XSqlStatement = XSqlStatement & "Firebird Returncode: " & CStr(ISC_ErrCode) & vbNewLine
            XSqlStatement = XSqlStatement & "Error: " & XErrMsg
            MsgBoxDbg(XSqlStatement, MsgBoxStyle.Exclamation, "")
            GoTo End_Function
        End If
        sName = ""
        ' Names are compared exactly, so the case of uid must match the server's list.
        arrS = Split(Uinfo, vbTab, , vbTextCompare)
        For xx = 0 To UBound(arrS)
            If arrS(xx) = uid Then
                If Not FbSvcMGr.ISC_HandleUserInfo(uid, pwd, Uinfo) Then
                    FbSvcMGr.ISC_ErrorMessage(OSErrCode, ISC_ErrCode, XErrMsg)
                    SearchFbUser = True 'Incorrect Password
                End If
                Exit For
            End If
        Next
        '-----
End_Function:
        If Uinfo <> "" Then
            Erase arrS
        End If
        FbSvcMGr = Nothing
    End Function
    '--------------------------------------------------
    'Fb25
    Private Const iscAction_AddUser As Byte = 4
    Private Const iscAction_DeleteUser As Byte = 5
    Private Const iscAction_ModifyUser As Byte = 6
    ''' <summary>
    ''' SYSDBA password for Firebird service calls. InsertUserOtherData_xx1 fills it; otherwise,
    ''' while still empty, SelectUserOtherData_xx1 fills it from Get_UserX_DBAauth.
    ''' </summary>
    Public sysdbaPwd As String
    ''' <summary>
    ''' Firebird only. Runs one service manager user action (add, delete or modify) as SYSDBA with
    ''' sysdbaPwd. A failed add with OS code -803 and one of two server codes is retried as a
    ''' modify, and success there counts. A failure with -902 and 335544472 shows LG(776) and
    ''' LG(777); any other failure shows the raw codes. Returns True only on success.
    ''' </summary>
    Private Function HandleFbUsers(ByVal iscAction As Byte, _
                                   ByVal uid As String, _
                                   ByVal pwd As String) As Boolean
        Dim sName As String
        Dim ISC_ErrCode, OSErrCode As Integer
        Dim x, XErrMsg, XSqlStatement As String
        XErrMsg = ""
        If Not USE_FBSQL Then
            Exit Function
        End If
        Dim FbSvcMGr As New FbSvcMGrCls
        FbSvcMGr.ISC_ServerName = SelectFbServerName()
        '-----
        If Not FbSvcMGr.ISC_HandleUser(iscAction, "SYSDBA", sysdbaPwd, uid, pwd) Then
            FbSvcMGr.ISC_ErrorMessage(OSErrCode, ISC_ErrCode, XErrMsg)
            If iscAction = iscAction_AddUser Then
                If OSErrCode = -803 And (ISC_ErrCode = 335544349 Or ISC_ErrCode = 335544665) Then 'Duplikat
                    If FbSvcMGr.ISC_HandleUser(iscAction_ModifyUser, "SYSDBA", sysdbaPwd, uid, pwd) Then
                        GoTo ProcOK
                    End If
                    FbSvcMGr.ISC_ErrorMessage(OSErrCode, ISC_ErrCode, XErrMsg)
                End If
            End If
            ' After a failed retry the codes are read again, so this test and the message refer to
            ' the modify attempt.
            If OSErrCode = -902 And ISC_ErrCode = 335544472 Then 'KeinAdminRecht
                XSqlStatement = LG(776) & vbNewLine 'Admin-Recht:
                XSqlStatement = XSqlStatement & LG(777)
                MsgBoxDbg(XSqlStatement, MsgBoxStyle.Exclamation, "")
                Exit Function
            End If
            XSqlStatement = "SQL Returncode: " & CStr(OSErrCode) & vbNewLine
            XSqlStatement = XSqlStatement & "Firebird Returncode: " & CStr(ISC_ErrCode) & vbNewLine
            XSqlStatement = XSqlStatement & "Error: " & XErrMsg
            MsgBoxDbg(XSqlStatement, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If
ProcOK:
        HandleFbUsers = True
    End Function
    ''' <summary>
    ''' Entry point for the user list commands. IdxMode 0 inserts (needs insert right on area 3), 1
    ''' edits the user in SelectedKey through userF, and 5 deletes the selection (needs delete
    ''' right). Other values do nothing. Errors are shown and execution resumes at the next line,
    ''' with yRet telling the edit branch an error occurred.
    ''' </summary>
    Public Sub Handle_Users(ByVal lv2 As ctrl_lv, _
                            ByVal IdxMode As Integer)
        Dim yRet As Integer

        On Error GoTo err_handler
        Select Case IdxMode
            Case 0
                If Not Check_Access(ZGR_BEDIENER, ACCESS_INSERT) Then
                    Exit Sub
                End If
                Insert_User(lv2)
            Case 1
                ' An empty key beeps, and "multiselect" shows LG(153), because only one user can
                ' be edited at a time.
                Dim XacKey As String = SelectedKey
                Select Case XacKey
                    Case "" : BeepZ() : Exit Sub
                    Case "multiselect" : MsgBox1(LG(153), MsgBoxStyle.Information, "") : Exit Sub
                End Select
                userF.Tag = "update"
                ' The number comes from the key's third character on; the other fields are set to
                ' "?" before userF opens in update mode.
                xxuser.UserNr = valI(Mid$(SelectedKey, 3))
                xxuser.Username.Value = "?"
                xxuser.UserDesc.Value = "?"
                xxuser.UserAccess.Value = "?"
                Dim xBreak, ybtnResult As DialogResult
                ybtnResult = userF.ShowDialog()
                DoEvents(False)
                If yRet <> 0 Then
                    userF.Unload()
                    ybtnResult = DialogResult.Abort
                End If
                If ybtnResult = DialogResult.OK Then
                    pause(100) 'wait sql-server
                    Get_Users_lv2(lv2, False)
                    Dim xNr As Integer
                    With lv2
                        For xNr = 0 To .ListItems.Count - 1
                            If valI(Mid(.ListItems.Item(xNr).Name, 3)) = xxuser.UserNr Then
                                .ListItems.Item(xNr).EnsureVisible()
                                .ListItems.Item(xNr).Selected = True '13.02.04
                                els4F.lv2_RefreshTitle()
                                els4F.Refresh_tv1(True, False, False)
                            End If
                        Next
                    End With
                    '-----------------------------------------------------------------
                End If
            Case 5
                If Not Check_Access(ZGR_BEDIENER, ACCESS_DELETE) Then
                    Exit Sub
                End If
                Delete_Users_lv2(lv2)
        End Select
        Exit Sub
err_handler:
        yRet = Err.Number
        Display_ErrMsg(Err, MODULE_NAME, "Handle_Users", "", False)
        Resume Next
    End Sub
    ''' <summary>
    ''' Removes a user's login. On SQL Server it runs sp_revokedbaccess and sp_droplogin with
    ''' autocommit on. On Firebird it deletes the server user; otherwise it runs revoke connect.
    ''' When lbl is given, it shows each statement.
    ''' </summary>
    Public Function Revoke_Connect(ByVal lbl As Label, _
                                   ByVal Username As String) As Boolean
        Dim XSqlStatement As String
        Dim SqlErr As Boolean
        If USE_MSSQL Then
            '--------------------------------------------
            'CHECK_USER
            If SwitchAutoCommit(True) Then
                XSqlStatement = using1S("sp_revokedbaccess '#'", SqlLiteral(Username))
                If Not lbl Is Nothing Then
                    lbl.Text = XSqlStatement
                    lbl.Refresh()
                    pause(100)
                End If
                ' Neither procedure's outcome is checked; the result is True as soon as autocommit
                ' could be switched on.
                SQL_ExecSqlStatement(XSqlStatement, 100101, SqlErr, False)
                XSqlStatement = using1S("sp_droplogin '#'", SqlLiteral(Username))
                If Not lbl Is Nothing Then
                    lbl.Text = XSqlStatement
                    lbl.Refresh()
                    pause(100)
                End If
                SQL_ExecSqlStatement(XSqlStatement, 100101, SqlErr, False)
                Revoke_Connect = True
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            ' The label text only names the service action; HandleFbUsers performs the deletion.
            XSqlStatement = using1S("isc_action_svc_delete_user ""#""", Username)
            If Not lbl Is Nothing Then
                lbl.Text = XSqlStatement
                lbl.Refresh()
            End If
            Revoke_Connect = HandleFbUsers(iscAction_DeleteUser, Username, "")
        Else
            XSqlStatement = using1S("revoke connect from ""#""", SqlQuotedName(Username))
            If Not lbl Is Nothing Then
                lbl.Text = XSqlStatement
                lbl.Refresh()
            End If
            Revoke_Connect = SQL_ExecSqlStatement(XSqlStatement, 0, SqlErr, True)
        End If
    End Function
    ''' <summary>
    ''' SQL Server only; other backends return False. It commits pending work, switches autocommit
    ''' on and sets the password with sp_password. The label shows one asterisk per password
    ''' character, while the executed statement carries the password with quotes doubled.
    ''' </summary>
    Public Function ChangePassword(ByVal lbl As Label, _
                                   ByVal Username As String, _
                                   ByVal Password As String) As Boolean
        Dim XSqlStatement As String
        Dim SqlErr As Boolean
        If Not USE_MSSQL Then
            Exit Function
        End If
        Commit()
        If SwitchAutoCommit(True) Then
            XSqlStatement = using2S("sp_password '#', '#'", StringS("*", Len(Password)), Username)
            lbl.Text = XSqlStatement
            lbl.Refresh()
            XSqlStatement = using2S("sp_password NULL, '#', '#'", Replace(Password, "'", "''"), SqlLiteral(Username))
            ChangePassword = SQL_ExecSqlStatement(XSqlStatement, 100101, SqlErr, False)
            SwitchAutoCommit(False)
        End If
    End Function
    ''' <summary>
    ''' Creates a login and database access for a user. On SQL Server it commits, switches
    ''' autocommit on, creates the login (CREATE LOGIN on 2005, sp_addlogin before that) and then
    ''' runs sp_grantdbaccess. On Firebird it adds the server user; otherwise it runs grant connect
    ''' with a password. Each label masks the password with asterisks.
    ''' </summary>
    Public Function Grant_Connect(ByVal lbl As Label, _
                                  ByVal Username As String, _
                                  ByVal Password As String) As Boolean
        Dim XSqlStatement As String
        Dim SqlErr, ProcOK As Boolean
        If USE_MSSQL Then
            Commit()
            If SwitchAutoCommit(True) Then
                ' This statement is built only for the label, with the password masked; the
                ' executed one follows.
                XSqlStatement = using2S("sp_addlogin '#', '#'", Username, StringS("*", Len(Password))) & ", " & AddHk(DB_NAME)
                lbl.Text = XSqlStatement
                lbl.Refresh()
                pause(100)
                If MSSQL_2005 Then
                    ' The name goes into a bracketed identifier with ] doubled, and the password
                    ' into a literal with ' doubled; DB_NAME is inserted as it stands.
                    XSqlStatement = String.Format("CREATE LOGIN {0} with Password = '{1}', CHECK_POLICY = OFF, DEFAULT_DATABASE = {2}" _
                                         , "[" & Replace(Username, "]", "]]") & "]", Replace(Password, "'", "''"), DB_NAME)
                Else
                    XSqlStatement = using2S("sp_addlogin '#', '#'", SqlLiteral(Username), Replace(Password, "'", "''")) & ", " & AddHk(DB_NAME)
                End If
                ProcOK = SQL_ExecSqlStatement(XSqlStatement, 100101, SqlErr, False)
                ' LastSqlError 15025 after the login step still counts as success, so the access
                ' step runs; 15023 after the access step likewise leaves ProcOK True.
                If Not ProcOK AndAlso LastSqlError = 15025 Then
                    ProcOK = True
                End If
                If ProcOK Then
                    XSqlStatement = using2S("sp_grantdbaccess '#', '#'", SqlLiteral(Username), SqlLiteral(Username))
                    lbl.Text = XSqlStatement
                    lbl.Refresh()
                    pause(100)
                    ProcOK = SQL_ExecSqlStatement(XSqlStatement, 100101, SqlErr, False)
                    If Not ProcOK AndAlso LastSqlError = 15023 Then
                        ProcOK = True
                    End If
                End If
                Grant_Connect = ProcOK
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            XSqlStatement = using1S("isc_action_svc_add_user ""#""", Username)
            lbl.Text = XSqlStatement
            lbl.Refresh()
            Grant_Connect = HandleFbUsers(iscAction_AddUser, Username, Password)
        Else
            XSqlStatement = using2S("grant connect to ""#"" identified by ""#""", _
                                    Username, StringS("*", Len(Password)))
            lbl.Text = XSqlStatement
            lbl.Refresh()
            ' The executed statement quotes name and password with double quotes doubled; the
            ' label shows only asterisks for the password.
            XSqlStatement = using2S("grant connect to ""#"" identified by ""#""", _
                                    SqlQuotedName(Username), SqlQuotedName(Password))
            Grant_Connect = SQL_ExecSqlStatement(XSqlStatement, 0, SqlErr, True)
        End If
    End Function
    ''' <summary>
    ''' Makes a user DBA: db_owner role membership on SQL Server, grant DBA on the third backend.
    ''' Firebird returns True without any statement; there DBA status is read from the access string
    ''' in Get_UserX_DBAauth.
    ''' </summary>
    Public Function Grant_DBA(ByVal lbl As Label, _
                              ByVal Username As String) As Boolean
        Dim XSqlStatement As String
        Dim SqlErr As Boolean

        If USE_MSSQL Then
            If SwitchAutoCommit(True) Then
                XSqlStatement = using1S("sp_addrolemember 'db_owner', '#'", SqlLiteral(Username))
                lbl.Text = XSqlStatement
                lbl.Refresh()
                If SQL_ExecSqlStatement(XSqlStatement, 100101, SqlErr, False) Then
                    Grant_DBA = True
                End If
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            'Silent
            Grant_DBA = True
        Else
            XSqlStatement = using1S("grant DBA to ""#""", SqlQuotedName(Username))
            lbl.Text = XSqlStatement
            lbl.Refresh()
            Grant_DBA = SQL_ExecSqlStatement(XSqlStatement, 0, SqlErr, True)
        End If
    End Function
    ''' <summary>
    ''' Counterpart of Grant_DBA with the same per-backend split; Firebird again returns True
    ''' without a statement.
    ''' </summary>
    Public Function Revoke_DBA(ByVal lbl As Label, _
                               ByVal Username As String) As Boolean
        Dim XSqlStatement As String
        Dim SqlErr As Boolean
        If USE_MSSQL Then
            If SwitchAutoCommit(True) Then
                XSqlStatement = using1S("sp_droprolemember 'db_owner', '#'", SqlLiteral(Username))
                lbl.Text = XSqlStatement
                lbl.Refresh()
                Revoke_DBA = SQL_ExecSqlStatement(XSqlStatement, 100101, SqlErr, False)
                SwitchAutoCommit(False)
            End If
        ElseIf USE_FBSQL Then
            'Silent
            Revoke_DBA = True
        Else
            XSqlStatement = using1S("revoke DBA from ""#""", SqlQuotedName(Username))
            lbl.Text = XSqlStatement
            lbl.Refresh()
            Revoke_DBA = SQL_ExecSqlStatement(XSqlStatement, 0, SqlErr, True)
        End If
    End Function
    ''' <summary>
    ''' Rewrites the grants for the right area behind tool strip tbIndex of userF, whose Tag holds
    ''' the area. The wanted rights are the checked buttons, limited to the operator's own mask for
    ''' that area. For each table of the area it first revokes what the operator could grant, then
    ''' grants the wanted rights, and does the same with select on the area's views. Returns True
    ''' only when every statement succeeds; the first failure stops it.
    ''' </summary>
    Public Function Grant_Tb_Access(ByVal lbl As Label, _
                                    ByVal Username As String, _
                                    ByVal SetGrantOption As Boolean, _
                                    ByVal tbIndex As Integer, _
                                    ByVal EditedUserIsDBA As Boolean) As Boolean
        ' ZgrStammHelp collects the rights of areas 10 to 13 across calls. Calls must therefore
        ' run 10, then 11 to 13, then 14; only area 14 issues statements, with the union of all
        ' five.
        Static ZgrStammHelp As Integer
        Dim TbUser() As String
        ReDim TbUser(20)
        Dim TbSoll() As String
        ReDim TbSoll(20)
        Dim helpIOdev() As Boolean
        ReDim helpIOdev(20)
        Dim helpINdev() As Boolean
        ReDim helpINdev(20)
        Dim i As Integer
        Dim XTbAccess As Integer
        Dim XTbLen, xdeltaLen As Integer
        Dim XTbSet As Integer
        Dim info As String
        Dim XSqlStatement, XOpt As String
        Dim SqlErr As Boolean
        Dim xToolStrip As ToolStrip
        ' Username is escaped once here for the double-quoted name used in every statement.
        Username = SqlQuotedName(Username)
        With userF
            ' tbIndex 1 to 9 picks tb1 to tb9; any other value picks tb0.
            Select Case tbIndex
                Case 1 : xToolStrip = .tb1
                Case 2 : xToolStrip = .tb2
                Case 3 : xToolStrip = .tb3
                Case 4 : xToolStrip = .tb4
                Case 5 : xToolStrip = .tb5
                Case 6 : xToolStrip = .tb6
                Case 7 : xToolStrip = .tb7
                Case 8 : xToolStrip = .tb8
                Case 9 : xToolStrip = .tb9
                Case Else : xToolStrip = .tb0
            End Select
        End With
        Dim xUserAccess As Integer
        ' Buttons 0, 2, 3 and 4 stand for select, insert, update and delete; item 1 is not read.
        xUserAccess = valI(CStr(xToolStrip.Tag))
        ' XTbSet is the operator's own mask, so a right is granted only if its button is checked
        ' and the operator holds it. With mask 7 and select and delete checked, XTbAccess becomes
        ' 1.
        XTbSet = ZUGRIFFSRECHT(xUserAccess)
        If CType(xToolStrip.Items(0), ToolStripButton).Checked Then
            If (XTbSet And 1) > 0 Then
                XTbAccess = 1
            End If
        End If
        If CType(xToolStrip.Items(2), ToolStripButton).Checked Then
            If (XTbSet And 2) > 0 Then
                XTbAccess = XTbAccess Or 2
            End If
        End If
        If CType(xToolStrip.Items(3), ToolStripButton).Checked Then
            If (XTbSet And 4) > 0 Then
                XTbAccess = XTbAccess Or 4
            End If
        End If
        If CType(xToolStrip.Items(4), ToolStripButton).Checked Then
            If (XTbSet And 8) > 0 Then
                XTbAccess = XTbAccess Or 8
            End If
        End If
        Select Case xUserAccess
            Case ZGR_ZEITZONEN
                ' Select is forced for area 1, and the view loop sets XTbAccess to 1 again, so the
                ' table and every listed view get at least select.
                If (XTbAccess And 1) = 0 Then
                    XTbAccess = XTbAccess Or 1
                End If
                XTbLen = 1
                TbUser(1) = "Zeitzonen"
                xdeltaLen = 8
                TbSoll(1) = "VEls_Config"
                TbSoll(2) = "Els_VarConfig"
                TbSoll(3) = "VUsers"
                TbSoll(4) = "VMandanten"
                TbSoll(5) = "VDevices"
                TbSoll(6) = "Stamm_Typen"
                TbSoll(7) = "Ereignis_Nummern"
                TbSoll(8) = "Device_Typen"
                ' SQL Server 2005 adds one view and Firebird three objects to the select-only
                ' list.
                If USE_MSSQL Then
                    If MSSQL_2005 Then
                        xdeltaLen = 9
                        TbSoll(9) = "VBediener2"
                    End If
                End If
                If USE_FBSQL Then
                    xdeltaLen = 11
                    TbSoll(9) = "User_OtherData"
                    TbSoll(10) = "Els_Config"
                    TbSoll(11) = "Mandanten"
                End If
            Case ZGR_GERAETE
                If (XTbAccess And 1) = 0 Then
                    XTbAccess = XTbAccess Or 1
                End If
                ' With update granted, the devices area also gets insert and delete on list
                ' entries 2, 7, 8 and 12 to 16, for example Device_Zuordnung.
                If (XTbAccess And 4) > 0 Then
                    helpINdev(2) = True
                    helpIOdev(2) = True
                    helpINdev(7) = True
                    helpIOdev(7) = True
                    helpINdev(8) = True
                    helpIOdev(8) = True

                    helpINdev(12) = True
                    helpINdev(13) = True
                    helpINdev(14) = True
                    helpINdev(15) = True
                    helpINdev(16) = True

                    helpIOdev(12) = True
                    helpIOdev(13) = True
                    helpIOdev(14) = True
                    helpIOdev(15) = True
                    helpIOdev(16) = True
                End If
                XTbLen = 19
                TbUser(1) = "Devices"
                TbUser(2) = "Device_Zuordnung"
                TbUser(3) = "SPS_Config"
                TbUser(4) = "MFS_SPS_Zuordnung"
                TbUser(5) = "MandantenDevice"
                TbUser(6) = "Gruppen"
                TbUser(7) = "Device_GpZuordnung"
                TbUser(8) = "Lines"
                TbUser(9) = "Ereignis_Info_Devices"
                TbUser(10) = "SPS_Config_OEM"
                TbUser(11) = "OEM_SPS_Zuordnung"
                TbUser(12) = "Device_OtherData"
                TbUser(13) = "IO_Device_Zuordnung"
                TbUser(14) = "IO_ZE_Device_Zuordnung"
                TbUser(15) = "IO_Device_InputDesc"
                TbUser(16) = "IO_Device_OutputDesc"
                TbUser(17) = "SPS_Config_ACM"
                TbUser(18) = "ACM_SPS_Zuordnung"
                TbUser(19) = "OnlineStat"
                xdeltaLen = 12
                TbSoll(1) = "VDevice_Zuordnung"
                TbSoll(2) = "ZE_Buchungen"
                TbSoll(3) = "VMandantenDevice"
                TbSoll(4) = "VMandantenStamm"
                TbSoll(5) = "VGruppen"
                TbSoll(6) = "VGruppen_Zuordnung"
                TbSoll(7) = "VStamms_GpZuordnung"
                TbSoll(8) = "VDevice_GpZuordnung"
                TbSoll(9) = "VStamms_BE_GpZuordnung"
                TbSoll(10) = "VDevice_BE_GpZuordnung" 'Stamm/Hierarchie
                TbSoll(11) = "VDevice_Zuordnung2" 'Wg. ZE_Device_Zuordnung aller Geräte
                TbSoll(12) = "VIO_Device_Zuordnung"
            Case ZGR_BEDIENER
                XTbLen = 2
                TbUser(1) = "Users"
                TbUser(2) = "User_OtherData"
            Case ZGR_FEIERTAGE
                XTbLen = 3
                TbUser(1) = "FTagKalender"
                TbUser(2) = "Feiertage"
                TbUser(3) = "Ferientage"
            Case ZGR_SOMMERZEIT
                XTbLen = 1
                TbUser(1) = "Sommerzeit"
            ' Areas 10 to 13 only store their rights and issue no statements, since their table
            ' and view counts stay 0.
            Case ZGR_STAMMTYP_0
                ZgrStammHelp = XTbAccess
            Case ZGR_STAMMTYP_1, _
                 ZGR_STAMMTYP_2, _
                 ZGR_STAMMTYP_3
                ZgrStammHelp = ZgrStammHelp Or XTbAccess
            Case ZGR_STAMMTYP_4
                XTbAccess = XTbAccess Or ZgrStammHelp
                ' When the union includes update, insert is added for tables 2, 3, 6, 7, 9 and 10,
                ' and delete for those plus table 4. Table 11 gets both on SQL Server or Firebird.
                If (XTbAccess And 4) > 0 Then
                    helpINdev(2) = True
                    helpINdev(3) = True
                    helpIOdev(2) = True
                    helpIOdev(3) = True
                    helpIOdev(4) = True
                    helpINdev(6) = True
                    helpIOdev(6) = True
                    helpINdev(7) = True
                    helpIOdev(7) = True
                    helpINdev(9) = True
                    helpIOdev(9) = True
                    helpINdev(10) = True
                    helpIOdev(10) = True
                    If USE_MSSQL Or USE_FBSQL Then
                        helpINdev(11) = True
                        helpIOdev(11) = True
                    End If
                End If
                XTbLen = 10
                TbUser(1) = "Stamms"
                TbUser(2) = "Stamm_Picdata"
                TbUser(3) = "Device_Rechte"
                TbUser(4) = "Aufenthalt"
                TbUser(5) = "MandantenStamm"
                TbUser(6) = "Gruppen_Zuordnung"
                TbUser(7) = "Stamm_OtherData"
                TbUser(8) = "Device_TempRechte"
                TbUser(9) = "Stamm_GueltigX"
                TbUser(10) = "Stamm_Blacklist"
                If USE_MSSQL Or USE_FBSQL Then
                    XTbLen = 11
                    TbUser(11) = "Stamm_PicdataX"
                End If
                xdeltaLen = 5
                TbSoll(1) = "VStamms"
                TbSoll(2) = "VDevice_Rechte"
                TbSoll(3) = "Transponder_Typen"
                TbSoll(4) = "VDevice_TempRechte"
                TbSoll(5) = "VStamms_GueltigX"
        End Select
        '--------------------------Tabellen------------------------
        If XTbLen > 0 Then
            ' XTbLen is 0 for areas without tables, so nothing runs for them here.
            For i = 1 To XTbLen
                If TbUser(i) <> "" Then
                    ' The revoke lists the operator's own mask, taking back everything the
                    ' operator could have given; with XTbSet 0 no revoke is issued. ACCESS_ALL
                    ' becomes "all", or the four privileges spelled out on SQL Server 2005.
                    If XTbSet > 0 Then
                        If XTbSet = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                XOpt = "select,insert,update,delete"
                            Else
                                XOpt = "all"
                            End If
                        Else
                            XOpt = "select"
                            If (XTbSet And 2) > 0 Then
                                XOpt = XOpt & ",insert"
                            End If
                            If (XTbSet And 4) > 0 Then
                                XOpt = XOpt & ",update"
                            End If
                            If (XTbSet And 8) > 0 Then
                                XOpt = XOpt & ",delete"
                            End If
                        End If
                        ' CASCADE is appended on SQL Server only.
                        XSqlStatement = "revoke " & XOpt & " on quadalin." & TbUser(i)
                        XSqlStatement = XSqlStatement & " from """ & Username & """"
                        If USE_MSSQL Then
                            XSqlStatement = XSqlStatement & " CASCADE"
                        End If
                        ' Only the label text goes through Remove_QuadaLin; the executed statement
                        ' is unchanged.
                        lbl.Text = Remove_QuadaLin(XSqlStatement)
                        lbl.Refresh()
                        If Not SQL_ExecSqlStatement(XSqlStatement, -121, SqlErr, True) Then
                            Exit Function
                        End If
                    End If
                    ' Here grants always start with select, so XTbAccess 4 yields "select,update".
                    ' The helper flags add insert or delete for the marked list entries.
                    If XTbAccess > 0 Then
                        If XTbAccess = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                XOpt = "select,insert,update,delete"
                            Else
                                XOpt = "all"
                            End If

                        Else
                            XOpt = "select"
                            If (XTbAccess And 2) > 0 Or helpINdev(i) Then
                                XOpt = XOpt & ",insert"
                            End If
                            If (XTbAccess And 4) > 0 Then
                                XOpt = XOpt & ",update"
                            End If
                            If (XTbAccess And 8) > 0 Or helpIOdev(i) Then
                                XOpt = XOpt & ",delete"
                            End If
                        End If

                        ' On Firebird an edited DBA gets "all" on the bare table name, without the
                        ' quadalin prefix used in the other statements.
                        If USE_FBSQL And EditedUserIsDBA Then
                            XSqlStatement = "grant all on " & TbUser(i)
                        Else
                            XSqlStatement = "grant " & XOpt & " on quadalin." & TbUser(i)
                        End If

                        XSqlStatement = XSqlStatement & " to """ & Username & """"
                        If SetGrantOption Then
                            XSqlStatement = XSqlStatement & " with grant option"
                        End If
                        lbl.Text = Remove_QuadaLin(XSqlStatement)
                        lbl.Refresh()
                        If Not SQL_ExecSqlStatement(XSqlStatement, -120, SqlErr, True) Then
                            Exit Function
                        End If
                    End If
                End If
            Next i
        End If

        '--------------------------Ansichten------------------------
        If xdeltaLen > 0 Then
            ' Views get select only. On Firebird with a full operator mask the revoke becomes
            ' "revoke all" on the bare view name.
            For i = 1 To xdeltaLen
                If TbSoll(i) <> "" Then
                    If USE_FBSQL And XTbSet = ACCESS_ALL Then
                        XSqlStatement = "revoke all on " & TbSoll(i)
                    Else
                        XSqlStatement = "revoke select on quadalin." & TbSoll(i)
                    End If
                    XSqlStatement = XSqlStatement & " from """ & Username & """"
                    If USE_MSSQL Then
                        XSqlStatement = XSqlStatement & " CASCADE"
                    End If
                    lbl.Text = Remove_QuadaLin(XSqlStatement)
                    lbl.Refresh()
                    If Not SQL_ExecSqlStatement(XSqlStatement, -121, SqlErr, True) Then
                        Exit Function
                    End If
                    If xUserAccess = 1 Then
                        XTbAccess = 1
                    End If
                    If XTbAccess > 0 Then
                        If USE_FBSQL And EditedUserIsDBA Then
                            XSqlStatement = "grant all on " & TbSoll(i)
                        Else
                            XSqlStatement = "grant select on quadalin." & TbSoll(i)
                        End If
                        XSqlStatement = XSqlStatement & " to """ & Username & """"
                        If SetGrantOption Then
                            XSqlStatement = XSqlStatement & " with grant option"
                        End If
                        lbl.Text = Remove_QuadaLin(XSqlStatement)
                        lbl.Refresh()
                        If Not SQL_ExecSqlStatement(XSqlStatement, -120, SqlErr, True) Then
                            Exit Function
                        End If
                    End If
                End If
            Next i
        End If
        Grant_Tb_Access = True
    End Function
    ''' <summary>
    ''' Rewrites the grants behind one check box of userF, whose Tag holds the area. A checked box
    ''' the operator holds select for means select and insert (3), though several areas set fixed
    ''' rights instead. Tables are revoked by the operator's mask and granted the computed rights,
    ''' then views get select, stopping at the first failed statement. Areas 20, 24 and 31, like any
    ''' area without a case, issue nothing and return True.
    ''' </summary>
    Public Function Grant_Chk_Access(ByVal lbl As Label, _
                                     ByVal Username As String, _
                                     ByVal SetGrantOption As Boolean, _
                                     ByVal chkX As CheckBox, _
                                     ByVal EditedUserIsDBA As Boolean) As Boolean
        ' dwEventDev carries area 21's rights to the next call for area 22, which grants the union
        ' on the event tables; 21 must be handled before 22.
        Static dwEventDev As Integer
        Username = SqlQuotedName(Username)
        Dim TbUser() As String
        ReDim TbUser(16)
        Dim TbSoll() As String
        ReDim TbSoll(16)
        Dim i As Integer
        Dim XTbAccess As Integer
        Dim XTbLen, xdeltaLen As Integer
        Dim XTbSet As Integer
        Dim info As String
        Dim XSqlStatement, XOpt As String
        Dim SqlErr As Boolean
        Dim XUserAccess As Integer
        XUserAccess = valI(CStr(chkX.Tag))
        XTbSet = ZUGRIFFSRECHT(XUserAccess)
        ' Only bit 1 of the operator's mask is tested, yet a checked box yields select and insert.
        If chkX.CheckState = CheckState.Checked Then
            If (XTbSet And 1) > 0 Then
                XTbAccess = 3
            End If
        End If
        Select Case XUserAccess
            Case ZGR_PROGDEV
                'NO_PROD_FREIGABE
            Case ZGR_EVENTDEV
                dwEventDev = XTbAccess
            Case ZGR_HISTORY
                XTbAccess = dwEventDev Or XTbAccess
                XTbLen = 3
                TbUser(1) = "Ereignisse"
                TbUser(2) = "Ereignis_Logs"
                TbUser(3) = "Ereignis_Infos"
                xdeltaLen = 2
                TbSoll(1) = "VEreignisse"
                TbSoll(2) = "VEreignis_Info_Devices"
            Case ZGR_CARDDEV
                ' Area 23 always gets select and update (5) on its number tables, checked or not.
                XTbAccess = 5
                XTbLen = 5
                TbUser(1) = "StammNrX"
                TbUser(2) = "DeviceNrX"
                TbUser(3) = "GruppenNrX"
                TbUser(4) = "Ereignis_LockNr"
                TbUser(5) = "StammIndexNrX"
                If USE_FBSQL Then
                    XTbLen = 6
                    TbUser(6) = "Ereignis_LfdNr"
                End If
            Case ZGR_CARDSHOW
                'NO_PROD_FREIGABE
            Case ZGR_COMPORT
                ' Area 25 always gets all rights on its command and temporary tables.
                XTbAccess = ACCESS_ALL
                XTbLen = 4
                TbUser(1) = "OnlineCmd"
                TbUser(2) = "OnlineCmd_Failed"
                TbUser(3) = "HandheldCmd"
                TbUser(4) = "HandheldStamm"
                If USE_MSSQL Or USE_FBSQL Then
                    XTbLen = 7
                    TbUser(5) = "TEMP_ZE_Ereignisse"
                    TbUser(6) = "TEMP_StammNr"
                    TbUser(7) = "TEMP_Stamms"
                End If
            Case ZGR_JOURNAL
                ' The journal tables always get insert. With the box unchecked XTbAccess is 2, and
                ' the statement becomes "grant insert on quadalin.Journal to ...".
                XTbAccess = XTbAccess Or 2
                XTbLen = 4
                TbUser(1) = "Journal"
                TbUser(2) = "ZE_TransferDaten"
                TbUser(3) = "Device_History"
                TbUser(4) = "Stamm_History"
            Case ZGR_ZEITAUSW
                'NO_PROD_FREIGABE
        End Select
        '--------------------------Tabellen------------------------
        If XTbLen > 0 Then
            For i = 1 To XTbLen
                If TbUser(i) <> "" Then
                    If XTbSet > 0 Then
                        If XTbSet = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                XOpt = "select,insert,update,delete"
                            Else
                                XOpt = "all"
                            End If

                        Else
                            XOpt = "select"
                            If (XTbSet And 2) > 0 Then
                                XOpt = XOpt & ",insert"
                            End If
                            If (XTbSet And 4) > 0 Then
                                XOpt = XOpt & ",update"
                            End If
                            If (XTbSet And 8) > 0 Then
                                XOpt = XOpt & ",delete"
                            End If
                        End If
                        XSqlStatement = "revoke " & XOpt & " on quadalin." & TbUser(i)
                        XSqlStatement = XSqlStatement & " from """ & Username & """"
                        If USE_MSSQL Then
                            XSqlStatement = XSqlStatement & " CASCADE"
                        End If
                        lbl.Text = Remove_QuadaLin(XSqlStatement)
                        lbl.Refresh()
                        If Not SQL_ExecSqlStatement(XSqlStatement, -121, SqlErr, True) Then
                            Exit Function
                        End If
                    End If
                    If XTbAccess > 0 Then
                        If XTbAccess = ACCESS_ALL Then
                            If MSSQL_2005 Then
                                XOpt = "select,insert,update,delete"
                            Else
                                XOpt = "all"
                            End If

                        Else
                            ' Unlike Grant_Tb_Access, the list is built only from the set bits, so
                            ' 2 gives "insert" alone and 5 gives "select,update".
                            XOpt = ""
                            If (XTbAccess And 1) > 0 Then
                                XOpt = "select"
                            End If
                            If (XTbAccess And 2) > 0 Then
                                If XOpt <> "" Then
                                    XOpt = XOpt & ",insert"
                                Else
                                    XOpt = "insert"
                                End If
                            End If
                            If (XTbAccess And 4) > 0 Then
                                If XOpt <> "" Then
                                    XOpt = XOpt & ",update"
                                Else
                                    XOpt = "update"
                                End If
                            End If
                            If (XTbAccess And 8) > 0 Then
                                If XOpt <> "" Then
                                    XOpt = XOpt & ",delete"
                                Else
                                    XOpt = "delete"
                                End If
                            End If
                        End If
                        If USE_FBSQL And EditedUserIsDBA Then
                            XSqlStatement = "grant all on " & TbUser(i)
                        Else
                            XSqlStatement = "grant " & XOpt & " on quadalin." & TbUser(i)
                        End If
                        XSqlStatement = XSqlStatement & " to """ & Username & """"
                        If SetGrantOption Then
                            XSqlStatement = XSqlStatement & " with grant option"
                        End If
                        lbl.Text = Remove_QuadaLin(XSqlStatement)
                        lbl.Refresh()
                        If Not SQL_ExecSqlStatement(XSqlStatement, -120, SqlErr, True) Then
                            Exit Function
                        End If
                    End If
                End If
            Next i
        End If

        '--------------------------Ansichten------------------------
        If xdeltaLen > 0 Then
            For i = 1 To xdeltaLen
                If TbSoll(i) <> "" Then
                    If USE_FBSQL And XTbSet = ACCESS_ALL Then
                        XSqlStatement = "revoke all on " & TbSoll(i)
                    Else
                        XSqlStatement = "revoke select on quadalin." & TbSoll(i)
                    End If
                    XSqlStatement = XSqlStatement & " from """ & Username & """"
                    If USE_MSSQL Then
                        XSqlStatement = XSqlStatement & " CASCADE"
                    End If
                    lbl.Text = Remove_QuadaLin(XSqlStatement)
                    lbl.Refresh()
                    If Not SQL_ExecSqlStatement(XSqlStatement, -121, SqlErr, True) Then
                        Exit Function
                    End If
                    ' Views get select whenever any table right is granted.
                    If XTbAccess > 0 Then
                        If USE_FBSQL And EditedUserIsDBA Then
                            XSqlStatement = "grant all on " & TbSoll(i)
                        Else
                            XSqlStatement = "grant select on quadalin." & TbSoll(i)
                        End If
                        XSqlStatement = XSqlStatement & " to """ & Username & """"
                        If SetGrantOption Then
                            XSqlStatement = XSqlStatement & " with grant option"
                        End If
                        lbl.Text = Remove_QuadaLin(XSqlStatement)
                        lbl.Refresh()
                        If Not SQL_ExecSqlStatement(XSqlStatement, -120, SqlErr, True) Then
                            Exit Function
                        End If
                    End If
                End If
            Next i
        End If
        Grant_Chk_Access = True
    End Function
    ''' <summary>
    ''' Fills cb with the distinct operator names found in the journal, sorted, each paired with its
    ''' 1-based position. A count comes first to size the array. A failed read, no row or an empty
    ''' count gives False, while a count of 0 gives True with an empty box.
    ''' </summary>
    Public Function Get_Usergroup_cb(ByVal cb As ComboBox) As Boolean
        If cb.Items.Count > 0 Then cb.Items.Clear()
        Dim i, YAnzahl, YAnzFld As Integer
        Dim nicht_gefunden As Boolean
        Dim ReadDBerror, CheckMndt As Boolean
        Dim DBErrNumber As Integer
        Dim tmpArr(,) As String
        YAnzFld = 1
        YAnzahl = 1
        ReDim tmpArr(YAnzahl, YAnzFld)
        If Not ReadXRowsXFields("quadalin.Journal", "count(DISTINCT Bediener)", "", "", _
                                YAnzFld, YAnzahl, tmpArr, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase tmpArr
            Exit Function
        End If
        If DBErrNumber = 0 Or tmpArr(1, 1) = "" Then
            Erase tmpArr
            Exit Function
        End If
        YAnzahl = valI(tmpArr(1, 1)) 'ggf. NULL oder 0
        If YAnzahl = 0 Then
            '--------- noch kein Eintrag im Journal ! 
            Erase tmpArr
            Get_Usergroup_cb = True
            Exit Function
        End If
        ' The second read groups by Bediener so each name appears once; DBErrNumber then gives the
        ' number actually read.
        ReDim tmpArr(YAnzahl, YAnzFld)
        CheckMandant = True
        If Not ReadXRowsXFields("quadalin.Journal", "Bediener", "", "group by Bediener order by Bediener", _
                                YAnzFld, YAnzahl, tmpArr, 100, _
                                DBErrNumber, ReadDBerror, 0, 0) Then
            Erase tmpArr
            Exit Function
        End If
        For i = 1 To DBErrNumber
            cb.Items.Add(New VB6.ListBoxItem(tmpArr(i, 1), i))
        Next
        Erase tmpArr
        Get_Usergroup_cb = True
    End Function
End Module
