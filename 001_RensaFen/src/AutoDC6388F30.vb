''' <summary>
''' Builds a settings image for the selected part, sends it with the program image to a USB
''' programming board, reads the results back and reports each step as colored text in a rich text
''' box, or saves the image to a file instead. RunT_DC6388F30 reloads the chosen program, data and
''' custom files, then picks one of two flows by the board name in MSG_ISPBoard. Run2 fills
''' BufferWholeBodyTx through P1, saves it as write.tmp and runs P4, P2 and P3 in that order, while
''' Run3_DC6388F30_Opt1 programs, verifies, optionally locks and checks customer info, opening the
''' device anew for each step. The steps share module-level globals, above all AutoResult, which a
''' step sets nonzero on failure and which later steps check before going on. Data moves through
''' files in the program directory: command.tmp and command2.tmp hold BufferLock, write.tmp is sent
''' and read.tmp is read back.
''' </summary>
Module AutoDC6388F30

    Public Function RunT_DC6388F30(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, _
                                ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, _
                                ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, _
                                ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, _
                                ByVal ProgIC As Boolean, ByVal item As Int16) As Integer
        Dim i As Integer

        ' AutoResult is the only channel the flows below use to report failure, so it must be
        ' cleared before either flow runs.
        AutoResult = 0
        ' A reload failure returns its own code (5 to 9) at once, before the board is touched.
        i = ReloadFile2_DC6388F30()
        If i <> 0 Then Return i

        ' A board name that matches neither branch runs no programming at all and returns the 0
        ' set above.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Call Run3_DC6388F30_Opt1(Auto_RTB, PLK_CKB, DLK_CKB)

        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Call Run2_DC6388F30(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, _
                                ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        ' Values set in this module are 0 for success, 1 for a failed input or verify check, 2 for
        ' a failed board command, 3 for a device that could not be opened and 5 for a nonzero
        ' status byte after the image transfer.
        Return AutoResult
    End Function


    ''' <summary>
    ''' With GenTmp False, reads the part's block so its user ID can be carried over, builds and
    ''' saves the image, then programs the board and, only if that passed and ProgIC is True, the
    ''' IC. With GenTmp True, only write.tmp is produced, with the user ID forced to 255.
    ''' </summary>
    Public Sub Run2_DC6388F30(ByRef RTB As RichTextBox, ByVal TB As System.Windows.Forms.TextBox, _
                                ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, _
                                ByVal CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, _
                                ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, _
                                ByVal ProgIC As Boolean, ByVal item As Int16)
        ' AutolCurPos is the insertion point in the rich text box; each step takes it in and
        ' returns where the next text goes.
        AutolCurPos = 0
        Err_ShowEn = True

        If GenTmp = False Then
            ' P4 must run before P1 because P1 copies the ProgUserID that P4 reads into byte 31 of
            ' the image.
            AutolCurPos = Run2_DC6388F30_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then Exit Sub

            ' Called with the same arguments before every P1 call, so each build starts from the
            ' same base.
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6388F30_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                Call SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                ' When OwTmpF reports False, nothing is sent to the board.
                If OwTmpF() = False Then Exit Sub

                AutolCurPos = Run2_DC6388F30_P2(AutolCurPos, RTB)
                ' P3 is skipped when P2 left a nonzero AutoResult or the caller did not ask for
                ' the IC to be programmed.
                If AutoResult = 0 And ProgIC = True Then
                    AutolCurPos = Run2_DC6388F30_P3(AutolCurPos, RTB, item)
                End If
            End If

        Else
            ' No part is read in this branch, so 255 stands in byte 31 of the saved image.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6388F30_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                Call SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills BufferWholeBodyTx from the form controls and module state. It returns False, with
    ''' AutoResult 1, only when the voltage box fails its check; every other path returns True.
    ''' </summary>
    Private Function Run2_DC6388F30_P1(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, _
                    ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, _
                    ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox) As Boolean
        Dim p, n As Int64

        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6388F30_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ' Byte 40 starts at &H33; a checked PLK box leaves &H03, a checked DLK box leaves &H30,
        ' and both checked leave &H03 And &H30 = 0.
        BufferWholeBodyTx(40) = &H33
        If PLK_CKB.CheckState = 1 Then BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H3
        If DLK_CKB.CheckState = 1 Then BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H30

        ' Only the one part string listed sets byte 8; for any other part the byte keeps the value
        ' it had before P1.
        Select Case SelectWhichPartNo2
            Case "DC6388F30A"
                BufferWholeBodyTx(8) = &H18
        End Select

        ' The selected count n marks bytes 16 to 16+n-1 with 0 and the rest up to byte 25 with
        ' 255; for n = 3, bytes 16-18 are 0 and 19-25 are 255, and for n = 10 the second loop does
        ' not run.
        n = DEV_CBB.SelectedItem
        For p = 0 To n - 1
            BufferWholeBodyTx(16 + p) = 0
        Next
        For p = n To 9
            BufferWholeBodyTx(16 + p) = 255
        Next

        ' These helpers write into BufferWholeBodyTx as well; the LCD text occupies bytes 48 to
        ' 79.
        LoadClockSelectionToWholwBodyTx()
        Call StoreCustomerInfoB_SL_V2_0()

        Call LoadLCDisplayToWholwBodyTx()

        'Load programming voltage
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

        'load oscillator frequency
        n = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        ' Adding 65536 gives a five-digit hex string for 0 <= n < 65536, so digits 2-3 are the
        ' high byte and the last two the low byte; n = 12000 gives "12EE0", so byte 88 is &H2E and
        ' byte 89 is &HE0.
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(n) + 65536), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(n) + 65536), 2))
        BufferWholeBodyTx(96) = 0

        ' Only these three account names write the quantity fields; for other accounts P1 leaves
        ' bytes 97 and 128 onward as they were.
        If frm_login.Account = "develop" Or frm_login.Account = "tester_a" Or frm_login.Account = "tester_b" Then
            Call LoadProgQty(QTY_TB.Text, QTY_CKB)
        End If
        ' Either the ID read by P4 or the 255 set when only a file is generated.
        BufferWholeBodyTx(31) = ProgUserID

        ' Byte 85 holds &HFF when the buzzer box is checked and &H55 when it is not.
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        Call PROG_PinLocation()
        BufferWholeBodyTx(84) = &HD5
        BufferWholeBodyTx(86) = &H14

        'Load Project Name
        Call PutSignature()
        Call PutProjectID()

        Return True
    End Function

    ''' <summary>
    ''' Runs DN_mcs_A first, then sends write.tmp to the board and reads read.tmp back, checks the
    ''' status byte after the data and compares the two files byte range. On success it logs the run
    ''' and returns the new text position.
    ''' </summary>
    Private Function Run2_DC6388F30_P2(ByRef lCurPos As Int64, ByRef RTB As RichTextBox) As Int64
        Dim a1 As Byte()
        Dim ReturnCode, ReturnCodeC As Integer
        Dim strings As String
        Dim lFileLength2, Pos As Int64

        strings = ""
        RTB.Text = strings

        ' The B_Description and B_Serial given here are the ones every later OpenDevice call in
        ' this module uses.
        Call DN_mcs_A("v00000880", "SettingFile\0x00000880\SL_0x00000880-ID.tmp", "SettingFile\0x00000880\SL_0x00000880-program.tmp", _
                      AutoResult, lCurPos, RTB, B_Description, B_Serial)

        If AutoResult <> 0 Then Return Nothing

        strings = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' Each builder rebuilds BufferLock, so the write command must be saved to command.tmp
        ' before the read command replaces it for command2.tmp.
        CommandCalBufferLock_w(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' The length of write.tmp is taken before the transfer; it is both the read length and the
        ' index of the status byte checked below.
        lFileLength2 = FileSystem.FileLen("write.tmp")

        ReturnCodeC = OpenDevice(B_Description, B_Serial, 2)
        If ReturnCodeC = 0 Then
            ' Command 7 sends write.tmp and fills read.tmp in one call.
            ReturnCode = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If ReturnCode <> 0 Then
                CloseDevice()
                strings = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(ReturnCodeC, MSG_ISPBoard, True)
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            ' The device was not opened, so this jumps past CloseDevice to the end of the
            ' function.
            GoTo 20
        End If
        ' A 1300 ms wait and a board reset follow every successful transfer, before the device is
        ' closed.
        Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()

        ' The byte at index lFileLength2, just past the data read back, must be 0; any other value
        ' ends the step with result 5.
        a1 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileLength2, "read.tmp", "")
        Pos = lFileLength2
        If a1(Pos) <> 0 Then
            AutoResult = 5
            Exit Function
        End If

        ' CInt of the length divided by 16 gives the count, e.g. 1024 bytes give 64, and the
        ' compared range is 0 to length-1.
        ReturnCode = DC_Verify(CInt(lFileLength2 / 16), "write.tmp", "read.tmp", 0, lFileLength2 - 1, 1)
        strings = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        If ReturnCode = 0 Then
            strings = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Blue)
        Else
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
        End If

        If ReturnCode <> 0 Then
            AutoResult = 1
            Exit Function
        End If

        ' The log entry is written only when every step above left AutoResult at 0.
        If AutoResult = 0 Then Add_LogFile()

        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos

