' Automates programming of the DC6688BT96UZ part through several ISP board types, and builds the
' settings image that is written to write.tmp or saved as a .bin file. RunT_DC6688BT96U first
' reloads the program, data and custom files, then picks a path by the board name string: Run8,
' Run4 or Run3 for EDP-style boards, and Run2 for SLP boards. Run2 reads back the stored user ID
' (P4), builds the header (P1), saves write.tmp, sends it to the board (P2) and can then program
' the IC (P3). Every step reports through the shared AutoResult integer, where nonzero means
' failure, and callers test it before going on. The running insertion point in the RichTextBox is
' passed ByRef as lCurPos, so each step keeps the log in order.
Imports System.IO

Module AutoDC6688BT96U
    ''' <summary>
    ''' Returns the reload error code (1 to 5) when ReloadFile2 fails, and AutoResult otherwise. A
    ''' board name that matches no branch runs no step and returns 0. For example, "DC6688SLP-USB
    ''' Rev3.0" goes to Run2, and "DCT-EDP Rev3.0" goes to Run8 or Run4 depending on CFU_en.
    ''' </summary>
    Public Function RunT_DC6688BT96U(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
		' Later steps only ever set AutoResult to a nonzero code, so it must start at 0 for each
		' run, or a failure from an earlier run would be reported again.
		AutoResult = 0
		Dim Result As Integer = ReloadFile2_DC6688BT96U(ProjectProfileTarget)
		If Result <> 0 Then
			Return Result
		End If
		'-----------------------------------------------------
		If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
			' AutoResult is handed to the sub-ID query, and the sub-ID is compared only when
			' AutoResult is still 0 afterwards.
			GetUSBsubID(AutoResult)
			'-------------------------------------------------
			If AutoResult = 0 Then
				' Only two sub-IDs are acted on: BD_ID(6)(3) leads to Run8 or Run4, and
				' BD_ID(8)(3) leads to Run3. Any other sub-ID runs no programming step.
				If USBSubID_Txt = BD_ID(6)(3) Then
					' When CFU_en is set, the UI values are loaded into the profile by
					' UI_SettingsA before Run8 uses OnePageConfig_UI.
					If CFU_en = True Then
						UI_SettingsA(VOLT_TB, TMPCO_TB)
						Run8(Auto_RTB, OnePageConfig_UI)
					Else
						Run4_DC6688BT96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
					End If
				ElseIf USBSubID_Txt = BD_ID(8)(3) Then
					Run3_DC6688BT96U(Auto_RTB, PLK_CKB)
				End If
			End If
		ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
			If CFU_en = True Then
				UI_SettingsA(VOLT_TB, TMPCO_TB)
				Run8(Auto_RTB, OnePageConfig_UI)
			Else
				Run4_DC6688BT96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)

			End If
		ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
			Run2_DC6688BT96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
		End If
		Return AutoResult
	End Function
	''' <summary>
	''' With GenTmp False, makes up to three full attempts and stops at the first one that leaves
	''' AutoResult at 0. With GenTmp True, it only builds write.tmp and touches no hardware.
	''' Err_ShowEn is False during the first two attempts and True during the third, so error
	''' dialogs appear only when the final attempt fails.
	''' </summary>
	Public Sub Run2_DC6688BT96U(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
		AutolCurPos = 0
		Err_ShowEn = True

		'+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
		If GenTmp = False Then
			'+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
			Err_ShowEn = False
			'
			Dim i As Integer = 3
			' Loop trace, starting at i = 3. After the first attempt i = 2, so "i And (AutoResult
			' <> 0)" is 2 And -1 = 2, which is nonzero, and the loop repeats if the attempt
			' failed. After the second attempt i = 1, which turns Err_ShowEn on. After the third
			' attempt i = 0, which ends the loop. A success makes the comparison 0 and ends the
			' loop at once.
			Do
				' 3 - i gives the attempt index 0, 1 or 2 to the retry display.
				AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - i)
				' P4 must run before P1, because P1 writes ProgUserID into header byte 31 and P4
				' is what loads ProgUserID from the device.
				AutolCurPos = Run2_DC6688BT96U_P4(AutolCurPos, RTB)
				If AutoResult = 0 Then
					' Called with start 0, count 1024 and fill 255, so each attempt's header is
					' built from the same starting state before P1 writes its fields.
					ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)

					If Run2_DC6688BT96U_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = True Then
						' write.tmp must exist before P2, because P2 takes its length with FileLen
						' and sends it to the board.
						SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
						' If OwTmpF returns False, Run2 leaves at once with AutoResult unchanged,
						' and no further attempt is made.
						If OwTmpF() = False Then
							Exit Sub
						End If
						Run2_DC6688BT96U_P2(AutolCurPos, RTB, ProjectProfileTarget)
						' The IC is programmed only when the board transfer succeeded and the
						' caller asked for it through ProgIC.
						If AutoResult = 0 And ProgIC = True Then
							Run2_DC6688BT96U_P3(AutolCurPos, RTB, item)
						End If
					End If
				End If
				i -= 1
				If i = 1 Then
					Err_ShowEn = True
				End If
				If i <> 0 Then
					System.Threading.Thread.Sleep(3000) 'time for driver to recognize the USB

				End If

			Loop While i And AutoResult <> 0
		Else
			'
			ProgUserID = 255
			' In template-only mode there is no device read, so ProgUserID is set to 255 above and
			' only write.tmp is produced.
			ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
			If Run2_DC6688BT96U_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = True Then
				SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
			End If
		End If
	End Sub
	''' <summary>
	''' Builds the settings image in Profile.eFile.eBufferWholeBodyTx from the UI controls and the
	''' profile's part selection. Most fields sit in the first 1024 bytes, but the trim program, the
	''' copy at 8576 and the data program size reach further into the buffer. It returns True on
	''' success. On a rejected voltage it returns False with AutoResult 1. Any runtime error, such
	''' as a non-numeric quantity or device count, or a trim-program load failure jumps to L1 and
	''' gives AutoResult 27.
	''' </summary>
	Private Function Run2_DC6688BT96U_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal TMPCO_TB As TextBox, ByRef Profile As ProjectProfile) As Boolean
		On Error GoTo L1
		Dim SelectWhichFamily As String = Profile.eSelectWhichFamily
		Dim SelectWhichDevice As String = Profile.eSelectWhichDevice
		Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
		Dim SelectWhichFrequency As Single = Profile.eSelectWhichFrequency

		Dim intTmp1 As Long
		' A return of 1 from CheckVoltageTextBox rejects the voltage text before any byte is
		' written.
		If CheckVoltageTextBox(VOLT_TB, Profile.eVoltage) = 1 Then
			Run2_DC6688BT96U_P1 = False
			AutoResult = 1
			Exit Function
		End If
		'
		'Load clock selection
		Profile.eFile.eBufferWholeBodyTx(40) = 51
		' A checked clock checkbox replaces the default clock byte with 0.
		If PLK_CKB.CheckState = CheckState.Checked Then
			Profile.eFile.eBufferWholeBodyTx(40) = 0
		End If

		'Load dev_no' value
		Profile.eFile.eBufferWholeBodyTx(8) = 34
		Dim indx As Long
		' For a selection of up to 10, bytes 16 up to 16+n-1 become 0 and the rest, up to byte 25,
		' become &HFF. For example, n = 3 zeroes bytes 16 to 18 and fills bytes 19 to 25. An item
		' that CLng cannot convert raises an error that is caught at L1.
		Dim devChks As Long = CLng(DEV_CBB.SelectedItem)
		indx = 0
		Do While indx < devChks
			Profile.eFile.eBufferWholeBodyTx(16 + indx) = 0
			indx += 1
		Loop
		Do While indx < 10
			Profile.eFile.eBufferWholeBodyTx(16 + indx) = &HFF
			indx += 1
		Loop
		'
		LoadClockSelectionToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx)
		' The same profile is passed as both arguments.
		StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
		LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)

		'Load Program Voltage
		Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)
		'Load OSC DIV
		intTmp1 = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
		' Adding 65536 forces a 5-digit hex string for divisors 0 to 65535, so characters 2 and 3
		' are the high byte and the last two characters are the low byte. For example, 300 gives
		' 65836 = &H1012C, so "01" goes to byte 88 and "2C" goes to byte 89.
		Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(intTmp1) + 65536), 2, 2))	'D88, Bit16~8 of Divisor
		Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(intTmp1) + 65536), 2))	'D89, Bit7~0 of Divisor

		'load Program Quantity
		If frm_login.Account = "develop" Or frm_login.Account = "produser" Then
			' Quantity and check-ID fields are written only for the "develop" and "produser"
			' accounts. For other accounts, bytes 97, 99 to 103, 128 to 255 and their rollback
			' copy are not touched by this function.
			LoadProgQty((QTY_TB.Text), QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
		End If
		'load check ID
		If frm_login.Account = "develop" Or frm_login.Account = "produser" Then
			LoadCheckID((MSK_TB.Text), ID_CKB, Profile.eFile.eBufferWholeBodyTx)
		End If
		' ProgUserID comes from P4's device read, or is 255 in template-only mode.
		Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID

		'Load Buzzer Selection
		If BUZ_CKB.Checked = True Then
			' The buzzer checkbox chooses between the two byte values for offset 85.
			Profile.eFile.eBufferWholeBodyTx(85) = &HFF
		Else
			Profile.eFile.eBufferWholeBodyTx(85) = &H55
		End If
		'Check Switch
		'------------------------------------------------------------------------------V0.1.5 20140818 Modified
		Profile.eFile.eBufferWholeBodyTx(6) = 4
		' Bytes 6 and 7 get defaults here. Fixed-value trim (Trim_Method True) replaces both with
		' &HFF. On-site trim instead loads the trim program at &H2000 and may override byte 6.
		Profile.eFile.eBufferWholeBodyTx(7) = 27

		If Trim_Method = True Then
			Profile.eFile.eBufferWholeBodyTx(6) = &HFF
			Profile.eFile.eBufferWholeBodyTx(7) = &HFF
		Else
			'Do trimming when starting mass production operatoration
			Profile.eFile.eBufferWholeBodyTx(30) = &H55
			' A nonzero return from the trim-program loader is treated like a runtime error:
			' AutoResult 27 and a False result.
			If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\" & "trim_prog_R2_32.hex", Profile, &H2000, "") <> 0 Then
				GoTo L1

			End If

			'Load Temp Coef
			If TMPCO_TB.Text <> Nothing Then
				' VB treats an empty string as equal to Nothing, so a blank box keeps the default
				' in byte 6. Whether or not the box is blank, byte 6 is then copied to offset
				' 8576.
				Profile.eFile.eBufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
			End If
			'new IC_TempCoefAddr for V_0.3.A version* start
			Profile.eFile.eBufferWholeBodyTx(8576) = Profile.eFile.eBufferWholeBodyTx(6)
		End If
		'Program the EEPRom and function table for the specified device
		If SelectWhichPartNo2 = "DC6688BT96UZ" Then
			'DC6688BT96UZ has 95KB program
			Data_Program_Size(0, &H17C00, Profile.eFile.eBufferWholeBodyTx, 0)
		End If
		'
		PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)
		'
		Profile.eFile.eBufferWholeBodyTx(84) = 213  'D84
		' Fixed values for offsets 84 and 86, written on every build.
		Profile.eFile.eBufferWholeBodyTx(86) = 20

		' Signature and project ID are written last, after all other fields of the buffer are
		' filled.
		PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
		PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)

		Run2_DC6688BT96U_P1 = True
		Exit Function
' Shared failure exit for runtime errors and trim-load failure, reached through On Error GoTo L1
' and an explicit GoTo.
L1:		AutoResult = &H1B '27
		Run2_DC6688BT96U_P1 = False
	End Function
	''' <summary>
	''' Downloads the setting files with DN_mcs_A, sends write.tmp to the board, reads the result
	''' back into read.tmp and compares the two. AutoResult codes are: 3 when the device does not
	''' open, 2 when the transfer fails, 1 for a nonzero byte after the image or a verify mismatch,
	''' and 28 for a runtime error. Callers rely on the ByRef lCurPos rather than the return value,
	''' which is set only on success.
	''' </summary>
	Private Function Run2_DC6688BT96U_P2(ByRef lCurPos As Long, _
									 ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
		On Error GoTo L0
		'************************************************************************************
		DN_mcs_A("v00001120", "SettingFile\0x00001120\SL_0x00001120-ID.tmp", "SettingFile\0x00001120\SL_0x00001120-program.tmp", _
				 AutoResult, lCurPos, RTB, B_Description, B_Serial)
		' A failed download stops here, before any device is opened.
		If AutoResult <> 0 Then
			Exit Function
		End If
		'************************************************************************************
		'Program IC
		Dim intResult1, intResult2, intResult3 As Integer
		Dim intTmp1 As Long
		Dim lSize1 As Long
		Dim bytBuf1() As Byte
		Dim Str1 As String
		'
		Str1 = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		RTB.Refresh()
		System.Windows.Forms.Application.DoEvents()
		' The write and read command buffers are both built in eBufferLock. Each must be saved
		' right after it is computed (command.tmp, then command2.tmp), because the second
		' computation overwrites the first.
		CommandCalBufferB_w(1, Profile)
		SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
		CommandCalBufferB_r(1, Profile)
		SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
		'
		lSize1 = FileLen("write.tmp")
		'
		intResult1 = OpenDevice(B_Description, B_Serial, 2)
		If intResult1 = 0 Then
			intResult2 = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
			If intResult2 <> 0 Then
				CloseDevice()
				Str1 = "Failed !!"
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
				RTB.Refresh()
				AutoResult = 2
				Exit Function
			End If
		Else
			ShowErrA(intResult1, Profile.eMSG_ISPBoard, True)
			Str1 = "Failed !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
			RTB.Refresh()
			AutoResult = 3
			Exit Function
		End If
		' The board is given a pause and a reset before the device is closed and read.tmp is
		' parsed.
		System.Threading.Thread.Sleep(1300)
		ResetXilinx(20, 1300)
		CloseDevice()
		'
		bytBuf1 = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, lSize1, "read.tmp")
		intTmp1 = lSize1
		If bytBuf1(intTmp1) <> 0 Then
			AutoResult = 1
			Exit Function
		End If

		' Compares bytes 0 to lSize1-1 of write.tmp and read.tmp. The first argument is the length
		' divided by 16, which is 64 for a 1024-byte file.
		intResult3 = DC_Verify(lSize1 / 16, "write.tmp", "read.tmp", 0, lSize1 - 1, 1)
		Str1 = vbCrLf & vbCrLf & "Verifying Image File. . ."
		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		If intResult3 = 0 Then
			Str1 = "Done !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
		Else
			Str1 = "Failed !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
		End If


		If intResult3 <> 0 Then
			AutoResult = 1
			Exit Function
		End If
		'
		If AutoResult = 0 Then
			' The log entry is added only after the transfer and the verify have both passed.
			Add_LogFile()
		End If
		RTB.Refresh()
		System.Windows.Forms.Application.DoEvents()
		'
		Run2_DC6688BT96U_P2 = lCurPos

		Exit Function
