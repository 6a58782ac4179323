' Programs DC6688FL32E/ET and DC6688FL16E/ET parts through an ISP board and a USB DLL, and builds
' the setup image written with the code. RunT_DC6688FL32E first reloads the selected program, data
' and custom files, then picks a flow by the board name in MSG_ISPBoard. The EDP board runs Run3
' (erase, program, verify, optional lock, customer-info check); the SLP boards run Run2 (read
' ProgUserID, fill BufferWholeBodyTx, send write.tmp to the board, optionally program the IC).
' OutFile_DC6688FL32E builds the same image and saves it to a file instead. All steps share
' module-level globals, chiefly BufferWholeBodyTx, BufferLock and AutoResult, and pass data to the
' DLL through write.tmp, read.tmp and the command files.
Imports System.Math
Imports System.IO

Module AutoDC6688FL32E
    ''' <summary>
    ''' Returns the nonzero code (1 to 5) from ReloadFile2_DC6688FL32E if reloading fails, otherwise
    ''' the AutoResult left by the chosen flow: 1 for a read-back or verify mismatch, 2 for a failed
    ''' DLL operation, 3 for a device that would not open. AutoResult is reset first so an earlier
    ''' run's failure cannot leak through. A board name matching neither branch runs nothing and
    ''' returns 0.
    ''' </summary>
    Public Function RunT_DC6688FL32E(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, _
                      ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer

        AutoResult = 0
        Dim Result As Integer = ReloadFile2_DC6688FL32E()
        If (Result <> 0) Then
            Return Result
        End If

        ' The EDP board gets the erase/program/lock sequence of Run3; the SLP board revisions get
        ' Run2, which also takes the voltage, quantity, ID and IC-programming settings.
        If (MSG_ISPBoard = "DC6688EDP-USB Rev2.0") Then
            Call Run3_DC6688FL32E(Auto_RTB, PLK_CKB)
        ElseIf (MSG_ISPBoard = "DCT-SLP Rev3.3") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (MSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
            Call Run2_DC6688FL32E(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If
        Return AutoResult
    End Function

    ''' <summary>
    ''' With GenTmp False, reads ProgUserID from the board (P4), builds the image (P1), saves it to
    ''' write.tmp, sends it to the board (P2) and, when ProgIC is set, programs the IC (P3),
    ''' stopping as soon as AutoResult is nonzero. With GenTmp True only write.tmp is produced, with
    ''' ProgUserID forced to 255.
    ''' </summary>
    Public Sub Run2_DC6688FL32E(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, _
                           ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short)

        AutolCurPos = 0
        Err_ShowEn = True
        If (GenTmp = False) Then
            ' P4 must run before P1, because P1 copies ProgUserID, which P4 sets from the board,
            ' into byte 31 of the image.
            AutolCurPos = Run2_DC6688FL32E_P4(AutolCurPos, RTB) '---Read AT29LV128 for Project ID
            If AutoResult <> 0 Then Exit Sub

            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255) '--- Initial BufferWholeBodyTx
            ' P1 returns False when the voltage entry is rejected, which skips saving and
            ' programming.
            If Run2_DC6688FL32E_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                Call SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                If OwTmpF() = False Then
                    Exit Sub
                End If
                ' P2 clears the text box and starts the log at AutolCurPos; P3 appends after the
                ' position P2 returns.
                AutolCurPos = Run2_DC6688FL32E_P2(AutolCurPos, RTB)
                If AutoResult = 0 And ProgIC = True Then
                    AutolCurPos = Run2_DC6688FL32E_P3(AutolCurPos, RTB, item)
                End If
            End If
        Else
            ' No board is read in this mode, so byte 31 of the image gets 255.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255) '--- Initial BufferWholeBodyTx
            If Run2_DC6688FL32E_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                Call SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills header fields of BufferWholeBodyTx from the form controls and global selections. The
    ''' caller must initialize the buffer first, since fields not set here (quantity and ID for
    ''' other accounts) keep whatever was there. Sets AutoResult 1 and returns False only when the
    ''' voltage check fails.
    ''' </summary>
    Private Function Run2_DC6688FL32E_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, _
                               ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox) As Boolean
        Dim i, k As Long
        Dim CkDone As Long
        Dim StrA As String

        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6688FL32E_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ' Byte 40 is 51 unless the lock box is checked, in which case it is 0.
        BufferWholeBodyTx(40) = 51
        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = 0
        End If

        BufferWholeBodyTx(8) = 25
        ' SelectedItem is taken as a count k over ten slots at bytes 16 to 25: the first k get 0,
        ' the rest 0xFF. For k = 3, bytes 16 to 18 become 0 and bytes 19 to 25 become 0xFF.
        k = DEV_CBB.SelectedItem
        For i = 0 To k - 1
            BufferWholeBodyTx(16 + i) = &H0
        Next
        For i = k To 10 - 1
            BufferWholeBodyTx(16 + i) = &HFF
        Next

        Call LoadClockSelectionToWholwBodyTx()
        Call StoreCustomerInfoB_SL_V2_0()
        Call LoadLCDisplayToWholwBodyTx()
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)
        CkDone = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        ' Splits the frequency value into high and low bytes via its hex text. Adding 65536 gives
        ' five hex digits, so for 0x1234 the text is 11234; Mid(...,2,2) yields 12 for byte 88 and
        ' Right yields 34 for byte 89. This holds for values 0 to 65535.
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(CkDone) + 65536), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(CkDone) + 65536), 2))

        ' Only the develop and qatester accounts set the quantity and ID fields; for other
        ' accounts those bytes stay as the caller initialized them.
        If (frm_login.Account = "develop") Or (frm_login.Account = "qatester") Then
            StrA = QTY_TB.Text
            Call LoadProgQty(StrA, QTY_CKB)
        End If
        If (frm_login.Account = "develop") Or (frm_login.Account = "qatester") Then
            StrA = MSK_TB.Text
            Call LoadCheckID(StrA, ID_CKB)
        End If
        BufferWholeBodyTx(31) = ProgUserID
        ' Byte 85 holds 0xFF when the buzzer box is checked, 0x55 otherwise.
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        Call PROG_PinLocation()

        BufferWholeBodyTx(84) = &HD5
        BufferWholeBodyTx(86) = 20

        Call PutSignature()
        Call PutProjectID()
        Run2_DC6688FL32E_P1 = True
    End Function
    ''' <summary>
    ''' Sends write.tmp through the SLP board and verifies it by reading it back into read.tmp,
    ''' returning the updated log position. After DN_mcs_A succeeds, it saves the write and read
    ''' command buffers for item 1 to command.tmp and command2.tmp and runs DLL operation 7. It then
    ''' resets and closes the device and compares the two files. A log entry is added only when
    ''' every step passed.
    ''' </summary>
    Private Function Run2_DC6688FL32E_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim DLLResult, result, ProgResult As Integer
        Dim VeriResult As Integer
        Dim DeviceHandle As Integer
        Dim Temp As String
        Dim i As Long
        Dim BufferReadTmp() As Byte
        Dim FileLength, tmpP As Long
        Temp = ""
        RTB.Text = Temp

        ' DN_mcs_A reports failure through AutoResult; on failure the function exits without
        ' touching the device again, and its return value stays at the default 0.
        DN_mcs_A("v00001090", "SettingFile\0x00001090\SL_0x00001090-ID.tmp", "SettingFile\0x00001090\SL_0x00001090-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then
            Exit Function
        Else

            Temp = vbCrLf + vbCrLf + "b) Image File" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . .(25seconds)"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)
            RTB.Refresh()
            ' DoEvents lets the text box repaint before the long blocking DLL call below.
            Application.DoEvents()

            Call CommandCalBufferLock_w(1)
            Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Call CommandCalBufferLock_r(1)
            Call SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
            ' The length of write.tmp fixes both how many bytes are read back and the verify
            ' range.
            FileLength = FileLen("write.tmp")
            ' OpenDevice returns 0 on success; any other value is an error code passed to
            ' ShowErrA.
            DeviceHandle = DLL.OpenDevice(B_Description, B_Serial, 2)
            If DeviceHandle = 0 Then
                ''20130208 修改因為DC6688F是兩個item 一個寫正常ㄧ個寫32K
                ProgResult = _
                DLL.hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)


                If ProgResult <> 0 Then
                    DLL.CloseDevice()
                    Temp = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                    RTB.Refresh()

                    AutoResult = 2
                    Exit Function
                End If
            Else
                Call ShowErrA(DeviceHandle, MSG_ISPBoard, True)
                Temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                RTB.Refresh()

                AutoResult = 3
                Exit Function
            End If
            ' read.tmp is only read after the pause, the board reset and CloseDevice.
            System.Threading.Thread.Sleep(1300)
            DLL.ResetXilinx(20, 1300)
            DLL.CloseDevice()
            BufferReadTmp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileLength, "read.tmp", "")
            tmpP = FileLength
            ' The byte at index FileLength, just past the image data, must be 0; anything else
            ' counts as a read-back failure (AutoResult 1), and the comparison is not run.
            If BufferReadTmp(tmpP) <> 0 Then
                'add checksum of "ff ff 00 00 30 41 ff ff 
                AutoResult = 1
                Exit Function
            End If
            ' Compares bytes 0 to FileLength-1 of write.tmp and read.tmp. The first argument is
            ' the length in 16-byte rows, so a 1024-byte file passes 64; CInt rounds a fractional
            ' quotient.
            VeriResult = DC_Verify(CInt(FileLength / 16), "write.tmp", "read.tmp", 0, FileLength - 1, 1)

            Temp = vbCrLf + vbCrLf + "Verifying Image File. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)

            If VeriResult = 0 Then
                Temp = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Blue)
            Else
                Temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
            End If

            If VeriResult <> 0 Then
                AutoResult = 1
                Exit Function
            End If


        End If

        ' Reached with AutoResult 0 only on full success, since every failure above exits early.
        If AutoResult = 0 Then
            Call Add_LogFile()
        End If
        RTB.Refresh()
        Application.DoEvents()
        Run2_DC6688FL32E_P2 = lCurPos
    End Function
    ''' <summary>
    ''' Programs the IC through the SLP board using the command pair for item, with a timeout
    ''' derived from the selected clock frequency. Success is reported as done, and the final result
    ''' is read from the board's LED. Sets AutoResult 2 when the DLL operation fails and 3 when the
    ''' device will not open.
    ''' </summary>
    Private Function Run2_DC6688FL32E_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long

        Dim DLLResult, result, ProgResult As Integer
        Dim VeriResult As Integer
        Dim DeviceHandle As Integer
        Dim Temp As String
        Temp = vbCrLf + vbCrLf + "2) Programming IC" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        Call CommandCalBufferLock_w(item)
        Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Call CommandCalBufferLock_r(item)
        Call SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        ' Ten times the timeout setting, truncated; see CalTimeout_DC6688FL32E.
        Dim temp1 As Integer = CalTimeout_DC6688FL32E(SelectWhichFrequency)
        DeviceHandle = DLL.OpenDevice(B_Description, B_Serial, 11)
        If DeviceHandle = 0 Then
            ProgResult = DLL.hardware_settings_usb_02(item, "", temp1, 0, "write.tmp", "read.tmp", 0)
            If ProgResult <> 0 Then
                ' On failure the board is reset before closing; the success path only closes.
                DLL.ResetXilinx(20, 1300)
                DLL.CloseDevice()
                Temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

                RTB.Refresh()

                AutoResult = 2
                Exit Function
            End If
            Temp = "Done !!" + vbCrLf + vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Blue)
            Temp = "Result checks LED on board."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)
            RTB.Refresh()
        Else
            Call ShowErrA(DeviceHandle, MSG_ISPBoard, True)
            Temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

            RTB.Refresh()

            AutoResult = 3
            Exit Function
        End If
        DLL.CloseDevice()

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Run2_DC6688FL32E_P3 = lCurPos
    End Function
    ''' <summary>
    ''' Reads 128 bytes from the board into Temp and, on success, takes byte 31 as ProgUserID. Temp
    ''' is declared with two elements, so reading index 31 needs the call to hand back an array of
    ''' at least 32 bytes.
    ''' </summary>
    Private Function Run2_DC6688FL32E_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim Temp(1) As Byte
        Call Read_AT29LV_128byte(lCurPos, RTB, Temp)
        If AutoResult = 0 Then
            ProgUserID = Temp(31)
        End If

        Run2_DC6688FL32E_P4 = lCurPos

    End Function
    ''' <summary>
    ''' Runs the full EDP-board sequence: erase (command 1, open mode 94), program (command 5, mode
    ''' 37), read back and verify the program and data areas, and print checksums. It then
    ''' optionally locks (commands 4 then 3) and writes and checks customer info (commands 6 then
    ''' 3). Open failures set AutoResult 3 and DLL errors set 2, and both end the sub at once. A
    ''' nonzero status byte after a read-back also ends it, while comparison mismatches set
    ''' AutoResult 1 and let the later stages run.
    ''' </summary>
    Public Sub Run3_DC6688FL32E(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)
        Dim VeriResult1, VeriResult2, result, ProgResult As Integer
        Dim DeviceHandle As Integer
        Dim Temp As String
        Dim BufferReadTmp() As Byte
        Dim FileLength, tmpP As Long
        Dim DataLoT, DataHiT As Byte

        Temp = ""
        RTB.Text = Temp

        Dim lCurPos As Long = 0

        DataLoT = &HFF

        '--- Erase ---
        Temp = "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)

        RTB.Refresh()

        ' The command file written here serves both the erase and the program call; the program
        ' stage writes no new one.
        Call CommandCalBufferLock(1)
        Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        FileLength = FileLen("write.tmp")
        ' Open mode 94 is used for the erase, lock and customer-info stages; programming opens
        ' with 37.
        DeviceHandle = DLL.OpenDevice_EDP(B_Description, B_Serial, 94)
        If DeviceHandle = 0 Then
            ProgResult = _
            DLL.hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If ProgResult <> 0 Then
                DLL.CloseDevice()
                Temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

                RTB.Refresh()

                AutoResult = 2
                Exit Sub
            End If
        Else
            Call ShowErrA(DeviceHandle, MSG_ISPBoard, True)
            Temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

            RTB.Refresh()

            AutoResult = 3
            Exit Sub
        End If
        DLL.CloseDevice()

        '--- Program ---
        DeviceHandle = DLL.OpenDevice_EDP(B_Description, B_Serial, 37)
        If DeviceHandle = 0 Then
            ProgResult = _
            DLL.hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If ProgResult <> 0 Then
                DLL.CloseDevice()
                Temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

                RTB.Refresh()

                AutoResult = 2
                Exit Sub
            End If
        Else
            Call ShowErrA(DeviceHandle, MSG_ISPBoard, True)
            Temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

            RTB.Refresh()

            AutoResult = 3
            Exit Sub
        End If
        DLL.CloseDevice()

        System.Threading.Thread.Sleep(10)
        ' Reads FileLength bytes of read.tmp; the byte at index FileLength must be 0, or the sub
        ' stops with AutoResult 1 before any checksum or verify.
        BufferReadTmp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileLength, "read.tmp", "")
        tmpP = FileLength
        'add checksum of "ff ff 00 00 30 41 ff ff 
        If BufferReadTmp(tmpP) <> 0 Then
            AutoResult = 1
            Exit Sub
        Else

            ' Runs on the read-back buffer before the checksum text below, which prints
            ' CheckSum(2) and CheckSum(4).
            CalculateCheckSumByDevice(2, BufferReadTmp)

            ' The program area is checked from 0 to CalBufferSize(ProgSize, 2)-1 and the data area
            ' from there to LastBufferProgramIndex + LastBufferDataIndex - 1. Both comparisons
            ' always run, even when only one is reported.
            VeriResult1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
            VeriResult2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

            Temp = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)
            ' A program-area mismatch marks AutoResult 1 but does not stop the data, lock and
            ' customer-info steps.
            If VeriResult1 = 0 Then
                Temp = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Blue)
            Else
                Temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                AutoResult = 1
            End If

            ' The data-area result counts only for the 16E part, or for the 32E part with a flash
            ' size below 31.5. At other 32E sizes VeriResult2 is ignored, and any other part name
            ' reports neither.
            Select Case SelectWhichPartNo2 'DC6688FL32E/ET  DC6688FL16E/ET
                Case "DC6688FL32E/ET"
                    If Single.Parse(SelectFlashSize) < 31.5 Then
                        Temp = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)
                        If VeriResult2 = 0 Then
                            Temp = "Done !!"
                            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Blue)
                        Else
                            Temp = "Failed !!"
                            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                            AutoResult = 1
                        End If
                    End If
                Case "DC6688FL16E/ET"
                    Temp = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)
                    If VeriResult2 = 0 Then
                        Temp = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Blue)
                    Else
                        Temp = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                        AutoResult = 1
                    End If
            End Select

            ' Right(Hex(x + 65536), 4) prints the low 16 bits as four hex digits: 0x1A2B gives
            ' 11A2B and then 1A2B. The data checksum line follows the same part and size rule as
            ' the data verify.
            Temp = vbCrLf + vbCrLf + "Check Sum for Program Flash Memory: 0x" + Right(Hex(CheckSum(2) + 65536), 4)
            Select Case SelectWhichPartNo2 'DC6688FL32E/ET  DC6688FL16E/ET
                Case "DC6688FL32E/ET"
                    If Single.Parse(SelectFlashSize) < 31.5 Then
                        Temp = Temp + vbCrLf + vbCrLf + "Check Sum for Data Flash Memory: 0x" + Right(Hex(CheckSum(4) + 65536), 4)
                    End If
                Case "DC6688FL16E/ET"
                    Temp = Temp + vbCrLf + vbCrLf + "Check Sum for Data Flash Memory: 0x" + Right(Hex(CheckSum(4) + 65536), 4)
            End Select
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)

            RTB.SelectionStart = lCurPos
            RTB.Refresh()

            '--- Lock ---
            If CKB.CheckState = CheckState.Checked Then
                Temp = vbCrLf + vbCrLf + "Locking," + vbCrLf + "Verifying. . ."
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)

                RTB.Refresh()

                DeviceHandle = DLL.OpenDevice_EDP(B_Description, B_Serial, 94)
                If DeviceHandle = 0 Then
                    Call CommandCalBufferLock(4)
                    '--- 為了讓 Data FF FF 產生 FF FF 而不是AA AA，所以再加一個command A4 to LOCK ---
                    If CKB.CheckState = CheckState.Checked Then
                        BufferLock(2) = 0
                    End If
                    Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

                    ProgResult = _
                    DLL.hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                    '--- 為了驗證改為A6 為了讀出 5,4 ---
                    Call CommandCalBufferLock(3)
                    Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

                    ProgResult = _
                    DLL.hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    If ProgResult <> 0 Then
                        DLL.CloseDevice()
                        Temp = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

                        RTB.Refresh()

                        AutoResult = 2
                        Exit Sub
                    End If
                Else
                    Call ShowErrA(DeviceHandle, MSG_ISPBoard, True)
                    Temp = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)

                    RTB.Refresh()

                    AutoResult = 3
                    Exit Sub
                End If
                DLL.CloseDevice()

                System.Threading.Thread.Sleep(10)
                ' Reads a fixed 1024 bytes back; byte 1024 must again be 0, and the lock counts as
                ' done only when byte 4 of the read-back is 0.
                BufferReadTmp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
                tmpP = 1024
                'add checksum of "ff ff 00 00 30 41 ff ff 
                If BufferReadTmp(tmpP) <> 0 Then
                    AutoResult = 1
                    Exit Sub
                Else
                    DataHiT = BufferReadTmp(4)
                    If (CKB.CheckState = CheckState.Checked And DataHiT = 0) Then
                        Temp = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Blue)
                    Else
                        Temp = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                        AutoResult = 1
                    End If

                    RTB.SelectionStart = lCurPos
                    RTB.Refresh()
                End If
            End If

            '--- Verify Customer Info ---
            Temp = vbCrLf + vbCrLf + "Verifying Customer Info" + vbCrLf + ". . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Black)
            RTB.Refresh()

            ' StoreCustomerInfo_ISP_bySPI runs after the command 6 buffer is built and before it
            ' is saved to command.tmp; command 3 then reads the result back.
            DeviceHandle = DLL.OpenDevice_EDP(B_Description, B_Serial, 94)
            If DeviceHandle = 0 Then
                Call CommandCalBufferLock(6)
                Call StoreCustomerInfo_ISP_bySPI()
                Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ProgResult = _
                DLL.hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                Call CommandCalBufferLock(3)
                Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ProgResult = _
                DLL.hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If ProgResult <> 0 Then
                    DLL.CloseDevice()
                    Temp = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                    RTB.Refresh()

                    AutoResult = 2
                    Exit Sub
                End If
            Else
                Call ShowErrA(DeviceHandle, MSG_ISPBoard, True)
                Temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                RTB.Refresh()

                AutoResult = 3
                Exit Sub
            End If
            System.Threading.Thread.Sleep(10)
            DLL.CloseDevice()
            BufferReadTmp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            tmpP = 1024
            'add checksum of "ff ff 00 00 30 41 ff ff 
            If BufferReadTmp(tmpP) <> 0 Then
                AutoResult = 1
                Exit Sub
            Else
                ' Read-back bytes 8 to 13 must hold model, version and checksum, low byte first:
                ' for Model_Txt 12AB, byte 8 must equal AB and byte 9 must equal 12. These texts
                ' are set by UPdateCustomerInfo_DC6688FL32E during reload.
                If (BufferReadTmp(8) = Hex2Bin(Right(Model_Txt, 2))) And _
                   (BufferReadTmp(9) = Hex2Bin(Left(Model_Txt, 2))) And _
                   (BufferReadTmp(10) = Hex2Bin(Right(Version_Txt, 2))) And _
                   (BufferReadTmp(11) = Hex2Bin(Left(Version_Txt, 2))) And _
                   (BufferReadTmp(12) = Hex2Bin(Right(CheckSum_Txt, 2))) And _
                   (BufferReadTmp(13) = Hex2Bin(Left(CheckSum_Txt, 2))) Then
                    result = 0
                Else
                    result = 1
                End If

                If result = 0 Then
                    Temp = "Done !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Blue)
                Else
                    Temp = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Temp, Color.Red)
                    AutoResult = 1
                End If

                RTB.SelectionStart = lCurPos
                RTB.Refresh()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the same image as the SLP flow without touching the board and saves it where the user
    ''' chooses. LoadProgQty2 overrides the quantity fields after P1, so the file carries byte 97 =
    ''' 0x80 and no quantity count. A cancelled dialog only deletes write2.tmp.
    ''' </summary>
    Public Sub OutFile_DC6688FL32E(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, _
                           ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim cnt, index1, length As Long
        Dim checksum As Integer
        Dim RegPath, filepath, directory As String

        ' A reload or voltage failure ends the sub before any temp file is written.
        If ReloadFile2_DC6688FL32E() <> 0 Then Exit Sub
        Call ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255) '--- Initial BufferWholeBodyTx
        If Run2_DC6688FL32E_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = False Then Exit Sub
        LoadProgQty2()
        Call SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        ' Any error from here on jumps to err00, which shows the error message. That includes Rename failing
        ' when a file of the chosen name already exists in the application folder.
        On Error GoTo err00

        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"

        If Save_DB.ShowDialog() = DialogResult.OK And Save_DB.FileName <> "" Then
            directory = My.Application.Info.DirectoryPath
            Dim FilenameProgramTmp As String = "\write2.tmp"
            ' Only the file-name part of the dialog path is used for the rename. The renamed file
            ' is copied to the chosen folder and then deleted from the application folder.
            Rename(directory + FilenameProgramTmp, directory + "\" + Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(directory + "\" + Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(directory + "\" + Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
        End If
        Exit Sub
err00:
        DisplayErrMessage(ShowMsgMode, "Output File Fail! " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Sets Model_Txt, Version_Txt and CheckSum_Txt to four hex digits each, the low 16 bits of the
    ''' value. For the 32E part the checksum depends on flash size: below 31.5 it is CheckSum(1) +
    ''' CheckSum(3) + 0x1FF00, at 31.5 it is CheckSum(1) + 0x1FF00, and at 32 it is CheckSum(1)
    ''' alone. Any other size leaves CheckSum_Txt unchanged. With CheckSum(1) 0x1234 and CheckSum(3)
    ''' 0x0010, 0x1244 + 0x1FF00 + 0x10000 = 0x31144, shown as 1144.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6688FL32E()
        Model_Txt = Right(Hex(CustModel + 65536), 4)
        Version_Txt = Right(Hex(CustVersion + 65536), 4)

        Select Case SelectWhichPartNo2 'DC6688FL32E/ET  DC6688FL16E/ET
            Case "DC6688FL32E/ET"
                If Single.Parse(SelectFlashSize) < 31.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FF00 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FF00 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 32 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + 65536), 4)
                End If

            Case "DC6688FL16E/ET"
                CheckSum_Txt = Right(Hex(CheckSum(1) + 65536), 4)

        End Select

    End Sub
    ''' <summary>
    ''' Lays out the display area at bytes 48 to 79, first blanked with spaces. The part name goes
    ''' from 48, the model from 64 with ':' at 68, the version from 69 with ':' at 73, and the
    ''' checksum from 74. The checksum follows the same part and flash-size rule as
    ''' UPdateCustomerInfo_DC6688FL32E.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim i As Integer
        Dim StrA As String

        For i = 48 To 79
            BufferWholeBodyTx(i) = &H20
        Next

        Select Case SelectWhichPartNo2 'DC6688FL32E/ET  DC6688FL16E/ET
            Case "DC6688FL32E/ET"
                StrA = "DC6688FL32E"
                StringToCharArray(StrA, 48)
            Case "DC6688FL16E/ET"
                StrA = "DC6688FL16E"
                StringToCharArray(StrA, 48)
        End Select

        Call PutProjectID_to_LCD()
        StrA = Right(Hex(CustModel + 65536), 4)
        StringToCharArray(StrA, 64)
        '--- ':' after Model Code ---
        BufferWholeBodyTx(&H44) = &H3A
        StrA = Right(Hex(CustVersion + 65536), 4)
        StringToCharArray(StrA, 69)
        '--- ':' after Version ---
        BufferWholeBodyTx(&H49) = &H3A

        Select Case SelectWhichPartNo2 'DC6688FL32E/ET  DC6688FL16E/ET
            Case "DC6688FL32E/ET"

                If Single.Parse(SelectFlashSize) < 31.5 Then
                    StrA = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FF00 + 65536), 4)
                    StringToCharArray(StrA, 74)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    StrA = Right(Hex(CheckSum(1) + &H1FF00 + 65536), 4)
                    StringToCharArray(StrA, 74)
                ElseIf Single.Parse(SelectFlashSize) = 32 Then
                    StrA = Right(Hex(CheckSum(1) + 65536), 4)
                    StringToCharArray(StrA, 74)
                End If

            Case "DC6688FL16E/ET"
                StrA = Right(Hex(CheckSum(1) + 65536), 4)
                StringToCharArray(StrA, 74)

        End Select

    End Sub
    ''' <summary>
    ''' With the ID box checked, byte 99 becomes 0 and an eight-digit hex StrA fills bytes 100 to
    ''' 103 in order, so 0A1B2C3D gives 0A, 1B, 2C, 3D. Otherwise all five bytes are 0xFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox)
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
    ''' With the quantity box checked, byte 97 becomes 0 and the decimal count is stored as eight
    ''' digits, two per byte, in bytes 132 to 135. Adding 100000000 pads the count, so 1234 becomes
    ''' 100001234 and the pairs 00, 00, 12, 34 go through Hex2Bin. This covers counts from 0 to
    ''' 99999999.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox)
        Dim Buffer_I As Long
        Dim SumQty As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = 0
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))
            ' The checksum is the sum of bytes 0x80 to 0xFD plus 10, stored as its low 16 bits,
            ' high byte first, in bytes 254 and 255. It is taken after the count bytes are
            ' written, so it covers them.
            For Buffer_I = &H80 To &HFD
                SumQty = SumQty + BufferWholeBodyTx(Buffer_I)
            Next
            SumQty = SumQty + 10

            Dim temp As String
            temp = Right(Hex(SumQty + 65536), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(temp, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(temp, 2))
            ' The whole 0x80 to 0xFF block, checksum included, is copied to 0x100 to 0x17F, so the
            ' copy must come last.
            For Buffer_I = &H80 To &HFF
                BufferWholeBodyTx(Buffer_I + &H80) = BufferWholeBodyTx(Buffer_I)
            Next
        Else
            ' Unchecked stores no count and no checksum, but still mirrors the block.
            BufferWholeBodyTx(97) = &HFF
            BufferWholeBodyTx(132) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(135) = &HFF
            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF
            For Buffer_I = &H80 To &HFF
                BufferWholeBodyTx(Buffer_I + &H80) = BufferWholeBodyTx(Buffer_I)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Marks byte 97 with 0x80, blanks the count and checksum bytes with 0xFF, and mirrors 0x80 to
    ''' 0xFF into 0x100 to 0x17F as LoadProgQty does; only the output-file path uses it.
    ''' </summary>
    Private Sub LoadProgQty2()
        Dim Buffer_I As Long
        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF
        For Buffer_I = &H80 To &HFF
            BufferWholeBodyTx(Buffer_I + &H80) = BufferWholeBodyTx(Buffer_I)
        Next
    End Sub
    ''' <summary>
    ''' Computes 0.34 + 10.73 × (12 / frequency) + 3.5, then multiplies by ten and truncates. At 12
    ''' the setting is 14.57 and the result 145; at 24 it is 9.205 and the result 92.
    ''' </summary>
    Private Function CalTimeout_DC6688FL32E(ByVal SelectWhichFrequency As Single) As Integer

        Dim TimeOutSetting As Single

        TimeOutSetting = 0.34 + 10.73 * (12 / SelectWhichFrequency) + 3.5

        CalTimeout_DC6688FL32E = Int(TimeOutSetting * 10)

        Exit Function

    End Function
    ''' <summary>
    ''' Re-reads each selected program, data and custom file, skipping any with an empty name, and
    ''' refreshes the customer-info texts after each successful load. Returns 0 when all succeed,
    ''' otherwise the first failure: 1 program check, 2 program load, 3 data check, 4 data load, 5
    ''' custom load. Codes 1, 3 and 5 also show a message.
    ''' </summary>
    Function ReloadFile2_DC6688FL32E() As Integer

        If SelectedFileNameProgram <> "" Then
            If CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                Call DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") <> 0 Then
                    Return 2
                Else
                    Call Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                End If
                Call UPdateCustomerInfo_DC6688FL32E()
            End If

        End If
        If SelectedFileNameData <> "" Then
            If CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                Call DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            Else
                If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") <> 0 Then
                    Return 4
                Else
                    Call Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                End If
                Call UPdateCustomerInfo_DC6688FL32E()
            End If
        End If

        If SelectedFileNameCustom <> "" Then
            ' Only a return of 1 counts as failure here, while the file checks above treat any
            ' nonzero value as failure.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 6) = 1 Then
                Call DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            End If
            Call UPdateCustomerInfo_DC6688FL32E()
        End If

        Return 0

    End Function

End Module
