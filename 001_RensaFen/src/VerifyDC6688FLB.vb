''' <summary>
''' Verifies a DC6688FL16B/FL16BT or DC6688FL32B device after programming and reports progress in a
''' RichTextBox. RunT_VerifyDC6688FLB reloads the source file, then picks a path by ISP board: the
''' EDP board runs Run4_VerifyDC6688FLB here, and the listed SLP boards run
''' AutoDC6688FLB.Run2_DC6688FLB. Run4 makes two device passes through DLL: a lock-status query,
''' then a full readback if either flash region allows it. Each pass sends its command through
''' command.tmp and exchanges data through write.tmp and read.tmp. Outcomes travel in AutoResult: 0
''' success, 1 read, lock or compare failure, 2 hardware-settings error, 3 device open failure.
''' </summary>
Module VerifyDC6688FLB

    ''' <summary>
    ''' Returns the reload status if it is non-zero, otherwise the AutoResult left by whichever
    ''' verify routine ran.
    ''' </summary>
    Public Function RunT_VerifyDC6688FLB(ByRef Auto_RTB As RichTextBox, _
                                          ByVal VOLT_TB As TextBox, _
                                          ByVal PLK_CKB As CheckBox, _
                                          ByVal DLK_CKB As CheckBox, _
                                          ByVal DEV_CBB As ComboBox, _
                                          ByVal QTY_TB As TextBox, _
                                          ByVal MSK_TB As TextBox, _
                                          ByVal ID_CKB As CheckBox, _
                                          ByVal QTY_CKB As CheckBox, _
                                          ByVal BUZ_CKB As CheckBox, _
                                          ByVal ProgIC As Boolean, _
                                          ByVal item As Short) As Integer

        ' Reset first so a code from an earlier run cannot leak; if no case below matches, nothing
        ' runs and 0 is returned.
        Public1.AutoResult = 0

        Dim tmpSelectWhichPartNo2 As String = Public1.SelectWhichPartNo2

        Dim ReloadFile_Status As Integer
        ReloadFile_Status = AutoDC6688FLB.ReloadFile2_DC6688FLB()

        ' A non-zero reload status is returned directly and AutoResult stays 0.
        If ReloadFile_Status <> 0 Then
            RunT_VerifyDC6688FLB = ReloadFile_Status
            Exit Function
        End If

        ' A part number or board not listed falls through with no verification at all.
        Select Case tmpSelectWhichPartNo2
            Case "DC6688FL16B/FL16BT", "DC6688FL32B"
                Select Case Public1.MSG_ISPBoard
                    Case "DC6688EDP-USB Rev2.0"
                        Run4_VerifyDC6688FLB(Auto_RTB)
                    Case "DCT-SLP Rev3.3", _
                         "DC6688SLP-USB Rev3.2", _
                         "DC6688SLP-USB Rev3.1", _
                         "DC6688SLP-USB Rev3.0", _
                         "DC6688SLP-USB Rev2.0"
                        AutoDC6688FLB.Run2_DC6688FLB(Auto_RTB, _
                                                      VOLT_TB, _
                                                      PLK_CKB, _
                                                      DLK_CKB, _
                                                      DEV_CBB, _
                                                      QTY_TB, _
                                                      MSK_TB, _
                                                      ID_CKB, _
                                                      QTY_CKB, _
                                                      BUZ_CKB, _
                                                      ProgIC, _
                                                      item)
                End Select

        End Select

        RunT_VerifyDC6688FLB = Public1.AutoResult
    End Function

    ''' <summary>
    ''' Writes result lines into RTB as it goes and reports only through AutoResult; unclassified
    ''' lock values and compare failures set 1 but let the remaining checks still run.
    ''' </summary>
    Public Sub Run4_VerifyDC6688FLB(ByRef RTB As RichTextBox)
        Dim Result_prog As Integer, Result_data As Integer, Result_hw As Integer, Open_Status As Integer
        Dim Status As String = ""
        RTB.Text = Status
        Dim byLockFLB As Byte, byLockDFB As Byte

        Dim read() As Byte
        Dim read_max_bytes As Long, total_bytes As Long

        'Add Text in RichTextBox
        Dim RTB_PLen As Long = 0
        Status = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)

        ' Placeholder line shown while the device is queried; it is removed again before the
        ' program-lock result is written.
        Status = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ."
        RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
        RTB.Refresh()
        '---------------------------------------------------

        Open_Status = DLL.OpenDevice_EDP(Public1.B_Description, Public1.B_Serial, 94)
        If Open_Status = 0 Then
            ' BufferLock for command &H3 is built and saved as command.tmp before the DLL call
            ' that runs the same command.
            CommandCalBufferLock((&H3))
            SaveFile("command.tmp", Public1.ProgramDirectoryPath, BufferLock)
            Result_hw = DLL.hardware_settings_usb2_DC6688FLB(&H3, Public1.MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")
            ' This path closes the device before leaving; the open-failure path below does not,
            ' since nothing was opened.
            If Result_hw <> 0 Then
                DLL.CloseDevice()
                Status = "Failed !!"
                RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
                RTB.Refresh()
                AutoResult = 2     'function HardWareSetting error
                Exit Sub
            End If
        Else
            ShowErrA(Open_Status, Public1.MSG_ISPBoard, True)
            Status = "Failed !!"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        '-----Read Back-----
        DLL.CloseDevice()
        ' The device is closed and given a short pause before read.tmp is loaded.
        System.Threading.Thread.Sleep(10)
        read = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        read_max_bytes = 1024
        ' The buffer holds 1024 data bytes plus a status byte at index 1024; a non-zero status
        ' ends the routine with 1 and adds no further text.
        If read(read_max_bytes) <> 0 Then  'Read failed
            AutoResult = 1
            Exit Sub
        End If
        ' The low nibble of byte 4 is the program-flash lock; for example, &H33 gives 3, which
        ' means Normal Access.
        byLockFLB = read(4) And &HF
        ' Status still holds the placeholder text from the earlier line, so this strips it and the
        ' program result follows its own heading.
        RTB_PLen = UndoTextInRTB(RTB, RTB_PLen, Status)
        If byLockFLB = &H0 Then
            Status = "No Readback Access"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
        ElseIf byLockFLB = &H3 Then
            Status = "Normal Access"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Blue)
        Else
            Status = "Unclassified !!"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
            AutoResult = 1
        End If

        ' The high nibble is the data-flash lock; for example, &H30 gives 3 here, while the
        ' program nibble above is 0.
        byLockDFB = read(4) \ 16

        Status = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
        RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
        If byLockDFB = &H0 Then
            Status = "No Readback Access"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
        ElseIf byLockDFB = &H3 Then
            Status = "Normal Access"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Blue)
        Else
            Status = "Unclassified !!"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
            AutoResult = 1
        End If

        Status = vbCrLf & vbCrLf & ". . ."
        RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
        RTB.Refresh()

        ' A readback is attempted when at least one region reports Normal Access.
        If byLockFLB = &H3 Or byLockDFB = &H3 Then
            CommandCalBufferLock((&H5))
            SaveFile("command.tmp", Public1.ProgramDirectoryPath, BufferLock)
            ' The length of write.tmp becomes the read length, so read.tmp is loaded to the same
            ' size and its status byte sits at index total_bytes.
            total_bytes = FileLen("write.tmp")
            Open_Status = DLL.OpenDevice_EDP(Public1.B_Description, Public1.B_Serial, 37)
            If Open_Status = 0 Then
                Result_hw = DLL.hardware_settings_usb2_DC6688FLB(&H5, Public1.MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")
                If Result_hw <> 0 Then
                    DLL.CloseDevice()
                    Status = "Failed !!"
                    RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2     'function HardWareSetting error
                    Exit Sub
                End If
            Else
                ShowErrA(Open_Status, Public1.MSG_ISPBoard, True)
                Status = "Failed !!"
                RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            '-----Read Back-----
            DLL.CloseDevice()
            System.Threading.Thread.Sleep(10)

            read = ReadBinaryToBuffer(FillNotUsedByteProgramOld, total_bytes, "read.tmp", "")

            read_max_bytes = total_bytes
            If read(read_max_bytes) <> 0 Then  'Read failed
                AutoResult = 1
                Exit Sub
            End If

            ' Fills the CheckSum entries 2 and 4 that are printed at the end.
            CalculateCheckSumByDevice(2, read)
            ' The buffer holds data flash first: program compares from CalBufferSize(DataSize, 2)
            ' to LastBufferProgramIndex + LastBufferDataIndex - 1, and data compares from 0 to
            ' CalBufferSize(DataSize, 2) - 1. A result of 0 means the files match.
            Result_prog = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)
            Result_data = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)


            Status = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
            If Result_prog = 0 Then
                Status = "Done !!"
                RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Blue)
            Else
                Status = "Failed !!"
                RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
                AutoResult = 1     'HEX file compare verify error
            End If

            Status = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
            If Result_data = 0 Then
                Status = "Done !!"
                RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Blue)
            Else
                Status = "Failed !!"
                RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
                AutoResult = 1     'HEX file compare verify error
            End If

            ' Right$ keeps the last four hex digits without padding: &H1A2B3 prints as A2B3, and
            ' &HFF prints as FF.
            Status = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right$(Hex(CheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right$(Hex(CheckSum(4)), 4)
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
        Else
            ' Neither region is readable, so both verifications are reported as failed without
            ' reading the device again.
            Status = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
            Status = "Failed !!"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)

            Status = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Black)
            Status = "Failed !!"
            RTB_PLen = InsertTextInRTB(RTB, RTB_PLen, Status, Color.Red)
            AutoResult = 1
        End If

        ' Leaves the caret after the last inserted text.
        RTB.SelectionStart = RTB_PLen
        RTB.Refresh()
    End Sub

End Module
