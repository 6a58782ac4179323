''' <summary>
''' Verifies a DC6688F94SX part through an ISP board and reports progress in a RichTextBox, with the
''' shared AutoResult carrying the outcome. RunT_VerifyDC6688F94SX resets AutoResult, reloads the
''' file, then picks a routine by the board name in MSG_ISPBoard. For the EDP board,
''' Run3_VerifyDC6688F94SX sends command 3 to read a lock byte and splits it into program and data
''' flash states. Only when at least one state is 3 does it send command 5 and compare the read-back
''' with write.tmp. Each exchange saves command.tmp first and reads read.tmp after the device is
''' closed.
''' </summary>
Module VerifyDC6688F94SX

    ''' <summary>
    ''' Returns the ReloadFile2_DC6688F94SX code when it is nonzero, otherwise AutoResult as left by
    ''' the chosen routine; a board name matching neither branch runs nothing and returns 0.
    ''' </summary>
    Public Function RunT_VerifyDC6688F94SX(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox _
                                           , ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox _
                                           , ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox _
                                           , ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, item As Short) As Integer
        ' Reset here because the routines below only raise AutoResult on failure and never set it
        ' back to 0.
        AutoResult = 0

        ' The function name doubles as the return variable, so exiting here returns the reload
        ' code unchanged.
        RunT_VerifyDC6688F94SX = ReloadFile2_DC6688F94SX()
        If RunT_VerifyDC6688F94SX <> 0 Then
            Exit Function
        End If

        ' The EDP board uses this module's Run3 routine; the listed SLP boards go to
        ' Run2_DC6688F94SX with every UI setting passed through.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688F94SX(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688F94SX(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        Return AutoResult
    End Function

    ''' <summary>
    ''' Sets AutoResult to 3 when the device cannot be opened, 2 when a transfer returns nonzero,
    ''' and 1 for a bad read-back, an unclassified lock state or a verify mismatch; success leaves
    ''' the caller's 0.
    ''' </summary>
    Public Sub Run3_VerifyDC6688F94SX(ByRef RTB As RichTextBox)
        RTB.Text = ""
        Dim checksum1 As Integer
        Dim checksum2 As Integer
        Dim Message As String = ""
        Dim buffer() As Byte
        Dim IRV, SaveBuffer As Integer
        Dim DATAFALSHCodeProtectStatus, PROGFLASHCodeProtectStatus As Byte
        Dim Length_long, FileLength As Long
        Dim RTB_Start As Long = 0

        '---------------------------------
        Message = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        ' RTB_Start tracks the insertion point, each InsertTextInRTB call returning the position
        ' for the next text.
        RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)

        Message = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ."
        RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)

        RTB.Refresh()

        '---------------------------------
        '*讀取CODE PROTECT狀態
        IRV = OpenDevice_EDP(B_Description, B_Serial, 94)
        If IRV = 0 Then

            ' Command 3 is the lock-status read; its buffer must be saved to command.tmp before
            ' the transfer that uses it.
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            SaveBuffer = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If SaveBuffer <> 0 Then
                CloseDevice()
                Message = "Failed !!"
                RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(IRV, MSG_ISPBoard, True)
            Message = "Failed !!"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        Threading.Thread.Sleep(10)
        ' Reads 1024 bytes back; the exit below sets AutoResult 1 without writing any failure
        ' text.
        buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        Length_long = 1024
        ' The element at index 1024, just past the requested length, must be zero for the
        ' read-back to be used.
        If buffer(Length_long) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If


        ' The low nibble is the program flash state: 3 is readable, 0 is no readback, anything
        ' else is unclassified. For example &H30 gives program 0 and data 3.
        PROGFLASHCodeProtectStatus = buffer(4) And &HF

        ' Message still holds the data-flash header written before the device access, and it is
        ' passed here before the program result is written; that header is inserted again below.
        RTB_Start = UndoTextInRTB(RTB, RTB_Start, Message)
        If PROGFLASHCodeProtectStatus = 0 Then
            Message = "No Readback Access"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
        ElseIf PROGFLASHCodeProtectStatus = 3 Then
            Message = "Normal Access"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Blue)
        Else
            Message = "Unclassified !!"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
            AutoResult = 1
        End If

        ' Integer division by 16 takes the high nibble, so &H30 yields 3.
        DATAFALSHCodeProtectStatus = buffer(4) \ 16

        Message = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
        RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)

        If DATAFALSHCodeProtectStatus = 0 Then
            Message = "No Readback Access"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
        ElseIf DATAFALSHCodeProtectStatus = 3 Then
            Message = "Normal Access"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Blue)
        Else
            Message = "Unclassified !!"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
            AutoResult = 1
        End If

        Message = vbCrLf & vbCrLf & ". . ."
        RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)
        RTB.Refresh()

        '---------------------------------
        'Program/Verify
        If PROGFLASHCodeProtectStatus = 3 Or DATAFALSHCodeProtectStatus = 3 Then
            ' Reached when at least one region reports 3, and both ranges are then compared
            ' regardless of the other region's state.
            CommandCalBufferLock(5)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            ' The expected length comes from write.tmp before the transfer and is reused as the
            ' read-back length, so both files are compared over the same size.
            FileLength = FileLen("write.tmp")
            IRV = OpenDevice_EDP(B_Description, B_Serial, 37)
            If IRV = 0 Then

                SaveBuffer = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If SaveBuffer <> 0 Then
                    CloseDevice()
                    Message = "Failed !!"
                    RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(IRV, MSG_ISPBoard, True)
                Message = "Failed !!"
                RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()
            Threading.Thread.Sleep(10)
            buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileLength, "read.tmp", "")
            Length_long = FileLength
            ' The same trailing-element check as the lock read, here at index FileLength.
            If buffer(Length_long) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            ' Fills the CheckSum array, whose entries 2 and 4 are shown below.
            CalculateCheckSumByDevice(2, buffer)

            ' A zero result means the range matched; program flash is compared from 64 to
            ' LastBufferProgramIndex - 1, and data flash over 0 to 63.
            checksum1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 64, LastBufferProgramIndex - 1, 1)
            checksum2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, 63, 1)

            'Verify Program, Data Flash Memory
            Message = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)
            If checksum1 = 0 Then
                Message = "Done !!"
                RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Blue)
            Else
                Message = "Failed !!"
                RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
                AutoResult = 1
            End If

            Message = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)
            If checksum2 = 0 Then
                Message = "Done !!"
                RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Blue)
            Else
                Message = "Failed !!"
                RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
                AutoResult = 1
            End If

            ' Right keeps at most the last four hex digits, so &H1ABCD shows as ABCD and &HFF as
            ' FF.
            Message = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)

        Else
            ' With neither region readable, both verifies are reported as failed without any
            ' transfer.
            Message = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)
            Message = "Failed !!"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
            Message = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Black)
            Message = "Failed !!"
            RTB_Start = InsertTextInRTB(RTB, RTB_Start, Message, Color.Red)
            AutoResult = 1
        End If
        ' Leaves the caret at the end of the inserted text.
        RTB.SelectionStart = CInt(RTB_Start)
        RTB.Refresh()


    End Sub

End Module
