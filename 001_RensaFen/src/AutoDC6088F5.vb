' Reloads the selected program file and, for one specific board string, runs an erase, program and
' verify pass over USB, then an optional lock step, reporting progress in a RichTextBox. Each
' device session writes a command buffer to command.tmp, opens the device, runs
' hardware_settings_usb2_DC6088F5 with a mode number and then closes the device, and its results
' come back through read.tmp. The outcome travels in the shared AutoResult: 0 for success, 1 for a
' readback or verify failure, 2 for a failed hardware call and 3 for a failed device open.
Option Strict Off
Option Explicit On
Module AutoDC6088F5
    ''' <summary>
    ''' If the reload fails, its code is returned unchanged, so Run3 never starts on a stale image.
    ''' AutoResult is reset first, so any board string other than the one tested yields 0.
    ''' </summary>
    Public Function RunT_DC6088F5(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox) As Integer
        Dim ReloadFileResult As Integer

        AutoResult = 0

        ReloadFileResult = ReloadFile2_DC6088F5()
        If ReloadFileResult <> 0 Then
            Return ReloadFileResult
        End If

        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Call Run3_DC6088F5(Auto_RTB, PLK_CKB)
        End If

        Return AutoResult
    End Function
    ''' <summary>
    ''' Runs a mode 1 session, then a mode 5 session, then compares write.tmp with read.tmp. Each
    ''' InsertTextInRTB call returns the next insertion position in FPtrTmp, which feeds the
    ''' following call, so the messages append in order.
    ''' </summary>
    Public Sub Run3_DC6088F5(ByRef RTB As System.Windows.Forms.RichTextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox)
        Dim VerifyResult, Status, OpenResult As Integer
        Dim ErrMsg As String = ""
        RTB.Text = ErrMsg
        Dim ReadData As Byte()
        Dim Flen, readback_num As Long
        Dim FPtrTmp As Long
        FPtrTmp = 0
        ErrMsg = "Erasing," & vbNewLine & "Programming," & vbNewLine & "Verifying. . ."
        FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Black)
        RTB.Refresh()

        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        ' The byte length of write.tmp is taken before any hardware call and is later used as the
        ' readback length.
        Flen = FileLen("write.tmp")

        OpenResult = OpenDevice(B_Description, B_Serial, 94)
        If OpenResult = 0 Then
            ' On failure after a successful open, the device is closed before exiting. When the
            ' open itself failed, there is no session to close.
            Status = hardware_settings_usb2_DC6088F5(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            If Status <> 0 Then
                ErrMsg = "Failed !!"
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                RTB.Refresh()

                Call CloseDevice()
                AutoResult = 2

                Exit Sub
            End If

        Else
            Call ShowErrA(OpenResult, MSG_ISPBoard, True)

            ErrMsg = "Failed !!"
            FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
            RTB.Refresh()

            AutoResult = 3

            Exit Sub
        End If

        Call CloseDevice()

        OpenResult = OpenDevice(B_Description, B_Serial, 37)
        If OpenResult = 0 Then
            Status = hardware_settings_usb2_DC6088F5(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            If Status <> 0 Then
                ErrMsg = "Failed !!"
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                RTB.Refresh()

                Call CloseDevice()
                AutoResult = 2

                Exit Sub
            End If

        Else
            Call ShowErrA(OpenResult, MSG_ISPBoard, True)
            ErrMsg = "Failed !!"
            FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
            RTB.Refresh()

            AutoResult = 3

            Exit Sub
        End If

        Call CloseDevice()

        ' The short pause comes before reading read.tmp, which the preceding hardware call
        ' produced.
        Call System.Threading.Thread.Sleep(10)
        ReadData = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Flen, "read.tmp", "")
        readback_num = Flen
        ' The byte at index Flen is treated as a status byte. Any nonzero value sets AutoResult to
        ' 1 and skips both the checksum and the compare.
        If ReadData(readback_num) <> 0 Then
            AutoResult = 1
            Exit Sub
        Else
            Call CalculateCheckSum(CheckSum(2), ReadData, 0, readback_num)
        End If

        ' Compares indexes 0 through LastBufferProgramIndex - 1 of the two files. A mismatch sets
        ' AutoResult to 1 but still falls through to print the checksum.
        VerifyResult = DC_Verify(ProgSize, "write.tmp", "read.tmp", 0, LastBufferProgramIndex - 1, 1)
        If VerifyResult = 0 Then

            ErrMsg = "Done !!"
            FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Blue)

        Else

            ErrMsg = "Failed !!"
            FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)

            AutoResult = 1

        End If

        ' Right(...,4) keeps only the last four hex digits: a checksum of &H12345 prints as
        ' 0x2345, while &HAB prints as 0xAB because a shorter string is kept whole.
        ErrMsg = vbNewLine & vbNewLine & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
        FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Black)
        RTB.SelectionStart = FPtrTmp
        RTB.Refresh()

        ' The lock pass runs whenever the box is checked and the code above did not exit early. A
        ' verify mismatch above does not prevent it.
        If PLK_CKB.CheckState = CheckState.Checked Then

            ErrMsg = vbNewLine & vbNewLine & "Locking," & vbNewLine & "Verifying. . ."
            FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Black)
            RTB.Refresh()

            OpenResult = OpenDevice(B_Description, B_Serial, 94)
            If OpenResult = 0 Then
                ' Mode 4 runs first, and mode 3 runs only if mode 4 returned 0, each with its own
                ' command buffer written just before. A nonzero status from either lands in the
                ' same failure branch.
                CommandCalBufferLock(4)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Status = hardware_settings_usb2_DC6088F5(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                If Status = 0 Then
                    CommandCalBufferLock(3)
                    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    Status = hardware_settings_usb2_DC6088F5(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                End If

                If Status <> 0 Then
                    ErrMsg = "Failed !!"
                    FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                    RTB.Refresh()

                    Call CloseDevice()
                    AutoResult = 2

                    Exit Sub
                End If

            Else
                Call ShowErrA(OpenResult, MSG_ISPBoard, True)
                ErrMsg = "Failed !!"
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                RTB.Refresh()

                AutoResult = 3

                Exit Sub
            End If

            Call CloseDevice()

            Call System.Threading.Thread.Sleep(10)
            ' This readback is fixed at 1024 bytes, with index 1024 as the status byte and byte 4
            ' as the result. A value of 0 reports Done, 3 reports Failed and any other value
            ' reports Unclassified; the last two set AutoResult to 1.
            ReadData = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            readback_num = 1024
            If ReadData(readback_num) <> 0 Then
                AutoResult = 1
                Exit Sub
            Else
                If ReadData(4) = 0 Then
                    ErrMsg = "Done !!"
                    FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Blue)
                ElseIf ReadData(4) = 3 Then
                    ErrMsg = "Failed !!"
                    FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                    AutoResult = 1
                Else
                    ErrMsg = "Unclassified !!"
                    FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                    AutoResult = 1
                End If
            End If

        End If

        RTB.SelectionStart = FPtrTmp
        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Re-reads and re-validates the selected program file, and an empty file name skips every step
    ''' and returns 0. A CheckFile4 failure shows a message and returns 1, a
    ''' LoadFileProgramSubProcedure2 failure returns 2 without a message, and
    ''' LoadFileProgramSubProcedure3 runs only after both succeed.
    ''' </summary>
    Public Function ReloadFile2_DC6088F5() As Integer

        If SelectedFileNameProgram <> "" Then
            If LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                Call DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            End If
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") <> 0 Then
                Return 2
            End If
            Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
        End If

        Return 0
    End Function
End Module
