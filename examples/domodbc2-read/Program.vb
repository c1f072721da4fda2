' Example for 013_domodbc2 (odbcfct): connects to a DSN and prints the rows of a select.
' Usage: domodbc2-read.exe [DSN [user [password [columns select]]]]
'        defaults: els4db-els4, dba, SQL, 2 columns: the device types of the els4 database
Module Program

    Function Main(ByVal args() As String) As Integer
        Dim dsn As String = If(args.Length > 0, args(0), "els4db-els4")
        Dim uid As String = If(args.Length > 1, args(1), "dba")
        Dim pwd As String = If(args.Length > 2, args(2), "SQL")
        Dim ncols As Integer = If(args.Length > 4, CInt(args(3)), 2)
        Dim sel As String = If(args.Length > 4, args(4), "select DeviceTyp, Beschreibung from quadalin.Device_Typen order by DeviceTyp")
        Dim odbc As New domodbc2.odbcfct
        Dim rows(,) As String
        Dim cols As Short
        Dim truncated As Boolean
        Dim found, r, c As Integer
        Dim s1 As String = "", s2 As String = "", s3 As String = "", s4 As String = ""

        If Not odbc.ODBC_Connect(dsn, uid, pwd) Then
            odbc.GetErrMsg(s1, s2, s3, s4)
            Console.Error.WriteLine("connect " & dsn & ": " & s2 & " " & s3)
            Return 1
        End If
        ReDim rows(1000, ncols)
        found = odbc.HandleSQLExec(0, sel, 1000, ncols, rows, cols, truncated)
        If found < 0 Then
            odbc.GetErrMsg(s1, s2, s3, s4)
            Console.Error.WriteLine(sel & ": " & s2 & " " & s3)
            odbc.ODBC_Disconnect()
            Return 1
        End If
        For r = 1 To found
            Dim line As String = ""
            For c = 1 To ncols
                line = line & If(c > 1, vbTab, "") & rows(r, c)
            Next
            Console.WriteLine(line)
        Next
        Console.WriteLine(found & " rows")
        odbc.ODBC_Disconnect()
        Return 0
    End Function

End Module