20:
    End Function

    ''' <summary>
    ''' Sends the programming command given by item with a timeout taken from the oscillator
    ''' frequency. Nothing is read back or verified here; on success the text tells the operator to
    ''' check the board LED.
    ''' </summary>
    Private Function Run2_DC6388F30_P3(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByVal item As Int16) As Int64
        Dim strings As String
        Dim ReturnCode, ReturnCodeC, Timeout_Value As Integer

        strings = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        ' As in P2, each builder rebuilds BufferLock, so each must be saved before the next call.
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Timeout_Value = CalTimeout_DC6388F30(SelectWhichFrequency)
        ' Mode 11 is used here, against mode 2 for the image transfer in P2.
        ReturnCodeC = OpenDevice(B_Description, B_Serial, 11)
        If ReturnCodeC = 0 Then
            ReturnCode = hardware_settings_usb_02(item, "", Timeout_Value, 0, "write.tmp", "read.tmp", 0)
            If ReturnCode <> 0 Then
                ' On a failed command the board is reset before the device is closed.
                ResetXilinx(20, 1300)
                CloseDevice()
                strings = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                GoTo 20
            Else
                strings = "Done !!" & vbCrLf & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Blue)
                strings = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
                RTB.Refresh()
            End If
        Else
            ShowErrA(ReturnCodeC, MSG_ISPBoard, True)
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            GoTo 20
        End If

        CloseDevice()
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos

20:
    End Function

    ''' <summary>
    ''' Reads the part's block and, only when that read left AutoResult at 0, takes the user ID from
    ''' byte 31 of it; a failed read keeps the ProgUserID set before.
    ''' </summary>
    Private Function Run2_DC6388F30_P4(ByRef lCurPos As Int64, ByRef RTB As RichTextBox) As Int64
        Dim TmpBuffer(1) As Byte

        Call Read_AT29LV_128byte(lCurPos, RTB, TmpBuffer)
        If AutoResult = 0 Then ProgUserID = TmpBuffer(31)

        Return lCurPos
    End Function

    ''' <summary>
    ''' Sends command 1 and then command 5, each on its own device open, checks the status byte,
    ''' computes checksums and verifies both memory ranges, then locks if asked and checks customer
    ''' info. Open and command failures exit at once with 3 or 2; a failed verify or compare sets
    ''' AutoResult to 1 but the later steps still run.
    ''' </summary>
    Public Sub Run3_DC6388F30_Opt1(ByRef RTB As RichTextBox, _
                               ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox)
        Dim a1 As Byte()
        Dim ReturnCode, ReturnCodeC, iVerifyPassFlag As Integer
        Dim Pos, lFileLength2 As Int64
        Dim strings As String
        Dim PLK_Value, DLK_Value As Byte
        Dim lCurPos As Int64

        strings = ""
        lCurPos = 0
        RTB.Text = strings
        ' &HFF is the base from which the requested lock bits are cleared further down.
        PLK_Value = &HFF

        strings = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        RTB.Refresh()

        ' This flow writes only command.tmp; there is no separate read command file.
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        lFileLength2 = FileSystem.FileLen("write.tmp")

        ' Mode 94 is used for every step of this flow except the command-5 step, which opens with
        ' mode 37.
        ReturnCodeC = OpenDevice_EDP(B_Description, B_Serial, 94)
        If ReturnCodeC = 0 Then
            ReturnCode = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If ReturnCode <> 0 Then
                CloseDevice()
                strings = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(ReturnCodeC, MSG_ISPBoard, True)
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        ReturnCodeC = OpenDevice_EDP(B_Description, B_Serial, 37)
        If ReturnCodeC = 0 Then
            ReturnCode = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If ReturnCode <> 0 Then
                CloseDevice()
                strings = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(ReturnCodeC, MSG_ISPBoard, True)
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        Threading.Thread.Sleep(10)
        ' Here a nonzero status byte gives result 1, not the 5 that P2 uses.
        a1 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileLength2, "read.tmp", "")
        Pos = lFileLength2
        If a1(Pos) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        'check data verification
        Call CalculateCheckSumByDevice(2, a1)
        ' Bytes 64 to LastBufferProgramIndex+63 are compared for the program memory and bytes 0 to
        ' 63 for the data memory.
        ReturnCode = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", (64), (LastBufferProgramIndex + 64 - 1), 1)
        ReturnCodeC = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, (64 - 1), 1)

        strings = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        If ReturnCode = 0 Then
            strings = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Blue)
        Else
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            AutoResult = 1
        End If

        strings = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        If ReturnCodeC = 0 Then
            strings = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Blue)
        Else
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            AutoResult = 1
        End If

        ' Right(Hex(x), 4) keeps the last four hex digits without padding, so &H12345 prints as
        ' 2345 and &HABC as ABC.
        strings = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        'check PLK & DLK Lock
        If PLK_CKB.CheckState = 1 Or DLK_CKB.CheckState = 1 Then
            strings = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
            RTB.Refresh()

            ReturnCodeC = OpenDevice_EDP(B_Description, B_Serial, 94)
            If ReturnCodeC = 0 Then
                CommandCalBufferLock(4)
                ' From &HFF, a checked PLK box leaves &H0F, a checked DLK box leaves &HF0, and
                ' both leave 0.
                BufferLock(2) = PLK_Value
                If PLK_CKB.CheckState = 1 Then BufferLock(2) = BufferLock(2) And &HF
                If DLK_CKB.CheckState = 1 Then BufferLock(2) = BufferLock(2) And &HF0
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ReturnCode = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                ' Command 3 follows on the same open device and overwrites command.tmp before its
                ' own call.
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ReturnCode = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                If ReturnCode <> 0 Then
                    CloseDevice()
                    strings = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(ReturnCodeC, MSG_ISPBoard, True)
                strings = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()

            Threading.Thread.Sleep(10)
            ' The lock and customer steps read a fixed 1024 bytes, so the status byte sits at
            ' index 1024.
            a1 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            Pos = 1024
            If a1(Pos) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If
            ' Byte 4 holds the PLK lock in its low nibble and the DLK lock in its high nibble;
            ' &H30 gives PLK 0 and DLK 3.
            PLK_Value = a1(4) And &HF
            DLK_Value = a1(4) \ 16
            ' The step passes when every requested lock reads back as zero.
            If (PLK_CKB.CheckState <> 1 Or PLK_Value = 0) And (DLK_CKB.CheckState <> 1 Or DLK_Value = 0) Then
                strings = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Blue)
            Else
                strings = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                AutoResult = 1
            End If

            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        'verify customer info
        strings = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Black)
        RTB.Refresh()

        ReturnCodeC = OpenDevice_EDP(B_Description, B_Serial, 94)
        If ReturnCodeC = 0 Then
            CommandCalBufferLock(6)
            ' Runs after CommandCalBufferLock(6) and before the save, so whatever it adds to
            ' BufferLock is part of command.tmp.
            StoreCustomerInfo_ISP_bySPI()

            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ReturnCode = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ReturnCode = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            If ReturnCode <> 0 Then
                CloseDevice()
                strings = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(ReturnCodeC, MSG_ISPBoard, True)
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        Threading.Thread.Sleep(10)

        CloseDevice()

        a1 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")

        Pos = 1024
        If a1(Pos) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' Each text value is four hex digits, and the part stores its low byte first; for
        ' Model_Txt "12AB", byte 8 must be &HAB and byte 9 &H12.
        If a1(8) = Hex2Bin(Right(Model_Txt, 2)) And a1(9) = Hex2Bin(Left(Model_Txt, 2)) And _
            a1(10) = Hex2Bin(Right(Version_Txt, 2)) And a1(11) = Hex2Bin(Left(Version_Txt, 2)) And _
            a1(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And a1(13) = Hex2Bin(Left(CheckSum_Txt, 2)) Then

            iVerifyPassFlag = 0
        Else
            iVerifyPassFlag = 1
        End If

        If iVerifyPassFlag = 0 Then
            strings = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Blue)
        Else
            strings = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strings, Color.Red)
            AutoResult = 1
        End If

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    ''' <summary>
    ''' Reloads the files and builds the image as P1 does, with the quantity fields replaced by
    ''' LoadProgQty2, then saves it as write2.tmp and moves it to the file the user picks.
    ''' Cancelling the dialog deletes the temp file.
    ''' </summary>
    Sub OutFile_DC6388F30(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, _
                                ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, _
                                ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, _
                                ByVal Save_DB As System.Windows.Forms.SaveFileDialog)
        Dim lCurPos As Int64
        Dim ReturnCode As Integer

        lCurPos = 0

        ReturnCode = ReloadFile2_DC6388F30()
        ' Reload failures already showed their own message where they have one, so this just
        ' leaves.
        If ReturnCode <> 0 Then Exit Sub

        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6388F30_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then

            LoadProgQty2()
            Call SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

            ' Any error from here to the end is shown in a message and leaves the Sub.
            On Error GoTo 20
            Save_DB.Filter = "Binary File (*.bin)|*.bin"
            Save_DB.Title = "Output File As"
            ' No overwrite prompt is shown for the chosen name.
            Save_DB.OverwritePrompt = False
            Save_DB.RestoreDirectory = False
            Save_DB.FileName = "Output1"

            Dim exe_path As String
            ' A cancelled dialog blanks the file name, which sends control to the delete branch.
            If Save_DB.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Save_DB.FileName = ""
            If Save_DB.FileName <> "" Then
                exe_path = My.Application.Info.DirectoryPath
                ' The temp file is renamed to the chosen file name in the application directory,
                ' copied to the folder taken from the chosen path, and the local copy is then
                ' deleted.
                Rename(exe_path & "\write2.tmp", exe_path & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
                FileCopy_Renamed(exe_path & "\" & System.IO.Path.GetFileName(Save_DB.FileName), (GetFilepath(Save_DB.FileName)))
                DeleteFile(exe_path & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            Else
                DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
            End If
        End If

        ' Keeps the normal path out of the error handler below.
        Exit Sub
20:
        DisplayErrMessage(ShowMsgMode, "Output File Save Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub
    Public Sub UPdateCustomerInfo_DC6388F30()
        ' Adding 65536 before taking the last four hex digits pads to four places, e.g. &H1A gives
        ' "1001A" and so "001A"; only the low 16 bits survive.
        Model_Txt = Right(Hex(CustModel + 65536), 4)
        Version_Txt = Right(Hex(CustVersion + 65536), 4)
        CheckSum_Txt = Right(Hex(CheckSum(1) + 65536), 4)
    End Sub

    ''' <summary>
    ''' Fills the 32 LCD bytes, 48 to 79, with spaces (32) and then writes the part name at 48, the
    ''' model at 64-67, ':' at 68, the version at 69-72, ':' at 73 and the checksum at 74-77, each
    ''' as four padded hex digits.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim i As Integer

        For i = 48 To 79
            BufferWholeBodyTx(i) = 32
        Next

        Select Case SelectWhichPartNo2
            Case "DC6388F30A"
                StringToCharArray("DC6388F30", 48)
        End Select

        ' Called after the part name and before the model, so anything it writes in the 64-77
        ' range is overwritten below.
        PutProjectID_to_LCD()


        'Load Model
        StringToCharArray(Right(Hex(CustModel + 65536), 4), 64)

        'Load ":"
        BufferWholeBodyTx(68) = &H3A

        'Load version
        StringToCharArray(Right(Hex(CustVersion + 65536), 4), 69)

        'Load ":"
        BufferWholeBodyTx(73) = &H3A

        'Load Checksum
        StringToCharArray(Right(Hex(CheckSum(1) + 65536), 4), 74)
    End Sub


    ''' <summary>
    ''' With the box checked, the quantity is stored as four two-digit decimal pairs, read by
    ''' Hex2Bin, in bytes 132-135, followed by a checksum; otherwise those bytes become &amp;HFF. In
    ''' both cases bytes 128-255 are then copied to 256-383.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As System.Windows.Forms.CheckBox)
        Dim i As Int64
        Dim SUM As Int64

        If QTY_CKB.CheckState = 1 Then
            BufferWholeBodyTx(97) = &H0
            ' The quantity plus 100000000 turns into a nine-digit string whose first digit is
            ' skipped; 1234 gives "100001234", so the pairs are 00, 00, 12 and 34, and bytes 134
            ' and 135 get &H12 and &H34. This holds for quantities up to 99999999.
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))
            ' SUM starts at 0 and covers bytes 128 to 253, whatever they hold; 10 is added and the
            ' low 16 bits go to byte 254 (high) and byte 255 (low).
            For i = 128 To 253
                SUM = SUM + BufferWholeBodyTx(i)
            Next

            SUM = SUM + 10
            Dim tmp As String
            tmp = Right(Hex(SUM + 65536), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(tmp, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(tmp, 2))

            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next
        Else
            BufferWholeBodyTx(97) = &HFF
            BufferWholeBodyTx(132) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(135) = &HFF
            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF

            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Marks the quantity fields unused for the file output, with &amp;H80 in byte 97 in place of
    ''' the &amp;HFF or &amp;H00 that LoadProgQty writes, and copies bytes 128-255 to 256-383
    ''' without any checksum.
    ''' </summary>
    Private Sub LoadProgQty2()
        Dim i As Int64

        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF

        For i = 128 To 255
            BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
        Next
    End Sub

    ''' <summary>
    ''' Frequency 12 gives 0.34 + 3.715 + 3.5 = 7.555 and a timeout of 75; frequency 24 gives 5.6975
    ''' and 56. A frequency of 0 makes the quotient infinite and the conversion to Integer fails.
    ''' </summary>
    Private Function CalTimeout_DC6388F30(ByVal SelectWhichFrequency As Single) As Integer
        Dim Temp As Single
        Temp = 0.34 + 3.715 * (12 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6388F30 = Int(Temp * 10)
    End Function

    ''' <summary>
    ''' Reloads each file whose name is set: program, then data, then custom, refreshing the
    ''' customer info after each one. It stops at the first failure with 5 or 6 for the program
    ''' file, 7 or 8 for the data file and 9 for the custom file; a name left blank skips that file.
    ''' </summary>
    Public Function ReloadFile2_DC6388F30() As Integer
        Dim ReturnCode As Integer
        ReloadFile2_DC6388F30 = 0

        If SelectedFileNameProgram <> "" Then
            ReturnCode = CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1))
            If ReturnCode <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6388F30 = 5
                Exit Function
            End If
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
            Else
                ReloadFile2_DC6388F30 = 6
                Exit Function
            End If
            UPdateCustomerInfo_DC6388F30()
        End If

        If SelectedFileNameData <> "" Then
            ReturnCode = CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3))
            If ReturnCode <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6388F30 = 7
                Exit Function
            End If

            If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
            Else
                ReloadFile2_DC6388F30 = 8
                Exit Function
            End If
            UPdateCustomerInfo_DC6388F30()
        End If

        If SelectedFileNameCustom <> "" Then
            ReturnCode = LoadFileCustomSubProcedure(SelectedFileNameCustom, 6)
            ' Only a return of 1 counts as a failure; any other value goes on.
            If ReturnCode = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6388F30 = 9
                Exit Function
            End If
            UPdateCustomerInfo_DC6388F30()
        End If

    End Function
End Module
