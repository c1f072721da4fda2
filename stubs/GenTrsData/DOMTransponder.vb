' Stand-in for GenTrsData, the maker's library that builds the 16-byte data blocks of a DOM
' Hitag-S transponder (header, group-ID blocks, single-ID blocks) which 001 encrypts and writes
' through a programming device (DEVICE2). Only the members 001 calls. The real block layout is not
' in the repository; this one packs the same values into 16 bytes:
'   header: 0 = version(2 bits) auth mode(2) TZ limiter(4), 1 = IntelliConfig, 2 = S function,
'           3-5 = object ID, 6-7 = indexed ID, 8-11 valid from, 12-15 valid to, each date
'           DD MM YY hh mm (as PRO_Insert_Gueltig gives it) packed into 27 bits: day 5, month 4,
'           year 7, hour 5, minute 6;
'   group-ID block: 0 = block number, 1-15 = 20 time zones of 6 bits;
'   single-ID block: 0 = block number, 1-15 = 5 entries of time zone (5 bits) + ID (19 bits).
' Every Set/Create returns 1 when the value fits its field, else 0 (the callers' error check).
Option Strict Off
Option Explicit On

Namespace GenTrsData

    Public Structure SINGLE_ID
        Public ID() As Byte
        Public TZ As Byte
    End Structure

    Public Class DOMTransponder

        Private Version, IntelliConfig, TZLimiter, AuthMode, SFunction As Integer
        Private Transponder() As Byte
        Private ObjectID() As Byte = {0, 0, 0}
        Private IndexedID() As Byte = {0, 0}
        Private ValidFrom As Integer
        Private ValidTo As Integer

        Private Shared Function Fits(ByVal v As Integer, ByVal bits As Integer) As Boolean
            Return v >= 0 AndAlso v < (1 << bits)
        End Function

        Public Function SetHeaderVersion(ByVal v As Integer) As Byte
            If Not Fits(v, 2) Then Return 0
            Version = v
            Return 1
        End Function

        Public Function SetIntelliConfig(ByVal v As Byte) As Byte
            IntelliConfig = v
            Return 1
        End Function

        Public Function SetTZLimiter(ByVal v As Integer) As Byte
            If Not Fits(v, 4) Then Return 0
            TZLimiter = v
            Return 1
        End Function

        ''' <summary>The 4-byte serial number of the transponder the blocks are made for.</summary>
        Public Sub SetTransponder(ByVal sn() As Byte)
            Transponder = If(sn IsNot Nothing AndAlso sn.Length = 4, CType(sn.Clone(), Byte()), Nothing)
        End Sub

        Public Function SetAuthMode(ByVal v As Integer) As Byte
            If Not Fits(v, 2) Then Return 0
            AuthMode = v
            Return 1
        End Function

        Public Function SetSFunction(ByVal v As Byte) As Byte
            SFunction = v
            Return 1
        End Function

        Private Shared Function PackDate(ByVal dd As Byte, ByVal mo As Byte, ByVal yy As Byte, ByVal hh As Byte, ByVal mi As Byte) As Integer
            If dd < 1 OrElse dd > 31 OrElse mo < 1 OrElse mo > 12 OrElse yy > 99 OrElse hh > 24 OrElse mi > 59 Then Return -1
            Return (((((CInt(dd) << 4) Or mo) << 7 Or yy) << 5 Or hh) << 6) Or mi
        End Function

        Public Function SetValidFrom(ByVal dd As Byte, ByVal mo As Byte, ByVal yy As Byte, ByVal hh As Byte, ByVal mi As Byte) As Byte
            Dim v As Integer = PackDate(dd, mo, yy, hh, mi)
            If v < 0 Then Return 0
            ValidFrom = v
            Return 1
        End Function

        Public Function SetValidTo(ByVal dd As Byte, ByVal mo As Byte, ByVal yy As Byte, ByVal hh As Byte, ByVal mi As Byte) As Byte
            Dim v As Integer = PackDate(dd, mo, yy, hh, mi)
            If v < 0 Then Return 0
            ValidTo = v
            Return 1
        End Function

        Public Function SetObjectID(ByVal id() As Byte) As Byte
            If id Is Nothing OrElse id.Length <> 3 Then Return 0
            ObjectID = CType(id.Clone(), Byte())
            Return 1
        End Function

        Public Function SetIndexedID(ByVal id() As Byte) As Byte
            If id Is Nothing OrElse id.Length <> 2 Then Return 0
            IndexedID = CType(id.Clone(), Byte())
            Return 1
        End Function

        Private Shared Sub Put32(ByVal v As Integer, ByVal buf() As Byte, ByVal at As Integer)
            buf(at) = CByte((v >> 24) And &HFF)
            buf(at + 1) = CByte((v >> 16) And &HFF)
            buf(at + 2) = CByte((v >> 8) And &HFF)
            buf(at + 3) = CByte(v And &HFF)
        End Sub

        ''' <summary>The header block; 0 when no transponder was set.</summary>
        Public Function CreateDomHeaderFromTransponder(ByRef header() As Byte) As Byte
            If Transponder Is Nothing OrElse header Is Nothing OrElse header.Length < 16 Then Return 0
            header(0) = CByte((Version << 6) Or (AuthMode << 4) Or TZLimiter)
            header(1) = CByte(IntelliConfig)
            header(2) = CByte(SFunction)
            Array.Copy(ObjectID, 0, header, 3, 3)
            Array.Copy(IndexedID, 0, header, 6, 2)
            Put32(ValidFrom, header, 8)
            Put32(ValidTo, header, 12)
            Return 1
        End Function

        ' Writes the bits of values (each width bits, first value first, high bit first) from byte 1 on.
        Private Shared Sub PackBits(ByVal values As List(Of Integer), ByVal width As Integer, ByVal block() As Byte)
            Dim bit As Integer = 8
            For Each v As Integer In values
                For k As Integer = width - 1 To 0 Step -1
                    If ((v >> k) And 1) <> 0 Then block(bit \ 8) = CByte(block(bit \ 8) Or (&H80 >> (bit Mod 8)))
                    bit += 1
                Next
            Next
        End Sub

        ''' <summary>Block blockNr with the time zones of 20 group IDs (0 = none, at most 63).</summary>
        Public Function CreateGroupIDsBlock(ByVal groups() As Byte, ByRef block() As Byte, ByVal blockNr As Byte, ByVal transponder() As Byte) As Byte
            If groups Is Nothing OrElse groups.Length < 20 OrElse block Is Nothing OrElse block.Length < 16 Then Return 0
            If transponder Is Nothing OrElse transponder.Length <> 4 Then Return 0
            Dim l As New List(Of Integer)
            For i As Integer = 0 To 19
                If Not Fits(groups(i), 6) Then Return 0
                l.Add(groups(i))
            Next
            Array.Clear(block, 0, 16)
            block(0) = blockNr
            PackBits(l, 6, block)
            Return 1
        End Function

        ''' <summary>Block blockNr with 5 single IDs: time zone (at most 31) and a 3-byte ID (at most 07 FF FF).</summary>
        Public Function CreateSingleIDsBlock(ByVal ids() As SINGLE_ID, ByRef block() As Byte, ByVal blockNr As Byte, ByVal transponder() As Byte) As Byte
            If ids Is Nothing OrElse ids.Length < 5 OrElse block Is Nothing OrElse block.Length < 16 Then Return 0
            If transponder Is Nothing OrElse transponder.Length <> 4 Then Return 0
            Dim l As New List(Of Integer)
            For i As Integer = 0 To 4
                If ids(i).ID Is Nothing OrElse ids(i).ID.Length <> 3 Then Return 0
                Dim id As Integer = (CInt(ids(i).ID(0)) << 16) Or (CInt(ids(i).ID(1)) << 8) Or ids(i).ID(2)
                If Not Fits(ids(i).TZ, 5) OrElse Not Fits(id, 19) Then Return 0
                l.Add((CInt(ids(i).TZ) << 19) Or id)
            Next
            Array.Clear(block, 0, 16)
            block(0) = blockNr
            PackBits(l, 24, block)
            Return 1
        End Function

    End Class

End Namespace