L0:
		' Runtime-error code for this step. lCurPos keeps whatever text was inserted before the
		' error.
		AutoResult = 28
	End Function
	''' <summary>
	''' Programs the IC through hardware_settings_usb_02 with the caller's item code and a timeout
	''' from CalTimeout_DC6688BT96U, making up to three attempts. A result of &amp;H304 makes the
	''' next attempt pass 1 as the final argument (the verify command, per the inline note), and any
	''' other failure resets it to 0. Each failed attempt is appended to debug.txt. A third failure
	''' gives AutoResult 2 if the device opened, 3 if it did not, and 29 for a runtime error.
	''' </summary>
	Public Function Run2_DC6688BT96U_P3(ByRef lCurPos As Long, _
									 ByRef RTB As RichTextBox, ByVal item As Short) As Long
		Dim Filename As String = ""
		Dim Timeout As Integer = 2
		Dim intResult1 As Integer, Result2 As Integer, Str1 As String
		Dim RetryCnt1 As Integer, FlagP As Integer

		'************************************************************************************
		'Base1--- Insert Description into RichTextBox
		On Error GoTo L0
		'************************************************************************************
		Str1 = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		RTB.ScrollToCaret()
		System.Windows.Forms.Application.DoEvents()
		CommandCalBufferLock_w(item)
		SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
		CommandCalBufferLock_r(item)
		SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
		'
		Dim Timeout2 As Integer = CalTimeout_DC6688BT96U(SelectWhichFrequency)
		'
		If item = 13 Then
			' For item 13, custom info is loaded into write.tmp and that file is sent. For other
			' items, Filename stays empty.
			Filename = "write.tmp"
			LoadCustomInfo2(lCurPos, RTB, Filename)
			If AutoResult <> 0 Then
				Exit Function
			End If
		End If
		'
		FlagP = 0
		RetryCnt1 = 3
		' Retry trace: the counter goes 3, 2, 1. A failure while the counter is 1 ends the
		' function, so at most three attempts are made. A successful attempt leaves the loop
		' through Exit Do.
		Do Until RetryCnt1 <= 0
			Result2 = OpenDevice5(B_Description, B_Serial, 11)
			If Result2 = 0 Then
				If FlagP = 0 Then   'FlagP=0-->CMD_01; FlagP=1-->CMD_02(Verify)
					intResult1 = hardware_settings_usb_02(item, "", Timeout2, 0, Filename, "read.tmp", 0)
				Else
					intResult1 = hardware_settings_usb_02(item, "", Timeout2, 0, Filename, "read.tmp", 1)
				End If
				If intResult1 = 0 Then
					CloseDevice3()
					Str1 = "Done !!" & vbCrLf & vbCrLf
					lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
					Str1 = "Result checks LED on board."
					lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
					RTB.Refresh()
					Exit Do
				ElseIf intResult1 = &H304 Then
					FlagP = 1

				Else
					FlagP = 0
				End If
				CloseDevice3()
				System.Threading.Thread.Sleep(1300)
				'Log for TMP error
				SaveTextB("debug.txt", "CMD_01 Fail: " & intResult1 & vbCrLf, File_M_Append)
				'
				If RetryCnt1 = 1 Then
					' On the last attempt, the driver is reloaded before the failure is reported.
					Reload_Driver(&H11ED, &H301)
					Str1 = "Failed !!"
					lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
					RTB.Refresh()
					AutoResult = 2
					Exit Function
				End If
			Else
				' If the device does not open, the driver is reloaded after every attempt. The
				' error dialog is shown only on the last attempt, and only when Err_ShowEn allows
				' it.
				CloseDevice3()
				Reload_Driver(&H11ED, &H301)
				System.Threading.Thread.Sleep(300)
				If RetryCnt1 = 1 Then
					ShowErrA(Result2, MSG_ISPBoard, Err_ShowEn)
					Str1 = "Failed !!"
					lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
					RTB.Refresh()
					AutoResult = 3
					Exit Function
				End If
			End If
			System.Threading.Thread.Sleep(1000)
			RetryCnt1 = RetryCnt1 - 1
		Loop
		' Reached only after a successful attempt, because each final failure returns earlier.
		RTB.SelectionStart = lCurPos
		RTB.Refresh()
		System.Windows.Forms.Application.DoEvents()
		Run2_DC6688BT96U_P3 = lCurPos
		Exit Function
L0:
		AutoResult = 29
	End Function
	''' <summary>
	''' Single-attempt variant of P3. It always sends write.tmp, has no item-13 custom-info step and
	''' no retry, and resets the board before closing after a failed transfer. It uses the same
	''' codes: 2 for transfer failure, 3 for open failure and 29 for a runtime error.
	''' </summary>
	Public Function Run2_DC6688BT96U_P3_CopyA(ByRef lCurPos As Long, _
									 ByRef RTB As RichTextBox, ByVal item As Short) As Long
		'************************************************************************************
		'Base1--- Insert Description into RichTextBox
		On Error GoTo L0
		Dim intResult1, intResult2 As Integer
		'************************************************************************************
		Dim Str1 As String = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		RTB.ScrollToCaret()
		System.Windows.Forms.Application.DoEvents()
		CommandCalBufferLock_w(item)
		SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
		CommandCalBufferLock_r(item)
		SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
		'
		Dim Timeout2 As Integer = CalTimeout_DC6688BT96U(SelectWhichFrequency)
		'
		intResult2 = OpenDevice(B_Description, B_Serial, 11)
		If intResult2 = 0 Then
			intResult1 = hardware_settings_usb_02(item, "", Timeout2, 0, "write.tmp", "read.tmp", 0)
			If intResult1 <> 0 Then
				ResetXilinx(20, 1300)
				CloseDevice()
				Str1 = "Failed !!"
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
				RTB.Refresh()
				AutoResult = 2
				Exit Function
			Else
				Str1 = "Done !!" & vbCrLf & vbCrLf
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
				Str1 = "Result checks LED on board."
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
				RTB.Refresh()
			End If
		Else
			ShowErrA(intResult2, MSG_ISPBoard, True)
			Str1 = "Failed !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
			RTB.Refresh()
			AutoResult = 3
			Exit Function
		End If
		CloseDevice()
		RTB.SelectionStart = lCurPos
		RTB.Refresh()
		System.Windows.Forms.Application.DoEvents()
		Run2_DC6688BT96U_P3_CopyA = lCurPos
		Exit Function
