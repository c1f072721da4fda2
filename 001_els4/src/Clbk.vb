''' <summary>
''' Stores a list of master numbers, a list of device numbers and a matrix of zone numbers that
''' links each master record to each device, all read and written by index. Callers set StammNrAnz
''' and DeviceNrAnz first, then fill the lists with SetStamm and SetDevice and the matrix with
''' SetDeviceRechte. Setting either count reallocates its list empty and drops the matrix, so any
''' values set before are lost.
''' </summary>
<System.Runtime.InteropServices.ProgId("Clbk_NET.Clbk")> Public Class Clbk
    Private xStammNr() As Integer
    Private xDeviceNr() As Integer
    Private xDeviceRechte(,) As Integer
    Private xStammNrAnz As Integer
    Private xDeviceNrAnz As Integer
    ''' <summary>
    ''' These flags record whether each array currently exists, so a count below 1 releases only
    ''' what was allocated.
    ''' </summary>
    Private ReDimStammDone As Boolean
    Private ReDimDeviceDone As Boolean
    Private RedimRechteDone As Boolean

    Public Property DeviceNrAnz() As Integer
        Get
            DeviceNrAnz = xDeviceNrAnz
        End Get
        Set(ByVal Wert As Integer)
            xDeviceNrAnz = Wert
            If xDeviceNrAnz < 1 Then
                If ReDimDeviceDone Then
                    xDeviceNr = Nothing
                    ReDimDeviceDone = False
                End If
                If RedimRechteDone Then
                    xDeviceRechte = Nothing
                    RedimRechteDone = False
                End If
            Else
                ' ReDim without Preserve clears old entries; a count of 3 gives indexes 0 to 3.
                ReDim xDeviceNr(xDeviceNrAnz)
                ReDimDeviceDone = True
                xDeviceRechte = Nothing
                RedimRechteDone = False
            End If
        End Set
    End Property
    Public Property StammNrAnz() As Integer
        Get
            StammNrAnz = xStammNrAnz
        End Get
        Set(ByVal Wert As Integer)
            xStammNrAnz = Wert
            If xStammNrAnz < 1 Then
                If ReDimStammDone Then
                    xStammNr = Nothing
                    ReDimStammDone = False
                End If
                If RedimRechteDone Then
                    xDeviceRechte = Nothing
                    RedimRechteDone = False
                End If
            Else
                ' Same sizing as the device list: a count of 2 gives indexes 0 to 2, all reset to
                ' 0.
                ReDim xStammNr(xStammNrAnz)
                ReDimStammDone = True
                xDeviceRechte = Nothing
                RedimRechteDone = False
            End If
        End Set
    End Property
    'Die Methoden
    Public Sub SetDevice(ByVal Index As Integer, ByVal DeviceNr As Integer)
        xDeviceNr(Index) = DeviceNr
    End Sub
    Public Function GetDevice(ByVal Index As Integer) As Integer
        GetDevice = xDeviceNr(Index)
    End Function
    Public Sub SetStamm(ByVal Index As Integer, ByVal StammNr As Integer)
        xStammNr(Index) = StammNr
    End Sub
    Public Function GetStamm(ByVal Index As Integer) As Integer
        GetStamm = xStammNr(Index)
    End Function

    Public Sub SetDeviceRechte(ByVal StammIndex As Integer, ByVal DeviceIndex As Integer, ByVal ZZoneNr As Integer)
        ' While either count is below 1, the zone number is not stored.
        If xStammNrAnz < 1 Or xDeviceNrAnz < 1 Then Exit Sub
        If Not (RedimRechteDone) Then
            ' Sized once from the counts at the first call. With 2 master records and 3 devices
            ' the indexes run 0 to 2 and 0 to 3. Setting either count again drops it, so the
            ' next call sizes it from the new counts.
            ReDim xDeviceRechte(xStammNrAnz, xDeviceNrAnz)
            RedimRechteDone = True
        End If
        xDeviceRechte(StammIndex, DeviceIndex) = ZZoneNr
    End Sub
    Public Function GetDeviceRechte(ByVal StammIndex As Integer, ByVal DeviceIndex As Integer) As Integer
        ' The matrix exists only after SetDeviceRechte has run since the last count change; before
        ' that, reading raises an exception.
        GetDeviceRechte = xDeviceRechte(StammIndex, DeviceIndex)
    End Function
End Class
