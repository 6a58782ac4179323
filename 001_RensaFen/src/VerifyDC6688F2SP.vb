''' <summary>
''' Verifies a programmed chip by first reading its lock byte and then, if a memory region is
''' readable, reading back memory and comparing it with the written image. RunT_VerifyDC6688F2SP
''' reloads the image and then sends the "DC6688EDP-USB Rev2.0" board to Run3_VerifyDC6688F2SP and
''' the listed SLP boards to Run2_DC6688F2SP. The run talks to the board through command.tmp,
''' write.tmp and read.tmp, and reports through the shared AutoResult. In the code shown, 0 means
''' success, 1 a lock or verify failure, 2 a failed device command and 3 a device that would not
''' open. Each stage writes its progress to the RichTextBox.
''' </summary>
Module VerifyDC6688F2SP

    Public Function RunT_VerifyDC6688F2SP(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        ' AutoResult is cleared before any step, so a result from an earlier run cannot leak into
        ' this one.
        AutoResult = 0
        Dim temp_int As Integer = ReloadFile2_DC6688F2SP()
        If temp_int <> 0 Then
            ' A non-zero code from reloading the image is returned as it is, and no device is
            ' touched.
            Return temp_int
        End If
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688F2SP(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688F2SP(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return AutoResult
    End Function

    ''' <summary>
    ''' Needs write.tmp to already hold the image from ReloadFile2_DC6688F2SP, because its length
    ''' sets how much is read back. Every failure path sets AutoResult and then either leaves early
    ''' or keeps going to report the next stage.
    ''' </summary>
    Public Sub Run3_VerifyDC6688F2SP(ByRef RTB As RichTextBox)
        Dim Device_Result As Integer
        Dim ProgResult As Integer
        Dim DataResult As Integer
        Dim temp_int As Integer
        Dim PrintText As String = ""
        ' Clears the box; print_index then follows the insert position that each InsertTextInRTB
        ' call returns.
        RTB.Text = PrintText
        Dim progflashlock As Byte
        Dim dataflashlock As Byte
        Dim readbackarray() As Byte
        Dim k As Long
        Dim read_len As Long
        Dim print_index As Long = 0

        PrintText = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
        PrintText = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ."
        print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
        RTB.Refresh()

        'Read Program Flash And Data Flash Memory Lock Bit
        temp_int = OpenDevice_EDP(B_Description, B_Serial, 94)
        If temp_int = 0 Then
            ' The command is built into BufferLock and saved as command.tmp before the device
            ' call, which appears to read it from disk.
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Device_Result = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Device_Result <> 0 Then
                CloseDevice()
                PrintText = "Failed !!"
                print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(temp_int, MSG_ISPBoard, True)
            PrintText = "Failed !!"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        System.Threading.Thread.Sleep(10)
        ' Reads the 1024-byte lock reply; the element at index 1024, just past the data, must be
        ' zero, or the run stops with AutoResult 1 and prints nothing more.
        readbackarray = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        k = 1024
        If readbackarray(k) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' The low nibble of byte 4 is the program lock state and the high nibble (next step) is
        ' the data lock state. For example, 0x33 gives 3 and 3, both "Normal Access", while 0x30
        ' gives program 0 ("No Readback Access") and data 3.
        progflashlock = CByte(readbackarray(4) And 15)
        ' Removes the last PrintText, which is the data-flash heading added earlier, so the
        ' program result sits right after its own heading; the heading is inserted again below.
        print_index = UndoTextInRTB(RTB, print_index, PrintText)
        If progflashlock = 0 Then
            PrintText = "No Readback Access"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
        ElseIf progflashlock = 3 Then
            PrintText = "Normal Access"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Blue)
        Else
            PrintText = "Unclassified !!"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
            ' An unclassified state marks failure but does not stop the run, so the data nibble is
            ' still reported.
            AutoResult = 1
        End If
        ' The \ operator divides as an integer and drops the remainder. For example,
        ' 0x30 (48) gives 3.
        dataflashlock = CByte(readbackarray(4) \ 16)
        PrintText = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
        print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
        If dataflashlock = 0 Then
            PrintText = "No Readback Access"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
        ElseIf dataflashlock = 3 Then
            PrintText = "Normal Access"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Blue)
        Else
            PrintText = "Unclassified !!"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
            AutoResult = 1
        End If
        PrintText = vbCrLf & vbCrLf & ". . ."
        print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
        RTB.Refresh()

        ' Readback runs if either region allows access; when both are locked, both verifications
        ' are reported as failed without reading memory.
        If progflashlock = 3 Or dataflashlock = 3 Then
            'Readback Program Flash And Data Flash Memory
            CommandCalBufferLock(5)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' The readback length is taken from the size of write.tmp, so the read covers exactly
            ' the span of the image to compare.
            read_len = FileLen("write.tmp")
            temp_int = OpenDevice_EDP(B_Description, B_Serial, 94)
            If temp_int = 0 Then
                Device_Result = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If Device_Result <> 0 Then
                    CloseDevice()
                    PrintText = "Failed !!"
                    print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(temp_int, MSG_ISPBoard, True)
                PrintText = "Failed !!"
                print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()
            System.Threading.Thread.Sleep(10)

            readbackarray = ReadBinaryToBuffer(FillNotUsedByteProgramOld, read_len, "read.tmp", "")
            k = read_len
            ' Same end-of-buffer status check as for the lock read, here at index read_len.
            If readbackarray(k) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            'Calculate Check Sum
            CalculateCheckSumByDevice(2, readbackarray)
            ' Data takes the front of the buffer, indexes 0 to CalBufferSize(DataSize,2)-1, and
            ' program memory follows it up to CalBufferSize(ProgSize+DataSize,2)-1; the two calls
            ' compare these ranges separately.
            ProgResult = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), CalBufferSize(ProgSize + DataSize, 2) - 1, 1)
            DataResult = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)

            PrintText = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
            If ProgResult = 0 Then
                PrintText = "Done !!"
                print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Blue)
            Else
                PrintText = "Failed !!"
                print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
                AutoResult = 1
            End If
            PrintText = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
            If DataResult = 0 Then
                PrintText = "Done !!"
                print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Blue)
            Else
                PrintText = "Failed !!"
                print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
                AutoResult = 1
            End If
            ' Right(…,4) keeps only the low four hex digits, so 0x12ABCD prints as "ABCD".
            PrintText = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
        Else
            PrintText = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
            PrintText = "Failed !!"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
            PrintText = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Black)
            PrintText = "Failed !!"
            print_index = InsertTextInRTB(RTB, print_index, PrintText, Color.Red)
            AutoResult = 1
        End If
        ' Puts the caret at the end of the inserted text, after the last result.
        RTB.SelectionStart = print_index
        RTB.Refresh()
    End Sub
End Module
