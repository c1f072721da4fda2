' Keeps a ring queue of event records in a random-access file. Records 1 to MAX_ER are event
' slots, record MAX_ER1 holds the write pointer and running count, and record MAX_ER2 holds the
' done pointer. CheckTcpEventDat must succeed first: it either loads both pointer records or
' rebuilds the file with an empty queue. PutIntoTcpEventDat appends an event after the write
' pointer. GetDiffTcpEventDat reports how many slots lie between the two pointers. All three share
' the module-level TcpEvent1Ptr and TcpEvent2Ptr as their cached copy of the file's header
' records.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility


Module PSTCP_ER
	'---------------------------------------------------------------------------------------
	' Katalog: PServTcp
	' Modul  : PSTCP_ER
    ' Version: 080514
	'
	' Description: routines for the TCP/IP PServ message queue
	'
	'---------------------------------------------------------------------------------------
	
	' replaced OptConst.bas
	Public Const MAX_ER As Integer = 64000 ' really it is MAX_ER-1 
	Public Const MIN_ER As Integer = 1000 '
	''' <summary>
	''' Record numbers just past the event slots, so the two header records sit at the end of the
	''' file after slot 64000.
	''' </summary>
	Public Const MAX_ER1 As Integer = 64001 ' Pointer1: String-Pointer
	Public Const MAX_ER2 As Integer = 64002 ' Pointer2: String-Pointer
	
	Const ModuleName As String = "PSTCP_ER"
	
	'---------------------------------------------------------------------------------------
	' Module : OptConst.bas
	
	' Description: optional constants
	'
	'---------------------------------------------------------------------------------------
	
	'---------------------------------------------------------------------------------------
	Public Structure TcpEvent1PtrType
		''' <summary>
		''' Slot number of the last event written, from 1 to MAX_ER.
		''' </summary>
		Dim ptrIN As Integer
        ''' <summary>
        ''' Incremented once per accepted event and reset to 0 only when the file is rebuilt;
        ''' nothing here decreases it.
        ''' </summary>
        Dim count As Double
		Dim dummy As Integer
	End Structure 'TcpEvent1PtrType
	Public Structure TcpEvent2PtrType
		''' <summary>
		''' Slot number the reader has reached; this module writes it only when the file is rebuilt
		''' and otherwise only reads it.
		''' </summary>
		Dim ptrDONE As Integer
		Dim dummy1 As Integer
		Dim dummy2 As Integer
		Dim dummy3 As Integer
	End Structure 'TcpEvent2PtrType
	Public Structure TcpEventType 'EventQueueType
		''' <summary>
		''' Sixteen bytes (indices 0 to 15), and its length sets the record length used for every
		''' slot.
		''' </summary>
		<VBFixedArray(15)> Dim xevent() As Byte 'string
	End Structure
	Public TcpEvent1Ptr As TcpEvent1PtrType
	Public TcpEvent2Ptr As TcpEvent2PtrType
    ''' <summary>
    ''' Used only so Len can supply the record length when the file is opened.
    ''' </summary>
    Dim TcpEvent0 As TcpEventType ' statischer TCP_EVENT-Puffer

    '------------------------------------------------------------------------
	Public Function CheckTcpEventDat() As Boolean
		Dim ErrMsg As String
		Dim ErrNumber As Integer
		Dim SizeReal As Long
		Dim i As Integer
		Dim xx As Integer
		Dim FileRec As String
		Dim Msg As String
		
		On Error GoTo Err_Renamed
		
		
		' Allocates the fixed array before Len sizes the record.
		If TcpEvent0.xevent Is Nothing Then
			ReDim TcpEvent0.xevent(15)
		End If
		xx = FreeFile
		FileOpen(xx, PSRVTCP1.PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent0))
		
		SizeReal = LOF(xx)
		
		' A valid file holds exactly 64002 records: 64000 slots plus the two header records.
		If SizeReal = (MAX_ER2 * Len(TcpEvent0)) Then
			FileGet(xx, TcpEvent1Ptr, MAX_ER1)
			FileGet(xx, TcpEvent2Ptr, MAX_ER2)
			FileClose(xx)
			CheckTcpEventDat = True
		Else 
			FileClose(xx)
			If Not (SizeReal = 0) Then
				Msg = UsingX.Using2S("FileLen-Error (# Bytes) in file #.", SizeReal, PSRVTCP1.PServEventFile) & vbCrLf & vbCrLf
				Msg = Msg & Space(40) & "C R E A T E   N E W    F I L E  ?"
				' Answering No leaves the file untouched and the function returns False.
				If MsgBox1(Msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then
					Exit Function
				End If
			End If
			' One string of 100 zeroed records, written 640 times below, fills the 64000 slots.
			FileRec = StringC(Chr(0), Len(TcpEvent0) * 100)
			KillX(PSRVTCP1.PServEventFile)
			xx = FreeFile
			FileOpen(xx, PSRVTCP1.PServEventFile, OpenMode.Binary, OpenAccess.Write, OpenShare.Shared)
			For i = 1 To 640
				FilePut(xx, FileRec)
			Next i
			FileClose(xx)
			
			' Equal pointers mean an empty queue.
			TcpEvent1Ptr.ptrIN = 1
			TcpEvent2Ptr.ptrDONE = 1
			TcpEvent1Ptr.count = 0
			xx = FreeFile
			' The header records are written with the pointer structure's length, so records 64001
			' and 64002 land where the reads expect them only while that length equals the event
			' record length.
			FileOpen(xx, PSRVTCP1.PServEventFile, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, Len(TcpEvent1Ptr))
			FilePut(xx, TcpEvent1Ptr, MAX_ER1)
			FilePut(xx, TcpEvent2Ptr, MAX_ER2)
			
			FileClose(xx)
			
			' The event counter file is deleted along with the queue reset.
			KillX(PSRVTCP1.PServEvCntFile)
			
			pservtcpF.AddToText(UsingX.Using1S(lg(23), """" & PSRVTCP1.PServEventFile & """"), 9)
			CheckTcpEventDat = True
			
		End If
Err_Ende: 
		Exit Function
		
Err_Renamed: 
		ErrNumber = Err.Number
		ErrMsg = Err.Description
		
		Display_ErrMsg(ErrNumber, ErrMsg, ModuleName, "CheckTcpEventDat", "")
		If xx <> 0 Then FileClose(xx)
		Resume Err_Ende
	End Function
	
	'------------------------------------------------------------------------
	Public Function PutIntoTcpEventDat(ByRef _
		TcpEvent As TcpEventType, _
		ByVal IsStatusEvent As Boolean) As Integer
		Dim ErrMsg As String
		Dim ErrNumber As Integer
		Dim xx As Integer
		Dim NewPtrIN As Integer
		Dim RetW As Integer
		Dim Retval As Integer
		Static AtomWERT As String
		Static AtomWERT_Cnt As Boolean
		
		If AtomWERT_Cnt = False Then
			' The atom name is built once per process from the line number and ends in a null
			' character.
			AtomWERT = UsingX.Using1I("CHECK_TCP_EVENT_#", xLineNr) & Chr(0)
			AtomWERT_Cnt = True
		End If
		
		Retval = 0
		On Error GoTo Err_Renamed
		
		xx = FreeFile
        FileOpen(xx, PSRVTCP1.PServEventFile, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, Len(TcpEvent))
		FileGet(xx, TcpEvent1Ptr, MAX_ER1)
		FileGet(xx, TcpEvent2Ptr, MAX_ER2)
		NewPtrIN = TcpEvent1Ptr.ptrIN
		
		' The write pointer moves first and then wraps, so 64000 becomes 1.
		NewPtrIN = NewPtrIN + 1
		If NewPtrIN > MAX_ER Then
			NewPtrIN = 1
		End If
		
		' A step onto the done slot counts as full and returns 2, so at most MAX_ER-1 (63999)
		' events can wait.
		If NewPtrIN = TcpEvent2Ptr.ptrDONE Then 'Buffer Full
			FileClose(xx)
			Retval = 2
		Else 'OK
			
			TcpEvent1Ptr.ptrIN = NewPtrIN
			TcpEvent1Ptr.count = TcpEvent1Ptr.count + 1
			' The event is stored before the header, so any reader that sees the new ptrIN finds
			' the record already written; only the MAX_ER1 record is rewritten, and the done
			' pointer stays with the reader.
			FilePut(xx, TcpEvent, NewPtrIN)
			FilePut(xx, TcpEvent1Ptr, MAX_ER1)
			FileClose(xx)
			' Closed here, so the error handler does not close a number another file may have taken.
			xx = 0
			EventsToday = EventsToday + 1
			If IsStatusEvent Then
				StatusEventsToday = StatusEventsToday + 1
			End If
			' The global atom is created if it is missing, which leaves a system-wide marker named
			' after this line.
			RetW = GlobalFindAtom(AtomWERT)
			If RetW = 0 Then RetW = GlobalAddAtom(AtomWERT)
		End If
		
Err_Ende: 
		PutIntoTcpEventDat = Retval
		Exit Function
		
Err_Renamed: 
		ErrNumber = Err.Number
		ErrMsg = Err.Description
		
		Display_ErrMsg(ErrNumber, ErrMsg, ModuleName, "PutIntoTcpEventDat", "")
		If xx <> 0 Then FileClose(xx)
		' Return codes: 0 means stored, 2 means the queue is full, 3 means a file error.
		Retval = 3
		Resume Err_Ende
	End Function
	
	'------------------------------------------------------------------------
	Public Function GetDiffTcpEventDat(ByVal LoadFromFile As Boolean) As Integer
		Dim ErrMsg As String
		Dim ErrNumber As Integer
		Dim yy As Integer
		Dim DiffRec As Integer
		
		On Error GoTo Err_Renamed
		
		' When False, the pointers cached by the last read or write are used.
		If LoadFromFile Then
			yy = FreeFile
            FileOpen(yy, PSRVTCP1.PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent0))
			FileGet(yy, TcpEvent1Ptr, MAX_ER1)
			FileGet(yy, TcpEvent2Ptr, MAX_ER2)
			FileClose(yy)
		End If
		
		If TcpEvent2Ptr.ptrDONE = TcpEvent1Ptr.ptrIN Then 'Buffer Empty
			DiffRec = 0
		ElseIf TcpEvent2Ptr.ptrDONE < TcpEvent1Ptr.ptrIN Then 
			DiffRec = TcpEvent1Ptr.ptrIN - TcpEvent2Ptr.ptrDONE
		Else 
			' Wrapped case: ptrIN 5 and ptrDONE 63998 give 5 + 64000 - 63998 = 7, which are slots
			' 63999, 64000 and 1 to 5.
			DiffRec = TcpEvent1Ptr.ptrIN + MAX_ER - TcpEvent2Ptr.ptrDONE
		End If
		
		GetDiffTcpEventDat = DiffRec
Err_Ende: 
		Exit Function
		
Err_Renamed: 
		ErrNumber = Err.Number
		ErrMsg = Err.Description
		
		Display_ErrMsg(ErrNumber, ErrMsg, ModuleName, "GetDiffTcpEventDat", "")
		If yy <> 0 Then FileClose(yy)
		Resume Err_Ende
	End Function
End Module
