Module AutoDC6688F2SER
    Private Const ISP_SUCCESS As Integer = EC_OK

    Public Function RunT_DC6688F2SER(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer
        Dim Loop_i As Integer
        AutoResult = ISP_SUCCESS

        ' A nonzero reload code (5 to 9) is returned before any board is used.
        Loop_i = ReloadFile2_DC6688F2SER()
        If Loop_i <> 0 Then Return Loop_i

        'Download offline data process.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            'EDP
            Call Run3_DC6688F2SER(Auto_RTB, PLK_CKB, DLK_CKB)

        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            'SLP
            Call Run2_DC6688F2SER(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If

        Return AutoResult
    End Function
    Public Sub Run2_DC6688F2SER(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel)
        Dim RetryConter As Integer

        AutolCurPos = 0
        Err_ShowEn = True

        If CBool(GenTmp) = False Then
            Err_ShowEn = False
            'Retry 3 times.
            RetryConter = 3
            ' At most three attempts. Display_Retry gets the attempt index 0, 1, then 2.
            Do
                'Write Loop line counter. '1.4 add, 1.5b modify.
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - RetryConter)

                'Step 4 is to read ID value.
                AutolCurPos = Run2_DC6688F2SER_P4(AutolCurPos, RTB)
                'Step 4 ended.

                If AutoResult = 0 Then
                    ' Each attempt clears the buffer, and P1 rebuilds it. write.tmp is saved
                    ' before OwTmpF runs. A False from OwTmpF leaves the whole sub with no further
                    ' attempts.
                    Call ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

                    'Load ID, Qty into command. and load Program voltage,Osc adj.
                    If Run2_DC6688F2SER_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                        'write command file temp write.tmp.
                        Call SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

                        'Step 2 is to erase, program, verify program data.
                        If OwTmpF() = False Then Exit Sub
                        Call Run2_DC6688F2SER_P2(AutolCurPos, RTB)
                        'Step 2 ended.

                        'Step 3 is to Program ID, Qty value.
                        If AutoResult = 0 And ProgIC = True Then
                            ' Step 3 runs only when step 2 left AutoResult at 0 and ProgIC is set.
                            Call Run2_DC6688F2SER_P3(AutolCurPos, RTB, item)
                        End If
                        'Step 3 ended.
                    End If
                End If

                ' RetryConter And (AutoResult <> 0) mixes Integer and Boolean. True acts as -1, so
                ' the loop repeats while attempts remain and the last attempt failed. Err_ShowEn
                ' is turned on before the final attempt only, and the 3000 ms pause is skipped
                ' after the last attempt.
                RetryConter = RetryConter - 1
                If RetryConter = 1 Then Err_ShowEn = True
                If RetryConter <> 0 Then Threading.Thread.Sleep(3000)
            Loop While RetryConter And (AutoResult <> 0)
        Else    'Generate Temp file Process.
            'SLP
            ProgUserID = 255
            ' No ID is read from the chip on this path. ProgUserID is fixed at 255 before P1
            ' copies it into byte 31.
            Call ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2SER_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                'write command file temp write.tmp.
                Call SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub    'Update 1028.
    Private Function Run2_DC6688F2SER_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox) As Boolean
        'Step 1 is to download ID value.
        On Error GoTo Error_Handler2    'Some error will ocurred if user modifiy setting file.
        Dim iVarType As Long, iTotalBytes As Long, rLayoutvol As Long

        'Step 1. Check device voltage selection.
        'if error occurs, exit to next step.
        If CheckVoltageTextBox(VOLT_TB) = 1 Then Run2_DC6688F2SER_P1 = False : AutoResult = 1 : Exit Function

        'Step 2. Configure PLK, DLK mode.
        BufferWholeBodyTx(40) = CByte(&H33)
        ' Byte 40 starts at 0x33. Checking PLK keeps only 0x03, checking DLK keeps only 0x30, and
        ' checking both gives 0x00.
        If PLK_CKB.CheckState = CheckState.Checked Then BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And CByte(&H3)
        If DLK_CKB.CheckState = CheckState.Checked Then BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And CByte(&H30)

        'Step 3. Configure Device Carrier Board Size.
        BufferWholeBodyTx(8) = &H1C
        ' The selection sets how many of the ten bytes 16-25 become 0x00; the rest become 0xFF.
        ' Selecting 4 zeroes 16-19 and fills 20-25 with 0xFF.
        iVarType = DEV_CBB.SelectedItem
        For iTotalBytes = 0 To iVarType - 1
            BufferWholeBodyTx(16 + iTotalBytes) = &H0
        Next
        ' iTotalBytes continues from where the first loop stopped, which is iVarType.
        For iTotalBytes = iTotalBytes To &H9
            BufferWholeBodyTx(16 + iTotalBytes) = &HFF
        Next

        'Step 4. Configure Clock Section.
        LoadClockSelectionToWholwBodyTx()

        'Step 5. Configure Prog Voltage, Fre, Glich filter, device name etc..
        'Customer info load here.
        StoreCustomerInfoB_SL_V2_0()

        'Below Section is loading Lcd display data wholwBodyTx
        '1.33 modify the OwTmpF will open LCD file without purpose.
        LoadLCDisplayToWholwBodyTx()

        'Below Section is loading programming Voltage and Fre, glich filter to wholwBodyTx.
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)
        rLayoutvol = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)

        ' Adding 65536 makes Hex$ return five digits for values 0 to 65535. Byte 88 gets the high
        ' byte and byte 89 the low byte: 0x1234 gives "11234", so 0x12 and 0x34.
        BufferWholeBodyTx(88) = CByte(Hex2Bin((Mid$(Hex$(Int(rLayoutvol) + 65536&), 2, 2))))
        BufferWholeBodyTx(89) = CByte(Hex2Bin(Right$(Hex$(Int(rLayoutvol) + 65536&), 2)))

        'Input ProgQty.
        If (frm_login.Account = "develop") Or (frm_login.Account = "factorymgr") Or (frm_login.Account = "linetech01") Then LoadProgQty((QTY_TB.Text), QTY_CKB)

        'check ID belong develop account, factorymgr account, customer cannot set.
        If (frm_login.Account = "develop") Or (frm_login.Account = "factorymgr") Then Call LoadCheckID((MSK_TB.Text), ID_CKB)

        '1.47 add save the ProgUserID to buffer31.
        BufferWholeBodyTx(31) = ProgUserID

        ' Byte 85 is 0xFF with the buzzer box checked and 0x55 otherwise.
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = CByte(&HFF)
        Else
            BufferWholeBodyTx(85) = CByte(&H55)
        End If

        'Step 8. Configure PROG Pin Failed.
        Call PROG_PinLocation()

        'Step 9. Configure Signature.
        Call PutSignature()

        'Step 10. Configure ProjectID.
        Call PutProjectID()

        Run2_DC6688F2SER_P1 = True

        Exit Function
