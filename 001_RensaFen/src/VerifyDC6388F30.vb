''' <summary>
''' Checks a device's flash lock state and verifies its contents through an ISP board, writing
''' progress text into a RichTextBox and leaving a status in the shared AutoResult (0 pass, 1 verify
''' or analysis failure, 2 hardware exchange failed, 3 device open failed). RunT_VerifyDC6388F30
''' reloads the source file, then picks Run3 or Run2 by the exact board name. Run3 makes two open,
''' command, exchange and close rounds: one reads the lock byte and one reads back memory to compare
''' with write.tmp. Each round saves command.tmp first and parses read.tmp only after the device is
''' closed.
''' </summary>
Module VerifyDC6388F30
    Public Function RunT_VerifyDC6388F30(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16) As Integer

        ' AutoResult is shared state that the chosen routine sets, so it is reset here before each
        ' run.
        AutoResult = 0

        ' A nonzero reload result is returned as is, skipping verification entirely.
        RunT_VerifyDC6388F30 = ReloadFile2_DC6388F30()
        If RunT_VerifyDC6388F30 <> 0 Then Exit Function

        ' Board names must match exactly; any board not listed runs neither branch, so 0 is
        ' returned.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6388F30_Opt1(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6388F30(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        Return AutoResult
    End Function
    
    Public Sub Run3_VerifyDC6388F30_Opt1(ByRef RTB As System.Windows.Forms.RichTextBox)

        Dim MSG As String = ""
        RTB.Text = MSG
        Dim Result As Integer

        'Check Flash
        Dim ProgFlashLockStatus As Byte, DataFlashLockStatus As Byte
        Dim ReadBuff() As Byte
        Dim BufferIndex As Long
        Dim CR_BufferSize As Long
        ' Each InsertTextInRTB call returns the position after the inserted text, which later
        ' inserts and the final caret placement rely on.
        Dim ActiveRTBPosition As Long = 0

        MSG = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)
        ' This data heading is shown ahead of time as a placeholder and is removed again before
        ' the program result is written.
        MSG = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ."
        ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)
        RTB.Refresh()

        'Check Flash Lock Status
        Result = OpenDevice_EDP(B_Description, B_Serial, 94UI)

        If Result = 0 Then
            ' The command buffer built here must be on disk as command.tmp before the exchange
            ' call, which uses the same command number 3.
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Result = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ' The device is opened at this point, so it is closed before AutoResult is set to 2
            ' and the routine exits.
            If Result <> 0 Then
                CloseDevice()
                MSG = "Failed !!"
                ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ' Opening failed, so there is nothing to close; AutoResult becomes 3.
            ShowErrA(Result, MSG_ISPBoard, True)
            MSG = "Failed !!"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()
        Threading.Thread.Sleep(10)

        '------------------------------------------------ Analysis Function ---------------------------------------------------

        'Program Flash Memory
        ReadBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")

        ' The buffer is read with a size of 1024, and the byte at index 1024, just past that data,
        ' is checked. If it is nonzero, AutoResult becomes 1 and the routine exits without writing
        ' any message.
        BufferIndex = 1024
        If ReadBuff(BufferIndex) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' The low nibble of byte 4 holds the program lock state and the high nibble, taken by
        ' integer division, holds the data state. For example, &H30 gives program 0 (No Readback
        ' Access) and data 3 (Normal Access).
        ProgFlashLockStatus = ReadBuff(4) And &HF


        ' MSG still holds the data-heading placeholder, so undoing it lets the program result
        ' follow the program heading directly.
        ActiveRTBPosition = UndoTextInRTB(RTB, ActiveRTBPosition, MSG)
        If ProgFlashLockStatus = 0 Then
            MSG = "No Readback Access"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
        ElseIf ProgFlashLockStatus = 3 Then
            MSG = "Normal Access"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Blue)
        Else
            MSG = "Unclassified !!"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
            ' An unknown state marks the run as failed but still goes on to report the data state.
            AutoResult = 1
        End If

        'Data Flash Memory
        DataFlashLockStatus = ReadBuff(4) \ &H10

        MSG = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
        ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)
        If DataFlashLockStatus = 0 Then
            MSG = "No Readback Access"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
        ElseIf DataFlashLockStatus = 3 Then
            MSG = "Normal Access"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Blue)
        Else
            MSG = "Unclassified !!"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
            AutoResult = 1
        End If

        MSG = vbCrLf & vbCrLf & ". . ."
        ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)
        RTB.Refresh()

        'Verify-------------------------------------------
        If (ProgFlashLockStatus = 3) Or (DataFlashLockStatus = 3) Then

            CommandCalBufferLock(5) : SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' The read buffer is sized to match write.tmp, so the trailing status byte is at index
            ' CR_BufferSize.
            CR_BufferSize = FileLen("write.tmp")

            Result = OpenDevice_EDP(B_Description, B_Serial, 37UI)

            If Result = 0 Then
                Result = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If Result <> 0 Then
                    CloseDevice()
                    MSG = "Failed !!"
                    ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(Result, MSG_ISPBoard, True)
                MSG = "Failed !!"
                ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            CloseDevice()
            Threading.Thread.Sleep(10)

            '------------------------------------------------ Analysis Function ---------------------------------------------------
            ReadBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, CR_BufferSize, "read.tmp", "")
            BufferIndex = CR_BufferSize
            If ReadBuff(BufferIndex) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If


            'checksum
            CalculateCheckSumByDevice(2, ReadBuff)

            'compare
            Dim ResultProg As Integer, ResultData As Integer
            ' Program memory is compared from &H40 to LastBufferProgramIndex - 1, and data memory
            ' from &H0 to &H3F. Both ranges are compared whichever region was readable.
            ResultProg = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", &H40, LastBufferProgramIndex - 1, 1)
            ResultData = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", &H0, &H3F, 1)

            MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)

            If ResultProg = 0 Then
                MSG = "Done !!"
                ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Blue)
            Else
                MSG = "Failed !!"
                ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
                AutoResult = 1
            End If

            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)

            If ResultData = 0 Then
                MSG = "Done !!"
                ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Blue)
            Else
                MSG = "Failed !!"
                ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)
                AutoResult = 1
            End If

            '-------------------------------------------------------------------------------------------------------------------------
            MSG = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)
        Else
            MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)
            MSG = "Failed !!"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)

            MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Black)
            MSG = "Failed !!"
            ActiveRTBPosition = InsertTextInRTB(RTB, ActiveRTBPosition, MSG, Color.Red)

            AutoResult = 1
        End If
        ' The caret is placed at the end of all inserted text.
        RTB.SelectionStart = ActiveRTBPosition
        RTB.Refresh()
    End Sub
End Module
