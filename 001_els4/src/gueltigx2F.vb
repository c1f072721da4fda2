''' <summary>
''' Dialog for picking a validity range ("from" and "to", to the minute) for the current stamm
''' record. It accepts the range only if the range lies in the future and does not collide with
''' ranges already stored in quadalin.Stamm_GueltigX. The two pickers keep each other in order
''' through their ValueChanged handlers, and the Disable flags stop those handlers from setting each
''' other off. On OK the code checks the order, then asks the database whether each bound is in the
''' past, then runs Check_GueltigOk. DialogResult becomes OK only when all of these pass, and the
''' cursor property doubles as a busy flag around this work.
''' </summary>
Friend Class gueltigx2F

    'Wird hier nicht benutzt, aber Form ist schon unlaoded!!!!
    Public Sub Unload()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Holds the last code passed to MousePointer; cmdOk_Click treats any value other than 0 as
    ''' still busy.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Makes the Load setup run once per form instance; the Disposed handler resets it.
    ''' </summary>
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Set while dtBis_ValueChanged writes dtVon, so dtVon_ValueChanged ignores that change and the
    ''' two handlers do not bounce back and forth.
    ''' </summary>
    Private DisableVon As Boolean
    Private DisableBis As Boolean

#Region "MousePointer"
    ''' <summary>
    ''' Only 0, 11 and 13 are accepted, each mapping to a cursor; any other value raises run-time
    ''' error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 'vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
#End Region


