' Checks the lock state and contents of a connected target device and reports each step in a
' RichTextBox. The entry function reloads the source file, picks a routine by the board name in
' MSG_ISPBoard, and returns the shared AutoResult that routine leaves behind.
' Run3_VerifyDC6688F2SER talks to the device through files: it saves a command to command.tmp,
' runs it with hardware_settings_usb2_01, then parses read.tmp. In that routine AutoResult 2 means
' a device command failed, 3 means the device would not open, and 1 means a lock or compare check
' failed.
Imports System.Math
Imports System.String
Imports System.Threading

Module VerifyDC6688F2SER

    Public Function RunT_VerifyDC6688F2SER(ByRef Auto_RTB As RichTextBox, _
                                  ByVal VOLT_TB As TextBox, _
                                  ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, _
                                  ByVal DEV_CBB As ComboBox, _
                                  ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, _
                                  ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, _
                                  ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, _
                                  ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer

        Dim RT As Integer
        ' AutoResult is cleared before each run so an earlier result cannot leak into this one; if
        ' the board name matches neither branch, the function returns this 0.
        AutoResult = 0
        RT = ReloadFile2_DC6688F2SER()
        If RT <> 0 Then Return RT
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688F2SER(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688F2SER(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, _
                           QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If
        RunT_VerifyDC6688F2SER = AutoResult
    End Function

    Public Sub Run3_VerifyDC6688F2SER(ByRef RTB As RichTextBox)
        Dim RT As Integer  'Return
        Dim RT3 As Integer 'Return
        Dim RT4 As Integer 'Return
        Dim Mesg As String = ""
        RTB.Text = Mesg
        Dim holdreadback As Byte
        Dim holdprogram As Byte
        Dim D() As Byte
        Dim R_long As Long
        Dim calsize As Long
        Dim L_start As Long = 0

        Mesg = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        ' Both headings are written up front as placeholders, and the program-flash result later
        ' replaces part of this text.
        L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
        Mesg = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ."
        L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
        RTB.Refresh()
        'Program
        Dim DLLResult As Integer
        DLLResult = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If DLLResult = 0 Then
            ' Command 3 reads the lock state; BufferLock must be built and saved to command.tmp
            ' before the hardware call uses it.
            CommandCalBufferLock(3)
            Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            RT = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If RT <> 0 Then
                CloseDevice()
                Mesg = "Failed !!"
                L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(DLLResult, MSG_ISPBoard, True)
            Mesg = "Failed !!"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        Thread.Sleep(10)


        ' The byte at index &H400, one past the 1024 bytes requested, acts as a status flag; any
        ' nonzero value ends the check with result 1 and writes no outcome to the box.
        D = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
        R_long = &H400
        If D(R_long) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If


        ' Byte 4 holds two lock fields: the low nibble is the readback state and the high nibble
        ' is the program state. For example, &H30 gives readback 0 ("No Readback Access") and
        ' program 3 ("Normal Access"), and &H33 gives 3 for both.
        holdreadback = D(4) And &HF
        ' Mesg still holds the data-flash heading written at the start, so that text is what gets
        ' passed to UndoTextInRTB here.
        L_start = UndoTextInRTB(RTB, L_start, Mesg)
        If holdreadback = 0 Then
            Mesg = "No Readback Access"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
        ElseIf holdreadback = 3 Then
            Mesg = "Normal Access"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Blue)
        Else
            Mesg = "Unclassified !!"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
            AutoResult = 1
        End If


        holdprogram = (D(4) \ &H10)
        Mesg = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
        L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)

        If holdprogram = 0 Then
            Mesg = "No Readback Access"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
        ElseIf holdprogram = 3 Then
            Mesg = "Normal Access"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Blue)
        Else
            Mesg = "Unclassified !!"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
            AutoResult = 1
        End If

        Mesg = vbCrLf & vbCrLf & ". . ."
        L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
        RTB.Refresh()

        ' Memory is read and compared only if at least one field reports normal access (3);
        ' otherwise both verifications are reported as failed without reading the device.
        If holdreadback = 3 Or holdprogram = 3 Then

            CommandCalBufferLock(5)
            Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' The length of write.tmp sets how many bytes are read back, and it is also the index
            ' of the status byte checked after the read.
            calsize = FileLen("write.tmp")

            DLLResult = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If DLLResult = 0 Then
                RT = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If RT <> 0 Then
                    CloseDevice()
                    Mesg = "Failed !!"
                    L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(DLLResult, MSG_ISPBoard, True)
                Mesg = "Failed !!"
                L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()
            Thread.Sleep(10)


            D = ReadBinaryToBuffer(FillNotUsedByteProgramOld, calsize, "read.tmp", "")
            R_long = calsize
            If D(R_long) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If


            ' Checksum mode 2 is computed over the read-back buffer; CheckSum(2) is later shown as
            ' the program-flash checksum.
            CalculateCheckSumByDevice(2, D)


            ' The buffer holds data flash first, from 0 up to the data size, followed by program
            ' flash. RT3 compares the program part, from the end of the data part to the end of
            ' both, and RT4 compares the data part.
            RT3 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), CalBufferSize(ProgSize + DataSize, 2) - 1, 1)
            RT4 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)


            Mesg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
            If RT3 = 0 Then
                Mesg = "Done !!"
                L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Blue)
            Else
                Mesg = "Failed !!"
                L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
                AutoResult = 1
            End If


            Mesg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
            If RT4 = 0 Then
                Mesg = "Done !!"
                L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Blue)
            Else
                Mesg = "Failed !!"
                L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
                AutoResult = 1
            End If

            'Show Check Sum for Program Flash Memory
            Mesg = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
        Else
            Mesg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
            Mesg = "Failed !!"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)

            Mesg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Black)
            Mesg = "Failed !!"
            L_start = InsertTextInRTB(RTB, L_start, Mesg, Color.Red)
            AutoResult = 1
        End If

        ' Putting the caret at the end of the inserted text keeps the final result in view.
        RTB.SelectionStart = L_start
        RTB.Refresh()
    End Sub
End Module
