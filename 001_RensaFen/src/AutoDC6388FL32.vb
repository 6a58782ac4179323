''' <summary>
''' Reloads the selected program, data and custom files, then programs and verifies a DC6388FL32
''' part through one of two kinds of ISP board, or writes the same settings image to a .bin file.
''' RunT_DC6388FL32 picks Run3 for the EDP board or Run2 for the listed SLP boards, using the
''' MSG_ISPBoard text. Run2 fills the shared BufferWholeBodyTx through P1 and saves it as write.tmp.
''' Unless GenTmp is set, it first reads the board's user ID (P4), then writes the image (P2) and
''' optionally programs the IC (P3). Run3 programs, verifies, optionally locks and checks the
''' customer info. Steps pass data through write.tmp, read.tmp, command.tmp and command2.tmp, and
''' report through the module-wide AutoResult, which later steps check before they run.
''' </summary>
Module AutoDC6388FL32
    ''' <summary>
    ''' Returns the nonzero code from ReloadFile2_DC6388FL32 (1 to 5) when a reload fails, otherwise
    ''' the AutoResult left by the run; a board text matching neither branch runs nothing and
    ''' returns 0.
    ''' </summary>
    Public Function RunT_DC6388FL32(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer
        ' Cleared before each run so a failure code left by an earlier run is not returned for
        ' this one.
        AutoResult = 0
        RunT_DC6388FL32 = ReloadFile2_DC6388FL32()
        If RunT_DC6388FL32 <> 0 Then Exit Function
        ' The match is on the exact board text, so any other revision string falls through both
        ' branches.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6388FL32(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6388FL32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If
        RunT_DC6388FL32 = AutoResult
    End Function
    ''' <summary>
    ''' With GenTmp False, this reads the board, builds and saves write.tmp, writes the image and,
    ''' if ProgIC is set, programs the IC. With GenTmp True, it only builds and saves write.tmp.
    ''' AutolCurPos carries the RichTextBox insert position from step to step.
    ''' </summary>
    Public Sub Run2_DC6388FL32(ByRef RTB As RichTextBox, ByVal TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short)

        AutolCurPos = 0
        Err_ShowEn = True
        If GenTmp = False Then

            ' P4 must run before the buffer is built, because it sets ProgUserID, which P1 copies
            ' into byte 31.
            AutolCurPos = Run2_DC6388FL32_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then Exit Sub
            ' The buffer is reset before P1 so each field P1 leaves alone keeps the reset value
            ' rather than data from an earlier run.
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6388FL32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                ' If OwTmpF returns False, the run stops here and AutoResult keeps its current
                ' value.
                If OwTmpF() = False Then Exit Sub
                AutolCurPos = Run2_DC6388FL32_P2(AutolCurPos, RTB)
                ' IC programming runs only when the image step left AutoResult at 0 and the caller
                ' asked for it.
                If AutoResult = 0 And ProgIC = True Then AutolCurPos = Run2_DC6388FL32_P3(AutolCurPos, RTB, item)
            End If
        Else
            ' No board is read in this branch, so byte 31 of the generated file is written as 255.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6388FL32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fills BufferWholeBodyTx from the form controls and the module-wide selections. It returns
    ''' False, with AutoResult 1, only when the voltage check rejects the text box; otherwise it
    ''' returns True.
    ''' </summary>
    Private Function Run2_DC6388FL32_P1(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox) As Boolean

        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6388FL32_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ' Byte 40 is 51 unless the lock box is checked, in which case it is 0.
        BufferWholeBodyTx(40) = 51
        If PLK_CKB.CheckState = CheckState.Checked Then BufferWholeBodyTx(40) = 0

        BufferWholeBodyTx(8) = 25

        Dim j As Long
        Dim i As Long
        ' SelectedItem is converted to a number, and the first i bytes from offset 16 become 0.
        ' For example, 3 sets bytes 16 to 18 to 0, and the next loop sets 19 to 25 to 255.
        i = DEV_CBB.SelectedItem
        For j = 0 To i - 1
            BufferWholeBodyTx(16 + j) = 0
        Next j
        ' The loop continues from where the first loop stopped. If i is 10 or more it does
        ' nothing, and the first loop has already written up to offset 16 + i - 1.
        For j = j To 10 - 1
            BufferWholeBodyTx(16 + j) = 255
        Next j

        LoadClockSelectionToWholwBodyTx()

        Call CustomInfo_.StoreCustomerInfoB_SL_V2_0()

        Call LoadLCDisplayToWholwBodyTx()

        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

        j = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)

        ' Adding 65536 makes Hex give at least five digits, so Mid picks the high byte and Right
        ' the low byte. For example, 12000 is 0x2EE0, so Hex gives "12EE0", byte 88 gets "2E" and
        ' byte 89 gets "E0". Values of 65536 or more shift the digits.
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(j) + 65536), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(j) + 65536), 2))

        ' Quantity and ID fields are written only for these two accounts; for others, bytes 97, 99
        ' to 103 and 128 to 383 keep the values set before P1.
        If frm_login.Account = "develop" Or frm_login.Account = "factoryuser" Then LoadProgQty((QTY_TB.Text), QTY_CKB)
        If frm_login.Account = "develop" Or frm_login.Account = "factoryuser" Then LoadCheckID((MSK_TB.Text), ID_CKB)

        ' ProgUserID is the value P4 read from the board, or 255 in the GenTmp branch of Run2.
        BufferWholeBodyTx(31) = ProgUserID

        ' A checked buzzer box writes 255, and an unchecked one writes 85.
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = 255
        Else
            BufferWholeBodyTx(85) = 85
        End If

        PROG_PinLocation()

        BufferWholeBodyTx(84) = 213
        BufferWholeBodyTx(86) = 20

        PutSignature()
        PutProjectID()

        Run2_DC6388FL32_P1 = True

    End Function
    ''' <summary>
    ''' Writes the image file through the board and then checks it. It first runs DN_mcs_A with the
    ''' two setting files, writes the lock command files, sends the write, resets and closes the
    ''' device, and compares read.tmp against write.tmp. Each failure sets AutoResult (3 for open, 2
    ''' for command, 1 for read or compare) and returns early.
    ''' </summary>
    Private Function Run2_DC6388FL32_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long

        Dim RetVal As Integer
        Dim lCheckSum As Integer
        Dim Temp As Integer

        Dim Temp2 As String = ""

        RTB.Text = Temp2
        ' Any nonzero AutoResult left by DN_mcs_A stops the image step before the device is
        ' opened.
        Call DN_mcs_A("v00000880", "SettingFile\0x00000880\SL_0x00000880-ID.tmp", "SettingFile\0x00000880\SL_0x00000880-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then Exit Function

        Temp2 = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' Both command files are rebuilt from BufferLock for item 1; P3 rebuilds them for its own
        ' item.
        CommandCalBufferLock_w(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Dim lFileSize As Long
        ' The size is taken from write.tmp and later used both to read read.tmp and as the compare
        ' length.
        lFileSize = FileSystem.FileLen("write.tmp")


        Temp = OpenDevice(B_Description, B_Serial, 2)
        If Temp <> 0 Then
            ShowErrA(Temp, MSG_ISPBoard, True)
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        ' Only DC6388FL32A sends the command; for DC6388FL32, RetVal keeps its initial 0, so the
        ' flow carries on as if the write had succeeded.
        Select Case SelectWhichPartNo2
            Case "DC6388FL32A"
                RetVal = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            Case "DC6388FL32"

        End Select
        If RetVal <> 0 Then
            CloseDevice()
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            Exit Function
        End If


        ' The pause and the reset both run before the device is closed and read.tmp is read.
        System.Threading.Thread.Sleep(1300)

        ResetXilinx(20, 1300)


        CloseDevice()

        Dim rb() As Byte
        rb = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileSize, "read.tmp", "")
        ' The byte one past the data, at index lFileSize, is treated as the read status; any
        ' nonzero value ends the step with AutoResult 1.
        If rb(lFileSize) <> 0 Then
            AutoResult = 1
            Exit Function
        End If

        ' The whole file, offsets 0 to lFileSize - 1, is compared; only a 0 result counts as a
        ' match.
        lCheckSum = DC_Verify(lFileSize / 16, "write.tmp", "read.tmp", 0, lFileSize - 1, 1)
        Temp2 = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        If lCheckSum = 0 Then
            Temp2 = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Blue)
        Else
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
        End If
        If lCheckSum <> 0 Then
            AutoResult = 1
            Exit Function
        End If


        ' A log entry is added only when every check above passed.
        If AutoResult = 0 Then
            Call Add_LogFile()
        End If
        RTB.Refresh()

        Application.DoEvents()
        Run2_DC6388FL32_P2 = lCurPos
    End Function
    ''' <summary>
    ''' Programs the IC using command files built for item, with a timeout derived from the selected
    ''' frequency. Success is judged only by the hardware call's return value; no read-back is
    ''' compared.
    ''' </summary>
    Private Function Run2_DC6388FL32_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long

        Dim RetVal As Integer
        Dim Temp2 As String = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        Dim Timeout As Integer
        ' CalTimeout_DC6388FL32 turns the frequency into a whole number, 145 at 12.
        Timeout = CalTimeout_DC6388FL32(SelectWhichFrequency)

        Dim Temp As Integer
        Temp = OpenDevice(B_Description, B_Serial, 11)
        If Temp <> 0 Then
            ShowErrA(Temp, MSG_ISPBoard, True)

            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            RTB.Refresh()
            AutoResult = 3

            Exit Function
        End If

        ' Mode 11 is used to open the device here, where the image step uses mode 2.
        RetVal = hardware_settings_usb_02(item, "", Timeout, 0, "write.tmp", "read.tmp", 0)
        If RetVal <> 0 Then
            ' On failure the board is reset before the device is closed.
            ResetXilinx(20, 1300)
            CloseDevice()
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            Exit Function
        End If

        ' The operator is asked to confirm the result from the board LED, since this step reads
        ' nothing back.
        Temp2 = "Done !!" & vbCrLf & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Blue)
        Temp2 = "Result checks LED on board."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        RTB.Refresh()

        CloseDevice()

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        Application.DoEvents()
        Run2_DC6388FL32_P3 = lCurPos
    End Function
    ''' <summary>
    ''' Reads 128 bytes through Read_AT29LV_128byte and, only when that leaves AutoResult at 0,
    ''' takes byte 31 as ProgUserID.
    ''' </summary>
    Private Function Run2_DC6388FL32_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long

        Dim rb(1) As Byte
        Call Read_AT29LV_128byte(lCurPos, RTB, rb)
        If AutoResult = 0 Then ProgUserID = rb(31)

        Run2_DC6388FL32_P4 = lCurPos

    End Function
    ''' <summary>
    ''' EDP-board flow in a fixed order: program (op 1, mode 94), then read back (op 5, mode 37),
    ''' then verify the program and data areas, optionally lock, then verify the customer info. The
    ''' device is closed between steps. Open failures set AutoResult 3 and command failures 2; read
    ''' or compare failures set 1. A program or data mismatch sets 1 but lets the later steps still
    ''' run.
    ''' </summary>
    Public Sub Run3_DC6388FL32(ByRef RTB As RichTextBox, ByVal CKB As System.Windows.Forms.CheckBox)

        Dim lCheckSum1 As Integer
        Dim lCheckSum2 As Integer

        Dim i As Integer

        Dim Temp As Integer
        Dim Temp2 As String = ""

        RTB.Text = Temp2

        Dim lCurPos As Long
        Dim b0 As Byte
        Dim lFileSize As Long

        lCurPos = 0

        b0 = &HFF

        'b) Erasing / Programming

        Temp2 = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        RTB.Refresh()
        ' Only command.tmp is written on this path; the SLP flow also writes command2.tmp.
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        ' The size comes from write.tmp, which an earlier build must have saved.
        lFileSize = FileSystem.FileLen("write.tmp")

        Temp = OpenDevice_EDP(B_Description, B_Serial, 94)
        If Temp = 0 Then
            Temp = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Temp <> 0 Then
                CloseDevice()
                Temp2 = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(Temp, MSG_ISPBoard, True)
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()

        Temp = OpenDevice_EDP(B_Description, B_Serial, 37)
        If Temp = 0 Then
            ' Op 5 under mode 37 fills read.tmp, which all checks below use.
            Temp = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Temp <> 0 Then
                CloseDevice()
                Temp2 = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(Temp, MSG_ISPBoard, True)
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()

        System.Threading.Thread.Sleep(10)

        Dim rb() As Byte
        rb = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileSize, "read.tmp", "")
        ' The byte at index lFileSize is a read status; nonzero ends the run with AutoResult 1.
        If rb(lFileSize) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If


        ' This fills CheckSum(2) and CheckSum(4) from the read-back buffer, which are printed
        ' below.
        Call CalculateCheckSumByDevice(2, rb)

        ' The program area runs from 0 to CalBufferSize(ProgSize, 2) - 1.
        lCheckSum1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
        ' The data area starts where the program area ends and runs to LastBufferProgramIndex +
        ' LastBufferDataIndex - 1. It is always compared, but reported only for DC6388FL32A with a
        ' flash size below 31.5.
        lCheckSum2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1) 'data flash

        'b) Verify whole Program / Data Flash Memory
        'Verifying Program Flash Memory

        Temp2 = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        ' A mismatch is reported and recorded, but does not stop the flow.
        If lCheckSum1 = 0 Then
            Temp2 = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Blue)
        Else
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            AutoResult = 1
        End If

        Select Case SelectWhichPartNo2
            Case "DC6388FL32A"
                ' Single.Parse throws on text that is not a number, and a flash size of 31.5 or
                ' more skips the data report.
                If Single.Parse(SelectFlashSize) < 31.5 Then
                    'c) Verifying Data Flash Memory (if needed)
                    Temp2 = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
                    If lCheckSum2 = 0 Then
                        Temp2 = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Blue)
                    Else
                        Temp2 = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
                        AutoResult = 1
                    End If
                End If
            Case "DC6388FL32"

        End Select

        ' Adding 65536 before Hex and keeping four digits gives a zero-padded 16-bit value, so
        ' 0x1A prints as 001A.
        Temp2 = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2) + 65536), 4)
        Select Case SelectWhichPartNo2
            Case "DC6388FL32A"
                If Single.Parse(SelectFlashSize) < 31.5 Then
                    Temp2 = Temp2 & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4) + 65536), 4)
                End If
            Case "DC6388FL32"

        End Select

        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        ' Locking runs only when the box is checked. Op 4 sends the lock, and op 3 reads it back
        ' into read.tmp.
        If CKB.CheckState = CheckState.Checked Then
            Temp2 = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
            RTB.Refresh()
            Temp = OpenDevice_EDP(B_Description, B_Serial, 94)
            If Temp = 0 Then
                CommandCalBufferLock(4)
                ' Byte 2 of BufferLock is cleared before command.tmp is saved, so op 4 carries it.
                If CKB.CheckState = CheckState.Checked Then BufferLock(2) = 0
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Temp = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' Temp is reassigned here, so the status check below tests this read-back call.
                Temp = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                If Temp <> 0 Then
                    CloseDevice()
                    Temp2 = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(Temp, MSG_ISPBoard, True)
                Temp2 = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If


            CloseDevice()

            System.Threading.Thread.Sleep(10)

            Dim rb2() As Byte
            rb2 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            ' Only 1024 bytes are read, and index 1024 holds the read status.
            If rb2(1024) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            Dim rb3 As Byte
            rb3 = rb2(4)
            ' The lock passes only when byte 4 of the read-back is 0.
            If CKB.CheckState = CheckState.Checked And rb3 = 0 Then
                Temp2 = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Blue)
            Else
                Temp2 = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
                AutoResult = 1
            End If

            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If


        Temp2 = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Black)
        RTB.Refresh()

        '3. Verifying Customer Info

        Temp = OpenDevice_EDP(B_Description, B_Serial, 94)
        ' This last check writes the customer info (op 6), then reads it back (op 3) and compares
        ' it.
        If Temp = 0 Then
            CommandCalBufferLock(6)
            ' StoreCustomerInfo_ISP_bySPI runs after CommandCalBufferLock(6) and before the save,
            ' so command.tmp carries what it stores.
            Call StoreCustomerInfo_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Temp = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Temp = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            If Temp <> 0 Then
                CloseDevice()
                Temp2 = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(Temp, MSG_ISPBoard, True)
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        Threading.Thread.Sleep(10)

        CloseDevice()

        Dim rb4() As Byte
        rb4 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        If rb4(1024) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        ' Each value is compared low byte first. For example, Model_Txt "12AB" needs "AB" at byte
        ' 8 and "12" at byte 9. Version uses bytes 10 and 11, and checksum bytes 12 and 13, all
        ' set during reload by UPdateCustomerInfo_DC6388FL32.
        If rb4(8) = Hex2Bin(Right(Model_Txt, 2)) And rb4(9) = Hex2Bin(Left(Model_Txt, 2)) And rb4(10) = Hex2Bin(Right(Version_Txt, 2)) And rb4(11) = Hex2Bin(Left(Version_Txt, 2)) And rb4(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And rb4(13) = Hex2Bin(Left(CheckSum_Txt, 2)) Then
            i = 0
        Else
            i = 1
        End If

        If i = 0 Then
            Temp2 = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Blue)
        Else
            Temp2 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp2, Color.Red)
            AutoResult = 1
        End If

        RTB.SelectionStart = lCurPos
        RTB.Refresh()


    End Sub
    ''' <summary>
    ''' Builds the same image as Run2 without a board. It reloads the files, fills the buffer
    ''' through P1, marks the quantity fields through LoadProgQty2, saves write2.tmp, and moves it
    ''' to the name and folder picked in the dialog.
    ''' </summary>
    Public Sub OutFile_DC6388FL32(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal Save_DB As System.Windows.Forms.SaveFileDialog)

        Dim lCheckSum As Long = 0
        ' A reload failure or a rejected voltage ends the export before any file is written.
        If ReloadFile2_DC6388FL32() <> 0 Then Exit Sub
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

        ' A rejected voltage ends here and leaves write2.tmp unwritten.
        If Not Run2_DC6388FL32_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then Exit Sub
        ' This runs after P1, so it replaces any quantity bytes P1 wrote for the develop and
        ' factoryuser accounts.
        Call LoadProgQty2()
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

        ' Any error from here on jumps to L0, which reports the failure and removes the temporary
        ' file.
        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        ' No overwrite prompt is shown for an existing file.
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' Cancel blanks the name, which sends the flow to the branch that deletes the temporary
        ' file.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            Dim tString As String = My.Application.Info.DirectoryPath
            ' SaveFile wrote write2.tmp under ProgramDirectoryPath, but Rename looks under
            ' My.Application.Info.DirectoryPath, so both must name the same folder. The file is
            ' renamed in place, copied to the chosen folder, and the local copy is deleted.
            Rename(tString & "\write2.tmp", tString & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            FileManage.FileCopy_Renamed(tString & "\" & System.IO.Path.GetFileName(Save_DB.FileName), FileManage.GetFilepath(Save_DB.FileName))
            FileManage.DeleteFile(tString & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            FileManage.DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
L0:
        DisplayErrMessage(ShowMsgMode, "Output File Save Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
        FileManage.DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")


    End Sub
    ''' <summary>
    ''' Sets Model_Txt, Version_Txt and CheckSum_Txt as four-digit hex text, which Run3 compares
    ''' against the board's read-back. CheckSum_Txt changes only for DC6388FL32A with a flash size
    ''' below 31.5, equal to 31.5 or equal to 32; any other size leaves the earlier value.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6388FL32()

        Model_Txt = Right(Hex(CustModel + 65536), 4)
        Version_Txt = Right(Hex(CustVersion + 65536), 4)

        Select Case SelectWhichPartNo2
            Case "DC6388FL32A"
                If Single.Parse(SelectFlashSize) < 31.5 Then
                    ' The product 255*64*8*2 is 261120 (0x3FC00), and Right keeps the low 16 bits.
                    ' For example, CheckSum(1) 0x1234 with CheckSum(3) 0 gives 0x50E34, so the
                    ' text is "0E34".
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + 255 * 64 * 8 * 2 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    ' The same fixed term is added without CheckSum(3).
                    CheckSum_Txt = Right(Hex(CheckSum(1) + 255 * 64 * 8 * 2 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 32 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + 65536), 4)
                End If
            Case "DC6388FL32"

        End Select

    End Sub
    ''' <summary>
    ''' Writes the display text into bytes 0x30 to 0x4F. The layout is part name, project ID, model
    ''' at 0x40, ":" at 0x44, version at 0x45, ":" at 0x49 and checksum at 0x4A, each value as four
    ''' hex digits.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()

        'Line 1
        Dim i As Integer
        Select Case SelectWhichPartNo2
            Case "DC6388FL32A"

            Case "DC6388FL32"

        End Select

        ' Every display byte starts as a space (0x20), so unused positions show blank.
        For i = &H30 To &H4F
            BufferWholeBodyTx(i) = &H20
        Next
        Select Case SelectWhichPartNo2
            Case "DC6388FL32A"
                Call StringToCharArray("DC6388FL32", &H30)
            Case "DC6388FL32"

        End Select
        ' PutProjectID_to_LCD runs after the part name is written and before the model and version
        ' text.
        PutProjectID_to_LCD()

        Call StringToCharArray(Right(Hex(CustModel + 65536), 4), &H40)
        BufferWholeBodyTx(&H44) = &H3A
        Call StringToCharArray(Right(Hex(CustVersion + 65536), 4), &H45)
        BufferWholeBodyTx(&H49) = &H3A

        Select Case SelectWhichPartNo2
            Case "DC6388FL32A"
                If Single.Parse(SelectFlashSize) < 31.5 Then
                    ' The data part comes from Launch_Wizard.NowCheckSum(3), the value ReloadFile2
                    ' passes to CheckFile6, while UPdateCustomerInfo uses CheckSum(3).
                    Call StringToCharArray(Right(Hex(CheckSum(1) + Launch_Wizard.NowCheckSum(3) + 255 * 64 * 8 * 2 + 65536), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    Call StringToCharArray(Right(Hex(CheckSum(1) + 255 * 64 * 8 * 2 + 65536), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 32 Then
                    Call StringToCharArray(Right(Hex(CheckSum(1) + 65536), 4), &H4A)
                End If
            Case "DC6388FL32"

        End Select
    End Sub

    ''' <summary>
    ''' When checked, byte 99 is 0, and the 8-character text gives bytes 100 to 103 in pairs
    ''' ("A1B2C3D4" gives A1, B2, C3, D4). Shorter text makes the Mid and Right pairs overlap. When
    ''' unchecked, all five bytes are 255.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As System.Windows.Forms.CheckBox)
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
    ''' Writes the quantity and a 16-bit checksum into bytes 128 to 255, then copies that block to
    ''' bytes 256 to 383. Unchecked, the quantity and checksum bytes become 255 before the copy.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As System.Windows.Forms.CheckBox)
        Dim i As Long
        Dim CheckSum As Long
        Dim Temp As String

        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = 0
            ' Adding 100000000 gives a 9-digit string, so the four Mid pairs are decimal digit
            ' pairs. For example, 1234 gives "100001234", then "00", "00", "12" and "34". CInt
            ' throws on text that is not a number, and 100000000 or more shifts the digits.
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))
            ' The sum covers bytes 128 to 253, including the quantity just written. Then 10 is
            ' added, and only the low 16 bits are kept by Right, with the high byte at 254 and the
            ' low byte at 255.
            For i = 128 To 253
                CheckSum = CheckSum + BufferWholeBodyTx(i)
            Next i
            CheckSum = CheckSum + 10
            Temp = Right(Hex(CheckSum + 65536), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(Temp, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(Temp, 2))
            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next i
        Else
            BufferWholeBodyTx(97) = 255
            BufferWholeBodyTx(132) = 255
            BufferWholeBodyTx(133) = 255
            BufferWholeBodyTx(134) = 255
            BufferWholeBodyTx(135) = 255
            BufferWholeBodyTx(254) = 255
            BufferWholeBodyTx(255) = 255

            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next i
        End If
    End Sub

    ''' <summary>
    ''' This is the exported file's version of the quantity block: byte 97 is 0x80, the quantity and
    ''' checksum bytes are 255, and the mirror copy is kept.
    ''' </summary>
    Private Sub LoadProgQty2()
        Dim i As Long
        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = 255
        BufferWholeBodyTx(133) = 255
        BufferWholeBodyTx(134) = 255
        BufferWholeBodyTx(135) = 255
        BufferWholeBodyTx(254) = 255
        BufferWholeBodyTx(255) = 255
        For i = 128 To 255
            BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
        Next i
    End Sub
    ''' <summary>
    ''' The result is the timeout in tenths, truncated. For example, 12 gives 0.34 + 10.73 + 3.5 =
    ''' 14.57, so 145; 24 gives 9.205, so 92.
    ''' </summary>
    Private Function CalTimeout_DC6388FL32(ByVal SelectWhichFrequency As Single) As Integer
        Dim Timeout As Single
        Timeout = 0.34 + 10.73 * (12 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6388FL32 = Int(Timeout * 10)
    End Function
    ''' <summary>
    ''' Returns 0 when every selected file reloads or none is selected. Otherwise it stops at the
    ''' first failure: 1 or 2 for the program file (check or load), 3 or 4 for the data file, 5 for
    ''' the custom file. Each success refreshes the customer info text before the next file.
    ''' </summary>
    Function ReloadFile2_DC6388FL32() As Integer
        'This Function reload file that was loaded before
        If SelectedFileNameProgram <> "" Then
            ' CheckFile4 is given Launch_Wizard.NowCheckSum(1); a nonzero result shows an error
            ' and returns 1 before any load.
            If LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6388FL32 = 1
                Exit Function
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                    Call Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                Else
                    ReloadFile2_DC6388FL32 = 2
                    Exit Function
                End If
            End If

            Call UPdateCustomerInfo_DC6388FL32()
        End If

        If SelectedFileNameData <> "" Then
            If LoadCusInfo.CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6388FL32 = 3
                Exit Function
            Else
                If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                    Call Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                Else
                    ReloadFile2_DC6388FL32 = 4
                    Exit Function
                End If
            End If

            Call UPdateCustomerInfo_DC6388FL32()
        End If

        ' Only a return of 1 from LoadFileCustomSubProcedure counts as failure here.
        If SelectedFileNameCustom <> "" Then
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 6) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6388FL32 = 5
                Exit Function
            Else
                Call UPdateCustomerInfo_DC6388FL32()
            End If
        End If

    End Function

End Module
