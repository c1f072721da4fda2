Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module SPS1

    Partial Private Structure SPS_ConfigType_OEM
        Public Sub FillStructure(ByRef bArray() As Byte)
            Dim j As Integer
            Dim ii As Integer
            For j = 1 To DESCLEN
                Me.Beschreibung.Value = VB.Left(Me.Beschreibung.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Beschreibung.Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.E_Beschreibung(0).Value = VB.Left(Me.E_Beschreibung(0).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.E_Beschreibung(0).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.E_Beschreibung(1).Value = VB.Left(Me.E_Beschreibung(1).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.E_Beschreibung(1).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.A_Beschreibung(0).Value = VB.Left(Me.A_Beschreibung(0).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.A_Beschreibung(0).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.A_Beschreibung(1).Value = VB.Left(Me.A_Beschreibung(1).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.A_Beschreibung(1).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(0).Value = VB.Left(Me.Z_Beschreibung(0).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(0).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(1).Value = VB.Left(Me.Z_Beschreibung(1).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(1).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(2).Value = VB.Left(Me.Z_Beschreibung(2).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(2).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(3).Value = VB.Left(Me.Z_Beschreibung(3).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(3).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            Me.Z_Edit_Ok(0) = VB.Chr(bArray(ii))
            ii = ii + 1
            Me.Z_Edit_Ok(1) = VB.Chr(bArray(ii))
            ii = ii + 1
            Me.Z_Edit_Ok(2) = VB.Chr(bArray(ii))
            ii = ii + 1
            Me.Z_Edit_Ok(3) = VB.Chr(bArray(ii))
            ii = ii + 1
            For j = 1 To 4096 ' EEPROM-Größe 
                Me.EepData.Value = VB.Left(Me.EepData.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.EepData.Value, 4096 - j)
                ii = ii + 1
            Next j
            For j = 1 To 2
                Me.ZM_Eingaenge.Value = VB.Left(Me.ZM_Eingaenge.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.ZM_Eingaenge.Value, 2 - j)
                ii = ii + 1
            Next j
            For j = 1 To 2
                Me.ZM_Ausgaenge.Value = VB.Left(Me.ZM_Ausgaenge.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.ZM_Ausgaenge.Value, 2 - j)
                ii = ii + 1
            Next j
            For j = 1 To 8
                Me.SPS_I1.Value = VB.Left(Me.SPS_I1.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_I1.Value, 8 - j)
                ii = ii + 1
            Next j
            For j = 1 To 8
                Me.SPS_I2.Value = VB.Left(Me.SPS_I2.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_I2.Value, 8 - j)
                ii = ii + 1
            Next j
        End Sub
    End Structure

    Private Structure SPS_ConfigType_ACM1
        <VBFixedString(80)> Public Beschreibung As VB6.FixedLengthString
        <VBFixedString(80)> Public E_Beschreibung() As VB6.FixedLengthString
        <VBFixedString(80)> Public A_Beschreibung As VB6.FixedLengthString
        <VBFixedString(80)> Public Z_Beschreibung() As VB6.FixedLengthString
        <VBFixedString(80)> Public Z_Edit() As Char
        <VBFixedString(4096)> Public EepData As VB6.FixedLengthString
        <VBFixedString(66)> Public Z66 As VB6.FixedLengthString
        <VBFixedString(2)> Public ExternalReaders As VB6.FixedLengthString
        <VBFixedString(4)> Public SPS_S1 As VB6.FixedLengthString
        <VBFixedString(4)> Public SPS_S2 As VB6.FixedLengthString
        <VBFixedString(8)> Public SPS_I1 As VB6.FixedLengthString
        <VBFixedString(8)> Public SPS_I2 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C1 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C2 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C3 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C4 As VB6.FixedLengthString
        Public Sub Initialize()
            Dim j As Integer
            Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ReDim E_Beschreibung(1)
            E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
            E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
            A_Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ReDim Z_Beschreibung(3)
            For j = 0 To 3
                Z_Beschreibung(j) = New VB6.FixedLengthString(DESCLEN, " ")
            Next j
            ReDim Z_Edit(3)
            For j = 0 To 3
                Z_Edit(j) = " "c
            Next j
            EepData = New VB6.FixedLengthString(4096, " ")
            Z66 = New VB6.FixedLengthString(66, " ")
            ExternalReaders = New VB6.FixedLengthString(2, "0")
            SPS_S1 = New VB6.FixedLengthString(4, "0")
            SPS_S2 = New VB6.FixedLengthString(4, "0")
            SPS_I1 = New VB6.FixedLengthString(8, "0")
            SPS_I2 = New VB6.FixedLengthString(8, "0")
            SPS_C1 = New VB6.FixedLengthString(160, " ")
            SPS_C2 = New VB6.FixedLengthString(160, " ")
            SPS_C3 = New VB6.FixedLengthString(160, " ")
            SPS_C4 = New VB6.FixedLengthString(160, " ")
        End Sub
        Public Sub FillStructure(ByRef bArray() As Byte)
            Dim j As Integer
            Dim ii As Integer
            For j = 1 To DESCLEN
                Me.Beschreibung.Value = VB.Left(Me.Beschreibung.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Beschreibung.Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.E_Beschreibung(0).Value = VB.Left(Me.E_Beschreibung(0).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.E_Beschreibung(0).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.E_Beschreibung(1).Value = VB.Left(Me.E_Beschreibung(1).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.E_Beschreibung(1).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.A_Beschreibung.Value = VB.Left(Me.A_Beschreibung.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.A_Beschreibung.Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(0).Value = VB.Left(Me.Z_Beschreibung(0).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(0).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(1).Value = VB.Left(Me.Z_Beschreibung(1).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(1).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(2).Value = VB.Left(Me.Z_Beschreibung(2).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(2).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 1 To DESCLEN
                Me.Z_Beschreibung(3).Value = VB.Left(Me.Z_Beschreibung(3).Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z_Beschreibung(3).Value, DESCLEN - j)
                ii = ii + 1
            Next j
            For j = 0 To 3
                Me.Z_Edit(j) = VB.Chr(bArray(ii))
                ii = ii + 1
            Next j
            For j = 1 To 4096 ' EEPROM-Größe 
                Me.EepData.Value = VB.Left(Me.EepData.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.EepData.Value, 4096 - j)
                ii = ii + 1
            Next j

            For j = 1 To 66
                Me.Z66.Value = VB.Left(Me.Z66.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.Z66.Value, 66 - j)
                ii = ii + 1
            Next j
            For j = 1 To 2
                Me.ExternalReaders.Value = VB.Left(Me.ExternalReaders.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.ExternalReaders.Value, 2 - j)
                ii = ii + 1
            Next j
            For j = 1 To 4
                Me.SPS_S1.Value = VB.Left(Me.SPS_S1.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_S1.Value, 4 - j)
                ii = ii + 1
            Next j
            For j = 1 To 4
                Me.SPS_S2.Value = VB.Left(Me.SPS_S2.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_S2.Value, 4 - j)
                ii = ii + 1
            Next j
            For j = 1 To 8
                Me.SPS_I1.Value = VB.Left(Me.SPS_I1.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_I1.Value, 8 - j)
                ii = ii + 1
            Next j
            For j = 1 To 8
                Me.SPS_I2.Value = VB.Left(Me.SPS_I2.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_I2.Value, 8 - j)
                ii = ii + 1
            Next j
            For j = 1 To 160
                Me.SPS_C1.Value = VB.Left(Me.SPS_C1.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_C1.Value, 160 - j)
                ii = ii + 1
            Next j
            For j = 1 To 160
                Me.SPS_C2.Value = VB.Left(Me.SPS_C2.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_C2.Value, 160 - j)
                ii = ii + 1
            Next j
            For j = 1 To 160
                Me.SPS_C3.Value = VB.Left(Me.SPS_C3.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_C3.Value, 160 - j)
                ii = ii + 1
            Next j
            For j = 1 To 160
                Me.SPS_C4.Value = VB.Left(Me.SPS_C4.Value, j - 1) & VB.Chr(bArray(ii)) & VB.Right(Me.SPS_C4.Value, 160 - j)
                ii = ii + 1
            Next j
        End Sub

    End Structure

    Partial Private Structure SPS_ConfigType_ACM2
        <VBFixedString(80)> Public Beschreibung As VB6.FixedLengthString
        <VBFixedString(80)> Public E_Beschreibung() As VB6.FixedLengthString
        <VBFixedString(80)> Public A_Beschreibung As VB6.FixedLengthString
        <VBFixedString(80)> Public Z_Beschreibung() As VB6.FixedLengthString
        <VBFixedString(80)> Public Z_Edit() As Char
        <VBFixedString(4096)> Public EepData As VB6.FixedLengthString
        <VBFixedString(34)> Public Z34 As VB6.FixedLengthString
        <VBFixedString(2)> Public ExternalReaders As VB6.FixedLengthString
        <VBFixedString(4)> Public SPS_S1 As VB6.FixedLengthString
        <VBFixedString(4)> Public SPS_S2 As VB6.FixedLengthString
        <VBFixedString(8)> Public SPS_I1 As VB6.FixedLengthString
        <VBFixedString(8)> Public SPS_I2 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C1 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C2 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C3 As VB6.FixedLengthString
        <VBFixedString(160)> Public SPS_C4 As VB6.FixedLengthString
        Public Sub Initialize()
            Dim j As Integer
            Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ReDim E_Beschreibung(1)
            E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
            E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
            A_Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ReDim Z_Beschreibung(3)
            For j = 0 To 3
                Z_Beschreibung(j) = New VB6.FixedLengthString(DESCLEN, " ")
            Next j
            ReDim Z_Edit(3)
            For j = 0 To 3
                Z_Edit(j) = " "c
            Next j
            EepData = New VB6.FixedLengthString(4096, " ")
            Z34 = New VB6.FixedLengthString(34, " ")
            ExternalReaders = New VB6.FixedLengthString(2, "0")
            SPS_S1 = New VB6.FixedLengthString(4, "0")
            SPS_S2 = New VB6.FixedLengthString(4, "0")
            SPS_I1 = New VB6.FixedLengthString(8, "0")
            SPS_I2 = New VB6.FixedLengthString(8, "0")
            SPS_C1 = New VB6.FixedLengthString(160, " ")
            SPS_C2 = New VB6.FixedLengthString(160, " ")
            SPS_C3 = New VB6.FixedLengthString(160, " ")
            SPS_C4 = New VB6.FixedLengthString(160, " ")
        End Sub
    End Structure


End Module
