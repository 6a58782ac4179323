' Queries a board's lock state and, only when the board reports normal access, reads back program
' flash and compares it with the loaded image, showing progress in a RichTextBox. It reuses the
' reload step from AutoDC6088F5 and the same pattern: a command buffer in command.tmp, a device
' session around hardware_settings_usb2_DC6088F5, and results in read.tmp. The shared AutoResult
' carries the outcome with the same codes as the programming path: 1 for readback or verify
' failure, 2 for hardware call failure and 3 for open failure.
Option Strict Off
Option Explicit On
Module VerifyDC6088F5
    ''' <summary>
    ''' Uses the same reload gate and board check as RunT_DC6088F5, but the checkbox is not passed
    ''' on, so no locking happens here.
    ''' </summary>
    Public Function RunT_VerifyDC6088F5(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox) As Integer

        AutoResult = 0

        Dim ReloadResult As Integer

        ReloadResult = AutoDC6088F5.ReloadFile2_DC6088F5()
        If ReloadResult <> 0 Then
            Return ReloadResult
        End If

        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6088F5(Auto_RTB)
        End If

        Return AutoResult
    End Function
    Public Sub Run3_VerifyDC6088F5(ByRef RTB As System.Windows.Forms.RichTextBox)
        Dim VerifyResult, Status, OpenResult As Integer
        Dim ErrMsg As String = ""
        RTB.Text = ErrMsg
        Dim ReadData As Byte()
        Dim Flen, readback_num As Long
        Dim FPtrTmp As Long
        FPtrTmp = 0
        ErrMsg = "Checking Program Flash Memory Lock Status. . ."
        FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Black)
        RTB.Refresh()

        ' Mode 3, with its command buffer, is the status query whose answer is read back below.
        OpenResult = OpenDevice(B_Description, B_Serial, 94)
        If OpenResult = 0 Then
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Status = hardware_settings_usb2_DC6088F5(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Status <> 0 Then
                Call CloseDevice()
                ErrMsg = "Failed !!"
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                RTB.Refresh()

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
        ' This is a 1024-byte readback whose index 1024 must be zero, and byte 4 selects the
        ' branch. A value of 0 means readback is blocked and fails at once, 3 goes on to read and
        ' verify, and any other value fails as Unclassified.
        ReadData = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        readback_num = 1024
        If ReadData(readback_num) <> 0 Then
            AutoResult = 1
            Exit Sub
        Else

            If ReadData(4) = 0 Then
                ErrMsg = vbNewLine & "No Readback Access" & vbNewLine & vbNewLine & "Verifying. . .Failed !!"
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                AutoResult = 1
            ElseIf ReadData(4) = 3 Then
                ErrMsg = vbNewLine & "Normal Access" & vbNewLine & vbNewLine & "Verifying. . ."
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Black)
                RTB.Refresh()

                ' The mode 5 command buffer is written and write.tmp is measured before the device
                ' is opened, so Flen becomes the readback length used below.
                CommandCalBufferLock(5)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Flen = FileLen("write.tmp")

                OpenResult = OpenDevice(B_Description, B_Serial, 37)
                If OpenResult = 0 Then
                    Status = hardware_settings_usb2_DC6088F5(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    If Status <> 0 Then
                        Call CloseDevice()
                        ErrMsg = "Failed !!"
                        FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                        RTB.Refresh()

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

                ' Same sequence as the programming path: pause, read Flen bytes, require a zero at
                ' index Flen, then checksum and compare.
                Call System.Threading.Thread.Sleep(10)
                ReadData = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Flen, "read.tmp", "")
                readback_num = Flen
                If ReadData(readback_num) <> 0 Then
                    AutoResult = 1
                    Exit Sub
                Else
                    Call CalculateCheckSum(CheckSum(2), ReadData, 0, readback_num)
                End If

                VerifyResult = DC_Verify(ProgSize, "write.tmp", "read.tmp", 0, LastBufferProgramIndex - 1, 1)
                If VerifyResult = 0 Then

                    ErrMsg = "Done !!"
                    FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Blue)

                Else

                    ErrMsg = "Failed !!"
                    FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)

                    AutoResult = 1

                End If

                ' The checksum is printed even after a verify mismatch, showing only its last four
                ' hex digits: for example, &H1F00A prints as 0xF00A.
                ErrMsg = vbNewLine & vbNewLine & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Black)

            Else
                ErrMsg = vbNewLine & "Unclassified" & vbNewLine & vbNewLine & "Verifying. . .Failed !!"
                FPtrTmp = InsertTextInRTB(RTB, FPtrTmp, ErrMsg, System.Drawing.Color.Red)
                AutoResult = 1
            End If
        End If

        ' Every path that reaches this point leaves the caret after the last message, while the
        ' early Exit Sub paths leave it where it was.
        RTB.SelectionStart = FPtrTmp
        RTB.Refresh()
    End Sub
End Module
