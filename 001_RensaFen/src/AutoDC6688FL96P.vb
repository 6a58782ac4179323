' Builds the settings image for the DC6688FL96P parts and drives an ISP board through program,
' verify, lock and customer-info checks, or exports the image as a binary file. RunT_DC6688FL96P
' first reloads the selected program, data and custom files. It then picks a flow by the board
' name in MSG_ISPBoard: Run3 for the EDP board and Run2 for the SLP boards. The hardware calls
' take their image and commands from write.tmp, command.tmp and command2.tmp in the program
' directory, and return data in read.tmp. The module-level AutoResult carries status between
' steps: 0 is success, 1 a voltage, readback or compare failure, 2 a failed hardware command and 3
' a device that would not open.
Option Strict Off
Option Explicit On
Module AutoDC6688FL96P
    'DC6688FL96P
    Public Function RunT_DC6688FL96P(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer
        'if Auto flag = 0, it means this task is correct, otherwise , there has something error.
        AutoResult = 0
        Dim iTmp As Integer
        ' ReloadFile2_DC6688FL96P returns 1 to 5 for the file that failed to reload. That code is
        ' returned as it is, before any board work, so a caller sees it in place of an AutoResult
        ' value.
        iTmp = ReloadFile2_DC6688FL96P()
        're load file if failure then exit sub
        If iTmp <> 0 Then Return iTmp
        ' Dispatch is by exact board name: the EDP board takes the Run3 flow and the five SLP
        ' names take Run2. Any other name sends nothing to the hardware and returns the 0 set
        ' above.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Call Run3_DC6688FL96P(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Call Run2_DC6688FL96P(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        Return AutoResult
    End Function
    Public Sub Run2_DC6688FL96P(ByRef RTB As System.Windows.Forms.RichTextBox, ByVal TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short)
        ' AutolCurPos is the caret position in the rich text box. Each step gets it and hands back
        ' the position after the text it inserted, so the messages stay in order.
        AutolCurPos = 0
        Err_ShowEn = True
        ' With GenTmp False the board is read, the image built and saved, and then downloaded and
        ' programmed. With GenTmp True only write.tmp is produced, with no device access.
        If GenTmp = False Then
            ' P4 must run before P1 because it reads the chip's current user ID into ProgUserID,
            ' which P1 writes back at offset 31 of the image.
            AutolCurPos = Run2_DC6688FL96P_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then
                Exit Sub
            End If
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
            If Run2_DC6688FL96P_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = False Then
                Exit Sub
            End If
            ' write.tmp is the file the later hardware calls read the image from, so it must be
            ' saved before OwTmpF and P2.
            SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            If OwTmpF() = False Then
                Exit Sub
            End If
            ' P2 returns 0 on an early exit, so AutolCurPos then restarts at 0. P3 runs only if
            ' the download left AutoResult at 0 and the caller asked for the IC to be programmed.
            AutolCurPos = Run2_DC6688FL96P_P2(AutolCurPos, RTB)

            If AutoResult = 0 And ProgIC = True Then
                AutolCurPos = Run2_DC6688FL96P_P3(AutolCurPos, RTB, item)
            End If
        Else
            ' No board is read in this mode, so the user ID written at offset 31 is &HFF.
            ProgUserID = &HFF
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
            ' write.tmp is saved only if P1 accepted the voltage.
            If Run2_DC6688FL96P_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills BufferWholeBodyTx from the form controls and module state. It returns False, with
    ''' AutoResult 1, only when CheckVoltageTextBox returns 1, and True otherwise.
    ''' </summary>
    Private Function Run2_DC6688FL96P_P1(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox) As Boolean
        Dim ii As Long, TmpL1 As Long
        Dim pp As Long
        Dim TmpStr1 As String
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            AutoResult = 1
            Return False
        End If
        BufferWholeBodyTx(40) = &H33  '&H3F...disabled lower duaring the crystal starts
        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = &H0
        End If
        BufferWholeBodyTx(8) = &HF ''fixed at 128 ticks per clocks    '&H3, &HF

        ' SelectedItem is an Object and is coerced under Option Strict Off. It gives how many of
        ' the ten slots at offsets 16 to 25 are set to 0.
        TmpL1 = DEV_CBB.SelectedItem
        ii = 0
        Do While ii < TmpL1
            BufferWholeBodyTx(16 + ii) = 0
            ii = ii + 1
        Loop
        ' The rest of the ten slots become &HFF; for example, a selection of 3 gives 0 at 16 to 18
        ' and &HFF at 19 to 25. A value above 10 keeps writing zeros past offset 25, and this loop
        ' then does nothing.
        Do While ii < 16 - 6
            BufferWholeBodyTx(16 + ii) = &HFF
            ii = ii + 1
        Loop
        LoadClockSelectionToWholwBodyTx()

        CustomInfo_.StoreCustomerInfoB_SL_V2_0()

        LoadLCDisplayToWholwBodyTx()
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

        pp = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)


        ' pp is split into high and low bytes through hex text. Adding 65536 forces a five-digit
        ' string: pp = &H1234 gives "11234", so Mid takes "12" for offset 88 and Right takes "34"
        ' for offset 89. This holds while pp is below 65536.
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(pp) + 65536), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(pp) + 65536), 2))

        ' Only the develop and svcadmin accounts write the quantity and ID fields. For other
        ' accounts those offsets keep whatever the buffer held before P1.
        If frm_login.Account = "develop" Or frm_login.Account = "svcadmin" Then
            TmpStr1 = QTY_TB.Text
            Call LoadProgQty(TmpStr1, QTY_CKB)
        End If
        If frm_login.Account = "develop" Or frm_login.Account = "svcadmin" Then
            TmpStr1 = MSK_TB.Text
            LoadCheckID(TmpStr1, ID_CKB)
        End If

        ' ProgUserID comes from P4's readback, or is &HFF when only a file is generated.
        BufferWholeBodyTx(31) = ProgUserID
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        PROG_PinLocation()
        BufferWholeBodyTx(84) = 213  '20131017 change from 86 to 213
        BufferWholeBodyTx(86) = 20
        PutSignature()
        PutProjectID()
        Return True
    End Function

    ''' <summary>
    ''' Downloads the ID and program setting files, then sends the image in write.tmp to the board
    ''' with command 7, reads it back into read.tmp and compares the two files. On failure it sets
    ''' AutoResult to 1, 2 or 3 and returns 0. On success it returns the caret position.
    ''' </summary>
    Private Function Run2_DC6688FL96P_P2(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        'Download Image File
        Dim lTmp1 As Integer, lTmp3 As Integer, lTmp2 As Integer, sTmpStr As String

        sTmpStr = ""
        RTB.Text = sTmpStr

        ' DN_mcs_A gets AutoResult and lCurPos by reference and reports its own failure through
        ' AutoResult, which is tested next.
        DN_mcs_A("v00000880", "SettingFile" & "\" & "0x00000880" & "\" & "SL_0x00000880" & "-ID.tmp", _
                 "SettingFile" & "\" & "0x00000880" & "\" & "SL_0x00000880" & "-program.tmp", _
                  AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then
            Exit Function
        End If
        sTmpStr = vbNewLine & vbNewLine & "b) Image File" & vbCrLf & _
            "Erasing," & vbCrLf & _
            "Programming," & vbCrLf & _
            "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
        RTB.Refresh()
        System.Windows.Forms.Application.DoEvents()

        ' Command item 1 is prepared in BufferLock twice before the device is opened: as a write
        ' command in command.tmp and as a read command in command2.tmp.
        CommandCalBufferLock_w(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)


        ' The image length is taken before the transfer. It sets both how much of read.tmp is
        ' loaded and where the status byte lies.
        lTmp2 = FileLen("write.tmp")

        lTmp3 = OpenDevice(B_Description, B_Serial, 2)


        If lTmp3 = 0 Then
            lTmp1 = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)


            ' The device is closed on this path as on success. AutoResult 2 marks a command
            ' failure, as distinct from 3 for a device that would not open.
            If lTmp1 <> 0 Then
                CloseDevice()
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(lTmp3, MSG_ISPBoard, True)
            sTmpStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        System.Threading.Thread.Sleep(1300) '''13....manual
        ResetXilinx(20, 1300)
        CloseDevice()

        Dim iFrame As Integer
        Dim BufferTemp() As Byte
        ' read.tmp is loaded for lTmp2 bytes, and the element at index lTmp2, one past the data,
        ' acts as a status flag. Any nonzero value there fails with AutoResult 1 and no message.
        BufferTemp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lTmp2, "read.tmp", "")

        iFrame = lTmp2
        If BufferTemp(iFrame) <> 0 Then
            AutoResult = 1
            Exit Function
        Else
            ' DC_Verify gets the length in 16-byte units and the byte range 0 to lTmp2 - 1; a
            ' 1024-byte image gives 64 and 0 to 1023. CInt rounds halves to even, so 1032 / 16 =
            ' 64.5 gives 64.
            lTmp3 = DC_Verify(CInt(lTmp2 / 16), "write.tmp", "read.tmp", 0, (lTmp2 - 1), 1)
            sTmpStr = vbNewLine & vbNewLine & "Verifying Image File. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
            If lTmp3 = 0 Then
                sTmpStr = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Blue)
            Else
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            End If

            ' lTmp3 is nonzero on a mismatch. Add_LogFile is reached only when the compare passed
            ' and no earlier step set AutoResult.
            If lTmp3 Then
                AutoResult = 1
                Exit Function
            Else
                If AutoResult = 0 Then
                    Add_LogFile()
                End If
                RTB.Refresh()
                System.Windows.Forms.Application.DoEvents()


            End If
        End If
        Return lCurPos
    End Function

    ''' <summary>
    ''' Programs the chip from the board using command index item, with a timeout derived from the
    ''' selected clock frequency. It reports Done when the board accepts the command. No readback
    ''' happens here; the printed text sends the operator to the board LEDs for the result.
    ''' </summary>
    Private Function Run2_DC6688FL96P_P3(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox, ByVal item As Short) As Long
        Dim lTmp3 As Integer, sTmpStr As String, lTmp1 As Integer
        '''''''''''''BOOT BOOT BOOT''''''''''''''''''''
        '''''''''''Erasing,Programing,Lock''''''''''''

        sTmpStr = vbNewLine & vbNewLine & "2) Programming IC" & vbCrLf & _
            "Erasing," & vbCrLf & _
            "Programming," & vbCrLf & _
            "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
        RTB.ScrollToCaret()
        System.Windows.Forms.Application.DoEvents()

        ' Unlike P2, the command index comes from the caller's item, for both the write and the
        ' read command files.
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Dim g_Delay As Integer
        ' The timeout uses the same frequency that P1 passed to osc_frequency, so both depend on
        ' SelectWhichFrequency being set before the run.
        g_Delay = CalTimeout_DC6688FL96P(SelectWhichFrequency)

        lTmp3 = OpenDevice(B_Description, B_Serial, 11)
        If lTmp3 = 0 Then
            lTmp1 = hardware_settings_usb_02(item, "", g_Delay, 0, "write.tmp", "read.tmp", 0)
            If lTmp1 <> 0 Then
                ' On this failure path the board is reset with ResetXilinx before the device is
                ' closed, as P2 does after a successful transfer.
                ResetXilinx(20, 1300)
                CloseDevice()
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)

                RTB.Refresh()
                AutoResult = 2
                Exit Function
            Else
                sTmpStr = "Done !!" & vbNewLine & vbNewLine
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Blue)

                sTmpStr = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)

                RTB.Refresh()
            End If
        Else
            ShowErrA(lTmp3, MSG_ISPBoard, True)
            sTmpStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        CloseDevice()

        RTB.SelectionStart = lCurPos

        RTB.Refresh()
        System.Windows.Forms.Application.DoEvents()

        Return (lCurPos)
    End Function

    ''' <summary>
    ''' Reads the chip's settings block through Read_AT29LV_128byte. Byte 31 is kept as ProgUserID
    ''' only when the read left AutoResult at 0; otherwise ProgUserID is unchanged and Run2 stops.
    ''' lCurPos is passed to the read and returned.
    ''' </summary>
    Private Function Run2_DC6688FL96P_P4(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        Dim TmpAA(1) As Byte

        Read_AT29LV_128byte(lCurPos, RTB, TmpAA)

        If AutoResult = 0 Then
            ProgUserID = TmpAA(31)
        End If

        Return lCurPos
    End Function

    ''' <summary>
    ''' Runs the full sequence on the EDP board: program and read back, verify the program and data
    ''' regions, print checksums, optionally lock, then read back and compare the customer info
    ''' words. Each hardware step opens the device, sends one or two commands and closes it. Only
    ''' part number DC6688FL96P(TC_A4) sends any command.
    ''' </summary>
    Public Sub Run3_DC6688FL96P(ByRef RTB As System.Windows.Forms.RichTextBox, ByVal CKB As System.Windows.Forms.CheckBox)
        Dim iTmp As Integer, sTmpStr As String, lTmp1 As Integer, bTmp As Byte, iTmp1 As Integer, iTmp2 As Integer
        Dim Tmpar() As Byte, lFrame As Long, lEndFrame As Long
        Dim lCurPos As Long = 0

        sTmpStr = ""
        RTB.Text = sTmpStr

        bTmp = &HFF

        sTmpStr = "Erasing," & vbCrLf & _
                  "Programming," & vbCrLf & _
                  "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
        RTB.Refresh()

        ' Nothing in this flow rebuilds the image: it sends the write.tmp already in the program
        ' directory, and it uses CommandCalBufferLock with a single command file.
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        lEndFrame = FileLen("write.tmp")
        ' Mode 94 with command 1 runs first. The device is then reopened with mode 37 for command
        ' 5. Both calls name read.tmp, which is loaded only after the second.
        lTmp1 = OpenDevice_EDP(B_Description, B_Serial, 94)
        If lTmp1 = 0 Then
            Select Case SelectWhichPartNo2
                Case "DC6688FL96P(TC_A4)"
                    iTmp = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            End Select
            ' For any part number other than the listed case, no command is sent and iTmp keeps
            ' its prior value, which is 0 on entry.
            If iTmp <> 0 Then
                CloseDevice()
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(lTmp1, MSG_ISPBoard, True)
            sTmpStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        lTmp1 = OpenDevice_EDP(B_Description, B_Serial, 37)
        If lTmp1 = 0 Then
            Select Case SelectWhichPartNo2
                Case "DC6688FL96P(TC_A4)"
                    iTmp = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            End Select
            If iTmp <> 0 Then
                CloseDevice()
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(lTmp1, MSG_ISPBoard, True)
            sTmpStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        System.Threading.Thread.Sleep(10)
        lFrame = lEndFrame
        Tmpar = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lEndFrame, "read.tmp", "")
        ' The element at index lEndFrame, one past the image length, is a status flag. A nonzero
        ' value stops with AutoResult 1 and no message.
        If Tmpar(lFrame) Then
            AutoResult = 1
            Exit Sub
        End If


        CalculateCheckSumByDevice(2, Tmpar)      'Program

        ' The program region runs from 0 to CalBufferSize(ProgSize, 2) - 1. The data region runs
        ' from there to LastBufferProgramIndex + LastBufferDataIndex - 1. Both compares are done
        ' now, but the data result is shown and counted only for flash sizes below 95.
        iTmp2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)

        iTmp1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

        'For verify program
        sTmpStr = vbNewLine & vbNewLine & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
        If iTmp2 = 0 Then
            sTmpStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Blue)
        Else
            sTmpStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            ' A verify failure sets AutoResult 1 but does not stop the sequence, so locking and
            ' the customer-info check still run.
            AutoResult = 1
        End If

        'AP Data
        Select Case SelectWhichPartNo2
            Case "DC6688FL96P(TC_A4)"
                If Single.Parse(SelectFlashSize) < 95 Then
                    sTmpStr = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
                    If iTmp1 = 0 Then
                        sTmpStr = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Blue)
                    Else
                        sTmpStr = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                        AutoResult = 1
                    End If
                End If
        End Select

        'For 96F
        sTmpStr = vbNewLine & vbNewLine & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2) + &H10000), 4)
        ' Adding &H10000 and keeping the last four hex digits zero-pads the low 16 bits; a
        ' checksum of &H2A prints as 0x002A.
        Select Case SelectWhichPartNo2
            Case "DC6688FL96P(TC_A4)"
                If Single.Parse(SelectFlashSize) < 95 Then
                    sTmpStr = sTmpStr & vbNewLine & vbNewLine & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4) + &H10000), 4)
                End If
        End Select

        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        'lock

        If CKB.CheckState = CheckState.Checked Then

            sTmpStr = vbNewLine & vbNewLine & _
                      "Locking," & vbCrLf & _
                      "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
            RTB.Refresh()

            lTmp1 = OpenDevice_EDP(B_Description, B_Serial, 94)
            If lTmp1 = 0 Then
                Select Case SelectWhichPartNo2
                    Case "DC6688FL96P(TC_A4)"
                        ' Command 4 writes the lock setting with BufferLock(2) cleared, then
                        ' command 3 reads back. Only command 3's result is tested, because iTmp is
                        ' overwritten.
                        CommandCalBufferLock(4)
                        If CKB.CheckState = CheckState.Checked Then
                            BufferLock(2) = &H0
                        End If
                        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                        iTmp = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                        CommandCalBufferLock(3)
                        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                        iTmp = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                End Select
                If iTmp Then
                    CloseDevice()
                    sTmpStr = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(lTmp1, MSG_ISPBoard, True)
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            CloseDevice()

            System.Threading.Thread.Sleep(10)
            ' The lock and info readbacks are 1024 bytes long, with the status flag at index 1024.
            lFrame = 1024
            Tmpar = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFrame, "read.tmp", "")
            If Tmpar(lFrame) Then
                AutoResult = 1
                Exit Sub
            End If
            ' Byte 4 of the readback must be 0 after locking for the step to pass.
            bTmp = Tmpar(4)
            If CKB.CheckState = CheckState.Checked And bTmp = &H0 Then
                sTmpStr = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Blue)
            Else
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        sTmpStr = vbNewLine & vbNewLine & "Verifying Customer Info" & vbCrLf & _
            ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Black)
        RTB.Refresh()

        lTmp1 = OpenDevice_EDP(B_Description, B_Serial, 94)
        If lTmp1 = 0 Then
            Select Case SelectWhichPartNo2
                Case "DC6688FL96P(TC_A4)"

                    ' Command 6 carries the customer info set by StoreCustomerInfo_ISP_bySPI, and
                    ' command 3 then reads it back, as in the lock step.
                    CommandCalBufferLock(6)

                    CustomInfo_.StoreCustomerInfo_ISP_bySPI()
                    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    iTmp = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                    CommandCalBufferLock(3)
                    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    iTmp = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            End Select
            If iTmp Then
                CloseDevice()
                sTmpStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(lTmp1, MSG_ISPBoard, True)
            sTmpStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        System.Threading.Thread.Sleep(10)
        CloseDevice()

        lFrame = 1024  ''20131009,

        Tmpar = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFrame, "read.tmp", "")

        If Tmpar(lFrame) Then
            AutoResult = 1
            Exit Sub
        End If
        ' Bytes 8 to 13 hold model, version and checksum, each as low byte then high byte. They
        ' are matched against the texts made by UPdateCustomerInfo_DC6688FL96P; for example,
        ' Model_Txt "1234" must read back as &H34 at 8 and &H12 at 9.
        If Tmpar(8) = Hex2Bin(Right(Model_Txt, 2)) And Tmpar(9) = Hex2Bin(Left(Model_Txt, 2)) And Tmpar(10) = Hex2Bin(Right(Version_Txt, 2)) And Tmpar(11) = Hex2Bin(Left(Version_Txt, 2)) And Tmpar(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And Tmpar(13) = Hex2Bin(Left(CheckSum_Txt, 2)) Then
            lTmp1 = 0
        Else
            lTmp1 = 1
        End If

        If lTmp1 = 0 Then
            sTmpStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Blue)
        Else
            sTmpStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTmpStr, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    'DC6688FL96P
    Public Sub OutFile_DC6688FL96P(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal Save_DB As System.Windows.Forms.SaveFileDialog)
        Dim lCurPos As Long
        lCurPos = 0
        If ReloadFile2_DC6688FL96P() <> 0 Then Exit Sub 'MCU File and HEX File
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
        If Run2_DC6688FL96P_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = False Then Exit Sub
        ' LoadProgQty2 runs after P1, so it replaces any quantity fields that P1 wrote for the
        ' develop or svcadmin accounts.
        LoadProgQty2()
        ' The temporary file goes to ProgramDirectoryPath, while the rename below looks in
        ' My.Application.Info.DirectoryPath, so both must name the same folder.
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        ' Errors from here on jump to L0, which shows a message. A failed reload or image build
        ' above has already ended the export.
        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False

        Save_DB.FileName = "Output1"
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            Dim TmpString As String
            TmpString = My.Application.Info.DirectoryPath
            ' The temp file is renamed to the chosen name inside the application folder, copied to
            ' the chosen folder, and the renamed copy is deleted. A cancelled dialog leaves
            ' FileName empty, and then only the temp file is deleted.
            Rename(TmpString & "\write2.tmp", TmpString & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(TmpString & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(TmpString & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
L0:
        DisplayErrMessage(ShowMsgMode, "Output File Fail! " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Refreshes Model_Txt, Version_Txt and CheckSum_Txt as four-digit hex strings. Run3 compares
    ''' the customer info it reads back against them.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6688FL96P()
        'Write Model Number
        'Write Version Number
        'Write CheckSum Number
        Model_Txt = Right(Hex(CustModel + &H10000), 4)
        ' Each text is the low 16 bits as four hex digits; CustVersion 5 gives "10005" and then
        ' "0005".
        Version_Txt = Right(Hex(CustVersion + &H10000), 4)
        Select Case SelectWhichPartNo2
            Case "DC6688FL96P(TC_A4)"
                ' The flash size picks the sum: below 95, program plus data checksum plus &H1FE00;
                ' exactly 95, program plus &H1FE00; exactly 95.5, program only. Any other size, or
                ' an unlisted part, leaves CheckSum_Txt as it was. Example: CheckSum(1) = &H100
                ' and CheckSum(3) = &H20 give &H2FF20, shown as "FF20".
                If Single.Parse(SelectFlashSize) < 95 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL64P"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 64 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL48P"
                ' The 48P sums have no &H1FE00 term: program plus data below 48, and program only
                ' otherwise.
                If Single.Parse(SelectFlashSize) < 48 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H10000), 4)
                Else
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Writes the LCD text area at offsets 48 to 79 of the image. The part name starts at 48, then
    ''' come the model at 64, a colon at 68, the version at 69, a colon at 73 and the four-digit
    ''' checksum at 74 to 77.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim TmpStr As String, ii As Integer, Aa As String, Bb As String
        TmpStr = SelectWhichPartNo2
        'CLEAR PART NAME OF 32 + 32 = 64 space
        For ii = 48 To 79
            BufferWholeBodyTx(ii) = &H20  '96F
        Next

        ' An unlisted part number writes no name, which leaves blanks from offset 48.
        Select Case TmpStr
            'CCSSDD..PP
            'PROG OK
            'CHECKSUM: AAAABBBB
            'VERSION: CCCC
            'MODEL:DDDD
            Case "DC6688FL96P(TC_A4)"
                'LCD line 1 : part name
                ' "1234567890123456"
                ' "Program OK      "

                ' "CheckSum: 0000  "
                ' "Version: 0000   "
                ' "Model:9999      "
                StringToCharArray("DC6688FL96P", 48)
            Case "DC6688FL64P"
                'LCD line 1 : part name
                ' "1234567890123456"
                ' "Program OK      "

                ' "CheckSum: 0000  "
                ' "Version: 0000   "
                ' "Model:9999      "
                StringToCharArray("DC6688FL64P", 48)
            Case "DC6688FL48P"  '' 20140326 add
                'LCD line 1 : part name
                ' "1234567890123456"
                ' "Program OK      "

                ' "CheckSum: 0000  "
                ' "Version: 0000   "
                ' "Model:9999      "
                StringToCharArray("DC6688FL48P", 48)
        End Select
        PutProjectID_to_LCD()

        'LCD line 3
        Aa = Right(Hex(CustModel + &H10000), 4)
        StringToCharArray(Aa, 64)

        BufferWholeBodyTx(68) = Asc(":")

        'LCD line 4
        Bb = Right(Hex(CustVersion + &H10000), 4)
        StringToCharArray(Bb, (69))

        BufferWholeBodyTx(73) = Asc(":")

        ' These branches match UPdateCustomerInfo_DC6688FL96P, so for 96P the LCD checksum equals
        ' CheckSum_Txt. The 64P and 48P cases here take the data sum from
        ' Launch_Wizard.NowCheckSum(3) instead of CheckSum(3).
        Select Case TmpStr
            Case "DC6688FL96P(TC_A4)"
                If Single.Parse(SelectFlashSize) < 95 Then
                    Aa = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                    StringToCharArray(Aa, 74)
                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    Aa = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                    StringToCharArray(Aa, 74)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    Aa = Right(Hex(CheckSum(1) + &H10000), 4)
                    StringToCharArray(Aa, 74)
                End If
            Case "DC6688FL64P"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    Aa = Right(Hex(CheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00 + &H10000), 4)
                    StringToCharArray(Aa, 74)
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    Aa = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                    StringToCharArray(Aa, 74)
                ElseIf Single.Parse(SelectFlashSize) = 64 Then
                    Aa = Right(Hex(CheckSum(1) + &H10000), 4)
                    StringToCharArray(Aa, 74)
                End If
            Case "DC6688FL48P"  '' 20140326 add
                If Single.Parse(SelectFlashSize) < 48 Then
                    Aa = Right(Hex(CheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                    StringToCharArray(Aa, 74)
                Else
                    Aa = Right(Hex(CheckSum(1) + &H10000), 4)
                    StringToCharArray(Aa, 74)
                End If
        End Select


    End Sub


    ''' <summary>
    ''' Writes the ID check flag at offset 99 and four ID bytes at 100 to 103. With the box checked,
    ''' the flag is 0 and StrA is read as eight hex digits in pairs, so "12AB34CD" gives &amp;H12,
    ''' &amp;HAB, &amp;H34 and &amp;HCD. Unchecked, all five bytes are &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As System.Windows.Forms.CheckBox)

        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(99) = 0
            BufferWholeBodyTx(100) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(103) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(99) = &HFF
            BufferWholeBodyTx(100) = &HFF
            BufferWholeBodyTx(101) = &HFF
            BufferWholeBodyTx(102) = &HFF
            BufferWholeBodyTx(103) = &HFF
        End If

    End Sub
    ''' <summary>
    ''' Writes the programming quantity block at 128 to 255 and mirrors it to 256 to 383. When
    ''' checked, it sets the flag at 97 to 0, stores the count as four pairs of decimal digits at
    ''' 132 to 135, and writes a 16-bit sum at 254 and 255.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As System.Windows.Forms.CheckBox)
        Dim ii As Long, lSum As Long, sSum As String
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = &H0
            ' Adding 100000000 gives a nine-digit number whose leading 1 is skipped. For example,
            ' 1234 becomes "100001234", so the pairs are "00", "00", "12" and "34".
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))
            ' The sum covers 128 to 253, the bytes before the checksum itself, plus 10, and is
            ' stored high byte first. A sum of 290 plus 10 is 300, which gives "012C", so &H01
            ' goes to 254 and &H2C to 255.
            For ii = 128 To 128 + 128 - 3
                lSum = lSum + BufferWholeBodyTx(ii)
            Next ii
            lSum = lSum + 10
            sSum = Right(Hex(lSum + &H10000), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(sSum, 2))  'checksum
            BufferWholeBodyTx(255) = Hex2Bin(Right(sSum, 2))
            ' The 128-byte block is copied to 256 to 383 in both branches, after its checksum is
            ' set.
            For ii = 128 To 128 + 127
                BufferWholeBodyTx(ii + 128) = BufferWholeBodyTx(ii)
            Next ii
        Else
            BufferWholeBodyTx(97) = &HFF
            BufferWholeBodyTx(132) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(135) = &HFF
            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF
            For ii = 128 To 128 + 127
                BufferWholeBodyTx(ii + 128) = BufferWholeBodyTx(ii)
            Next ii
        End If
    End Sub

    ''' <summary>
    ''' Marks the quantity block for an exported file: flag &amp;H80 at 97, count and checksum bytes
    ''' &amp;HFF, then the same mirror copy to 256 to 383.
    ''' </summary>
    Private Sub LoadProgQty2() '20130708
        Dim ii As Long

        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF
        For ii = 128 To 128 + 127
            BufferWholeBodyTx(ii + 128) = BufferWholeBodyTx(ii)
        Next ii

    End Sub

    'DC6688FL96P
    Private Function CalTimeout_DC6688FL96P(ByVal SelectWhichFrequency As Single) As Integer
        'unit 0.01 sec
        Dim TmpF1 As Single
        ' 20120921 original formula was (0.1) * Int(TmpF1 * 10) sec.
        ' 20140512 modified as follow, timeout need longer.
        ' 20140524 in order to fix DC-6688SLP-USB Rev2.0 problem.
        TmpF1 = 0.34 + 10.73 * (12 / SelectWhichFrequency) + 3.5
        ' The value is 3.84 plus 10.73 times 12 over the frequency, times ten and truncated: 12
        ' gives 14.57 and returns 145, while 24 gives 9.205 and returns 92. Lower frequencies give
        ' longer timeouts.
        Return Int(TmpF1 * 10)
    End Function

    'DC6688FL96P
    Public Function ReloadFile2_DC6688FL96P() As Integer
        ' Each file is reloaded only if a name is selected. Codes 1 and 2 are program check and
        ' load failures, 3 and 4 the same for data, 5 the custom file, and 0 means every selected
        ' file reloaded. Only the check failures show a message here.
        Dim iTemp As Integer

        If SelectedFileNameProgram <> "" Then
            iTemp = LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1))
            If iTemp Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            Else
                iTemp = Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program")
                If iTemp = 0 Then
                    Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                Else
                    Return 2
                End If
            End If
            ' The customer info texts are recomputed after each successful file, so CheckSum_Txt
            ' reflects every file loaded so far.
            UPdateCustomerInfo_DC6688FL96P() 'MCU File
        End If

        If SelectedFileNameData <> "" Then
            iTemp = LoadCusInfo.CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3))
            If iTemp Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            Else
                iTemp = Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data")
                If iTemp = 0 Then
                    Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                Else
                    Return 4
                End If
            End If
            UPdateCustomerInfo_DC6688FL96P() 'MCU File
        End If

        If SelectedFileNameCustom <> "" Then
            iTemp = LoadFileCustomSubProcedure(SelectedFileNameCustom, 6)
            If iTemp = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            End If
            UPdateCustomerInfo_DC6688FL96P() 'MCU File
        End If

        Return 0
    End Function
End Module
