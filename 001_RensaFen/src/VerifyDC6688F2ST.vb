' Verifies a DC6688F2ST device for the automatic run, writes progress into a RichTextBox and
' passes the outcome back through the shared AutoResult value. The entry function reloads the
' image file, then picks a routine by ISP board name: the EDP board uses the local verify routine
' and the listed SLP boards hand off to AutoDC6688F2ST. The local routine talks to the board
' through command.tmp, write.tmp and read.tmp. It first reads the lock register and decodes the
' program and data flash lock nibbles. Only when at least one region allows readback does it read
' the flash and compare it with write.tmp region by region.
Imports System.Threading

Module VerifyDC6688F2ST

    ''' <summary>
    ''' RunT  DC6688F2ST
    ''' </summary>
    Public Function RunT_VerifyDC6688F2ST(ByRef Auto_RTB As RichTextBox,
                                          VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox,
                                          DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox,
                                          ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean,
                                          item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel,
                                          TMPCO_TB As TextBox) As Int32
        ' AutoResult is cleared first because the local routine below only ever sets non-zero
        ' codes: 1 for a verify or lock failure, 2 for a failed transfer and 3 for a failed open.
        ' This function returns it at the end.
        AutoResult = 0

        ' A non-zero result from reloading the file is returned as is, before any board is
        ' contacted.
        Dim result As Integer = AutoDC6688F2ST.ReloadFile2_DC6688F2ST()
        If result <> 0 Then Return result

        ' Dispatch is by exact board-name string, so a board not listed here runs nothing and the
        ' function returns 0.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688F2ST(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" _
                Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            AutoDC6688F2ST.Run2_DC6688F2ST(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB,
                                   ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return AutoResult
    End Function

    Public Sub Run3_VerifyDC6688F2ST(ByRef RTB As RichTextBox)
        Dim result As Integer, DC61_Verify As Integer, DC62_Verify As Integer, error_line As Integer
        Dim MSG As String = ""
        RTB.Text = MSG
        ' Each Insert/Undo call below takes this position and the returned value is stored back,
        ' so the calls must stay in order.
        Dim RTBColorPointer As Long = 0
        Dim Data() As Byte
        Dim readptr As Long, readfilelen As Long
        Dim reg4, reg5 As Byte

        MSG = "Checking Program Flash Memory Lock Status. . ." + vbCrLf
        RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)

        ' Both headings are written up front. On the success path MSG still holds this Data Flash
        ' heading when it is passed to UndoTextInRTB after the lock read, and the heading is
        ' written again before the data flash result.
        MSG = vbCrLf + vbCrLf + "Checking Data Flash Memory Lock Status. . ."
        RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
        RTB.Refresh()
        '//////////////////////////////////////////////////////////////////////
        'Reads out the Bufferlock
        '//////////////////////////////////////////////////////////////////////
        error_line = DLL.OpenDevice_EDP(B_Description, B_Serial, 94)
        If error_line = 0 Then
            ' Command 3 reads the lock register. The bytes built into BufferLock are saved as
            ' command.tmp before the board call, which exchanges data through write.tmp and
            ' read.tmp.
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            result = DLL.hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If result <> 0 Then
                MSG = "Failed !!"
                RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
                RTB.Refresh()
                ' A failed transfer sets code 2 and closes the device before leaving.
                Public1.AutoResult = 2
                DLL.CloseDevice()
                Exit Sub
            End If
        Else
            ' When the open itself fails, code 3 is set and CloseDevice is not called.
            ShowErrA(error_line, MSG_ISPBoard, True)
            MSG = "Failed !!"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        DLL.CloseDevice()
        Thread.Sleep(10)
        ' read.tmp is read with a length of 1024. The byte at index 1024, just past that length,
        ' must be zero; otherwise the routine stops with code 1 and writes no lock result.
        Data = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        readptr = 1024
        If Data(readptr) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' Data(4) holds both locks: the low nibble is program flash and the high nibble is data
        ' flash. For example, &H30 gives reg4 = 0 (No Readback Access) and reg5 = 3 (Normal
        ' Access). Only 0 and 3 are known values; any other shows Unclassified and sets code 1,
        ' but the run continues.
        reg4 = Data(4) And &HF
        RTBColorPointer = UndoTextInRTB(RTB, RTBColorPointer, MSG)
        If reg4 = 0 Then
            MSG = "No Readback Access"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
        ElseIf reg4 = 3 Then
            MSG = "Normal Access"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Blue)
        Else
            MSG = "Unclassified !!"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
            AutoResult = 1
        End If
        reg5 = Data(4) \ 16
        MSG = vbCrLf + vbCrLf + "Checking Data Flash Memory Lock Status. . ." + vbCrLf
        RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
        If reg5 = 0 Then
            MSG = "No Readback Access"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
        ElseIf reg5 = 3 Then
            MSG = "Normal Access"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Blue)
        Else
            MSG = "Unclassified !!"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
            AutoResult = 1
        End If
        MSG = vbCrLf + vbCrLf + ". . ."
        RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
        RTB.Refresh()
        '//////////////////////////////////////////////////////////////////////
        'Verify raw data with checksum
        '//////////////////////////////////////////////////////////////////////
        If (reg4 = 3) Or (reg5 = 3) Then
            'no need read protect
            CommandCalBufferLock(5)
            ' Command 5 reads the flash back. It runs when either region is 3, so a region at 0 is
            ' still read and compared alongside the open one.
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' The readback length comes from the size of write.tmp, and the status byte checked
            ' afterwards is the one right after that length.
            readfilelen = FileLen("write.tmp")
            error_line = DLL.OpenDevice_EDP(B_Description, B_Serial, 94)
            If error_line = 0 Then
                result = DLL.hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If result <> 0 Then
                    MSG = "Failed !!"
                    RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    DLL.CloseDevice()
                    Exit Sub
                End If
            Else
                ShowErrA(error_line, MSG_ISPBoard, True)
                MSG = "Failed !!"
                RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            DLL.CloseDevice()
            Thread.Sleep(10)
            Data = ReadBinaryToBuffer(FillNotUsedByteProgramOld, readfilelen, "read.tmp", "")
            readptr = readfilelen
            If Data(readptr) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If
            ' Checksum slot 2 is computed from the read data and printed at the end.
            CalculateCheckSumByDevice(2, Data)
            ' Both files hold data flash first. Indices 0 to CalBufferSize(DataSize, 2) - 1 form
            ' the data region (DC61_Verify), and the rest up to CalBufferSize(ProgSize + DataSize,
            ' 2) - 1 form the program region (DC62_Verify). A result of zero means the region
            ' matched.
            DC62_Verify = Public1.DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), CalBufferSize(ProgSize + DataSize, 2) - 1, 1)
            DC61_Verify = Public1.DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)
            MSG = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
            If DC62_Verify = 0 Then
                MSG = "Done !!"
                RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Blue)
            Else
                MSG = "Failed !!"
                RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
                AutoResult = 1
            End If
            MSG = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
            If DC61_Verify = 0 Then
                MSG = "Done !!"
                RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Blue)
            Else
                MSG = "Failed !!"
                RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
                AutoResult = 1
            End If
            ' Only the last four hex digits are kept and shorter values are not padded: &H12ABCD
            ' shows 0xABCD, while &H1F shows 0x1F.
            MSG = vbCrLf + vbCrLf + "Check Sum for Program Flash Memory: 0x" + Right(Hex(CheckSum(2)), 4)
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
        Else
            'read protect ON
            MSG = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
            ' When neither region reads 3, nothing is read back, and both verifies are reported as
            ' failed with code 1.
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
            MSG = "Failed !!"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
            MSG = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Black)
            MSG = "Failed !!"
            RTBColorPointer = InsertTextInRTB(RTB, RTBColorPointer, MSG, Color.Red)
            AutoResult = 1
        End If
        ' The caret is placed at RTBColorPointer, after the last inserted text.
        RTB.SelectionStart = RTBColorPointer
        RTB.Refresh()
    End Sub

End Module
