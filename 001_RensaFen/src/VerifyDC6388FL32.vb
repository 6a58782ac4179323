''' <summary>
''' Reloads the device's file, picks a verify path from the ISP board name, and reports the outcome
''' through the shared AutoResult code (0 pass up to 4 other errors). Run3_VerifyDC6388FL32 uses a
''' file exchange with the board: a mode-3 transfer fetches a lock byte, and only when that byte is
''' 0x33 does a mode-5 transfer read the flash back. The readback is then compared range by range
''' against write.tmp, and progress, verdicts and checksums are written into the rich text box.
''' </summary>
Module VerifyDC6388FL32
    ''' <summary>
    ''' Most parameters are passed straight through to Run2_DC6388FL32; only Auto_RTB reaches the
    ''' other path. The return value is either a nonzero reload code or AutoResult after the chosen
    ''' routine has run.
    ''' </summary>
    Public Function RunT_VerifyDC6388FL32(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, _
                           ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, _
                           ByVal ProgIC As Boolean, ByVal item As Int16) As Int32

        Dim Result As Int32 = 0

        '0 = Pass, 1 = Device Error, 2 = Address or Data Error, 3 = Hardware Error, 4 = Others Errors
        AutoResult = 0

        ' A nonzero reload code is returned as is, so no verification runs.
        Result = ReloadFile2_DC6388FL32()
        If Result <> 0 Then
            Return Result
        End If

        ' A board name outside both lists runs nothing, and the function returns AutoResult as 0.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6388FL32(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6388FL32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        Return AutoResult

    End Function
    Sub Run3_VerifyDC6388FL32(ByRef RTB As System.Windows.Forms.RichTextBox)
        '0 = Pass, 1 = Device Error, 2 = Address or Data Error, 3 = Hardware Error, 4 = Others Errors
        Dim Sty, Index, Return_Lock, Err_Result, Result As Int32
        Dim MSG As String = ""
        ' Clears the box, so each run's log starts empty; InsertPoint tracks where the next piece
        ' of text goes.
        RTB.Text = MSG
        Dim Flash_Lock, RBuffer() As Byte
        Dim ByteSum, ReadFileSize As Int64
        Dim InsertPoint As Int64 = 0


        MSG = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Black)
        RTB.Refresh()

        ' Open failures set code 3 (hardware) and show an error. Transfer failures set code 2, and
        ' the device is closed before returning.
        Err_Result = OpenDevice_EDP(B_Description, B_Serial, 94)
        If Err_Result = 0 Then
            ' The lock command buffer for mode 3 is built and saved as command.tmp before the
            ' matching mode-3 transfer.
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Return_Lock = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Return_Lock <> 0 Then
                CloseDevice()
                MSG = "Failed !!"
                InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Return
            End If
        Else
            ShowErrA(Err_Result, MSG_ISPBoard, True)
            MSG = "Failed !!"
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Return
        End If
        CloseDevice()
        Threading.Thread.Sleep(10)
        ' The byte at index 1024, just past the 1024 requested, must be zero. Any other value ends
        ' the routine with code 1 and no message.
        RBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        Index = 1024
        ByteSum = RBuffer(Index)
        If ByteSum <> 0 Then
            AutoResult = 1
            Return
        End If
        ' Byte 4 of the readback holds the lock status that decides the rest of the routine.
        Flash_Lock = RBuffer(4)

        ' Status 0 sets no code here, but it still falls into the Else branch below, which sets
        ' code 1. Only status 51 (0x33) reaches the verify branch.
        If Flash_Lock = 0 Then
            MSG = "No Readback Access"
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
        ElseIf Flash_Lock = 51 Then
            MSG = "Normal Access"
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Blue)
        Else
            MSG = "Unclassified !!"
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
            AutoResult = 1
        End If

        MSG = vbCrLf & vbCrLf & ". . ."
        InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Black)
        RTB.Refresh()

        If Flash_Lock = &H33 Then
            CommandCalBufferLock(5)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            ' The size of write.tmp fixes how much of read.tmp is loaded, and which byte is
            ' checked. For example, a 4096-byte write.tmp means RBuffer(4096) must be zero.
            ReadFileSize = FileLen("write.tmp")

            Err_Result = OpenDevice_EDP(B_Description, B_Serial, 37)
            If Err_Result = 0 Then
                Result = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If Result <> 0 Then
                    CloseDevice()
                    MSG = "Failed !!"
                    InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Return
                End If
            Else
                ShowErrA(Err_Result, MSG_ISPBoard, True)
                MSG = "Failed !!"
                InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Return
            End If

            CloseDevice()
            Threading.Thread.Sleep(10)

            RBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ReadFileSize, "read.tmp", "")

            Index = ReadFileSize
            ByteSum = RBuffer(Index)
            If ByteSum <> 0 Then
                AutoResult = 1
                Return
            End If
            ' Fills CheckSum from the readback; entries 2 and 4 are printed below.
            CalculateCheckSumByDevice(2, RBuffer)

            ' The program range covers indexes 0 to CalBufferSize(ProgSize, 2) - 1. The data range
            ' starts right after it and ends at LastBufferProgramIndex + LastBufferDataIndex - 1.
            ' Both results are computed here, even if the data result is never shown.
            Err_Result = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
            Sty = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)


            MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Black)
            If Err_Result = 0 Then
                MSG = "Done !!"
                InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Blue)
            Else
                MSG = "Failed !!"
                InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
                AutoResult = 1
            End If
            Select Case SelectWhichPartNo2
                Case "DC6388FL32A"
                    ' The data result is reported only for part DC6388FL32A with a flash size
                    ' below 31.5. Single.Parse throws if SelectFlashSize is not numeric.
                    If Single.Parse(SelectFlashSize) < 31.5 Then
                        MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Black)
                        If Sty = 0 Then
                            MSG = "Done !!"
                            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Blue)
                        Else
                            MSG = "Failed !!"
                            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
                            AutoResult = 1
                        End If
                    End If
                Case Else

            End Select


            ' Right(Hex(...), 4) keeps the last four hex digits without zero padding. For example,
            ' 0x1ABCD prints as ABCD, and 0x5F prints as 5F.
            MSG = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
            Select Case SelectWhichPartNo2
                Case "DC6388FL32A"
                    If Single.Parse(SelectFlashSize) < 31.5 Then
                        MSG = MSG & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                    End If
                Case Else

            End Select
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Black)
        Else
            MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Black)
            MSG = "Failed !!"
            InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
            Select Case SelectWhichPartNo2
                Case "DC6388FL32A"
                    If Single.Parse(SelectFlashSize) < 31.5 Then
                        MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Black)
                        MSG = "Failed !!"
                        InsertPoint = InsertTextInRTB(RTB, InsertPoint, MSG, Color.Red)
                    End If
                Case Else

            End Select
            AutoResult = 1
        End If

        ' Moves the caret to the end of the inserted text.
        RTB.SelectionStart = InsertPoint
        RTB.Refresh()
    End Sub

End Module