' Any runtime error in P1, including one raised by the calls above, ends here with result 27 and
' False.
Error_Handler2:
        AutoResult = 27
        Run2_DC6688F2SER_P1 = False
    End Function
    Private Function Run2_DC6688F2SER_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        '1116 add error handler
        On Error GoTo Error_Handler
        Dim StrA As String
        Dim lFileLength As Long
        Dim WriteBuffer() As Byte
        Dim i As Integer
        Dim result As Integer
        Dim status As Integer

        'Begin to write into chip.
        '1.F add.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", _
        "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, _
        RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then
            Exit Function
        End If
        StrA = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        'Store command.tmp befor OwTmpF took command.tmp into CommandBufferLock.
        CommandCalBufferLock_w(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        'rewrite command.tmp to disable flash data erase function.
        CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' FileLen takes a relative path, so write.tmp is resolved against the current directory.
        lFileLength = FileLen("write.tmp")

        '1.42 modify from (hrd_settings_usb_2 to hardware_settings_usb_02).
        '1.42 move from above of saveFile command.
        result = OpenDevice(B_Description, B_Serial, 2)
        ' Result codes: 3 when the board does not open, 2 when a command fails, 1 when
        ' verification fails.
        If result = ISP_SUCCESS Then
            result = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If result <> ISP_SUCCESS Then
                CloseDevice()
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(result, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)

        CloseDevice()

        WriteBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileLength, "read.tmp", "")
        ' The element at index lFileLength, just past the file data, must be 0. Any other value
        ' fails with result 1 before verification.
        i = lFileLength
        If WriteBuffer(i) <> 0 Then
            AutoResult = 1
            Exit Function
        End If

        ' "/" is floating-point division, so a 1024-byte file passes 64. The compared range is
        ' bytes 0 to lFileLength - 1.
        status = DC_Verify(lFileLength / 16, "write.tmp", "read.tmp", 0, lFileLength - 1, 1)

        StrA = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        If status = ISP_SUCCESS Then
            StrA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Blue)
        Else
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
        End If

        If status <> ISP_SUCCESS Then
            AutoResult = 1
            Exit Function
        Else
            ' The log entry is written only when verification passed and no earlier step set
            ' AutoResult.
            If AutoResult = 0 Then
                Call Add_LogFile()
            End If    '1.34 modify. () after call func.
        End If

        RTB.Refresh()
        Application.DoEvents()
        Run2_DC6688F2SER_P2 = lCurPos
        Exit Function
