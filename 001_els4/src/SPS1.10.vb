' Decodes a flat byte buffer into two configuration record layouts made of fixed-length text, by
' moving one read position forward through the buffer and copying one byte per character. Both
' FillStructure methods read the same blocks in the same order: eight description blocks of
' DESCLEN, four status characters, then blocks of 4096, 34, 2, 4, 4, 8 and 8 bytes and four of
' 160. The ACM3 layout reads a further 10 bytes at the end. For ACM3, Initialize has to run first,
' because FillStructure writes into the strings and arrays that Initialize creates.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Partial Module SPS1
	
	Private Partial Structure SPS_ConfigType_ACM2
        ''' <summary>
        ''' Pointer starts at index 0 and each loop advances it by one per character, so every block
        ''' starts where the previous one ended. If DESCLEN is 80, the eight description blocks span
        ''' bytes 0 to 639, Z_Edit 640 to 643 and EepData 644 to 4739, and the record is 5440 bytes.
        ''' A shorter array makes bArray(Pointer) throw.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte)
            Dim i As Integer
            Dim Pointer As Integer
            For i = 1 To DESCLEN
                ' The Mid statement overwrites one character in place without changing the length,
                ' so each target must already hold at least DESCLEN characters or Mid raises an
                ' error once i passes its end. Chr maps bytes above 127 through the current ANSI
                ' code page.
                Mid(Beschreibung.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(E_Beschreibung(0).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(E_Beschreibung(1).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(A_Beschreibung.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(0).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(1).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(2).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(3).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            ' Z_Edit is a Char array, so each byte is stored directly instead of through Mid, and
            ' the array needs at least four elements.
            For i = 0 To 3
                Z_Edit(i) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            ' All 4096 bytes are consumed so that Pointer reaches the following fields at their
            ' correct offsets.
            For i = 1 To 4096
                Mid(EepData.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 34
                Mid(Z34.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 2
                Mid(ExternalReaders.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 4
                Mid(SPS_S1.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 4
                Mid(SPS_S2.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 8
                Mid(SPS_I1.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 8
                Mid(SPS_I2.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            ' The four 160-byte blocks close the ACM2 record; with DESCLEN at 80 they occupy bytes
            ' 4800 to 5439.
            For i = 1 To 160
                Mid(SPS_C1.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 160
                Mid(SPS_C2.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 160
                Mid(SPS_C3.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 160
                Mid(SPS_C4.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
        End Sub
    End Structure

	''' <summary>
	''' Holds the same fields as ACM2 plus a 10-character reserve at the end. The lengths actually
	''' used come from the constructors in Initialize.
	''' </summary>
	Private Structure SPS_ConfigType_ACM3
        <VBFixedString(80)> Dim Beschreibung As VB6.FixedLengthString ' 80 Bytes Kommentar
        <VBFixedString(80)> Dim E_Beschreibung() As VB6.FixedLengthString ' 2*80 Bytes Kommentare Eingänge
        <VBFixedString(80)> Dim A_Beschreibung As VB6.FixedLengthString ' 80 Bytes Kommentare Ausgänge
        <VBFixedString(80)> Dim Z_Beschreibung() As VB6.FixedLengthString ' 4*80 Bytes Bedienelemente je ein Kommentar
        <VBFixedString(80)> Dim Z_Edit() As Char ' 4 Bytes Status Text für ACM-Bedienelemente
        <VBFixedString(4096)> Dim EepData As VB6.FixedLengthString ' 4096 Bytes nicht verwendet
        <VBFixedString(34)> Dim Z34 As VB6.FixedLengthString ' 34 Bytes nicht verwendet
        <VBFixedString(2)> Dim ExternalReaders As VB6.FixedLengthString ' 2 Byte Anzahl Leser mit Codierung an Eingängen (statt Ext Eingangserfassung)
        <VBFixedString(4)> Dim SPS_S1 As VB6.FixedLengthString
        <VBFixedString(4)> Dim SPS_S2 As VB6.FixedLengthString
        <VBFixedString(8)> Dim SPS_I1 As VB6.FixedLengthString
        <VBFixedString(8)> Dim SPS_I2 As VB6.FixedLengthString
        <VBFixedString(160)> Dim SPS_C1 As VB6.FixedLengthString
        <VBFixedString(160)> Dim SPS_C2 As VB6.FixedLengthString
        <VBFixedString(160)> Dim SPS_C3 As VB6.FixedLengthString
        <VBFixedString(160)> Dim SPS_C4 As VB6.FixedLengthString
        <VBFixedString(10)> Dim SPS_XX As VB6.FixedLengthString ' Reserve
        ''' <summary>
        ''' Gives every field its storage. The description and text blocks are filled with spaces,
        ''' and ExternalReaders and the SPS_S and SPS_I fields with the digit 0. The fields are
        ''' reference types inside a structure, so a copy of the structure made after this call
        ''' shares the same strings and arrays with the original.
        ''' </summary>
        Public Sub Initialize()
            Dim i As Integer
            ' DESCLEN sets the length both here and in FillStructure, so the two stay in step if
            ' it changes.
            Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ' ReDim with upper bound 1 gives two elements, and the bound of 3 used below gives
            ' four.
            ReDim E_Beschreibung(1)
            E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
            E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
            A_Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ReDim Z_Beschreibung(3)
            For i = 0 To 3
                Z_Beschreibung(i) = New VB6.FixedLengthString(DESCLEN, " ")
            Next i
            ReDim Z_Edit(3)
            For i = 0 To 3
                Z_Edit(i) = " "c
            Next i
            EepData = New VB6.FixedLengthString(4096, " ")
            Z34 = New VB6.FixedLengthString(34, " ")
            ' These fields start as zero digits rather than spaces, so a record that is never
            ' filled holds 0 in each position.
            ExternalReaders = New VB6.FixedLengthString(2, "0")
            SPS_S1 = New VB6.FixedLengthString(4, "0")
            SPS_S2 = New VB6.FixedLengthString(4, "0")
            SPS_I1 = New VB6.FixedLengthString(8, "0")
            SPS_I2 = New VB6.FixedLengthString(8, "0")
            SPS_C1 = New VB6.FixedLengthString(160, " ")
            SPS_C2 = New VB6.FixedLengthString(160, " ")
            SPS_C3 = New VB6.FixedLengthString(160, " ")
            SPS_C4 = New VB6.FixedLengthString(160, " ")
            SPS_XX = New VB6.FixedLengthString(10, " ")
        End Sub
        ''' <summary>
        ''' Follows the same walk as the ACM2 version and ends with SPS_XX, so with DESCLEN at 80
        ''' the record is 5450 bytes. If Initialize has not run on this instance, the string and
        ''' array fields are Nothing and the first Mid fails.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte)
            Dim i As Integer
            Dim Pointer As Integer
            For i = 1 To DESCLEN
                Mid(Beschreibung.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(E_Beschreibung(0).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(E_Beschreibung(1).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(A_Beschreibung.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(0).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(1).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(2).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To DESCLEN
                Mid(Z_Beschreibung(3).Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 0 To 3
                Z_Edit(i) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 4096
                Mid(EepData.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 34
                Mid(Z34.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 2
                Mid(ExternalReaders.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 4
                Mid(SPS_S1.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 4
                Mid(SPS_S2.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 8
                Mid(SPS_I1.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 8
                Mid(SPS_I2.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 160
                Mid(SPS_C1.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 160
                Mid(SPS_C2.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 160
                Mid(SPS_C3.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            For i = 1 To 160
                Mid(SPS_C4.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
            ' The reserve is read last, taking bytes 5440 to 5449 when DESCLEN is 80.
            For i = 1 To 10
                Mid(SPS_XX.Value, i, 1) = Chr(bArray(Pointer))
                Pointer = Pointer + 1
            Next
        End Sub
    End Structure
	
End Module
