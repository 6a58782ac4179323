''' <summary>
''' Programs one chip family through a USB board. RunT_DC6688F94SX reloads the selected files, then
''' picks a flow from the board name in MSG_ISPBoard: Run2 (SLP boards) reads a user ID from the
''' board, builds a 1024-byte image in BufferWholeBodyTx, writes and verifies it, and can program
''' the IC; Run3 (EDP board) erases, programs, verifies, optionally locks and checks customer info.
''' Steps exchange data with the board through write.tmp, read.tmp and command.tmp, so each file
''' must be written before its device call. Outcomes pass through the shared AutoResult: 0 ok, 1
''' verify or read-back failure, 2 hardware call failure, 3 device open failure.
''' </summary>
Module AutoDC6688F94SX

#Region "Run Multiple Tasks"
    ''' <summary>
    ''' Returns a nonzero reload code (1–5 from ReloadFile2_DC6688F94SX) before touching the board;
    ''' otherwise returns the AutoResult left by the chosen flow. A board name matching neither
    ''' branch runs nothing and returns 0.
    ''' </summary>
    Public Function RunT_DC6688F94SX(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short) As Integer
        ' Cleared first because every later step only sets AutoResult on failure and never resets
        ' it to 0.
        AutoResult = 0
        Dim Result As Integer = ReloadFile2_DC6688F94SX()
        If Result <> 0 Then
            Return Result
        End If
        ' The board string picks the flow: one EDP revision goes to Run3, the listed SLP revisions
        ' go to Run2.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6688F94SX(Auto_RTB, PLK_CKB, DLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688F94SX(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If
        Return AutoResult
    End Function
#End Region