' Runtime errors end step 2 with result 28 and a return value of 0.
Error_Handler:
        AutoResult = 28
        Exit Function
    End Function
    Private Function Run2_DC6688F2SER_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        '1116 add error handler
        On Error GoTo Error_Handler
        Dim StrA As String
        Dim iTimeout As Integer
        Dim result As Integer, status As Integer
        Dim bOpened As Boolean
        'Write PID data include, Device PID, Qty .....
        'Burn cmd = &H02.
        StrA = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        'Store command.tmp befor OwTmpF took command.tmp into CommandBuffer.
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        'rewrite command.tmp to Enable flash data erase function.
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' A frequency of 0 makes CalTimeout_DC6688F2SER divide to infinity, and CInt then raises.
        ' The handler below sets result 29.
        iTimeout = CalTimeout_DC6688F2SER(SelectWhichFrequency)
        status = OpenDevice(B_Description, B_Serial, 11)
        '1.42 modify from (hrd_settings_usb_2 to hardware_settings_usb_02).
        '1.42 added utilize nodule to control hrd_settings_usb_02 in 1M from xilinx.
        If status = ISP_SUCCESS Then
            bOpened = True
            result = hardware_settings_usb_02(item, "", iTimeout, 0, "write.tmp", "read.tmp", 0)
            '1.52 read value from file no other use, need magic to active power board.
            If result <> ISP_SUCCESS Then
                ' Only the failure branch resets the board before reporting.
                ResetXilinx(20, 1300)
                CloseDevice()
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
            StrA = "Done !!" & vbCrLf & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Blue)
            StrA = "Result checks LED on board."
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
            RTB.Refresh()
        Else
            ShowErrA(status, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        CloseDevice()
        bOpened = False

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Run2_DC6688F2SER_P3 = lCurPos
        Exit Function
' Runtime errors end step 3 with result 29 and a return value of 0.
Error_Handler:
        If bOpened Then CloseDevice()
        AutoResult = 29
        Exit Function
    End Function
    Private Function Run2_DC6688F2SER_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim DevID(1) As Byte

        'Read AT29LV128, one-byte data.
        Call Read_AT29LV_128byte(lCurPos, RTB, DevID)

        ' ProgUserID changes only when the read succeeded. Otherwise it keeps its previous value,
        ' which P1 then copies into byte 31.
        If AutoResult = ISP_SUCCESS Then
            '1.47 remove new check user id cod and replace to below.
            ProgUserID = DevID(31)
        End If
        Run2_DC6688F2SER_P4 = lCurPos
    End Function
    Public Sub Run3_DC6688F2SER(ByRef RTB As RichTextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox)
        Dim result As Integer, hresult As Integer
        Dim StrA As String
        Dim WriteBuffer() As Byte
        Dim WriteFileLen As Long, i As Long
        Dim YYYY As Integer, HHHH As Integer
        Dim PLK As Byte, DLK As Byte, KK As Integer
        Dim lCurPos As Long

        StrA = ""
        RTB.Text = StrA

        'Initialize lock mode
        PLK = &HFF

        'Begin to write into chip.
        lCurPos = 0
        StrA = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        RTB.Refresh()

        'Create the command.tmp file.
        CommandCalBufferLock(1)
        ' Commands 1 and then 5 each open and close the board. read.tmp is examined only after
        ' command 5.
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        WriteFileLen = FileLen("write.tmp")    'Added.

        '1.42 added utilize nodule to control hrd_settings_usb_02 in 1M from xilinx.
        hresult = OpenDevice_EDP(B_Description, B_Serial, 94)
        If hresult = ISP_SUCCESS Then
            '3 get me, 0 use ce2, 1 use ce3.
            '0 represent don't ce.
            '1 represent without erase.
            result = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            '2 represent 0.01 sec
            '0 use ce2, 1 use ce3
            If result <> ISP_SUCCESS Then
                CloseDevice()
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(hresult, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()

        hresult = OpenDevice_EDP(B_Description, B_Serial, 94)
        If hresult = ISP_SUCCESS Then
            '3 get me, 0 use ce2, 1 use ce3.
            '0 represent don't ce.
            '1 represent without erase.
            result = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            '2 represent 0.01 sec
            '0 use ce2, 1 use ce3
            If result <> ISP_SUCCESS Then
                CloseDevice()
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(hresult, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()
        Threading.Thread.Sleep(10)

        WriteBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, WriteFileLen, "read.tmp", "")
        ' Same rule as in step 2: the element just past the data must be 0.
        i = WriteFileLen
        If WriteBuffer(i) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        ' Checksums come from the read-back buffer. In read.tmp the data area comes first, from 0
        ' to CalBufferSize(DataSize, 2) - 1. The program area follows, up to
        ' CalBufferSize(ProgSize + DataSize, 2) - 1.
        Call CalculateCheckSumByDevice(2, WriteBuffer)

        'Verify program memory
        YYYY = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), CalBufferSize(ProgSize + DataSize, 2) - 1, 1)
        'Verify data memory
        'Program Flash start address(HEX) is 0x00000000 , Program memory size is 0x00000C00 (HEX)
        'Data Flash start address(HEX) is 0x00000C00 , Data memory size is 0x00000400(HEX)
        HHHH = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)
        ' Both verify results are shown, and a failure only sets result 1. The lock and
        ' customer-info steps still run afterwards.
        StrA = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        If YYYY = ISP_SUCCESS Then
            StrA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Blue)
        Else
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            AutoResult = 1
        End If

        StrA = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        If HHHH = ISP_SUCCESS Then
            StrA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Blue)
        Else
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            AutoResult = 1
        End If

        'Display Program, Data Flash check sum
        StrA = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right$(Hex$(CheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right$(Hex$(CheckSum(4)), 4)
        ' Only the last four hex digits of each checksum are shown.
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            StrA = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
            RTB.Refresh()
            '3 get me, 0 use ce2, 1 use ce3.
            '0 represent don't ce.
            '1 represent without erase.
            hresult = OpenDevice_EDP(B_Description, B_Serial, 94)
            If hresult = ISP_SUCCESS Then
                CommandCalBufferLock(4)    ' hardware lock by ICP. '1.48
                ' The lock byte starts at 0xFF. Checking PLK clears the high nibble (0x0F),
                ' checking DLK clears the low nibble (0xF0), and checking both gives 0x00.
                BufferLock(2) = PLK
                If PLK_CKB.CheckState = CheckState.Checked Then BufferLock(2) = BufferLock(2) And CByte(&HF)
                If DLK_CKB.CheckState = CheckState.Checked Then BufferLock(2) = BufferLock(2) And CByte(&HF0)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                result = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ' Command 4 writes the lock byte. Command 3 reads back into read.tmp, and only
                ' command 3's status is tested below.
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                result = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If result <> ISP_SUCCESS Then
                    CloseDevice()
                    StrA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(hresult, MSG_ISPBoard, True)
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            CloseDevice()
            Threading.Thread.Sleep(10)
            WriteBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            i = 1024
            ' The element just past the 1024 read-back bytes must be 0.
            If WriteBuffer(i) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If
            ' The read-back holds PLK in the low nibble and DLK in the high nibble of byte 4. For
            ' example, 0xF0 gives PLK 0 and DLK 15. Success needs every checked lock to read
            ' back as 0.
            PLK = WriteBuffer(4) And CByte(&HF)
            DLK = WriteBuffer(4) \ 16

            If (PLK_CKB.CheckState <> CheckState.Checked Or PLK = 0) And (DLK_CKB.CheckState <> CheckState.Checked Or DLK = 0) Then
                StrA = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Blue)
            Else
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        StrA = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Black)
        RTB.Refresh()
        '3 get me, 0 use ce2, 1 use ce3.
        '0 represent don't ce.
        '1 represent without erase.
        '1.35f.01, 1.42 added utilize nodule to control hrd_settings_usb_02 in 1M from xilinx.
        hresult = OpenDevice_EDP(B_Description, B_Serial, 94)
        If hresult = ISP_SUCCESS Then
            '1.35 modify for DC6688F2Q.
            CommandCalBufferLock(6)    'command 6 address 0x0006, virtual file correct. '1.35d
            StoreCustomerInfo_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            result = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            result = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If result <> ISP_SUCCESS Then
                CloseDevice()
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(hresult, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        Threading.Thread.Sleep(10)
        CloseDevice()

        '1030 update
        WriteBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        i = 1024
        If WriteBuffer(i) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' Bytes 8-13 hold model, version and checksum low byte first. The texts are four hex
        ' digits, high byte first, so a Model_Txt of "12AB" must read back as 0xAB in byte 8 and
        ' 0x12 in byte 9.
        If CLng(WriteBuffer(8)) = Hex2Bin(Right$(Model_Txt, 2)) And CLng(WriteBuffer(9)) = Hex2Bin(Left$(Model_Txt, 2)) And _
            CLng(WriteBuffer(10)) = Hex2Bin(Right$(Version_Txt, 2)) And CLng(WriteBuffer(11)) = Hex2Bin(Left$(Version_Txt, 2)) And _
            CLng(WriteBuffer(12)) = Hex2Bin(Right$(CheckSum_Txt, 2)) And CLng(WriteBuffer(13)) = Hex2Bin(Left$(CheckSum_Txt, 2)) Then
            KK = 0
        Else
            KK = 1
        End If
        If KK = 0 Then
            StrA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Blue)
        Else
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    Public Sub OutFile_DC6688F2SER(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim i As Long
        i = 0

        'Verify file cehck sum
        If ReloadFile2_DC6688F2SER() <> 0 Then Exit Sub

        Call ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
        If Not Run2_DC6688F2SER_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then Exit Sub
        ' LoadProgQty2 runs after P1, so the exported image always has byte 97 = 0x80 and blank
        ' quantity bytes, whatever the quantity box or account.
        Call LoadProgQty2()

        Call SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

        '1.25 add  . '1.42 modify.
        On Error GoTo Error_Handler

        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        '1024 update
        If Save_DB.ShowDialog() = DialogResult.OK AndAlso Save_DB.FileName <> "" Then
            ' write2.tmp is taken from the application folder, so this relies on
            ' ProgramDirectoryPath naming that folder. The file is renamed there, copied to the
            ' chosen folder, then the local copy is deleted.
            Rename(My.Application.Info.DirectoryPath & "\write2.tmp", My.Application.Info.DirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))

            FileCopy_Renamed(My.Application.Info.DirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))

            Call DeleteFile(My.Application.Info.DirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            Call DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub

' Errors after the On Error line end the sub here with a message.
Error_Handler:
        DisplayErrMessage(ShowMsgMode, "Output File Fail! " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub
    Public Sub UPdateCustomerInfo_DC6688F2SER()
        'Update cust info.
        Model_Txt = Right$(Hex$(CustModel + 65536&), 4)
        ' Adding 65536 and keeping four digits zero-pads the value: 0x3F becomes "003F".
        Version_Txt = Right$(Hex$(CustVersion + 65536&), 4)
        CheckSum_Txt = Right$(Hex$(CheckSum(1) + 65536&), 4)
    End Sub
    Private Sub LoadLCDisplayToWholwBodyTx()
        'Initialize to blank value
        Dim StrA As String
        Dim iOffset As Integer
        ' Bytes 48-79 form a 32-character display area, filled with spaces first. The name starts
        ' at 48. Model hex is at 64-67, ":" at 68, version at 69-72, ":" at 73 and checksum at
        ' 74-77.
        For iOffset = 48 To 79
            BufferWholeBodyTx(iOffset) = &H20
        Next iOffset

        StrA = "DC6688F2SER"
        Call StringToCharArray(StrA, 48)
        'Model code's using showID data buffer 5F-6A

        Call PutProjectID_to_LCD()

        '1.5c remove extra parameter.
        'CODE=6688 (Single starts at 46H)
        'CODE=6688000C (Single starts at 46H)
        StrA = Right$(Hex$(CustModel + 65536&), 4)
        Call StringToCharArray(StrA, 64)    '4C Cover text SC31xxxx VER:1104.1111

        'SC31xxxx VER:1104.1111
        'VER:1104.1111
        'Dot 1111 = CheckSum
        'Dot 1104 = Version
        BufferWholeBodyTx(68) = &H3A

        StrA = Right$(Hex$(CustVersion + 65536&), 4)
        Call StringToCharArray(StrA, 69)

        BufferWholeBodyTx(73) = &H3A

        StrA = Right$(Hex$(CheckSum(1) + 65536&), 4)
        Call StringToCharArray(StrA, 74)
    End Sub
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox)
        'Check Sum Type:Bit
        'Check Sum Start Address:0x0060
        'Check Sum End Address:0x0063

        'Update 1225, Enable ID control.
        '//***D1->4, D2->1.
        If ID_CKB.CheckState = CheckState.Checked Then
            'MCS
            BufferWholeBodyTx(99) = &H0    'IDKCKB - CKB = 0, IDK coverage.

            'ICP
            BufferWholeBodyTx(100) = Hex2Bin(Left$(StrA, 2))
            ' The MSK text is read as four hex pairs: "A1B2C3D4" gives 0xA1, 0xB2, 0xC3, 0xD4 in
            ' bytes 100-103. The pairs assume eight characters, and the last byte always takes the
            ' final two.
            BufferWholeBodyTx(101) = Hex2Bin(Mid$(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid$(StrA, 5, 2))
            BufferWholeBodyTx(103) = Hex2Bin(Right$(StrA, 2))
        Else
            'MCS
            BufferWholeBodyTx(99) = &HFF    'IDKCKB - CKB = 1, original burn in IDKey coverage.

            'ICP
            BufferWholeBodyTx(100) = &HFF
            BufferWholeBodyTx(101) = &HFF
            BufferWholeBodyTx(102) = &HFF
            BufferWholeBodyTx(103) = &HFF
        End If
    End Sub
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox)
        Dim lOffset As Long, lCheckSum As Long, lHigh As String
        If QTY_CKB.CheckState = CheckState.Checked Then
            'MCS
            BufferWholeBodyTx(97) = &H0    'QtyCKB - CKB = 0, Qty coverage.

            'ICP

            'stage 1:Lead qty data.
            'with support 4-byte,
            BufferWholeBodyTx(132) = Hex2Bin(Mid$(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid$(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid$(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid$(CInt(StrA) + 100000000, 8, 2))

            'stage 2: Lead checksum of qty data.
            'Sum are take from buffer(128-253) with lOffset.
            For lOffset = 128 To 253
                ' The sum covers bytes 128-253, which include the quantity bytes, so those must be
                ' written before this loop. lCheckSum starts at 0 on each call. 126 bytes of at
                ' most 255, plus 0x0A, is at most 32140, so four hex digits always hold the full
                ' sum. A sum of 0x1F3 becomes 0x1FD, giving 0x01 in byte 254 and 0xFD in byte 255.
                lCheckSum = lCheckSum + (BufferWholeBodyTx(lOffset))
            Next lOffset

            '1.41 modify for 2byte, lCheckSum + &HA
            lCheckSum = lCheckSum + &HA    '2byte, "A" represent 2 byte CheckSum.

            'The real 255+1=0x00 mean 2byte, not 4 byte.
            'With offset, lCheckSum take 255 and 256, etc.
            'Buffer253, 254 take two final digital of check sum.
            lHigh = Right$(Hex$(lCheckSum + 65536&), 4)

            '1.41 modify for 2 byte only loop once.
            BufferWholeBodyTx(254) = Hex2Bin(Left(lHigh, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(lHigh, 2))

            'stage 3: Double data from 128-256.
            For lOffset = 128 To 255
                ' Bytes 128-255, checksum included, are copied to 256-383. Any change to that
                ' block must happen before this copy.
                BufferWholeBodyTx(lOffset + 128) = BufferWholeBodyTx(lOffset)
            Next
        Else
            'MCS
            BufferWholeBodyTx(97) = &HFF    'QtyCKB - CKB = 1, original burn in Qty coverage.

            'ICP
            BufferWholeBodyTx(132) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(135) = &HFF
            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF

            For lOffset = 128 To 255
                BufferWholeBodyTx(lOffset + 128) = BufferWholeBodyTx(lOffset)
            Next
            '1.59 remove extra sum.
        End If
    End Sub
    Private Sub LoadProgQty2()
        Dim lOffset As Long
        ' Called only from OutFile_DC6688F2SER. The quantity and checksum bytes stay 0xFF in both
        ' 128-byte halves.
        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF
        For lOffset = 128 To 255
            BufferWholeBodyTx(lOffset + 128) = BufferWholeBodyTx(lOffset)
        Next
    End Sub
    Private Function CalTimeout_DC6688F2SER(ByVal SelectWhichFrequency As Single) As Integer
        ''6688
        'Over program (touches)
        Dim tvalue As Single
        ' A frequency of 4 gives 0.35 + 0.727 + 3.5 = 4.577, returned as 45. A frequency of 8
        ' gives 4.2135, returned as 42. For positive frequencies the result never drops below 38.
        tvalue = (0.35 + 0.7270000000000001 * (4 / SelectWhichFrequency) + 3.5)
        CalTimeout_DC6688F2SER = CInt(Int(tvalue * 10))
    End Function
    Public Function ReloadFile2_DC6688F2SER() As Integer
        ' Empty file names are skipped. The codes are 5 for program check, 6 for program load, 7
        ' for data check, 8 for data load and 9 for the custom file. Customer-info text is
        ' refreshed after each successful reload.
        If SelectedFileNameProgram <> "" Then
            If LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> ISP_SUCCESS Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                    Call Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                Else
                    Return 6
                End If
                Call UPdateCustomerInfo_DC6688F2SER()
            End If
        End If
        If SelectedFileNameData <> "" Then
            If LoadCusInfo.CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> ISP_SUCCESS Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 7
            Else
                If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                    Call Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                Else
                    Return 8
                End If
                Call UPdateCustomerInfo_DC6688F2SER()
            End If
        End If
        If SelectedFileNameCustom <> "" Then
            ' Only a return of 1 counts as a custom-file failure.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 8) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 9
            Else
                Call UPdateCustomerInfo_DC6688F2SER()
            End If
        End If

        Return ISP_SUCCESS
    End Function
End Module