#Region "CHECK"
    ''' <summary>
    ''' Returns True when no stored range touches the given one, using two counts: first ranges
    ''' whose start or end lies inside GuVonDB..GuBisDB, then, only if none, ranges that enclose it
    ''' entirely. Example: stored 08:00…12:00, new 09:00…10:00: neither stored bound lies between
    ''' 09:00 and 10:00, so the first count is 0, but 08:00 &lt;= 09:00 and 12:00 &gt;= 10:00 make
    ''' the second count 1.
    ''' </summary>
    Private Function Check_GueltigOk(ByVal StammNr As Integer, _
                                     ByVal GuVonDB As String, _
                                     ByVal GuBisDB As String, _
                                     ByRef GuVonBis As String, _
                                     ByRef DbError As Boolean) As Boolean
        '****************************************
        'Ist bereits ein Datensatz vorhanden
        '****************************************
        Dim Tfs As String = "quadalin.Stamm_GueltigX"
        Dim Flds As String = "Gueltig_von,Gueltig_bis"
        Dim Where As String
        Dim Order As String

        Where = STAMM1.WhereStammNr(stamm.StammNr)
        Where = Where & ELS4_FCT.using2S(" and ((Gueltig_von between # and #)", DATABASE.Convert_DateTime(GuVonDB), DATABASE.Convert_DateTime(GuBisDB))
        Where = Where & ELS4_FCT.using2S(" or (Gueltig_bis between # and #))", DATABASE.Convert_DateTime(GuVonDB), DATABASE.Convert_DateTime(GuBisDB))
        Order = ""

        Dim Count As Integer = ELS_4.Get_Count(Tfs, Where, 0, DbError)
        If Count = 0 Then
            Where = STAMM1.WhereStammNr(stamm.StammNr)
            Where = Where & ELS4_FCT.using1S(" and ((Gueltig_von <= #)", DATABASE.Convert_DateTime(GuVonDB))
            Where = Where & ELS4_FCT.using1S(" and (Gueltig_bis >= #))", DATABASE.Convert_DateTime(GuBisDB))
            Count = ELS_4.Get_Count(Tfs, Where, 0, DbError)
            If Count = 0 Then
                Return True
            End If
        End If

        ' The read below reuses whichever Where was built last, so the rows listed are those of
        ' the query that found the conflict; Cols matches the two fields in Flds.
        Dim Cols As Integer = 2
        Dim StrA(,) As String = Nothing

        ' Sized straight from the count with index 0 left unused, since the loop reads rows
        ' 1..RetCount and columns 1..2.
        ReDim StrA(Count, Cols)
        Dim RetCount As Integer

        Dim RetOneItemOnly As Boolean

        If ELS_4.ReadXRowsXFields(Tfs, Flds, Where, Order, Cols, Count, StrA, 0, RetCount, RetOneItemOnly, 0, 0) = False Then

            StrA = Nothing

            ' A failed read is reported only through DbError, which makes cmdOk_Click stop without
            ' showing a message of its own.
            DbError = True
            Return False
        Else

            Dim j As Integer

            Dim txt As String = ""
            ' Builds a comma-separated list in the form "from ... to, from ... to", with each
            ' database value converted by DateTimeDbToGr.
            For j = 1 To RetCount
                If j = 1 Then
                    txt = DATABASE.DateTimeDbToGr(StrA(j, 1)) & " ... " & DATABASE.DateTimeDbToGr(StrA(j, 2))
                Else
                    txt = txt & ", " & DATABASE.DateTimeDbToGr(StrA(j, 1)) & " ... " & DATABASE.DateTimeDbToGr(StrA(j, 2))
                End If
            Next

            StrA = Nothing

            ' No Return follows, so the function ends with its default False and the caller shows
            ' GuVonBis as the colliding ranges.
            GuVonBis = txt
        End If

    End Function
#End Region

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim DbError As Boolean

        Dim BisStr As String
        Dim MinutesToNow As Integer
        Dim IsOk As Boolean
        Dim CollStr As String
        Dim VonStrGr As String
        Dim VonYear, VonMonth, VonDay, VonHour, VonMinute As Integer
        Dim BisYear, BisMonth, BisDay, BisHour, BisMinute As Integer

        ' A non-zero pointer means an earlier click is still being handled, so this click is
        ' dropped; every exit goes through proc_exit, which resets it to 0.
        If Me.MousePointer <> 0 Then
            Exit Sub
        End If
        Me.MousePointer = 11

        If dtBis.Value < dtVon.Value Then
            ELS4_FCT.xSetFocus(dtBis, False)
            ELS4_FCT.MsgBox1((ELS4_FCT.using2S(ELS_4.LG(1356), dtBis.Text, dtVon.Text)), MsgBoxStyle.Exclamation, "")
            GoTo proc_exit
        End If


        '****************************************************************
        'Von-Datum inkl. 0 Sekunden auf der Form prüfen
        '****************************************************************
        With dtVon.Value
            VonYear = .Year
            VonMonth = .Month
            VonDay = .Day
            VonHour = .Hour
            VonMinute = .Minute
        End With

        ' Builds "yyyy-MM-dd HH:mm:00" with the seconds forced to 0 so the start covers its whole
        ' minute; the end below uses ":59", e.g. 10:15 to 10:16 becomes 10:15:00 to 10:16:59.
        VonStrGr = VonYear & "-" & _
        ELS4_FCT.str0(VonMonth, 2) & "-" & _
        ELS4_FCT.str0(VonDay, 2) & " " & _
        ELS4_FCT.str0(VonHour, 2) & ":" & _
        ELS4_FCT.str0(VonMinute, 2) & ":00"

        MinutesToNow = DATABASE.SelectMinutesToNow(VonStrGr, DbError)
        If DbError = True Then GoTo proc_exit
        ' A positive result is treated as a time in the past and rejected; 0 counts as the current
        ' minute and is allowed.
        If MinutesToNow > 0 Then  'Minuten sind 0 dh. ist aktuell
            ELS4_FCT.xSetFocus(dtVon, False)
            ELS4_FCT.MsgBox1((ELS4_FCT.using1S(ELS_4.LG(1357), dtVon.Text)), MsgBoxStyle.Exclamation, "")        'Eingabe darf nicht in der Vergangenheit liegen
            GoTo proc_exit
        End If

        '****************************************************************
        'Bis-Datum inkl. 59 Sekunden auf der Form prüfen
        '****************************************************************
        With dtBis.Value
            BisYear = .Year
            BisMonth = .Month
            BisDay = .Day
            BisHour = .Hour
            BisMinute = .Minute
        End With
        BisStr = BisYear & "-" & _
        ELS4_FCT.str0(BisMonth, 2) & "-" & _
        ELS4_FCT.str0(BisDay, 2) & " " & _
        ELS4_FCT.str0(BisHour, 2) & ":" & _
        ELS4_FCT.str0(BisMinute, 2) & ":59"

        MinutesToNow = DATABASE.SelectMinutesToNow(BisStr, DbError)
        If DbError = True Then GoTo proc_exit
        If MinutesToNow > 0 Then  'Minuten sind 0 dh. ist aktuell
            ELS4_FCT.xSetFocus(dtBis, False)
            ELS4_FCT.MsgBox1((ELS4_FCT.using1S(ELS_4.LG(1357), dtBis.Text)), MsgBoxStyle.Exclamation, "")        'Eingabe darf nicht in der Vergangenheit liegen
            GoTo proc_exit
        End If

        CollStr = ""
        ' CollStr receives the colliding ranges; IsOk False with DbError False means a conflict
        ' was found, not a database failure.
        IsOk = Check_GueltigOk(stamm.StammNr, VonStrGr, BisStr, CollStr, DbError)
        If DbError = True Then GoTo proc_exit
        If IsOk = False Then
            Dim GuT As String = DATABASE.DateTimeDbToGr(VonStrGr) & " ... " & DATABASE.DateTimeDbToGr(BisStr)
            Dim s As String = STAMM1.Get_KartenName20(stamm.StammNr) & ControlChars.CrLf & ControlChars.CrLf
            s = s & ELS4_FCT.using2S(ELS_4.LG(1358), GuT, CollStr)
            s = s & ControlChars.CrLf & "(" & ELS_4.LG(1262) & ")"
            ELS4_FCT.xSetFocus(dtVon, False)
            ELS4_FCT.MsgBox1(s, MsgBoxStyle.Exclamation, "")
            GoTo proc_exit
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        GoTo proc_exit

proc_exit:
        Me.MousePointer = 0
        Exit Sub

    End Sub


    Private Sub gueltigx2F_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Neu ----------------------------------------------
        If FormLoaded = True Then Exit Sub
        FormLoaded = True
        Me.CenterToParent()
        StopAtBounds(dtVon) : StopAtBounds(dtBis)
        Me.Text = ELS_4.LG(525) & " - " & ELS_4.LG(526)
        Me.frm1.Text = ""
        Me.lblVon.Text = ELS_4.LG(525) & " :"
        Me.lblBis.Text = ELS_4.LG(526)
        Me.cmdOk.Text = ELS_4.LG(9)
        Me.cmdEsc.Text = ELS_4.LG(10)


    End Sub

    Private Sub gueltigx2F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clears the flag so that a new Load redoes the setup.
        FormLoaded = False
    End Sub

    Private Sub dtVon_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtVon.ValueChanged
        If DisableVon = True Then Exit Sub
        On Error Resume Next
        ' Keeps dtBis at least one minute after dtVon: moving Von to 10:15 while Bis is 10:10 sets
        ' Bis to 10:16. DisableBis keeps dtBis_ValueChanged from reacting to both writes.
        If dtVon.Value >= dtBis.Value Then
            DisableBis = True
            dtBis.Value = dtVon.Value
            dtBis.Value = DateAdd(DateInterval.Minute, 1, dtBis.Value)
            DisableBis = False
        End If


proc_exit:
        Exit Sub

    End Sub

    Private Sub dtBis_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtBis.ValueChanged
        If DisableBis = True Then Exit Sub
        On Error Resume Next

        ' Mirror of the dtVon rule: moving Bis to or before Von pulls Von to one minute before
        ' Bis, e.g. Bis 09:00 gives Von 08:59.
        If dtBis.Value <= dtVon.Value Then
            DisableVon = True
            dtVon.Value = dtBis.Value
            dtVon.Value = DateAdd(DateInterval.Minute, -1, dtVon.Value)
            DisableVon = False
        End If

proc_exit:
        Exit Sub

    End Sub
End Class
