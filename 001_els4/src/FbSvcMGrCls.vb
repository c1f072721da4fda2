' Manages Firebird server users through the Firebird service manager API in fbclient.dll: adding,
' modifying or deleting one user, and listing all user names. Each public function builds a
' service parameter block holding the DBA name and password, attaches to "service_mgr" on
' ServerName, starts a service action, optionally queries its result, and then detaches. The
' attach, start, query and detach calls share the svcHandle field. Failures are turned into text
' by SetErrorMessage and kept in the ErrMsg, SqlCode and FbErrorCode fields until ISC_ErrorMessage
' reads them and clears the message.
Option Strict On
Option Explicit On

Friend Class FbSvcMGrCls
    'see <firebird-root>\svcmgr.txt
    ' struktur des puffer: xxisc_info_svc_get_users
    '  isc_info_svc_get_users
    '    (1 byte)     Value = 68
    '    (2 byte)     Length of get_users data
    '    (n bytes)    User data
    '  isc_action_svc_display_user definitions
    '    (1 byte)     Valid values = isc_spb_sec_
    '                      username = 7
    '                      password = 8
    '                      firstname = 10
    '                      middlename = 11
    '                      lastname = 12
    '    (2 byte)     Length of data
    '    (n bytes)    Data
    '  isc_info_end
    '    (1 byte)     Value = 1
    '  isc_info_flag_end
    '    (1 byte)     Value = 127

    '---> Database Transaction Buffer
    Private Const isc_info_end As Byte = 1
    Private Const isc_info_truncated As Byte = 2
    Private Const isc_info_error As Byte = 3
    Private Const isc_info_data_not_ready As Byte = 4
    Private Const isc_info_flag_end As Byte = 127

    '---> Database Parameter Buffer (DBPB)
    Private Const isc_dpb_sys_user_name As Byte = 19
    Private Const isc_dpb_user_name As Byte = 28
    Private Const isc_dpb_password As Byte = 29
    Private Const isc_dpb_password_enc As Byte = 30
    Private Const isc_dpb_sys_user_name_enc As Byte = 31
    Private Const isc_dpb_connect_timeout As Byte = 57
    Private Const isc_dpb_dummy_packet_interval As Byte = 58
    Private Const isc_dpb_sql_role_name As Byte = 60

    '---> Service Parameter Blocks (SPB)
    Private Const isc_spb_version1 As Byte = 1
    Private Const isc_spb_current_version As Byte = 2
    Private Const isc_spb_version As Byte = 2
    Private Const isc_spb_user_name As Byte = 28
    Private Const isc_spb_sys_user_name As Byte = 19
    Private Const isc_spb_sys_user_name_enc As Byte = 31
    Private Const isc_spb_password As Byte = 29
    Private Const isc_spb_password_enc As Byte = 30
    Private Const isc_spb_command_line As Byte = 105
    Private Const isc_spb_dbname As Byte = 106
    Private Const isc_spb_verbose As Byte = 107
    Private Const isc_spb_options As Byte = 108
    Private Const isc_spb_connect_timeout As Byte = 57
    Private Const isc_spb_dummy_packet_interval As Byte = 58
    Private Const isc_spb_sql_role_name As Byte = 60

    '---> User Management Definitions (svc.h)
    Private Const isc_action_svc_add_user As Byte = 4
    Private Const isc_action_svc_delete_user As Byte = 5
    Private Const isc_action_svc_modify_user As Byte = 6
    Private Const isc_action_svc_display_user As Byte = 7
    Private Const isc_spb_sec_userid As Byte = 5
    Private Const isc_spb_sec_groupid As Byte = 6
    Private Const isc_spb_sec_username As Byte = 7
    Private Const isc_spb_sec_password As Byte = 8
    Private Const isc_spb_sec_groupname As Byte = 9
    Private Const isc_spb_sec_firstname As Byte = 10
    Private Const isc_spb_sec_middlename As Byte = 11
    Private Const isc_spb_sec_lastname As Byte = 12

    Private Const isc_info_svc_get_users As Byte = 68

    ''' <summary>
    ''' Empty means the local server; otherwise it is prefixed to ":service_mgr".
    ''' </summary>
    Private ServerName As String

    Private ErrMsg As String
    ''' <summary>
    ''' Set by isc_service_attach and used by the start, query and detach calls of the same
    ''' function. resvHandle is never assigned, so it stays 0.
    ''' </summary>
    Private svcHandle As Integer
    Private resvHandle As Integer

    Private SqlCode As Integer
    Private FbErrorCode As Integer

    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" _
(ByRef hpvDest As Integer, ByRef hpvSource As Integer, ByVal cbCopy As Integer)

    Private Declare Function isc_interprete Lib "fbclient.dll" _
(ByRef StatusText0 As Byte, ByRef iscStatus20ptr As Integer) As Integer

    Private Declare Function isc_sqlcode Lib "fbclient.dll" _
(ByRef iscStatus0 As Integer) As Integer

    Private Declare Function isc_service_attach Lib "fbclient.dll" _
(ByRef iscStatus0 As Integer, ByVal svcLen As Short, ByVal svcName As String, _
ByRef svcHandle As Integer, ByVal spbLength As Short, ByRef spbBuffer0 As Byte) As Integer
    Private Declare Function isc_service_start Lib "fbclient.dll" _
(ByRef iscStatus0 As Integer, ByRef svcHandle As Integer, ByRef resvHandle As Integer, _
ByVal thdLength As Short, ByRef thdBuffer0 As Byte) As Integer
    Private Declare Function isc_service_query Lib "fbclient.dll" _
(ByRef iscStatus0 As Integer, ByRef svcHandle As Integer, ByRef resvHandle As Integer, _
ByVal sendLength As Short, ByRef sendBuffer0 As Byte, ByVal recvLength As Short, _
ByRef recvBuffer0 As Byte, ByVal respLength As Short, ByRef respBuffer0 As Byte) As Integer
    Private Declare Function isc_service_detach Lib "fbclient.dll" _
(ByRef iscStatus0 As Integer, ByRef svcHandle As Integer) As Integer

    ''' <summary>
    ''' The array fields of these structures are Nothing until Initialize runs its ReDim, so every
    ''' local instance must be initialized before its first element is passed to the API.
    ''' </summary>
    Private Structure status20Type 'array_20_of_Int32
        <VBFixedArray(19)> Public statArray() As Integer
        Public Sub Initialize()
            ReDim statArray(19)
        End Sub
    End Structure

    '--> spb 512 bytes
    Private Structure spbType
        <VBFixedArray(511)> Public spbArray() As Byte
        Public Sub Initialize()
            ReDim spbArray(511)
        End Sub
    End Structure
    '--> thd 512 bytes
    Private Structure thdType
        <VBFixedArray(511)> Public thdArray() As Byte
        Public Sub Initialize()
            ReDim thdArray(511)
        End Sub
    End Structure

    Private Structure buf4096Type
        <VBFixedArray(4095)> Public bufArray() As Byte
        Public Sub Initialize()
            ReDim bufArray(4095)
        End Sub
    End Structure
    'hilfsstruktur zum kopieren von strukturen (VariablenTyp) in Byte-Array
    Private Structure buf1Type
        Public buf As Byte
    End Structure

    Public WriteOnly Property ISC_ServerName() As String
        Set(ByVal Value As String)
            ServerName = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns True only when isc_service_start succeeds. A later detach failure still records its
    ''' error but leaves the result True. iscAction chooses add, modify or delete, and for delete
    ''' userPwd is ignored.
    ''' </summary>
    Public Function ISC_HandleUser(ByVal iscAction As Byte, ByVal dbaUid As String, _
    ByVal dbaPwd As String, ByVal userUid As String, _
    ByVal userPwd As String) As Boolean
        'adds update or deletes a user
        Dim iscBuf As status20Type, spb As spbType
        Dim Reslt As Boolean
        Dim I1, I2, I3 As Integer
        Dim Val1 As Byte
        Dim svcName As String
        Dim LenDBA As Integer
        Dim CBU As thdType

        iscBuf.Initialize()
        spb.Initialize()
        CBU.Initialize()

        ' SPB layout: version, current version, then each credential as tag, one length byte and
        ' its characters. For example, dbaUid "abc" and a 4-character password end with I1 = 2 + 2
        ' + 3 + 2 + 4 = 13, the length passed to attach.
        I1 = 0
        spb.spbArray(I1) = isc_spb_version
        I1 = I1 + 1
        spb.spbArray(I1) = isc_spb_current_version
        I1 = I1 + 1
        spb.spbArray(I1) = isc_spb_user_name
        I1 = I1 + 1
        ' CByte throws an OverflowException for names longer than 255 characters, because the
        ' length must fit one byte.
        spb.spbArray(I1) = CByte(Len(dbaUid))
        I1 = I1 + 1
        For I2 = 1 To Len(dbaUid)
            Val1 = CByte(Asc(Mid(dbaUid, I2, 1)))
            spb.spbArray(I1) = Val1
            I1 = I1 + 1
        Next I2
        spb.spbArray(I1) = isc_spb_password
        I1 = I1 + 1
        spb.spbArray(I1) = CByte(Len(dbaPwd))
        I1 = I1 + 1
        For I2 = 1 To Len(dbaPwd)
            Val1 = CByte(Asc(Mid(dbaPwd, I2, 1)))
            spb.spbArray(I1) = Val1
            I1 = I1 + 1
        Next I2
        If ServerName = "" Then
            svcName = "service_mgr"
        Else
            svcName = ServerName & ":service_mgr"
        End If
        LenDBA = Len(svcName)
        ' A nonzero return means failure, with details in the status vector; detach is only
        ' attempted after a successful attach.
        I3 = isc_service_attach(iscBuf.statArray(0), _
        CShort(LenDBA), svcName, svcHandle, CShort(I1), spb.spbArray(0))
        If I3 <> 0 Then
            Call SetErrorMessage(iscBuf)
        Else
            ' Action buffer: action byte, then the user name as a tagged clause with a two-byte
            ' little-endian length, where the low byte is the length and the high byte is 0.
            I1 = 0
            CBU.thdArray(I1) = iscAction
            I1 = I1 + 1
            CBU.thdArray(I1) = isc_action_svc_display_user
            I1 = I1 + 1
            CBU.thdArray(I1) = CByte(Len(userUid))
            I1 = I1 + 1
            CBU.thdArray(I1) = 0
            I1 = I1 + 1
            For I2 = 1 To Len(userUid)
                Val1 = CByte(Asc(Mid(userUid, I2, 1)))
                CBU.thdArray(I1) = Val1
                I1 = I1 + 1
            Next I2
            If iscAction <> isc_action_svc_delete_user Then
                'fehlende userPwd bei deleteUser richtig behandeln
                CBU.thdArray(I1) = isc_spb_sec_password
                I1 = I1 + 1
                CBU.thdArray(I1) = CByte(Len(userPwd))
                I1 = I1 + 1
                CBU.thdArray(I1) = 0
                I1 = I1 + 1
                For I2 = 1 To Len(userPwd)
                    Val1 = CByte(Asc(Mid(userPwd, I2, 1)))
                    CBU.thdArray(I1) = Val1
                    I1 = I1 + 1
                Next I2
            End If

            ' I1 now holds the number of action bytes built, which is passed as the buffer length.
            I3 = isc_service_start(iscBuf.statArray(0), _
            svcHandle, resvHandle, CShort(I1), CBU.thdArray(0))
            If I3 = 0 Then
                'ok, non error so far
                Reslt = True
            Else
                Call SetErrorMessage(iscBuf)
            End If
            ' Detach runs whether or not start succeeded, so the service handle is released in
            ' both cases.
            I3 = isc_service_detach(iscBuf.statArray(0), svcHandle)
            If I3 <> 0 Then
                Call SetErrorMessage(iscBuf)
            End If
        End If
        ISC_HandleUser = Reslt
        Exit Function
    End Function


    ''' <summary>
    ''' Lists all user names into iscRespData, separated by tabs. It returns True only when the
    ''' whole response is parsed and ends with isc_info_end. Reslt acts as a truncation flag here,
    ''' not as the return value.
    ''' </summary>
    Public Function ISC_HandleUserInfo(ByVal dbaUid As String, ByVal dbaPwd As String, _
     ByRef iscRespData As String) As Boolean
        'zurückgeben von userInfo/Liste aller user

        Dim iscBuf As status20Type, spb As spbType
        Dim Reslt As Boolean
        Dim I1, I2, I3 As Integer
        Dim Val1 As Byte
        Dim svcName As String
        Dim buf1 As buf1Type
        Dim iscRespBuf As buf4096Type
        Dim LenR, LenS, LenSvc As Integer

        Dim CBU As thdType
        Dim svcReq As buf1Type

        Dim valueStr As String

        iscBuf.Initialize()
        spb.Initialize()
        CBU.Initialize()
        iscRespBuf.Initialize()

        svcName = ""
        valueStr = ""
        ' Cleared first, so callers see an empty string on any failure.
        iscRespData = ""

        I1 = 0
        spb.spbArray(I1) = isc_spb_version
        I1 = I1 + 1
        spb.spbArray(I1) = isc_spb_current_version
        I1 = I1 + 1
        spb.spbArray(I1) = isc_spb_user_name
        I1 = I1 + 1
        spb.spbArray(I1) = CByte(Len(dbaUid))
        I1 = I1 + 1
        For I2 = 1 To Len(dbaUid)
            Val1 = CByte(Asc(Mid(dbaUid, I2, 1)))
            spb.spbArray(I1) = Val1
            I1 = I1 + 1
        Next I2
        spb.spbArray(I1) = isc_spb_password
        I1 = I1 + 1
        spb.spbArray(I1) = CByte(Len(dbaPwd))
        I1 = I1 + 1
        For I2 = 1 To Len(dbaPwd)
            Val1 = CByte(Asc(Mid(dbaPwd, I2, 1)))
            spb.spbArray(I1) = Val1
            I1 = I1 + 1
        Next I2
        If ServerName = "" Then
            svcName = "service_mgr"
        Else
            svcName = ServerName & ":service_mgr"
        End If
        LenSvc = Len(svcName)
        I3 = isc_service_attach(iscBuf.statArray(0), _
        CShort(LenSvc), svcName, svcHandle, CShort(I1), spb.spbArray(0))
        If I3 <> 0 Then
            Call SetErrorMessage(iscBuf)
        Else
            I1 = 0
            ' display_user with no user name clause asks for every user.
            CBU.thdArray(I1) = isc_action_svc_display_user
            I1 = I1 + 1
            I3 = isc_service_start(iscBuf.statArray(0), _
            svcHandle, resvHandle, CShort(I1), CBU.thdArray(0))
            If I3 <> 0 Then
                Call SetErrorMessage(iscBuf)
            Else

                ' The query sends nothing (length 0) and requests the single item
                ' isc_info_svc_get_users. The answer goes into the 4096-byte response buffer.
                buf1.buf = isc_info_svc_get_users
                I3 = isc_service_query(iscBuf.statArray(0), _
                svcHandle, resvHandle, 0, svcReq.buf, _
                1, buf1.buf, _
                CShort(Len(iscRespBuf)), iscRespBuf.bufArray(0))

                If I3 <> 0 Then
                    Call SetErrorMessage(iscBuf)
                Else
                    ' Preset so that format errors found below carry -1 codes. These messages are
                    ' assigned to ErrMsg directly, not through SetErrorMessage.
                    SqlCode = -1
                    FbErrorCode = -1    'jrd/codes.h FB_FAILURE 335544838L

                    If iscRespBuf.bufArray(0) <> isc_info_svc_get_users Then
                        ErrMsg = "Data error (isc_info_svc_get_users) in response buffer"
                    Else
                        '2 byte
                        LenR = CInt(iscRespBuf.bufArray(2)) * 256 + CInt(iscRespBuf.bufArray(1))

                        ' With no data, byte 3 tells why: not ready yet, the end marker (no
                        ' users), or an unexpected value.
                        If LenR = 0 Or LenR > Len(iscRespBuf) Then
                            'zu wenige daten für get_users
                            Select Case iscRespBuf.bufArray(3)
                                Case isc_info_data_not_ready
                                    ErrMsg = "No user data available at this moment"
                                Case isc_info_end
                                    'evtl. auch data error 0 rows selected
                                    ErrMsg = "No user data found"
                                Case Else
                                    ErrMsg = "Format error in response buffer(3)"
                            End Select
                        Else
                            'mindestens 3 bytes, data available
                            I1 = 3  '0, 1,2
                            LenR = LenR + I1    'endel2

                            ' Each clause starts with a tag byte at I3. Unknown tags abort
                            ' parsing, but the jump to detachSvc still detaches the service.
                            While I1 < LenR
                                I3 = I1
                                Select Case iscRespBuf.bufArray(I3)
                                    Case isc_spb_sec_username, isc_spb_sec_firstname, isc_spb_sec_middlename, _
                                    isc_spb_sec_lastname, isc_spb_sec_groupid, isc_spb_sec_userid
                                        'ok
                                    Case Else
                                        ErrMsg = "Format error in response buffer(" & CStr(I1) & ")"
                                        GoTo detachSvc
                                End Select

                                Select Case iscRespBuf.bufArray(I3)
                                    ' Numeric clauses are a tag plus a 4-byte value and are
                                    ' skipped without reading the value.
                                    Case isc_spb_sec_groupid, isc_spb_sec_userid
                                        '4 bytes+
                                        I1 = I1 + 5
                                        If I1 > LenR Then
                                            I1 = LenR
                                            Reslt = True 'trunc
                                            Exit While
                                        End If
                                    Case Else
                                        'ansonsten
                                        LenS = CInt(iscRespBuf.bufArray(I1 + 2)) * 256 + CInt(iscRespBuf.bufArray(I1 + 1))
                                        I1 = I1 + 3

                                        If I1 > LenR Then
                                            I1 = LenR
                                            Reslt = True 'trunc
                                            Exit While
                                        End If
                                        If LenS > 0 Then
                                            valueStr = ""
                                            For I2 = 1 To LenS
                                                If I1 < LenR Then
                                                    valueStr = valueStr & Chr(iscRespBuf.bufArray(I1))
                                                    I1 = I1 + 1
                                                Else
                                                    Reslt = True
                                                    Exit While
                                                End If
                                            Next I2
                                        End If
                                        ' Only user names are collected; first, middle and last
                                        ' names are parsed and dropped. For example, users "abc"
                                        ' and "xy" give "abc" & vbTab & "xy".
                                        Select Case iscRespBuf.bufArray(I3)
                                            Case isc_spb_sec_username
                                                If iscRespData = "" Then
                                                    iscRespData = valueStr
                                                Else
                                                    iscRespData = iscRespData & vbTab & valueStr
                                                End If
                                        End Select
                                End Select
                            End While
                            ' The byte after the data must be isc_info_end. A correct end marker
                            ' with truncation still fails, with a truncation message.
                            If iscRespBuf.bufArray(I1) <> isc_info_end Then
                                ErrMsg = "Format error in response buffer(" & CStr(I1) & ")"
                            ElseIf Reslt Then
                                ErrMsg = "User data truncated in response buffer(" & CStr(I1) & ")"
                            Else
                                ISC_HandleUserInfo = True
                            End If
                        End If
                    End If
                End If
            End If
' Reached normally or by the GoTo on an unknown tag, so detach runs after every successful attach.
detachSvc:
            I3 = isc_service_detach(iscBuf.statArray(0), svcHandle)
            If I3 <> 0 Then
                Call SetErrorMessage(iscBuf)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Hands out the stored error and clears ErrMsg. Because SetErrorMessage only records when
    ''' ErrMsg is empty, this call is what allows the next error to be recorded. The two codes are
    ''' not reset.
    ''' </summary>
    Public Sub ISC_ErrorMessage(ByRef iscSqlCode As Integer, _
    ByRef iscFbErrorCode As Integer, ByRef iscErrMsg As String)
        iscSqlCode = SqlCode
        iscFbErrorCode = FbErrorCode
        iscErrMsg = ErrMsg
        ErrMsg = ""
    End Sub

    ''' <summary>
    ''' Builds the error text by calling isc_interprete repeatedly, which returns one message per
    ''' call and advances wstatus through the status vector. The texts are concatenated until it
    ''' returns 0. Only the first error is kept until ISC_ErrorMessage clears it.
    ''' </summary>
    Private Sub SetErrorMessage(ByRef status As status20Type)
        Dim I1 As Integer
        Dim statusTextLen As Integer
        Dim errText As String
        Dim wstatus As Integer
        Dim statusText As buf4096Type

        statusText.Initialize()

        errText = "" 'blank -> is error (?)
        ' Pointer to the first status element, passed by reference so isc_interprete can move it
        ' on to the next message.
        wstatus = DECLARES.VarPtr(status.statArray(0))

nextText:
        statusTextLen = isc_interprete(statusText.bufArray(0), wstatus)
        If statusTextLen = 0 Then GoTo done
        ' A length outside 1 to the buffer size replaces any text gathered so far and stops the
        ' loop.
        If statusTextLen > 0 And statusTextLen <= Len(statusText) Then
            For I1 = 0 To statusTextLen - 1
                errText = errText & Chr(statusText.bufArray(I1))
            Next I1
        Else
            errText = "Failed to get error message (isc_interprete)"
            GoTo done
        End If
        GoTo nextText   'vielleicht gibt es noch mehrere meldungen
done:
        If ErrMsg = "" Then
            ' Element 1 of the status vector is taken as the Firebird error code, and isc_sqlcode
            ' maps the whole vector to an SQL code.
            FbErrorCode = status.statArray(1)
            SqlCode = isc_sqlcode(status.statArray(0))
            ErrMsg = errText
        End If
    End Sub

End Class
