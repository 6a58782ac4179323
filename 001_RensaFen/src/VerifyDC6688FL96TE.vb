''' <summary>
''' Verifies a DC6688 flash part through one of two ISP board paths and reports the outcome in the
''' shared AutoResult code: 0 for success, 1 for a failed read or verify, 2 for a failed hardware
''' command and 3 when the device cannot be opened. RunT_VerifyDC6688FL96TE first reloads the target
''' file, then dispatches on MSG_ISPBoard, either to Run3_VerifyDC6688FL96TE here or to
''' AutoDC6688FL96TE.Run2_DC6688FL96TE. Run3 runs two device sessions in sequence. The first reads
''' the lock byte, and only an unlocked part gets the second, which reads back the whole flash and
''' compares it with write.tmp. Progress and results are appended to the RichTextBox, each insert
''' continuing from the position the previous one returned.
''' </summary>
Module VerifyDC6688FL96TE
    Public Function RunT_VerifyDC6688FL96TE(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer

        ' AutoResult is reset before the dispatch, so a board name that matches neither branch
        ' returns 0.
        AutoResult = 0
        Dim CheckTarget As Integer = AutoDC6688FL96TE.ReloadFile2_DC6688FL96TE
        ' Any nonzero code from the reload counts as True and is returned as is, so no board work
        ' runs.
        If CheckTarget Then Return CheckTarget
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then Call Run3_VerifyDC6688FL96TE(Auto_RTB)
        If MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then Call AutoDC6688FL96TE.Run2_DC6688FL96TE(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)

        Return AutoResult
    End Function

    Public Sub Run3_VerifyDC6688FL96TE(ByRef RTB As System.Windows.Forms.RichTextBox)

        Dim GoVerify, GoVerifyProgram, GoVerifyData As Integer
        Dim ErrorCode As Integer = 0
        Dim MSG As String = ""
        Dim InsertColor As System.Drawing.Color
        Dim InsertStart As Long = 0
        Dim LockByte As Byte
        Dim BufferRead() As Byte
        Dim FileLength As Long


        ' MSG is still empty here, so this clears the box before the first message.
        RTB.Text = MSG
        MSG = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        ' InsertColor is used only to reach the shared Color members. The returned position feeds
        ' the next insert, so messages stay in order.
        InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)

        RTB.Refresh()

        ErrorCode = OpenDevice_EDP(B_Description, B_Serial, 94)
        If ErrorCode Then
            ShowErrA(ErrorCode, MSG_ISPBoard, True)
            MSG = "Failed !!"
            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        ' command.tmp must hold the command 03 buffer before the hardware call that uses the same
        ' command number.
        Call CommandCalBufferLock(03)
        Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        GoVerify = hardware_settings_usb2_01(03, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") 'Verify
        If GoVerify Then
            MSG = "Failed !!"
            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
            RTB.Refresh()
            AutoResult = 2
            ' On a hardware failure the device is closed before leaving. After an open failure
            ' there is no session to close.
            CloseDevice()
            Exit Sub
        End If

        'Read Lock---------------------------------------------------------------
        CloseDevice()
        ' The device is closed and given a 10 ms pause before read.tmp is parsed.
        System.Threading.Thread.Sleep(10)
        BufferRead = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
        ' A nonzero byte at the index equal to the requested length (&H400) is treated as a read
        ' failure. In that case nothing more is printed and the caret is not moved.
        If BufferRead(&H400) Then
            AutoResult = 1
        Else
            LockByte = BufferRead(4) '登入密碼.檢查鎖碼
            ' Only 0x33 leads to the full readback. 0x00 and any other value fall to the Else
            ' branch below and end with AutoResult 1.
            If LockByte = &H0 Then
                MSG = "No Readback Access"
                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
            ElseIf LockByte = &H33 Then
                MSG = "Normal Access"
                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Blue)
            Else
                MSG = "Unclassified !!"
                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                AutoResult = 1
            End If
            MSG = vbCrLf & vbCrLf & ". . ."
            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
            RTB.Refresh()
            If LockByte = &H33 Then
                Call CommandCalBufferLock(05)
                Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' The length of write.tmp sets how much of read.tmp is loaded, so both files are
                ' compared over the same size. For example, a 0x18000-byte write.tmp means the
                ' flag byte is checked at index 0x18000.
                FileLength = FileLen("write.tmp")

                'Bypass
                ErrorCode = OpenDevice_EDP(B_Description, B_Serial, 37)
                ' This second session opens with 37 rather than the 94 used for the lock check,
                ' and runs command 05 in place of 03.
                If ErrorCode Then
                    ShowErrA(ErrorCode, MSG_ISPBoard, True)
                    MSG = "Failed !!"
                    InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Sub
                End If
                GoVerify = hardware_settings_usb2_01(05, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") 'Verify
                If GoVerify Then
                    MSG = "Failed !!"
                    InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    CloseDevice()
                    Exit Sub
                End If
                CloseDevice()
                System.Threading.Thread.Sleep(10)
                BufferRead = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileLength, "read.tmp", "")
                ' This uses the same flag-byte check as the lock read, at index FileLength. It
                ' exits before the verify messages and before the caret moves.
                If BufferRead(FileLength) Then AutoResult = 1 : Exit Sub
                ' This must run before the checksum text below, which reads CheckSum(02) and
                ' CheckSum(04).
                Call CalculateCheckSumByDevice(2, BufferRead)

                ' The program range is 0 to CalBufferSize(ProgSize, 2) - 1, and the data range
                ' starts right after it. Both comparisons always run, but the data result is shown
                ' only for the cases below. A result of 0 means the files match.
                GoVerifyProgram = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1) 'Verify
                GoVerifyData = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1) 'Verify
                MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                If GoVerifyProgram = 0 Then
                    MSG = "Done !!"
                    InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Blue)
                Else
                    MSG = "Failed !!"
                    InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                    AutoResult = 1
                End If

                ' Data flash is reported only when SelectFlashSize parses below the part's
                ' threshold: 95, 63.5 or 48. For example, "64" on DC6688FL96TE/TET gives 64 < 95,
                ' so the data result is shown, while "96" skips it and ignores GoVerifyData. Other
                ' part names never show data. SelectFlashSize must hold text that Single.Parse
                ' accepts.
                Select Case SelectWhichPartNo2
                    Case "DC6688FL96TE/TET"
                        If Single.Parse(SelectFlashSize) < 95 Then
                            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                            If GoVerifyData = 0 Then
                                MSG = "Done !!"
                                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Blue)
                            Else
                                MSG = "Failed !!"
                                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                                AutoResult = 1
                            End If
                        End If
                    Case "DC6688FL64TE/TET"
                        If Single.Parse(SelectFlashSize) < 63.5 Then
                            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                            If GoVerifyData = 0 Then
                                MSG = "Done !!"
                                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Blue)
                            Else
                                MSG = "Failed !!"
                                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                                AutoResult = 1
                            End If
                        End If
                    Case "DC6688FL48T/TT"
                        If Single.Parse(SelectFlashSize) < 48 Then
                            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                            If GoVerifyData = 0 Then
                                MSG = "Done !!"
                                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Blue)
                            Else
                                MSG = "Failed !!"
                                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                                AutoResult = 1
                            End If
                        End If
                End Select

                ' Right(Hex(...), 4) keeps the low four hex digits, so &H12345 is shown as 0x2345.
                ' A short value is not padded, so &HAB is shown as 0xAB.
                MSG = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Microsoft.VisualBasic.Right(Hex(CheckSum(02)), 4)
                ' The data checksum follows the same part and size thresholds as the data verify
                ' above, so the two always appear together.
                Select Case SelectWhichPartNo2
                    Case "DC6688FL96TE/TET"
                        If Single.Parse(SelectFlashSize) < 95 Then
                            MSG = MSG & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Microsoft.VisualBasic.Right(Hex(CheckSum(04)), 4)
                        End If
                    Case "DC6688FL64TE/TET"
                        If Single.Parse(SelectFlashSize) < 63.5 Then
                            MSG = MSG & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Microsoft.VisualBasic.Right(Hex(CheckSum(04)), 4)
                        End If
                    Case "DC6688FL48T/TT"
                        If Single.Parse(SelectFlashSize) < 48 Then
                            MSG = MSG & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Microsoft.VisualBasic.Right(Hex(CheckSum(04)), 4)
                        End If
                End Select
                ' The checksum lines are inserted in black in a single call, after all the Done or
                ' Failed results.
                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
            Else
                ' A part that is not at 0x33 is never read back. Program, and data where the size
                ' threshold allows, are printed as Failed without any comparison.
                MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                MSG = "Failed !!"
                InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                Select Case SelectWhichPartNo2
                    Case "DC6688FL96TE/TET"
                        If Single.Parse(SelectFlashSize) < 95 Then
                            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                            MSG = "Failed !!"
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                        End If
                    Case "DC6688FL64TE/TET"
                        If Single.Parse(SelectFlashSize) < 63.5 Then
                            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                            MSG = "Failed !!"
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                        End If
                    Case "DC6688FL48T/TT"
                        If Single.Parse(SelectFlashSize) < 48 Then
                            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Black)
                            MSG = "Failed !!"
                            InsertStart = InsertTextInRTB(RTB, InsertStart, MSG, InsertColor.Red)
                        End If
                End Select
                ' This also covers the 0x00 case, which otherwise only printed its status.
                AutoResult = 1
            End If

            ' The caret moves to the end of the inserted text. This runs on every path except the
            ' early exits above.
            RTB.SelectionStart = InsertStart
            RTB.Refresh()
        End If

    End Sub

End Module
