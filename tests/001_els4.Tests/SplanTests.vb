Imports System.Data.Odbc
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports els4

' Datenübertragung > Berechtigungsplan (Excel): splanF's own steps on the database of
' scripts/els-db.sh and the Excel stand-in (stubs/Excel), behind the demo licence gate (the demo
' serial allows 0 persons and 0 devices, so splanF's update is refused and stays refused).
Public Class SplanTests
    Implements IClassFixture(Of StartFixture)

    Private Const ss As String = "urn:schemas-microsoft-com:office:spreadsheet"
    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    Private Shared Function Run(ByVal f As splanF, ByVal Name As String, ParamArray args() As Object) As Object
        Return GetType(splanF).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, args)
    End Function

    Private Shared Function Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer) As Integer
        Dim z As Integer = -1
        STAMM1.Get_Device_Rechte(StammNr, DeviceNr, z)
        Return z
    End Function

    <Fact>
    Public Sub PlanIsShownAndAnEditedRightIsWrittenToDeviceRechte()
        LoginWithConfig(fx)
        Assert.True(ELS_4.DEMO_VERSION)
        ' els4F_Shown creates the device library, which the person inserts use for the dates.
        If DC.dalbevio Is Nothing Then Assert.True(DC.Create_DalbeVio())

        ' Persons, devices, a time zone and one right, written by the program's own inserts.
        Dim s(2), d(2) As Integer
        Dim z As Integer = 0
        Dim ins, upd As Boolean
        Dim f As splanF = Nothing
        Dim book As String = Nothing
        Try
            For z = 1 To 32
                If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=" & z, 0, ins) = 0 Then Exit For
            Next
            If Not ZEITZONE1.Insert_Zeitzone_Dummy(z, "DBA", True) Then z = 0
            Assert.NotEqual(0, z)
            For n As Integer = 1 To 2
                Dim sNr As String = "7E5" & n & Format(Now, "mmss")
                Assert.True(STAMM1.Insert_Stamm_Dummy(-1, "01", "01", sNr, "Splan" & n, "Test", "", "", "", "", "DBA", 0, s(n), True))
                Assert.True(DEVICE1.Insert_Device_Dummy("11", "7E5" & n & Format(Now, "mmss"), "Splan" & n, 0, "DBA", 0, 1, d(n), True))
            Next
            Assert.True(STAMM1.Insert_Device_Rechte(s(1), d(1), z, "DBA", 0, False, True, False, True, ins, upd))
            Assert.True(STAMM1.Insert_Device_Rechte(s(2), d(2), z, "DBA", 0, False, True, False, True, ins, upd))

            ' "ELS4 aktualisieren" with no Excel holding a plan: told so (it read 'Der Plan wurde
            ' übernommen.').
            f = New splanF
            Run(f, "splanF_Load", f, EventArgs.Empty)
            Assert.True(CBool(Run(f, "Create_ExcCom")))
            Dim log As String = ELS_4.AppDir & "els4.err"
            Dim logLen As Long = If(File.Exists(log), New FileInfo(log).Length, 0)
            Dim Said = Function() As String
                           Using r As New StreamReader(log)
                               r.BaseStream.Seek(logLen, SeekOrigin.Begin)
                               Dim said1 As String = r.ReadToEnd()
                               logLen = r.BaseStream.Length
                               Return said1
                           End Using
                       End Function
            Dim running As Excel.Application = Excel.Application.Running()
            Do While running IsNot Nothing
                running.Quit() : running = Excel.Application.Running()
            Loop
            Run(f, "cmdUpdate_Click", f.cmdUpdate, EventArgs.Empty)
            Assert.Contains("Der Plan ist in Microsoft Excel nicht geöffnet.", Said())

            ' "Berechtigungsplan anzeigen": the plan goes to the Excel stand-in, which writes it.
            Run(f, "cmdShow_Click", f.cmdShow, EventArgs.Empty)
            Dim xl As Excel.Application = CType(GetObject(, "Excel.Application"), Excel.Application)
            xl.Workbooks(1).Save()
            book = xl.Workbooks(1).FullName
            Dim doc As New XmlDocument
            doc.Load(book)
            Dim nm As New XmlNamespaceManager(doc.NameTable)
            nm.AddNamespace("ss", ss)
            Dim t As String = "/ss:Workbook/ss:Worksheet[@ss:Name='" & ELS_4.LG(380) & "']/ss:Table/"
            Dim Cell = Function(r As Integer, c As Integer) doc.SelectSingleNode(t & "ss:Row[@ss:Index='" & r & "']/ss:Cell[@ss:Index='" & c & "']", nm)
            ' the columns of the two persons (row 1 from D on) and the rows of the two devices
            ' (column A from row 5 on); other rows of the database may stand beside them
            Dim c1, c2, r1, r2 As Integer
            c1 = CInt(doc.SelectSingleNode(t & "ss:Row[@ss:Index='1']/ss:Cell[@ss:Index>=4][ss:Data='" & s(1) & "']/@ss:Index", nm).Value)
            c2 = CInt(doc.SelectSingleNode(t & "ss:Row[@ss:Index='1']/ss:Cell[@ss:Index>=4][ss:Data='" & s(2) & "']/@ss:Index", nm).Value)
            r1 = CInt(doc.SelectSingleNode(t & "ss:Row[@ss:Index>=5][ss:Cell[@ss:Index='1']/ss:Data='" & d(1) & "']/@ss:Index", nm).Value)
            r2 = CInt(doc.SelectSingleNode(t & "ss:Row[@ss:Index>=5][ss:Cell[@ss:Index='1']/ss:Data='" & d(2) & "']/@ss:Index", nm).Value)
            Assert.Equal(CStr(z), Cell(r1, c1).InnerText)
            Assert.Equal(CStr(z), Cell(r2, c2).InnerText)
            Assert.Null(Cell(r2, c1))

            ' The user gives the first person zone z on the second device and empties the second
            ' person's cell there.
            Dim e As XmlElement = CType(Cell(r2, c2), XmlElement)
            Dim n1 As XmlElement = CType(e.CloneNode(True), XmlElement)
            n1.SetAttribute("Index", ss, CStr(c1))
            e.ParentNode.ReplaceChild(n1, e)
            doc.Save(book)

            ' "ELS4 aktualisieren" under the demo licence: refused (more devices and persons in the
            ' plan than it allows; splanF tells it as 10013), nothing written.
            Said()
            Run(f, "cmdUpdate_Click", f.cmdUpdate, EventArgs.Empty)
            Assert.Contains(ELS_4.LG(1096), Said())
            Assert.Equal(-1, Rechte(s(1), d(2)))
            Assert.Equal(z, Rechte(s(2), d(2)))

            ' A plan of another time stamp: the Yes/No box asks whether to take it over (it said
            ' 'Bitte den Plan neu erstellen.'); the unattended answer is no Yes, so nothing is taken.
            Dim a1 As XmlNode = Cell(1, 1).FirstChild
            Dim stamp As String = a1.InnerText
            a1.InnerText = "01/01/2000 00:00:00"
            doc.Save(book)
            Run(f, "cmdUpdate_Click", f.cmdUpdate, EventArgs.Empty)
            Assert.Contains("01/01/2000 00:00:00" & vbCrLf & ELS_4.LG(860) & vbCrLf & vbCrLf & "Den Plan mit diesem Datum übernehmen?", Said())
            ' A plan whose person count is 0 is refused as holding none (it said 'Die Datenbank wurde
            ' aktualisiert.'), and nothing is written.
            a1.InnerText = stamp
            Cell(1, 2).FirstChild.InnerText = "0"
            doc.Save(book)
            Run(f, "cmdUpdate_Click", f.cmdUpdate, EventArgs.Empty)
            Assert.Contains("Der Plan enthält keine Personen oder keine Geräte.", Said())
            Assert.Equal(-1, Rechte(s(1), d(2)))
            ' The plan's sheet in a second workbook too: refused as open more than once (it added
            ' 'Vorhandene Einträge werden überschrieben.' to 'Die Datenbank wurde nicht geändert.').
            xl.Workbooks.Add().Worksheets(1).Name = ELS_4.LG(380)
            Run(f, "cmdUpdate_Click", f.cmdUpdate, EventArgs.Empty)
            Assert.Contains(ELS_4.LG(1097) & vbCrLf & "Der Plan ist mehrmals in Microsoft Excel geöffnet.", Said())

            ' What splanF runs once SchliessPlanHolen (which holds the licence limits) has read the
            ' plan back: the callback as it fills it from the edited sheet.
            Dim cb As New Clbk
            cb.DeviceNrAnz = 2 : cb.StammNrAnz = 2
            For n As Integer = 1 To 2
                cb.SetStamm(n, s(n)) : cb.SetDevice(n, d(n))
            Next
            cb.SetDeviceRechte(1, 1, z) : cb.SetDeviceRechte(1, 2, z)
            cb.SetDeviceRechte(2, 1, 0) : cb.SetDeviceRechte(2, 2, 0)
            GetType(splanF).GetField("elsClbk", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, cb)
            ELS_4.IsInsertFromExcel = True
            Assert.True(CBool(Run(f, "CheckSPlanForChanges")))
            ELS_4.IsInsertFromExcel = False
            Assert.Equal(z, Rechte(s(1), d(1)))
            Assert.Equal(z, Rechte(s(1), d(2)))
            Assert.Equal(-1, Rechte(s(2), d(1)))
            ' An emptied cell takes the right away (on an Excel import only).
            Assert.Equal(-1, Rechte(s(2), d(2)))
        Finally
            ELS_4.IsInsertFromExcel = False
            If f IsNot Nothing Then f.Unload()
            Dim xl As Excel.Application = Excel.Application.Running()
            If xl IsNot Nothing Then xl.Quit()
            If book IsNot Nothing Then File.Delete(book)
            Cleanup(s, d, z)
        End Try
    End Sub

    ' The callback filled again with more persons and devices (as when splanF reads a plan once
    ' more): the rights take the new counts, and no entry of the first fill is left.
    <Fact>
    Public Sub CallbackRefilledWithMoreEntriesTakesTheNewCounts()
        Dim cb As New Clbk
        cb.DeviceNrAnz = 1 : cb.StammNrAnz = 1
        cb.SetDeviceRechte(1, 1, 5)
        cb.DeviceNrAnz = 3 : cb.StammNrAnz = 2
        cb.SetDeviceRechte(2, 3, 7)
        Assert.Equal(7, cb.GetDeviceRechte(2, 3))
        Assert.Equal(0, cb.GetDeviceRechte(1, 1))
    End Sub

    ' The rows the test wrote, with the history rows the program's inserts wrote beside them.
    Private Shared Sub Cleanup(ByVal s() As Integer, ByVal d() As Integer, ByVal z As Integer)
        Using cn As New OdbcConnection("DSN=els4db-els4;UID=dba;PWD=SQL")
            cn.Open()
            For n As Integer = 1 To 2
                For Each q As String In {"delete from quadalin.Device_Rechte where StammNr=?",
                                         "delete from quadalin.Stamm_History where StammNr=?",
                                         "delete from quadalin.Stamms where StammNr=?",
                                         "delete from quadalin.Device_Rechte where DeviceNr=?",
                                         "delete from quadalin.Device_History where DeviceNr=?",
                                         "delete from quadalin.Devices where DeviceNr=?"}
                    Using c As New OdbcCommand(q, cn)
                        c.Parameters.AddWithValue("p", If(q.Contains("StammNr"), s(n), d(n)))
                        c.ExecuteNonQuery()
                    End Using
                Next
            Next
            Using c As New OdbcCommand("delete from quadalin.Zeitzonen where ZeitzonenNr=?", cn)
                c.Parameters.AddWithValue("p", z)
                c.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
