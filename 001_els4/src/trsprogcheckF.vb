' A WinForms dialog runs a check on each record that a filtered, ordered query returns, shows
' progress and writes the collected output as a text report that it then opens in Notepad.
' cmdStart_Click locks the controls, sets a non-zero MousePointer and calls HitagSTrsProgCheckAll.
' While MousePointer is non-zero, the Esc button and form closing only set CancelRequest. The loop
' polls CancelRequest after DoEvents.
#Region "Imports"
Imports System.Text

#End Region

Friend Class trsprogcheckF

#Region "Mousepointer"
    Private FormMousePtr As Integer

    ''' <summary>
    ''' The setter accepts only the codes 0, 11 and 13 and raises error 5 for any other code. A
    ''' non-zero value also serves as the "run in progress" flag for the cancel and close handlers.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 : Me.Cursor = Cursors.Default
                Case 11 : Me.Cursor = Cursors.WaitCursor
                Case 13 : Me.Cursor = Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Set by cmdEsc_Click or FormClosing during a run, then read and cleared inside the record
    ''' loop.
    ''' </summary>
    Private CancelRequest As Boolean

    ''' <summary>
    ''' Returns True only after all records are checked, the file is written and Notepad is started.
    ''' Every early exit returns False, so cmdStart_Click re-enables the controls.
    ''' </summary>
    Private Function HitagSTrsProgCheckAll() As Boolean
        Dim i, iPozComplete As Integer
        Dim bFlg, bReadErr As Boolean
        Dim sTID, iTidCount As Integer
        Dim iProz, iProzOld As Integer
        Dim iErrCount As Integer
        Const DomToolsDS As String = "domtronic.Stamms"
        Dim sWhere, sOrderBy As String
        Dim sFields As String
        Dim bListAll As Boolean
        Dim sTxt, sOutText, sLine As String
        Dim iAnz As Integer
        Dim ii(,) As String
        Dim sb As StringBuilder
        Dim iSpalten As Integer
        Dim iOut As Integer
        Dim sTmpName As String

        HitagSTrsProgCheckAll = False
        bListAll = chkListAll.Checked
        sWhere = ELS4_FCT.using1S("where TransponderTyp='#' and gesperrt=0 and ST_S1=1", "0C")
        sFields = "StammNr"
        sOrderBy = "order by StammNr"
        i = ELS_4.Get_Count(DomToolsDS, sWhere, 0, bFlg)
        ' A failed count aborts the run, and a count of zero shows a message and returns False.
        If bFlg Then Exit Function
        If i = 0 Then
            sTxt = LG(643)
            MsgBox1(sTxt, MsgBoxStyle.Information, "")
            Exit Function
        End If
        sLine = ELS4_FCT.StringS("-", 60)
        sb = New StringBuilder
        sb.AppendLine(sLine)
        sb.AppendLine(Me.Text)
        sTxt = ELS_4.LG(208) & ": " & Date.Now.ToString
        sb.AppendLine(sTxt)
        sTxt = ELS4_FCT.using1S(LG(188), AddHk(xTransponderDesc(6))) & " - " & ELS4_FCT.using1I(LG(76), i)
        sb.AppendLine(sTxt)
        sb.AppendLine(sLine)
        sb.AppendLine("")
        iSpalten = 1
        ' Rows 1 to i, with the StammNr value in column 1. The loop starts at 1, and iAnz receives
        ' the number of rows actually read.
        ReDim ii(i, iSpalten)
        If Not ELS_4.ReadXRowsXFields(DomToolsDS, sFields, sWhere, sOrderBy, iSpalten, i, ii, 100, iAnz, bReadErr, 0, 0) Then Exit Function
        For iPozComplete = 1 To iAnz
            sTID = valI(ii(iPozComplete, 1))
            sOutText = ""
            iErrCount = 0
            ' True is passed only for the first record. A False result ends the whole run.
            If Not GRUPPE1.HitagSTrsProgCheck(sTID, iPozComplete = 1, sOutText, iErrCount) Then Exit Function
            ' Records with errors are always listed and counted, while records without errors are
            ' listed only when chkListAll is checked.
            If iErrCount <> 0 Then
                sb.AppendLine(sLine)
                sb.AppendLine(sOutText)
                iTidCount += 1
            ElseIf bListAll Then
                sb.AppendLine(sLine)
                sb.AppendLine(sOutText)
            End If
            'ProgressBar
            iProz = (iPozComplete * 100) \ iAnz
            ' The percentage comes from integer division, for example 37 of 250 gives 3700 \ 250 =
            ' 14. The bar is only redrawn when the value changes.
            If iProz <> iProzOld Then
                iProzOld = iProz
                pb1.Value = iProzOld
                lblPercent.Text = ELS4_FCT.using1I("# %", iProzOld)
                DoEvents(False)
            End If
            ' Called on every record so that a cancel click is handled even when the percentage
            ' stays the same.
            DoEvents(False)
            If CancelRequest Then
                lblPercent.Text = ELS_4.LG(1532) & " ..."
                ' Clearing the flag lets a later run start fresh. The function returns False.
                CancelRequest = False : Exit Function
            End If
        Next
        sb.AppendLine(sLine)
        sTxt = ELS_4.LG(1533) & "." : sb.AppendLine(sTxt)
        sTxt = ELS4_FCT.using1I(ELS_4.LG(1534), iTidCount)
        sb.AppendLine(sTxt)
        'In Datei schreiben
        sTmpName = TS_SESSION_ID & "HitagSTrsProgCheck.txt"
        Try
            ' If writing fails, the path and error are shown and Notepad is not started.
            iOut = FreeFile()
            FileOpen(iOut, sTmpName, OpenMode.Output)
            Print(iOut, sb.ToString)
            FileClose(iOut)
        Catch ex As Exception
            sTxt = sTmpName & vbCrLf & "(" & ex.Message & ")"
            ELS4_FCT.MsgBox1(sTxt, MsgBoxStyle.Exclamation, "")
            Exit Function
        End Try
        'öffnen
        StartProgramm(Me, "Notepad.exe", " " & sTmpName, True)
        ELS4_FCT.pause(1000)
        'Success
        HitagSTrsProgCheckAll = True
    End Function

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        lblPercent.Text = "0 %" : cmdStart.Enabled = False : chkListAll.Enabled = False
        cmdEsc.Text = LG(10) : MousePointer = 13 : DoEvents(False)
        ' On success the dialog closes with OK. Otherwise the exit caption returns and the run can
        ' be restarted.
        If HitagSTrsProgCheckAll() Then
            MousePointer = 0 : Me.DialogResult = DialogResult.OK
        Else
            MousePointer = 0 : cmdEsc.Text = LG(379)
            chkListAll.Enabled = True : cmdStart.Enabled = True
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' During a run this button only requests cancellation and keeps the dialog open.
        If MousePointer <> 0 Then Me.DialogResult = DialogResult.None : CancelRequest = True : Exit Sub
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub trsprogcheckF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = ELS_4.ELS4_INFO & ELS_4.LG(1531)
        lblPercent.Text = ".........."
        chkListAll.Text = LG(1535) 'Liste anzeigen
        cmdStart.Text = LG(53) 'LES
        cmdEsc.Text = LG(379) 'EXIT
    End Sub

    Private Sub trsprogcheckF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused during a run and turned into a cancel request.
        If MousePointer <> 0 Then Me.DialogResult = DialogResult.None : CancelRequest = True : e.Cancel = True : Exit Sub
    End Sub
End Class
