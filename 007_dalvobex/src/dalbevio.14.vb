' Holds the shared send and receive byte buffers, per-device communication settings strings and
' fixed-layout record structures of the dalbevio class, and turns received PRO responses into
' strings. Build_PRO_ReturnData picks a format from the command character and reads straight from
' the shared recvbuf, so it is only meaningful after a response has been stored there. Option
' Compare Text makes those command matches case-insensitive. The constructor makes sure an AES128
' instance exists, and Terminate_Class releases the COM, TCP and AES objects.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class dalbevio
	
	Private eventbuf(255) As String
	Dim pstatbuf(255) As Byte
	Dim sendbuf(511) As Byte, sendbufX(511) As Byte
	Dim recvbuf(255) As Byte, recvbufX(255) As Byte
	''' <summary>
	''' Declared with upper bound 256, so it holds 257 bytes, one more than recvbuf.
	''' </summary>
	Private Eprom_dBuf(256) As Byte
	Private OEMComSettings As String = ""
	Private BUTComSettings As String = ""
	Private KDSComSettings As String = ""
	Dim PTGComSettings As String = ""
	Dim ACMComSettings As String = ""
	Dim THKComSettings As String = ""
	Private PROComSettings As String = ""
	Dim PTGCustomData4 As New Compatibility.VB6.FixedLengthString(4)
	
	''' <summary>
	''' Takes the first character from recvbuf(TYP_ISDN_TA), then appends recvbuf(12) through
	''' recvbuf(10 + DataLen). For example, DataLen 4 appends bytes 12, 13 and 14. A DataLen of 1 or
	''' less yields only the first character.
	''' </summary>
	Private Function Build_PRO_ReturnString(ByVal DataLen As Integer) As String
		Dim i As Integer
		Dim tstr As String = Chr(recvbuf(TYP_ISDN_TA))
		For i = 2 To DataLen
			tstr = tstr & Chr(recvbuf(10 + i))
		Next 
		Build_PRO_ReturnString = tstr
	End Function
	
	Private Function Build_PRO_ReturnData(ByVal cmd As String, ByVal dataLen As Integer) As String
		Dim tstr As String = ""
		Dim i As Integer
		
		' Under Option Compare Text, a lowercase command such as "e" takes the same branch as "E".
		Select Case cmd
			Case "E"
				tstr = Build_DateTime(recvbuf)
			Case "I"
				tstr = Build_PRO_ReturnString(dataLen)
			Case "Q"
				tstr = Build_Version(recvbuf)
			Case "R"
				' Five bytes, recvbuf(2) through recvbuf(6), are each passed to hex0 with width 2
				' and concatenated.
				tstr = hex0(recvbuf(2), 2)
				For i = 3 To 6
					tstr = tstr & hex0(recvbuf(i), 2)
				Next 
			Case "T"
				tstr = Build_PRO_ReturnString(dataLen)
			Case Chr(202)
				tstr = hex0(recvbuf(2), 2)
				For i = 3 To 6
					tstr = tstr & hex0(recvbuf(i), 2)
				Next 
				' The hex prefix is followed by the same characters that the "I" and "T" commands
				' return.
				tstr = tstr & Build_PRO_ReturnString(dataLen)
			Case Chr(203)
				tstr = Build_PRO_ReturnString(dataLen)
			Case Else
				' Unknown commands read the same bytes as Build_PRO_ReturnString, but render each
				' one through hex0 instead of as a character.
				tstr = hex0(recvbuf(TYP_ISDN_TA), 2)
				For i = 2 To dataLen
					tstr = tstr & hex0(recvbuf(10 + i), 2)
				Next 
		End Select
		Build_PRO_ReturnData = tstr
	End Function
	
	Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)
		' The number is offset by vbObjectError, and its plain form is passed as the error source.
		Err.Raise(vbObjectError + eNumber, CStr(eNumber), eDesc)
	End Sub
	
	Private Sub Initialize_Class()
		
		' The check keeps an existing AES instance when this runs more than once.
		If AES Is Nothing Then
			AES = New AES128
		End If
		
	End Sub
	
	Public Sub New()
		
		MyBase.New()
		Initialize_Class()
		
	End Sub
	
	Private Sub Terminate_Class()
		
		'Immer vor Beendigung der Klasse alle aktivierten Prozesse beenden bzw.
		'durch "Aufraeumarbeiten" in einen definierten Zustand zurueckfuehren
		ComObject = Nothing
		TcpObject = Nothing
		AES = Nothing
		
	End Sub
	
	Private Structure IntervalType
		''' <summary>
		''' VBFixedArray(3) means four elements (0 to 3). The array stays Nothing until
		''' Initialize_intv3 is called.
		''' </summary>
		<VBFixedArray(3)> Public intv() As VonBisType
		
		Friend Sub Initialize_intv3()
			ReDim intv(3)
		End Sub
	End Structure
	
	Private Structure xZzoneType
		Public zznr As Byte
		''' <summary>
		''' These arrays hold eight and five entries, and each needs its Initialize_ call before
		''' use.
		''' </summary>
		<VBFixedArray(7)> Public xtag() As IntervalType '<- neu DDMMJJJJ
		<VBFixedArray(4)> Public ftag() As IntervalType
		
		Friend Sub Initialize_xtag7()
			ReDim xtag(7)
		End Sub
		
		Friend Sub Initialize_ftag4()
			ReDim ftag(4)
		End Sub
	End Structure
	
	Private Structure xDescType
		Public xTyp As Byte
		Public x1 As Byte
		Public xSNr As Integer
		Private Text1_20 As String
		Private Text2_20 As String
		Private xdata_20 As String
		Private xdata_10 As String
		
		''' <summary>
		''' The getter lazily fills in 20 spaces, because a structure's string starts as Nothing.
		''' The setter pads or truncates to exactly 20 characters, so "AB" becomes "AB" followed by
		''' 18 spaces.
		''' </summary>
		Friend Property Text1() As String
			Get
				If Text1_20 Is Nothing Then
					Text1_20 = Space(20)
				End If
				Return Text1_20
			End Get
			Set(ByVal value As String)
				Text1_20 = Left(value & New String(" "c, 20), 20)
			End Set
		End Property
		
		Friend Property Text2() As String
			Get
				If Text2_20 Is Nothing Then
					Text2_20 = Space(20)
				End If
				Return Text2_20
			End Get
			Set(ByVal value As String)
				Text2_20 = Left(value & New String(" "c, 20), 20)
			End Set
		End Property
		
		Friend Property xdata1() As String
			Get
				If xdata_20 Is Nothing Then
					xdata_20 = Space(20)
				End If
				Return xdata_20
			End Get
			Set(ByVal value As String)
				xdata_20 = Left(value & New String(" "c, 20), 20)
			End Set
		End Property
		
		''' <summary>
		''' Unlike the other fields, this one is 10 characters wide and is padded with Chr(255)
		''' rather than spaces.
		''' </summary>
		Friend Property xdata2() As String
			Get
				If xdata_10 Is Nothing Then
					xdata_10 = New String(Chr(255), 10)
				End If
				Return xdata_10
			End Get
			Set(ByVal value As String)
				xdata_10 = Left(value & New String(Chr(255), 10), 10)
			End Set
		End Property
	End Structure
	
	Public Delegate Sub BI_BeforeSendDataEventHandler(ByVal SendData As String)
	Public Delegate Sub BI_ReceivedDataEventHandler(ByVal ReceivedData As String)
	
	Private Structure VonBisType
		Public vonZeitHH As Byte
		Public vonZeitMM As Byte
		Public bisZeitHH As Byte
		Public bisZeitMM As Byte
	End Structure
	
	Private Structure xFTagType
		Public xtag As Byte
		Public monat As Byte
		Public jhdrt As Byte
		Public jahr As Byte
	End Structure
	
	Private Structure xKeyType
		Public tTyp As Byte '1 byte
		Public x1 As Byte '1 byte
		Public tNum As Integer
		Public x2 As Byte '1 byte
		Public tMode As Byte '1 byte
		Public guVon As Double
		Public guBis As Double
		Public zzone As Byte '1 byte
		Public x3 As Byte '1 byte
		Public sByte1 As Byte '1 byte
		Public sByte2 As Byte '1 byte
		Public sByte3 As Byte '1 byte
		Public sByte4 As Byte '1 byte
	End Structure
	
End Class