L0:
		AutoResult = 29
	End Function
	''' <summary>
	''' Reads the device block and takes byte 31 as ProgUserID, which P1 then writes back into the
	''' header. The buffer filled by Read_AT29LV_128byte must therefore hold at least 32 bytes. On a
	''' failed read, ProgUserID keeps its previous value.
	''' </summary>
	Private Function Run2_DC6688BT96U_P4(ByRef lCurPos As Long, _
									 ByRef RTB As RichTextBox) As Long
		Dim bytBuf1(1) As Byte
		Read_AT29LV_128byte(lCurPos, RTB, bytBuf1)
		If AutoResult = 0 Then
			ProgUserID = bytBuf1(31)
		End If

		Run2_DC6688BT96U_P4 = lCurPos
	End Function
	''' <summary>
	''' Full programming sequence for the EDP board with sub-ID BD_ID(8)(3). It reads product info
	''' (or the EEPROM trim when TrimEMT is set), erases, writes and verifies program and data
	''' flash, optionally locks the IC, then writes customer info and checks it on re-read. Each
	''' hardware step is preceded by Hw_SettingsB with that step's mode number, and every failure
	''' returns through AutoResult.
	''' </summary>
	Public Sub Run3_DC6688BT96U(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)
		Dim intResult1, intResult2 As Integer
		Dim l_Data As Byte
		Dim bytBuf1(1) As Byte
		Dim tmpLong1, tmpLong2 As Long
		' A 128-character space buffer is handed to the device open call for the EEPROM read.
		Dim Blank128byte As String = New String(" "c, 128) '128 "blank space string"
		Dim MVC_Trim1 As String = ""
		Dim Str1 As String
		Str1 = ""
		RTB.Text = Str1
		Dim lCurPos As Long = 0
		'
		'--------------------------------------------------------------------------------
		'V1.5 bug fix 20140922
		l_Data = &HFF
		Str1 = "Read Product Info. . ."

		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		RTB.Refresh()
		'
		If TrimEMT Then
			intResult1 = OpenDevice_EDP2(B_Description, B_Serial, 94, Blank128byte)
			Read_FTDI_EEPROM_TRIM(intResult1, Blank128byte, MVC_Trim1, lCurPos, RTB, AutoResult, True, ProjectProfileTarget)
			' Surrounding double quotes are trimmed from the trim text read from the EEPROM.
			ProjectProfileTarget.eMVC.eTrim_Txt = MVC_Trim1.Trim(""""c)
			' The device is closed only when it was opened.
			If intResult1 = 0 Then CloseDevice()
			If AutoResult <> 0 Then
				Exit Sub
			End If
			System.Threading.Thread.Sleep(10)
		Else
			'
			Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
			GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5E, Hw1)
			'-------------------------------------------------------------------------------- 
			tmpLong2 = FileLen("read.tmp")
			bytBuf1 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, tmpLong2, "read.tmp")
			tmpLong1 = tmpLong2
			' As in P2, the byte just past the read length must be 0 for the read to count as
			' good.
			If bytBuf1(tmpLong1) <> 0 Then
				Str1 = "Failed !!" & vbCrLf
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
				AutoResult = 1
				Exit Sub
			End If
			Str1 = "Done !!" & vbCrLf
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)

			If TrimOE_Enable = False Then
				' When TrimOE_Enable is False, the factory trim is built from bytes 15 and 14 of
				' the product info, then shown as 4 hex digits. For example, &H1A3 + 65536 =
				' &H101A3, which gives "01A3".
				FacTrim = GetTrimValue(bytBuf1(15), bytBuf1(14))
				ProjectProfileTarget.eMVC.eTrim_Txt = Right(Hex(FacTrim + 65536), 4)
			End If
		End If
		Str1 = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."

		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		RTB.Refresh()
		tmpLong2 = FileLen("write.tmp")
		Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
		EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)
		If AutoResult <> 0 Then
			Exit Sub
		End If
		'CheckSum
		'-----------------------------------------------------------------
		Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
		ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, bytBuf1, Hw1)
		If AutoResult <> 0 Then
			Exit Sub
		End If
		'
		CalculateCheckSumByDevice(2, bytBuf1, ProjectProfileTarget)
		'Program Verify
		'----------------------------------------------------------------
		intResult1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
		'
		'Data Verify
		'----------------------------------------------------------------
		intResult2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
		'
		DisplayResult_DC6688BT96U(RTB, lCurPos, intResult1, intResult2, ProjectProfileTarget)
		'Lock DC6688BT96 IC
		'----------------------------------------------------------------
		If CKB.CheckState = CheckState.Checked Then
			Str1 = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
			RTB.Refresh()

			l_Data = 0
			Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
			WriteLock1(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1, l_Data)

			If AutoResult <> 0 Then
				Exit Sub
			End If
			Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
			GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5E, Hw1)

			If AutoResult <> 0 Then
				Exit Sub
			End If
			'
			tmpLong2 = FileLen("read.tmp")
			bytBuf1 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, tmpLong2, "read.tmp")
			tmpLong1 = tmpLong2
			If bytBuf1(tmpLong1) <> 0 Then
				AutoResult = 1
				Exit Sub
			End If
			' After locking, byte 4 of the re-read product info must be 0 for the lock to count as
			' done.
			l_Data = bytBuf1(4)


			If CKB.CheckState = CheckState.Checked And l_Data = 0 Then
				Str1 = "Done !!"
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
			Else
				Str1 = "Failed !!"
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
				AutoResult = 1
			End If

			RTB.SelectionStart = lCurPos
			RTB.Refresh()
		End If
		Str1 = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		RTB.Refresh()
		Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
		WriteMVC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)

		If AutoResult <> 0 Then
			Exit Sub
		End If
		'
		Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
		GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5E, Hw1)

		If AutoResult <> 0 Then
			Exit Sub
		End If
		'
		tmpLong2 = FileLen("read.tmp")
		bytBuf1 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, tmpLong2, "read.tmp")
		tmpLong1 = tmpLong2
		If bytBuf1(tmpLong1) <> 0 Then
			AutoResult = 1
			Exit Sub
		End If

		Dim DataResult2 As Integer
		' The even offsets hold the low byte (the last two hex characters) and the odd offsets
		' hold the high byte. For example, a Model_Txt of "1234" expects byte 8 = &H34 and byte 9
		' = &H12. The texts are the 4-digit strings set by UPdateCustomerInfo_DC6688BT96U or read
		' earlier in this sub.
		If bytBuf1(8) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And bytBuf1(9) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And bytBuf1(10) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And bytBuf1(11) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And _
				  bytBuf1(12) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And bytBuf1(13) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And bytBuf1(14) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) And bytBuf1(15) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) Then
			DataResult2 = 0
		Else
			DataResult2 = 1
		End If
		'
		If DataResult2 = 0 Then
			Str1 = "Done !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
		Else
			Str1 = "Failed !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
			AutoResult = 1
		End If
		RTB.SelectionStart = lCurPos
		RTB.Refresh()

	End Sub
	''' <summary>
	''' Prints the program-flash verify result, then the data-flash result and its checksum only
	''' when the part is DC6688BT96UZ and the selected flash size is below 95. A failure sets
	''' AutoResult to 1, but AutoResult is never cleared here. eSelectFlashSize is parsed with
	''' Single.Parse, which follows the current culture's decimal separator, so a value such as
	''' "95.5" depends on it.
	''' </summary>
	Public Sub DisplayResult_DC6688BT96U(ByRef RTB As RichTextBox, ByRef lCurPos As Long, _
									  ByVal ProgramStatus As Integer, ByVal DataStatus As Integer, ByRef Profile As ProjectProfile)
		Dim Str1 As String
		Str1 = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		If ProgramStatus = 0 Then
			Str1 = "Done !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
		Else
			Str1 = "Failed !!"
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
			AutoResult = 1
		End If
		'
		Select Case Profile.eSelectWhichPartNo2
			Case "DC6688BT96UZ"
				If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 95 Then
					Str1 = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
					lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
					If DataStatus = 0 Then
						Str1 = "Done !!"
						lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
					Else
						Str1 = "Failed !!"
						lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
						AutoResult = 1
					End If
				End If
		End Select

		'
		Str1 = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(2) + 65536), 4)
		' Checksum slot 2 is always printed. Slot 4 is added only under the same size condition as
		' the data verify.
		Select Case Profile.eSelectWhichPartNo2
			Case "DC6688BT96UZ"
				If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 95 Then
					Str1 += vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4) + 65536), 4)
				End If
		End Select
		lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
		RTB.SelectionStart = lCurPos
		RTB.Refresh()
	End Sub
	''' <summary>
	''' Writes the controller profile's copy of the settings at offsets 14854 to 14934, mirroring
	''' P1's trim and fixed-byte section. Here the trim program goes at &amp;H3200 and the
	''' temperature-coefficient copy at 13184. It returns False with AutoResult 1 on a bad voltage,
	''' and False with 27 on an error or trim-load failure.
	''' </summary>
	Public Function Run4_DC6688BT96U_P1(ByVal VOLT_TB As TextBox, ByVal TMPCO_TB As TextBox, _
														   ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
		' -------------------------------------------------------------------------------------
		On Error GoTo L1
		Dim SelectWhichFamily As String = ProfileTarget.eSelectWhichFamily
		Dim SelectWhichDevice As String = ProfileTarget.eSelectWhichDevice
		Dim SelectWhichPartNo2 As String = ProfileTarget.eSelectWhichPartNo2
		Dim SelectWhichFrequency As Single = ProfileTarget.eSelectWhichFrequency
		'--------------------------------------------------------------------------------
		If CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage) = 1 Then
			Run4_DC6688BT96U_P1 = False
			AutoResult = 1
			Exit Function
		End If
		'--------------------------------------------------------------------------------
		ProfileController.eFile.eBufferWholeBodyTx(14856) = &H22
		ProfileController.eFile.eBufferWholeBodyTx(14854) = 4
		ProfileController.eFile.eBufferWholeBodyTx(14855) = 27
		If Trim_Method = True Then
			ProfileController.eFile.eBufferWholeBodyTx(14854) = &HFF
			ProfileController.eFile.eBufferWholeBodyTx(14855) = &HFF
		Else

			'Do trimming when starting mass production operatoration
			ProfileController.eFile.eBufferWholeBodyTx(14878) = &H55
			' A nonzero loader return is routed to L1 and gives code 27.
			If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\" & "trim_prog_R2_32.hex", ProfileController, &H3200, "") <> 0 Then
				GoTo L1

			End If
			'Load Temp Coef
			If TMPCO_TB.Text <> Nothing Then
				' An empty temperature-coefficient box keeps the default byte, because an empty
				' string equals Nothing in VB.
				ProfileController.eFile.eBufferWholeBodyTx(14854) = Hex2Bin(TMPCO_TB.Text)
			End If
			'new IC_TempCoefAddr for V_0.3.A version* start
			ProfileController.eFile.eBufferWholeBodyTx(13184) = ProfileController.eFile.eBufferWholeBodyTx(14854)
		End If
		'--------------------------------------------------------------------------------
		ProfileController.eFile.eBufferWholeBodyTx(14932) = 213
		ProfileController.eFile.eBufferWholeBodyTx(14934) = 20
		Run4_DC6688BT96U_P1 = True
		Exit Function
L1:
		AutoResult = 27
		Run4_DC6688BT96U_P1 = False
	End Function
	''' <summary>
	''' Programming sequence for the EDP and FT2232D-style boards. It first loads both profiles and
	''' the controller firmware, and AutoResult 3 from that update ends the sub without cleanup. Any
	''' other failure skips to L0. Otherwise it sets the voltage, selects the channel and powers the
	''' IC, trims it (or keeps the factory trim), erases, writes, reads back and verifies,
	''' optionally locks, then writes and checks customer info.
	''' </summary>
	Private Sub Run4_DC6688BT96U(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, _
								ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, _
								ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, _
								ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)

		Dim intResult1, intResult2 As Integer
		Dim Str1 As String
		Str1 = ""
		RTB.Text = Str1
		Dim lCurPos As Long = 0
		Dim bytBuf2(1) As Byte
		'
		'Initial the controller profile from custom setting file
		Initial_Target_Profile()
		Initial_Controller_Profile()
		UI_SettingsA(TB, TMPCO_TB)
		UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)

		If AutoResult = 3 Then
			Exit Sub
		ElseIf AutoResult <> 0 Then
			'do nothing
		Else
			'--------------------------------------------------------------------------------
			'V1.3 Add Vadj setting
			SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
			If AutoResult <> 0 Then
				GoTo L0
			End If
			SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
			If AutoResult <> 0 Then
				GoTo L0
			End If
			PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
			If AutoResult <> 0 Then
				GoTo L0
			End If
			'V1.5 Trim_Method
			ProjectProfileTarget.eTrimIC.eTrimmedValue = CByte(255)
			ProjectProfileTarget.eTrimIC.eTempCoef = CByte(255)
			TrimByte2Int32(ProjectProfileTarget)
			If Trim_Method = False Then
				'-----------------------------------------------------------------------------

				'Trimming IC
				PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)
				If AutoResult <> 0 Then
					GoTo L0
				End If
				InsertvbCrLf(RTB, lCurPos)
				Str1 = "+++++++++++++++++++++++" & vbCrLf & "On-board Trim(On-site). . ."
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
				RTB.Refresh()
				DoTrimmingTargetIC(RTB, lCurPos, 650, bytBuf2)
				If AutoResult <> 0 Then
					GoTo L0
				End If

				' The trim reply is accepted only when its first byte is &HAA. Bytes 1 and 2 then
				' become the trimmed value and the temperature coefficient. Any other first byte
				' gives AutoResult 70.
				If bytBuf2(0) <> &HAA Then
					Str1 = "Failed !!"
					lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Red)
					RTB.Refresh()
					AutoResult = 70     'ERROR_70_TRIM_FAIL			 
					GoTo L0
				End If
				ProjectProfileTarget.eTrimIC.eTrimmedValue = CByte(bytBuf2(1))
				ProjectProfileTarget.eTrimIC.eTempCoef = CByte(bytBuf2(2))
				TrimByte2Int32(ProjectProfileTarget)
				Str1 = "Done !!"
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Blue)
				RTB.Refresh()
			Else
				InsertvbCrLf(RTB, lCurPos)
				Str1 = "+++++++++++++++++++++++" & vbCrLf & "Keep IC Trim Value(Factory)"
				lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
				RTB.Refresh()
			End If
			'------------------------------------------------------------------------------
			'Erase and Write IC1
			InsertvbCrLf(RTB, lCurPos)
			Str1 = "+++++++++++++++++++++++" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
			RTB.Refresh()
			Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 4, "write.tmp", "")	'V0.2.9 bug fixed
			EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)

			'------------------------------------------------------------------------------
			'Readback IC image
			Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
			ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, &H4D, bytBuf2, Hw1)
			'------------------------------------------------------------------------------
			'Calc. checksum and verify
			CalculateCheckSumByDevice(2, bytBuf2, ProjectProfileTarget)
			intResult1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
			intResult2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
			'
			DisplayResult_DC6688BT96U(RTB, lCurPos, intResult1, intResult2, ProjectProfileTarget)


			'---------------------------------------------------------------------------
			'Power off Controllerboard
			PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
			If AutoResult <> 0 Then
				GoTo L0
			End If
			If PLK_CKB.CheckState = CheckState.Checked Then
				'---------------------------------------------------------------------------
				Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
				SetLock(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)
				If AutoResult <> 0 Then
					GoTo L0
				End If
			Else
				' An unlocked IC keeps &H33 as the lock value.
				ProjectProfileTarget.eMVC.eLock = &H33
			End If

			'------------------------------------------------------------------------------
			'verification Customer: 24LC128 Part
			Str1 = vbCrLf & vbCrLf & "Verifying Customer Info. . ."
			lCurPos = InsertTextInRTB(RTB, lCurPos, Str1, Color.Black)
			RTB.Refresh()
			Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
			WriteMVC1(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)

			If AutoResult <> 0 Then
				GoTo L0
			End If
			'------------------------------------------------------------------------------
			Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
			GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, &H40, &H55, Hw1, 1)

			If AutoResult <> 0 Then
				GoTo L0
			End If

		End If
' Cleanup that every path except the AutoResult 3 exit reaches, including success and every GoTo
' L0: the IC is powered down and channel 0 is selected again.
L0:
		PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
		SelectProgChannel(RTB, lCurPos, 0)

	End Sub

	''' <summary>
	''' Builds the same image as Run2 and lets the user save it as a .bin file. After the image is
	''' built, LoadProgQty2 overwrites the quantity block. The image is saved as write2.tmp, renamed
	''' in the application directory to the chosen file name, copied to the chosen folder, then
	''' deleted locally. Reload or P1 failures exit before any file is written. Errors after On
	''' Error jump silently to L0.
	''' </summary>
	Public Sub OutFile_DC6688BT96U(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, _
													 ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, _
													 ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog, ByVal TMPCO_TB As TextBox)
		Dim lCurPos2 As Long = 0
		If ReloadFile2_DC6688BT96U(ProjectProfileTarget) <> 0 Then Exit Sub
		'------------------------------------------------------------------------------------
		ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
		If Run2_DC6688BT96U_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = False Then Exit Sub
		LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)
		SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
		'-----------------------------------------------------------------------------------
		Dim Filename2 As String
		'
		On Error GoTo L0
		Save_DB.Filter = "Binary File (*.bin)|*.bin"
		Save_DB.Title = "Output File As"
		Save_DB.OverwritePrompt = False
		Save_DB.RestoreDirectory = False
		Save_DB.FileName = "Output1"
		' Cancelling blanks FileName, which routes to the branch that deletes the unused
		' write2.tmp.
		If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
		If Save_DB.FileName <> "" Then
			Filename2 = My.Application.Info.DirectoryPath
			' The rename and delete look for write2.tmp under My.Application.Info.DirectoryPath.
			' The copy target folder comes from GetFilepath on the chosen path.
			Rename(Filename2 & "\write2.tmp", Filename2 & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
			FileCopy_Renamed(Filename2 & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
			DeleteFile(Filename2 & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
		Else
			DeleteFile(My.Application.Info.DirectoryPath & "\" & "write2.tmp")
		End If
L0:
	End Sub

	''' <summary>
	''' Refreshes the 4-digit hex texts used for display and for Run3's customer-info check.
	''' Right(Hex(x + 65536), 4) keeps the low 16 bits. For size 95, a checksum(1) of &amp;H1234
	''' gives &amp;H1234 + &amp;H1FE00 + &amp;H10000 = &amp;H31034, which is "1034". Flash sizes
	''' other than below 95, 95 or 95.5 leave eCheckSum_Txt unchanged.
	''' </summary>
	Private Sub UPdateCustomerInfo_DC6688BT96U(ByRef Profile As ProjectProfile)
		Profile.eMVC.eModel_Txt = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
		Profile.eMVC.eVersion_Txt = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
		Select Case Profile.eSelectWhichPartNo2
			Case "DC6688BT96UZ"
				If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 95 Then
					Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H1FE00 + 65536), 4)
				ElseIf Single.Parse(Profile.eFlashSize.eSelectFlashSize) = 95 Then
					Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(1) + &H1FE00 + 65536), 4)
				ElseIf Single.Parse(Profile.eFlashSize.eSelectFlashSize) = 95.5 Then
					Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(1) + 65536), 4)
				End If
		End Select
		'
		If TrimOE_Enable = True Then
			Profile.eMVC.eTrim_Txt = Right(Hex(Profile.eMVC.eFacTrim + 65536), 4)
		End If
	End Sub
	''' <summary>
	''' Writes the display text into bytes &amp;H30 to &amp;H4F at StrAddr 0. The clearing loop uses
	''' absolute indices, while the fields are placed relative to StrAddr. The layout is: part name
	''' at +&amp;H30, model at +&amp;H40, ":" at +&amp;H44, version at +&amp;H45, ":" at +&amp;H49,
	''' checksum from +&amp;H4A, and "F" (fixed trim) or "O" (on-site trim) at +&amp;H4F.
	''' </summary>
	Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, ByVal StrAddr As Integer)
		Dim indx As Integer
		Dim Str1 As String
		'
		Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
		'
		'Clear string
		indx = &H30
		' &H20 is the ASCII space, so unused characters show as blanks.
		Do Until indx > &H4F
			BufferA(indx) = &H20
			indx += 1
		Loop
		'Device Name:  From D48 to D57, it's 10 bytes
		indx = StrAddr + &H30
		Select Case SelectWhichPartNo2
			Case "DC6688BT96UZ"
				Str1 = "DC6688BT96U"
				StringToCharArray(Str1, indx, BufferA)
		End Select
		' The project ID is put into the display area after the part name.
		PutProjectID_to_LCD(BufferA)

		'Model and Version ID
		indx = StrAddr + &H40
		Str1 = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
		StringToCharArray(Str1, indx, BufferA)
		BufferA(StrAddr + &H44) = &H3A

		indx = StrAddr + &H45
		Str1 = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
		StringToCharArray(Str1, indx, BufferA)
		'
		BufferA(StrAddr + &H49) = &H3A
		'
		'Checksum for Program & Data Flash
		indx = StrAddr + &H4A
		Select Case SelectWhichPartNo2
			Case "DC6688BT96UZ"
				'Fill CheckSum
				Update_CS_to_BufferWholeBodyTx_A(95, Profile, BufferA, indx)
		End Select
		'
		indx = StrAddr + &H4F
		If Trim_Method = True Then
			'Trim with Fix Value
			Str1 = "F"
			StringToCharArray(Str1, indx, BufferA)
		Else
			'Trim Calculation
			Str1 = "O"
			StringToCharArray(Str1, indx, BufferA)
		End If
	End Sub
	''' <summary>
	''' When the box is checked, byte 99 is 0 and the mask text is split into four 2-character
	''' pieces (characters 1-2, 3-4, 5-6 and the last two), each converted by Hex2Bin. For example,
	''' "12345678" gives the pieces "12", "34", "56" and "78". Text of any other length than eight
	''' makes the pieces overlap or skip characters. When the box is unchecked, all five bytes are
	''' &amp;HFF.
	''' </summary>
	Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox, ByRef BufferA() As Byte)
		If ID_CKB.CheckState = CheckState.Checked Then
			BufferA(99) = 0
			BufferA(100) = Hex2Bin(Left(StrA, 2))
			BufferA(101) = Hex2Bin(Mid(StrA, 3, 2))
			BufferA(102) = Hex2Bin(Mid(StrA, 5, 2))
			BufferA(103) = Hex2Bin(Right(StrA, 2))
		Else
			BufferA(99) = &HFF
			BufferA(100) = &HFF
			BufferA(101) = &HFF
			BufferA(102) = &HFF
			BufferA(103) = &HFF
		End If
	End Sub

	''' <summary>
	''' Adding 100000000 pads the quantity to 9 digits, and characters 2 to 9 supply four 2-digit
	''' pieces. For example, "1234" gives "100001234", so the pieces are "00", "00", "12" and "34".
	''' A non-numeric quantity makes CInt raise an error, which P1 turns into code 27.
	''' </summary>
	Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte)
		Dim indx As Long
		Dim tmpLong1 As Long
		Dim tmpStr1 As String

		If QTY_CKB.CheckState = CheckState.Checked Then
			BufferA(97) = 0
			BufferA(132) = Hex2Bin(Mid(CType(CInt(StrA) + 100000000, String), 2, 2))
			BufferA(133) = Hex2Bin(Mid(CType(CInt(StrA) + 100000000, String), 4, 2))
			BufferA(134) = Hex2Bin(Mid(CType(CInt(StrA) + 100000000, String), 6, 2))
			BufferA(135) = Hex2Bin(Mid(CType(CInt(StrA) + 100000000, String), 8, 2))

			' The checksum is the sum of bytes 128 to 253 plus 10, with its low 16 bits stored
			' high byte first. For example, a sum of &H1F3 plus 10 = &H1FD, which gives byte 254 =
			' &H01 and byte 255 = &HFD. tmpLong1 starts at VB's default of 0.
			For indx = 128 To 253  'bug fix from SLChksumStartAddr+1
				tmpLong1 += BufferA(indx)
			Next indx
			tmpLong1 += 10  'bug fix from -=10 i.e. cumulative checksum 20070606
			tmpStr1 = Right(Hex(tmpLong1 + 65536), 4) 'get the last 4 digits
			BufferA(254) = Hex2Bin(Left(tmpStr1, 2))	 'Gen Hi CS (MSB)
			BufferA(255) = Hex2Bin(Right(tmpStr1, 2))	 'Gen Lo CS (LSB)

			'Duplicate Load Profile to Rollback Profile
			For indx = 128 To 255
				' Bytes 128 to 255 are copied to 256 to 383, so the rollback copy always matches
				' the block just written.
				BufferA(indx + &H80) = BufferA(indx)
			Next indx
		Else
			BufferA(97) = &HFF
			BufferA(132) = &HFF
			BufferA(133) = &HFF
			BufferA(134) = &HFF
			BufferA(135) = &HFF
			BufferA(254) = &HFF
			BufferA(255) = &HFF

			'Duplicate Load Profile to Rollback Profile
			For indx = 128 To 255
				BufferA(indx + &H80) = BufferA(indx)
			Next indx
		End If
	End Sub

	''' <summary>
	''' Used for the output file. Byte 97 gets &amp;H80, the quantity and checksum bytes are
	''' &amp;HFF, and the block is mirrored to the rollback copy like LoadProgQty.
	''' </summary>
	Private Sub LoadProgQty2(ByRef BufferA() As Byte)
		Dim indx As Long
		BufferA(97) = &H80
		BufferA(132) = &HFF
		BufferA(133) = &HFF
		BufferA(134) = &HFF
		BufferA(135) = &HFF
		BufferA(254) = &HFF
		BufferA(255) = &HFF

		'Duplicate Load Profile to Rollback Profile
		For indx = 128 To 255
			BufferA(indx + &H80) = BufferA(indx)
		Next indx
	End Sub
	''' <summary>
	''' Returns the timeout in tenths, truncated: ten times (3.84 + 10.73 × 12 / f). At f = 12 the
	''' value is 14.57, which returns 145. At f = 24 it is 9.205, which returns 92.
	''' </summary>
	Private Function CalTimeout_DC6688BT96U(ByVal SelectWhichFrequency As Single) As Integer
		Dim mtime, mtime2 As Single
		mtime = 0.34 + 10.73 * (12 / SelectWhichFrequency) + 3.5
		mtime2 = Int(mtime * 10)
		Return (mtime2)
	End Function
	''' <summary>
	''' Returns 0 when every non-empty file name reloads. Otherwise it returns 1 or 2 for the
	''' program file, 3 or 4 for the data file and 5 for the custom file. Empty names are skipped.
	''' File names and sizes are read from Profile, while the loaded contents and refreshed customer
	''' texts go to ProjectProfileTarget, which is also what every shown caller passes.
	''' </summary>
	Public Function ReloadFile2_DC6688BT96U(ByRef Profile As ProjectProfile) As Integer
		Dim SelectWhichFamily As String = Profile.eSelectWhichFamily
		Dim SelectWhichDevice As String = Profile.eSelectWhichDevice
		Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2


		If Profile.eFile.eSelectedFileNameProgram <> "" Then
			' Each file is checked against its flash size and fill byte before loading. A check
			' failure shows a message, and a load failure returns silently.
			If CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1)) <> 0 Then
				DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo)
				Return 1
			End If
			If Select_File_1.LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
				Select_File_1.LoadFileProgramSubProcedure3(ProjectProfileTarget)
			Else
				Return 2
			End If
			UPdateCustomerInfo_DC6688BT96U(ProjectProfileTarget)
		End If
		If Profile.eFile.eSelectedFileNameData <> "" Then
			If CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, Launch_Wizard.NowCheckSum(3)) <> 0 Then
				DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo)
				Return 3
			End If

			If Select_File_2.LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
				Select_File_2.LoadFileDataSubProcedure3(ProjectProfileTarget)
			Else
				Return 4
			End If
			UPdateCustomerInfo_DC6688BT96U(ProjectProfileTarget)
		End If
		If Profile.eFile.eSelectedFileNameCustom <> "" Then
			' Only a return of 1 from the custom-file loader counts as failure.
			If LoadFileCustomSubProcedure(Profile.eFile.eSelectedFileNameCustom, CustomFileSize(SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)) = 1 Then
				DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo)
				Return 5
			End If
			UPdateCustomerInfo_DC6688BT96U(ProjectProfileTarget)
		End If
		Return 0
	End Function

End Module