#Region "Run Sub Procedure SL"
    ''' <summary>
    ''' With GenTmp False the order is fixed: P4 reads ProgUserID from the board, P1 builds the
    ''' image using that ID, write.tmp is saved, P2 sends and verifies it, and P3 runs only if that
    ''' all succeeded and ProgIC is set. With GenTmp True no device is opened and only write.tmp is
    ''' produced.
    ''' </summary>
    Public Sub Run2_DC6688F94SX(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short)
        ' The module-level cursor into the RichTextBox starts at 0 because P4 clears the box.
        AutolCurPos = 0
        Err_ShowEn = True
        If GenTmp = False Then
            ' P4 must run before P1: it stores the user ID read back from the board in ProgUserID,
            ' which P1 copies into byte 31 of the image.
            AutolCurPos = Run2_DC6688F94SX_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then Exit Sub
            ' The image starts as 1024 bytes of 255, so any byte P1 leaves alone stays 255 in
            ' write.tmp.
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255) 'Filled 1024 255
            If Run2_DC6688F94SX_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx) 'Save write.tmp
                ' Only when OwTmpF returns True does the image go to the board.
                If OwTmpF() Then
                    AutolCurPos = Run2_DC6688F94SX_P2(AutolCurPos, RTB)
                    ' P2 leaves AutoResult at 0 only when the read-back matched, so the IC step
                    ' never runs after a failed image write.
                    If AutoResult = 0 And ProgIC Then AutolCurPos = Run2_DC6688F94SX_P3(AutolCurPos, RTB, item)
                End If
            End If
        Else
            ' No board is read in this branch, so byte 31 of the generated file is fixed at 255.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255) 'Filled 1024 255
            If Run2_DC6688F94SX_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx) 'Save write.tmp
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the settings bytes of BufferWholeBodyTx in place and returns True; the only False
    ''' return is a voltage rejected by CheckVoltageTextBox, which also sets AutoResult to 1.
    ''' Callers must fill the buffer with 255 first, since this routine writes only selected
    ''' offsets.
    ''' </summary>
    Private Function Run2_DC6688F94SX_P1(VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox) As Boolean
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6688F94SX_P1 = False
            AutoResult = 1
            Exit Function
        End If
        ' Byte 40 starts at &H33 and each checked lock box masks off half of it: PLK alone gives
        ' &H33 And &H3 = &H03, DLK alone gives &H30, both give &H00.
        BufferWholeBodyTx(40) = &H33
        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H3
        End If
        If DLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H30
        End If
        ' Byte 8 is set only for these two part strings; any other part keeps the 255 fill.
        If SelectWhichPartNo2 = "DC6688F62SE/SER/SEE" Then
            BufferWholeBodyTx(8) = &HC
        ElseIf SelectWhichPartNo2 = "DC6688F94SE" Then
            BufferWholeBodyTx(8) = &H10
        End If
        ' The selected combo item is converted to a count N. Bytes 16 to 15+N become 0 and the
        ' second loop continues from ii = N up to 9 with 255, so with N = 3, bytes 16–18 are 0 and
        ' 19–25 are 255.
        Dim QTY_CBB_SelectedItem As Long = CLng(DEV_CBB.SelectedItem)
        Dim ii As Long
        For ii = 0 To QTY_CBB_SelectedItem - 1
            BufferWholeBodyTx(16 + ii) = 0
        Next
        For ii = ii To 10 - 1
            BufferWholeBodyTx(16 + ii) = 255
        Next
        ' This runs after the 16–25 loop, so whatever it writes there (the note says byte 18)
        ' replaces the loop's value.
        LoadClockSelectionToWholwBodyTx() 'Filled 18
        StoreCustomerInfoB_SL_V2_0()
        LoadLCDisplayToWholwBodyTx() 'Filled 48-79
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage) 'Filled 80
        Dim Temp_Freq As Long
        ' The oscillator value is stored high byte first at 88 and low byte at 89. Adding &H10000
        ' pads the hex to five digits, e.g. &H1234 gives "11234", so Mid(…,2,2) is "12" and
        ' Right(…,2) is "34"; this holds for values below &H10000.
        Temp_Freq = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(Temp_Freq) + &H10000), 2, 2))  'Filled 88~89
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(Temp_Freq) + &H10000), 2))
        BufferWholeBodyTx(96) = &HFF
        Dim Temp_Str As String
        ' The production-quantity block is written only for the three listed accounts; for others
        ' bytes 97 and 128–383 keep their 255 fill.
        If frm_login.Account = "develop" Or frm_login.Account = "staff01" Or frm_login.Account = "client09" Then
            Temp_Str = QTY_TB.Text
            LoadProgQty(Temp_Str, QTY_CKB)
        End If
        ' The ID-check block (bytes 99–103) is written only for the first two accounts.
        If frm_login.Account = "develop" Or frm_login.Account = "staff01" Then
            Temp_Str = MSK_TB.Text
            LoadCheckID(Temp_Str, ID_CKB) 'Filled 99~103
        End If
        ' Copies the user ID P4 read from byte 31 of the board's read-back, or 255 in the GenTmp
        ' branch.
        BufferWholeBodyTx(31) = ProgUserID '31
        ' Buzzer_Val is a string, so only the exact text "True" selects &HFF; any other value
        ' gives &H55.
        If Buzzer_Val = "True" Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        PROG_PinLocation()
        BufferWholeBodyTx(84) = &HD5
        BufferWholeBodyTx(86) = &H14
        ' These helpers run last, so anything they write to the buffer overrides earlier bytes at
        ' the same offsets.
        PutSignature()
        PutProjectID()
        Run2_DC6688F94SX_P1 = True
    End Function

    ''' <summary>
    ''' Sends write.tmp to the board with item 7, reads back read.tmp and verifies it against
    ''' write.tmp. Only full success returns the updated cursor; every early exit returns the
    ''' default 0, and the failure is in AutoResult.
    ''' </summary>
    Private Function Run2_DC6688F94SX_P2(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        Dim DLLErrorCode As Integer, Result As Integer, Result2 As Integer
        Dim Temp_String As String
        RTB.Text = ""
        ' DN_mcs_A is handed AutoResult and the cursor, and any nonzero AutoResult after it skips
        ' the image write.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", _
                 AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then
            Exit Function
        End If
        Temp_String = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Black)
        RTB.Refresh()
        Application.DoEvents()
        ' Each device step rebuilds BufferLock with CommandCalBufferLock and saves it as
        ' command.tmp before the device call; item 1 here.
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim x As Long
        ' The length of write.tmp, taken before the transfer, sets how many bytes are read back
        ' and compared below.
        x = FileLen("write.tmp")
        ' Device open failure reports through ShowErrA and sets AutoResult 3; a failed hardware
        ' call closes the device and sets 2.
        DLLErrorCode = OpenDevice(B_Description, B_Serial, &H2)
        If DLLErrorCode = 0 Then
            Result2 = hardware_settings_usb_01(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp", 0)
            If Result2 <> 0 Then
                CloseDevice()
                Temp_String = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(DLLErrorCode, MSG_ISPBoard, True)
            Temp_String = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        ' Waits, then calls ResetXilinx while the device is still open; CloseDevice comes only
        ' after the reset.
        System.Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()
        Dim Buffer As Byte()
        Dim i As Long
        ' The read-back holds x data bytes, and the byte at index x is treated as a status flag:
        ' nonzero means read.tmp was not usable and sets AutoResult 1 without printing a verdict.
        Buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, x, "read.tmp", "")
        i = x
        If Buffer(i) <> 0 Then
            'ReadTempFile is not existing in Auto
            AutoResult = 1
        Else
            ' Compares bytes 0 to x-1 of the two files; the first argument is x/16.
            Result = DC_Verify(x / 16, "write.tmp", "read.tmp", 0, x - 1, 1)
            Temp_String = vbCrLf & vbCrLf & "Verifying Image File. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Black)
            If Result = 0 Then
                Temp_String = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Blue)
            Else
                Temp_String = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Red)
            End If
            If Result <> 0 Then
                AutoResult = 1
            Else
                ' A log entry is added only when the whole write-and-verify ended with AutoResult
                ' still 0.
                If AutoResult = 0 Then Add_LogFile()
                RTB.Refresh()
                Application.DoEvents()
                Return lCurPos 'Return in here
            End If
        End If
    End Function

    ''' <summary>
    ''' Programs the IC with the caller's item code, using the same item for command.tmp and for the
    ''' hardware call, and a timeout derived from the selected frequency. On failure it resets,
    ''' closes and sets AutoResult 2 (or 3 if the device will not open) and returns 0; on success it
    ''' reports and returns the new cursor.
    ''' </summary>
    Private Function Run2_DC6688F94SX_P3(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox, item As Short) As Long
        Dim DLLErrorCode As Integer, Result As Integer
        Dim Temp_String As String
        Temp_String = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()
        ' The item passed in by RunT flows through unchanged into both command.tmp and the
        ' hardware call.
        CommandCalBufferLock(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim Timeout As Integer
        Timeout = CalTimeout_DC6688F94SX(SelectWhichFrequency)
        '--- LED ON (Item = X'11') ---
        DLLErrorCode = OpenDevice(B_Description, B_Serial, &HB)
        If DLLErrorCode = 0 Then
            Result = hardware_settings_usb_01(item, MSG_ISPBoard, Timeout, 0, "write.tmp", "read.tmp", 0)
            If Result <> 0 Then
                ResetXilinx(20, 1300)
                CloseDevice()
                Temp_String = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            Else
                Temp_String = "Done !!" & vbCrLf & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Blue)
                Temp_String = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Black)
                RTB.Refresh()
            End If
        Else
            ShowErrA(DLLErrorCode, MSG_ISPBoard, True)
            Temp_String = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        '----------------
        CloseDevice()

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos 'Return in here

    End Function

    ''' <summary>
    ''' Reads the board's current settings before a new image is built: a zeroed 128-byte write.tmp
    ''' and item &amp;HC are sent, then byte 31 of read.tmp becomes ProgUserID. Failures set
    ''' AutoResult (2 call failed, 3 open failed, 1 bad status byte) and return 0.
    ''' </summary>
    Private Function Run2_DC6688F94SX_P4(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        Dim Result As Integer, DLLErrorCode As Integer
        Dim Temp_String As String
        Temp_String = ""
        ' Clears the log box; inserting the empty string then sets the cursor to a clean start.
        RTB.Text = Temp_String
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Black)
        RTB.Refresh()
        Application.DoEvents()
        '----------------
        Dim WriteTempLine(127) As Byte
        SaveFile("write.tmp", ProgramDirectoryPath, WriteTempLine)
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim x As Long
        ' The 128-byte length decides where the status byte sits in the read-back (index 128).
        x = FileLen("write.tmp")
        DLLErrorCode = OpenDevice(B_Description, B_Serial, &H2)
        If DLLErrorCode = 0 Then
            Result = hardware_settings_usb_01(&HC, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp", 0)
            If Result <> 0 Then
                CloseDevice()
                Temp_String = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(DLLErrorCode, MSG_ISPBoard, True)
            Temp_String = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp_String, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        CloseDevice()
        Dim Buffer As Byte()
        Dim i As Long
        Buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, x, "read.tmp", "")
        i = x
        If Buffer(i) <> 0 Then
            AutoResult = 1
        Else
            ' Only reached when the status byte is 0; Run2 then copies this value into byte 31 of
            ' the new image.
            ProgUserID = Buffer(31)
            Return lCurPos
        End If
    End Function

    ''' <summary>
    ''' Runs the EDP-board sequence on the write.tmp already in the folder; this routine never
    ''' writes it. Order: erase (item 1), program flash (5), read-back verify and checksums,
    ''' optional lock (4) then reset (3), and customer-info check (6) then reset (3). Any failure
    ''' sets AutoResult and either stops the routine or, for verify mismatches, marks failure and
    ''' carries on reporting.
    ''' </summary>
    Public Sub Run3_DC6688F94SX(ByRef RTB As RichTextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox)
        Dim DLLErrorCode As Integer, Result As Integer, Result2 As Integer, Result3 As Integer
        Dim Temp_String As String
        Temp_String = ""
        RTB.Text = Temp_String
        Dim ilCurPos As Long = 0
        Dim BufferPLK As Byte
        ' Starting value for the lock byte; the lock boxes clear one nibble each from it.
        BufferPLK = &HFF
        Temp_String = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Black)
        RTB.Refresh()
        '-------------------------- Erase --------------------------
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim x As Long
        ' Sets the read-back size and the index of the status byte checked after programming.
        x = FileLen("write.tmp")
        DLLErrorCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If DLLErrorCode = 0 Then
            Result = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result <> 0 Then
                CloseDevice()
                Temp_String = "Failed !!"
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(DLLErrorCode, MSG_ISPBoard, True)
            Temp_String = "Failed !!"
            ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        '-------------------------- Program Flash --------------------------
        DLLErrorCode = OpenDevice_EDP(B_Description, B_Serial, &H25)
        If DLLErrorCode = 0 Then
            'item=&H5   Program FLASH
            Result = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result <> 0 Then
                CloseDevice()
                Temp_String = "Failed !!"
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(DLLErrorCode, MSG_ISPBoard, True)
            Temp_String = "Failed !!"
            ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        '--------------------------------
        System.Threading.Thread.Sleep(10)

        '-------------------------- Verify --------------------------
        Dim Buffer As Byte()
        Dim i As Long
        ' Index x of the read-back is a status flag; nonzero skips all checks below, including
        ' locking and customer info, with AutoResult 1.
        Buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, x, "read.tmp", "")
        i = x
        If Buffer(i) <> 0 Then
            AutoResult = 1
        Else
            ' Fills CheckSum from the read-back; entries 2 and 4 are printed below as the program
            ' and data flash sums.
            CalculateCheckSumByDevice(2, Buffer)
            ' Program flash is compared from byte 64 to LastBufferProgramIndex+63, and bytes 0–63
            ' are compared separately as data flash; both counts use ProgSize + DataSize.
            Result2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 64, LastBufferProgramIndex + 64 - 1, 1) 'Verify for program flash
            Result3 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, 64 - 1, 1)

            '-------------------------- Program Flash --------------------------
            Temp_String = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Black)
            ' A mismatch in either region sets AutoResult 1 but does not stop; checksums, locking
            ' and customer info still run.
            If Result2 = 0 Then
                Temp_String = "Done !!"
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Blue)
            Else
                Temp_String = "Failed !!"
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                AutoResult = 1
            End If
            '------------------------ Data Flash --------------------------
            Temp_String = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Black)
            If Result3 = 0 Then
                Temp_String = "Done !!"
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Blue)
            Else
                Temp_String = "Failed !!"
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                AutoResult = 1
            End If

            '------------------------ CheckSum --------------------------
            Temp_String = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: " & "0x" & Right(Hex(CheckSum(2)), 4)
            Temp_String = Temp_String & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right(Hex(CheckSum(4)), 4)
            ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Black)
            RTB.SelectionStart = ilCurPos
            RTB.Refresh()
            '-------------------------- Locking --------------------------
            If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
                Temp_String = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Black)
                RTB.Refresh()
                DLLErrorCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)
                If DLLErrorCode = 0 Then
                    CommandCalBufferLock(4)
                    ' BufferLock(2) starts at &HFF: PLK leaves &H0F, DLK leaves &HF0, both leave
                    ' &H00.
                    BufferLock(2) = BufferPLK
                    If PLK_CKB.CheckState = CheckState.Checked Then
                        BufferLock(2) = BufferLock(2) And &HF
                    End If
                    If DLK_CKB.CheckState = CheckState.Checked Then
                        BufferLock(2) = BufferLock(2) And &HF0
                    End If
                    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    Result3 = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    '===Reset
                    CommandCalBufferLock(3)
                    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    ' This reset call reassigns Result3, so the failure test below reacts to the
                    ' reset's result, not the lock command's.
                    Result3 = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                    If Result3 <> 0 Then
                        CloseDevice()
                        Temp_String = "Failed !!"
                        ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                        RTB.Refresh()
                        AutoResult = 2
                        Exit Sub
                    End If
                Else
                    ShowErrA(DLLErrorCode, MSG_ISPBoard, True)
                    Temp_String = "Failed !!"
                    ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Sub
                End If
                CloseDevice()
                System.Threading.Thread.Sleep(10)
                Dim K As Byte, L As Byte
                ' The lock read-back is read as 1024 bytes, so its status byte is at index 1024.
                Buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
                i = 1024
                'Check Locking Problem
                If Buffer(i) <> 0 Then
                    AutoResult = 1
                    Exit Sub
                Else
                    ' Byte 4 is split into its low nibble K and high nibble L; e.g. &H30 gives K =
                    ' 0 and L = 3.
                    K = Buffer(4) And &HF
                    L = Buffer(4) \ 16
                    ' Done only when every requested lock reads back as 0.
                    If (PLK_CKB.CheckState <> CheckState.Checked Or K = 0) And (DLK_CKB.CheckState <> CheckState.Checked Or L = 0) Then
                        Temp_String = "Done !!"
                        ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Blue)
                    Else
                        Temp_String = "Failed !!"
                        ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                        AutoResult = 1
                    End If
                    RTB.SelectionStart = ilCurPos
                    RTB.Refresh()
                End If
            End If

            '---------------------------------------------------------------
            'For DC6688F94SX
            '-------------------------- Customer Information --------------------------
            Temp_String = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
            ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Black)
            RTB.Refresh()
            DLLErrorCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If DLLErrorCode = 0 Then
                CommandCalBufferLock(6)
                ' Called after CommandCalBufferLock(6) and before saving, so its changes are part
                ' of command.tmp.
                StoreCustomerInfo_ISP_bySPI()
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Result3 = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                '===Reset
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Result3 = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ' As with locking, only the reset's result reaches this check.
                If Result3 <> 0 Then
                    CloseDevice()
                    Temp_String = "Failed !!"
                    ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(DLLErrorCode, MSG_ISPBoard, True)
                Temp_String = "Failed !!"
                ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            System.Threading.Thread.Sleep(10)
            CloseDevice()
            Buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            i = 1024
            If Buffer(i) <> 0 Then
                AutoResult = 1
            Else
                ' Read-back bytes 8–13 must hold Model_Txt, Version_Txt and CheckSum_Txt in
                ' low-byte-first order: with Model_Txt "12AB", byte 8 must be AB and byte 9 must
                ' be 12.
                If _
                Buffer(8) = Hex2Bin(Right(Model_Txt, 2)) And _
                Buffer(9) = Hex2Bin(Left(Model_Txt, 2)) And _
                Buffer(10) = Hex2Bin(Right(Version_Txt, 2)) And _
                Buffer(11) = Hex2Bin(Left(Version_Txt, 2)) And _
                Buffer(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And _
                Buffer(13) = Hex2Bin(Left(CheckSum_Txt, 2)) Then
                    Result = 0
                Else
                    Result = 1
                End If
                If Result = 0 Then
                    Temp_String = "Done !!"
                    ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Blue)
                Else
                    Temp_String = "Failed !!"
                    ilCurPos = InsertTextInRTB(RTB, ilCurPos, Temp_String, Color.Red)
                    AutoResult = 1
                End If
                RTB.SelectionStart = ilCurPos
                RTB.Refresh()
            End If
        End If
    End Sub

#End Region

#Region "Output File"
    ''' <summary>
    ''' Builds the same image as Run2 without any board and exports it as a .bin file. Reload or
    ''' build failure exits quietly (P1 shows nothing itself except through CheckVoltageTextBox); a
    ''' cancelled dialog deletes write2.tmp.
    ''' </summary>
    Public Sub OutFile_DC6688F94SX(VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim AutolCurPos As Long = 0
        If ReloadFile2_DC6688F94SX() <> 0 Then Exit Sub
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255) 'Filled 1024 255
        ' A rejected voltage or failed build stops here, before the save step.
        If Not Run2_DC6688F94SX_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then Exit Sub
        ' Called after P1, so it replaces any quantity block P1 wrote: byte 97 becomes 128 and the
        ' quantity bytes 255, whatever the account.
        LoadProgQty2()
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        ' Any error from here on ends the Sub at Err_lbl, which shows a message.
        On Error GoTo Err_lbl
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' A cancelled dialog clears FileName, which routes to the delete branch below.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        Dim StrA As String
        If Save_DB.FileName <> "" Then
            StrA = My.Application.Info.DirectoryPath
            ' write2.tmp is renamed to the chosen name inside the application folder, copied to
            ' the chosen folder, then the renamed copy in the application folder is deleted.
            Rename(StrA & "\write2.tmp", StrA & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(StrA & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(StrA & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
Err_lbl:
        DisplayErrMessage(ShowMsgMode, "Output File Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub
#End Region

#Region "Private Subroutine"
    ''' <summary>
    ''' Keeps Model_Txt, Version_Txt and CheckSum_Txt as four hex digits of the low 16 bits: adding
    ''' &amp;H10000 forces five digits, so CustModel &amp;H2A becomes "1002A" and Right gives
    ''' "002A". Run3 compares these strings with the chip's read-back.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6688F94SX()
        Model_Txt = Right(Hex(CustModel + &H10000&), 4)
        Version_Txt = Right(Hex(CustVersion + &H10000&), 4)
        CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000&), 4)
    End Sub

    ''' <summary>
    ''' Lays out the 32-byte text area at 48–79: spaces (32) first, then part name at 48, model at
    ''' 64–67, ':' at 68, version at 69–72, ':' at 73 and checksum at 74–77. An unlisted part string
    ''' leaves 48 onward as spaces unless PutProjectID_to_LCD writes there.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim ii As Integer
        For ii = 48 To 79
            BufferWholeBodyTx(ii) = 32
        Next
        Select Case SelectWhichPartNo2
            Case "DC6688F62SE/SER/SEE"
                Call StringToCharArray("DC6688F62SE", 48)
            Case "DC6688F94SE"
                Call StringToCharArray("DC6688F94SE", 48)
        End Select
        Call PutProjectID_to_LCD()
        ' Same four-hex-digit formatting as UPdateCustomerInfo_DC6688F94SX, so the shown values
        ' match the ones Run3 checks.
        Call StringToCharArray(Right(Hex(CustModel + &H10000&), 4), 64)
        BufferWholeBodyTx(68) = &H3A
        Call StringToCharArray(Right(Hex(CustVersion + &H10000&), 4), 69)
        BufferWholeBodyTx(73) = &H3A
        Call StringToCharArray(Right(Hex(CheckSum(1) + &H10000&), 4), 74)

    End Sub


    ''' <summary>
    ''' With the box checked, byte 99 is 0 and StrA is read as four two-character hex pairs into
    ''' 100–103, e.g. "A1B2C3D4" gives A1, B2, C3, D4; this assumes StrA has 8 characters.
    ''' Unchecked, all five bytes are 255.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ID_CKB As CheckBox)
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(99) = 0
            BufferWholeBodyTx(100) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(103) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(99) = 255
            BufferWholeBodyTx(100) = 255
            BufferWholeBodyTx(101) = 255
            BufferWholeBodyTx(102) = 255
            BufferWholeBodyTx(103) = 255
        End If
    End Sub


    ''' <summary>
    ''' With the box checked, byte 97 is 0 and the quantity is stored as four two-digit decimal
    ''' groups: CInt("1234") + 100000000 is "100001234", so bytes 132–135 get "00", "00", "12", "34"
    ''' through Hex2Bin. Up to eight digits fit.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, QTY_CKB As CheckBox)
        Dim ii As Long, CheckSumQty As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = 0
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))
            ' The checksum adds bytes 128–253 plus 10 and keeps the low 16 bits, high byte at 254
            ' and low byte at 255; e.g. a total of &H1FD stores 01 and FD.
            For ii = 128 To 253
                CheckSumQty = CheckSumQty + BufferWholeBodyTx(ii)
            Next
            CheckSumQty = CheckSumQty + 10
            Dim Temp_String As String = Right(Hex(CheckSumQty + &H10000&), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(Temp_String, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(Temp_String, 2))
            ' Copies the 128-byte block 128–255 to 256–383, so both copies match, checksum
            ' included.
            For ii = 128 To 255
                BufferWholeBodyTx(ii + 128) = BufferWholeBodyTx(ii)
            Next
        Else
            BufferWholeBodyTx(97) = 255
            BufferWholeBodyTx(132) = 255
            BufferWholeBodyTx(133) = 255
            BufferWholeBodyTx(134) = 255
            BufferWholeBodyTx(135) = 255
            BufferWholeBodyTx(254) = 255
            BufferWholeBodyTx(255) = 255
            ' The unchecked case also mirrors the block, so 256–383 repeats 128–255.
            For ii = 128 To 255
                BufferWholeBodyTx(ii + 128) = BufferWholeBodyTx(ii)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets the export version of the quantity block: byte 97 is 128, the quantity and checksum
    ''' bytes are 255, and the block is mirrored to 256–383 as in LoadProgQty.
    ''' </summary>
    Private Sub LoadProgQty2()
        Dim ii As Long
        BufferWholeBodyTx(97) = 128
        BufferWholeBodyTx(132) = 255
        BufferWholeBodyTx(133) = 255
        BufferWholeBodyTx(134) = 255
        BufferWholeBodyTx(135) = 255
        BufferWholeBodyTx(254) = 255
        BufferWholeBodyTx(255) = 255
        For ii = 128 To 255
            BufferWholeBodyTx(ii + 128) = BufferWholeBodyTx(ii)
        Next
    End Sub

    ''' <summary>
    ''' Timeout in tenths: at frequency 12, 0.34 + 7.6918 + 3.5 = 11.5318, giving Int(115.318) =
    ''' 115; at 24 it gives 76. A frequency of 0 divides by zero.
    ''' </summary>
    Private Function CalTimeout_DC6688F94SX(SelectWhichFrequency As Single) As Integer
        Dim Temp_Value1 As Single

        Temp_Value1 = 0.34 + 7.6918 * (12 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6688F94SX = Int(Temp_Value1 * 10)
    End Function
#End Region

    ''' <summary>
    ''' Reloads program, data and custom files in that order, skipping any whose name is empty.
    ''' Returns 0 on success or the first failure: 1 program check, 2 program load, 3 data check, 4
    ''' data load, 5 custom load. The customer-info strings are refreshed after each successful
    ''' load, so they always reflect the last file loaded.
    ''' </summary>
    Public Function ReloadFile2_DC6688F94SX() As Integer
        If SelectedFileNameProgram <> "" Then
            ' A file must pass CheckFile4 against ProgSize and the stored checksum before it is
            ' loaded again.
            If LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                    Call Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                Else
                    Return 2
                End If
                Call UPdateCustomerInfo_DC6688F94SX()
            End If
        End If
        If SelectedFileNameData <> "" Then
            If LoadCusInfo.CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            Else
                If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                    Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                Else
                    Return 4
                End If
                Call UPdateCustomerInfo_DC6688F94SX()
            End If
        End If
        If SelectedFileNameCustom <> "" Then
            ' Only a return value of 1 counts as failure here; other values continue.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 6) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            Else
                Call UPdateCustomerInfo_DC6688F94SX()
            End If
        End If
        Return 0
    End Function


End Module
