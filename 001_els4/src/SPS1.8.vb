' Writes a configuration block to a single device and defines fixed-width records that unpack a
' byte array into configuration text fields. Config_SYSDATA_PDA builds a data string from the
' transfer-mode flags and stages it through dalbevio's EEPROM address and buffer setters. It then
' sends it with Send_DalbeVio and reports progress on the label and progress bar it is given.
' SPS_ConfigType holds a description record and an EEPROM record, and its FillStructure passes one
' running offset through both, so the second record continues where the first stopped. Each
' record's Initialize must run before FillStructure, because its fixed-length string fields start
' as Nothing.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module SPS1
	
	Public Sub Config_SYSDATA_PDA(ByVal dIdx As Integer, ByVal PDAVer As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar)
		
		Dim s, sinfo, cmd, data As String
		Dim enable_transfer_yn As Boolean
		' Only device index 1 is handled, so the outer With xdevice(1) and the inner With
		' xdevice(dIdx) always refer to the same entry.
		If dIdx <> 1 Then Exit Sub
		enable_transfer_yn = True
		
		With xdevice(1)
			Select Case .DeviceTyp.Value
				' Any other device type falls through the Select and the method returns without
				' sending or touching the UI.
				Case "08", "09"
					If PDAVer >= MAX_SPS_OEM_ACM Then
						sinfo = LeserName(xdevice(dIdx).DeviceNr, xdevice(dIdx).LeserNr, xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbCrLf
						s = LG(494) & " .........."
						lblProgdevInfo.Text = sinfo & s
						' The bar has one step, and it reaches 1 only after a successful send.
						pbProgdev.Value = 0
						pbProgdev.Maximum = 1
						pause(100)
						' Started with (800, 1) here, before the transfer, and polled with (0, 2)
						' at the end, so the wait runs in parallel with the send instead of after
						' it.
						xTimer2(800, 1)
						
						' The indexed mode is checked before the intelligent mode, so if both
						' flags are set the indexed form wins. Each branch ends with hex0(n, 2),
						' where n is 1 for indexed, 2 for intelligent and 0 otherwise.
						If PRO_TRSMODE_INDIZIERT = True Then
							data = str0(ANLAGEN_NR, 6) & hex0(OBJECT_PWD, 8)
							data = data & hex0(1, 2)
						ElseIf PRO_TRSMODE_INTELLIGENT = True Then 
							data = str0(ANLAGEN_NR, 6) & hex0(OBJECT_PWD, 8)
							data = data & hex0(2, 2)
						Else 
							' Fourteen "F" characters take the same width that the other branches
							' give to str0(…, 6) plus hex0(…, 8). This keeps the selector suffix
							' at the same position in every case.
							data = StringS(UCase("f"), 14)
							data = data & hex0(0, 2)
						End If
						
						cmd = "O³"
						
						' The outer check already requires PDAVer >= MAX_SPS_OEM_ACM, so this test
						' decides only the target address and whether BattDepassivParams4 is
						' appended. For example, PDAVer 44 gives address MAX_SPS_OEM_ACM with the
						' longer buffer.
						If PDAVer >= 44 Then
							dalbevio.Set_EpromAddr(MAX_SPS_OEM_ACM, - 1)
							dalbevio.Set_EpromHexBuf(data & BattDepassivParams4)
						Else
							dalbevio.Set_EpromAddr(8, - 1)
							dalbevio.Set_EpromHexBuf(data)
						End If
						
						' s is cleared before it is passed as the last argument of Send_DalbeVio.
						s = ""
						With xdevice(dIdx)
							If Send_DalbeVio(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, - 1, 2, enable_transfer_yn, s) = False Then
								' On failure the entry is marked "error" and the method leaves at
								' once, skipping both the progress step and the final wait.
								xdevice(dIdx).DeviceTypDesc = "error"
								Exit Sub
							End If
							pbProgdev.Value = pbProgdev.Value + 1
						End With
						
						
						' Blocks until xTimer2(0, 2) returns True and pumps DoEvents(True) on each
						' pass, so the form keeps repainting during the wait.
						Do Until xTimer2(0, 2) = True
							DoEvents(True)
						Loop 
					End If
			End Select
		End With
	End Sub
	
	
	''' <summary>
	''' The record is 17 text fields of 60 characters plus 4 single characters, so FillStructure
	''' consumes 17 × 60 + 4 = 1024 bytes.
	''' </summary>
	Private Structure SPS_ConfigDescType
		<VBFixedString(60)> Dim desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim E1_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim E2_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim E3_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim E4_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim A1_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim A2_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim A3_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim A4_desc As VB6.FixedLengthString
		Dim Z1_enabled As Char
		Dim Z2_enabled As Char
		Dim Z3_enabled As Char
		Dim Z4_enabled As Char
		<VBFixedString(60)> Dim Z1_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim Z2_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim Z3_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim Z4_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim M1_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim M2_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim M3_desc As VB6.FixedLengthString
		<VBFixedString(60)> Dim M4_desc As VB6.FixedLengthString

		''' <summary>
		''' Creates every 60-character field padded with spaces and sets each flag to "0". This must
		''' be called before FillStructure, whose first read of .Value would otherwise hit a Nothing
		''' field.
		''' </summary>
		Public Sub Initialize()
			desc = New VB6.FixedLengthString(60, " ")
			E1_desc = New VB6.FixedLengthString(60, " ")
			E2_desc = New VB6.FixedLengthString(60, " ")
			E3_desc = New VB6.FixedLengthString(60, " ")
			E4_desc = New VB6.FixedLengthString(60, " ")
			A1_desc = New VB6.FixedLengthString(60, " ")
			A2_desc = New VB6.FixedLengthString(60, " ")
			A3_desc = New VB6.FixedLengthString(60, " ")
			A4_desc = New VB6.FixedLengthString(60, " ")
			' Assigning the string "0" to a Char relies on Option Strict Off for the narrowing
			' conversion.
			Z1_enabled = "0"
			Z2_enabled = "0"
			Z3_enabled = "0"
			Z4_enabled = "0"
			Z1_desc = New VB6.FixedLengthString(60, " ")
			Z2_desc = New VB6.FixedLengthString(60, " ")
			Z3_desc = New VB6.FixedLengthString(60, " ")
			Z4_desc = New VB6.FixedLengthString(60, " ")
			M1_desc = New VB6.FixedLengthString(60, " ")
			M2_desc = New VB6.FixedLengthString(60, " ")
			M3_desc = New VB6.FixedLengthString(60, " ")
			M4_desc = New VB6.FixedLengthString(60, " ")
		End Sub

		''' <summary>
		''' Copies bytes from bArray starting at z into each field in declaration order and advances
		''' z by one per byte. Because z is ByRef, the caller sees an offset of start + 1024
		''' afterwards. bArray must hold at least that many bytes past the start, or indexing
		''' throws.
		''' </summary>
		Public Sub FillStructure(ByRef bArray() As Byte, ByRef z As Integer)
			Dim i As Integer
			i = 1
			Do
				' Replaces the i-th character (1-based). With i = 1, Left takes 0 characters and
				' Right keeps the last 59, so only the first position changes. Chr maps each byte
				' through the current ANSI code page.
				desc.Value = VB.Left(desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(desc.Value, desc.Value.Length - (i))
				z = z + 1
				i = i + 1
			Loop Until i > 60
            i = 1
            Do
                E1_desc.Value = VB.Left(E1_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(E1_desc.Value, E1_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                E2_desc.Value = VB.Left(E2_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(E2_desc.Value, E2_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                E3_desc.Value = VB.Left(E3_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(E3_desc.Value, E3_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                E4_desc.Value = VB.Left(E4_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(E4_desc.Value, E4_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                A1_desc.Value = VB.Left(A1_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(A1_desc.Value, A1_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                A2_desc.Value = VB.Left(A2_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(A2_desc.Value, A2_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                A3_desc.Value = VB.Left(A3_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(A3_desc.Value, A3_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                A4_desc.Value = VB.Left(A4_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(A4_desc.Value, A4_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60

            ' The four single-character flags sit between the 60-character blocks, at offsets 540
            ' to 543 from the record start.
            Z1_enabled = Chr(bArray(z))
            z = z + 1
            Z2_enabled = Chr(bArray(z))
            z = z + 1
            Z3_enabled = Chr(bArray(z))
            z = z + 1
            Z4_enabled = Chr(bArray(z))
            z = z + 1

            i = 1
            Do
                Z1_desc.Value = VB.Left(Z1_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(Z1_desc.Value, Z1_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                Z2_desc.Value = VB.Left(Z2_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(Z2_desc.Value, Z2_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                Z3_desc.Value = VB.Left(Z3_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(Z3_desc.Value, Z3_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                Z4_desc.Value = VB.Left(Z4_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(Z4_desc.Value, Z4_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60

            i = 1
            Do
                M1_desc.Value = VB.Left(M1_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(M1_desc.Value, M1_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                M2_desc.Value = VB.Left(M2_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(M2_desc.Value, M2_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                M3_desc.Value = VB.Left(M3_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(M3_desc.Value, M3_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
            i = 1
            Do
                M4_desc.Value = VB.Left(M4_desc.Value, i - 1) & Chr(bArray(z)) & VB.Right(M4_desc.Value, M4_desc.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 60
        End Sub
    End Structure
	
    ''' <summary>
    ''' The record is 18 + 160 + 6 + 160 + 6 = 350 bytes, read in that order by FillStructure.
    ''' </summary>
    Private Structure SPS_ConfigEpromType
        <VBFixedString(18)> Dim data_VZ As VB6.FixedLengthString
        <VBFixedString(160)> Dim data_U As VB6.FixedLengthString
        <VBFixedString(6)> Dim inv_U As VB6.FixedLengthString
        <VBFixedString(160)> Dim data_O As VB6.FixedLengthString
        <VBFixedString(6)> Dim inv_O As VB6.FixedLengthString

        ''' <summary>
        ''' Fills every field with "0" characters rather than spaces, unlike the description record.
        ''' </summary>
        Public Sub Initialize()
            data_VZ = New VB6.FixedLengthString(18, "0")
            data_U = New VB6.FixedLengthString(160, "0")
            inv_U = New VB6.FixedLengthString(6, "0")
            data_O = New VB6.FixedLengthString(160, "0")
            inv_O = New VB6.FixedLengthString(6, "0")
        End Sub

        ''' <summary>
        ''' Uses the same per-character replacement as the description record and advances the
        ''' caller's z by 350.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte, ByRef z As Integer)
            Dim i As Integer

            i = 1
            Do
                data_VZ.Value = VB.Left(data_VZ.Value, i - 1) & Chr(bArray(z)) & VB.Right(data_VZ.Value, data_VZ.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 18
            i = 1
            Do
                data_U.Value = VB.Left(data_U.Value, i - 1) & Chr(bArray(z)) & VB.Right(data_U.Value, data_U.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 160
            i = 1
            Do
                inv_U.Value = VB.Left(inv_U.Value, i - 1) & Chr(bArray(z)) & VB.Right(inv_U.Value, inv_U.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 6
            i = 1
            Do
                data_O.Value = VB.Left(data_O.Value, i - 1) & Chr(bArray(z)) & VB.Right(data_O.Value, data_O.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 160

            i = 1
            Do
                inv_O.Value = VB.Left(inv_O.Value, i - 1) & Chr(bArray(z)) & VB.Right(inv_O.Value, inv_O.Value.Length - (i))
                z = z + 1
                i = i + 1
            Loop Until i > 6
        End Sub
    End Structure
	
	
	
	''' <summary>
	''' Lays the two records back to back: 1024 description bytes, then 350 EEPROM bytes, for 1374
	''' in total.
	''' </summary>
	Private Structure SPS_ConfigType
		
		Dim desc As SPS_ConfigDescType
		Dim Eprom As SPS_ConfigEpromType
		
		''' <summary>
		''' Both inner records need their fixed-length strings created before FillStructure can
		''' write into them.
		''' </summary>
		Public Sub Initialize()
			
			desc.Initialize()
			Eprom.Initialize()
			
		End Sub
		
		''' <summary>
		''' z starts at 0, the Integer default, so reading begins at bArray(0). The description
		''' record leaves z at 1024, and the EEPROM record then reads bArray(1024) through
		''' bArray(1373).
		''' </summary>
		Public Sub FillStructure(ByRef bArray() As Byte)
			
			Dim z As Integer
			
			desc.FillStructure(bArray, z)
			Eprom.FillStructure(bArray, z)
			
		End Sub
		
	End Structure
	
	Partial Private Structure SPS_ConfigType_OEM
        'Description
        <VBFixedString(80)> Dim Beschreibung As VB6.FixedLengthString
		<VBFixedString(80)> Dim E_Beschreibung() As VB6.FixedLengthString '2 Contact descriptions
		<VBFixedString(80)> Dim A_Beschreibung() As VB6.FixedLengthString '2 Contacts descriptions
		<VBFixedString(80)> Dim Z_Beschreibung() As VB6.FixedLengthString '4 Timers descriptions
		Dim Z_Edit_Ok() As Char 'User region, can the descs be changed
		'Configuration values
		<VBFixedString(4096)> Dim EepData As VB6.FixedLengthString
		<VBFixedString(2)> Dim ZM_Eingaenge As VB6.FixedLengthString '2 byte
		<VBFixedString(2)> Dim ZM_Ausgaenge As VB6.FixedLengthString '2byte
		<VBFixedString(8)> Dim SPS_I1 As VB6.FixedLengthString '8 bytes
		<VBFixedString(8)> Dim SPS_I2 As VB6.FixedLengthString '8 bytes
		
		''' <summary>
		''' Sizes the fields with DESCLEN rather than the 80 named in the attributes. ReDim with
		''' upper bounds 1 and 3 gives 2 and 4 elements, and every text field is then blanked with
		''' spaces.
		''' </summary>
		Public Sub Initialize()
            Beschreibung = New VB6.FixedLengthString(DESCLEN, " ") 'Description
			ReDim E_Beschreibung(1)
			ReDim A_Beschreibung(1)
			ReDim Z_Beschreibung(3)
			ReDim Z_Edit_Ok(3)
			E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
			E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
			A_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
			A_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
			Z_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
			Z_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
			Z_Beschreibung(2) = New VB6.FixedLengthString(DESCLEN, " ")
			Z_Beschreibung(3) = New VB6.FixedLengthString(DESCLEN, " ")
			' Each edit flag starts as the character "0".
			Z_Edit_Ok(0) = "0"
			Z_Edit_Ok(1) = "0"
			Z_Edit_Ok(2) = "0"
			Z_Edit_Ok(3) = "0"
			' The 4096-character configuration buffer starts as spaces, not zeros.
			EepData = New VB6.FixedLengthString(4096, " ")
			ZM_Eingaenge = New VB6.FixedLengthString(2, " ") '2 byte
			ZM_Ausgaenge = New VB6.FixedLengthString(2, " ") '2byte
			SPS_I1 = New VB6.FixedLengthString(8, " ") '8 bytes
			SPS_I2 = New VB6.FixedLengthString(8, " ")
		End Sub
		
	End Structure
End Module
