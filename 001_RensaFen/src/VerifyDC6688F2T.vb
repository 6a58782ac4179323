''' <summary>
''' Verifies a DC6688F2T device and writes a colored progress log into a RichTextBox, recording the
''' outcome in the shared AutoResult. The entry function reloads the working files and then
''' dispatches on the board name in MSG_ISPBoard: one board runs the local Run3 routine, and the
''' listed SLP boards hand off to AutoDC6688F2T.Run2_DC6688F2T. Run3 talks to the board through
''' temporary files. It saves a command into command.tmp, runs hardware_settings_usb2_01, which
''' exchanges write.tmp and read.tmp, and then inspects the read-back buffer. Codes set here are 2
''' when a hardware run fails, 3 when the device cannot be opened, and 1 for bad read-back length,
''' lock status or content.
''' </summary>
Module VerifyDC6688F2T
    Public Function RunT_VerifyDC6688F2T(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16) As Integer
        ' Cleared first so a code from an earlier run is not returned; a board name matching
        ' neither branch runs nothing and returns 0.
        AutoResult = 0
        Dim FilesReload As Integer = AutoDC6688F2T.ReloadFile2_DC6688F2T()
        ' A nonzero reload code is returned as-is, before any device access.
        If FilesReload <> 0 Then Return FilesReload


        ' Run3
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688F2T(Auto_RTB)

        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            AutoDC6688F2T.Run2_DC6688F2T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)

        End If

        Return AutoResult
    End Function


    Sub Run3_VerifyDC6688F2T(ByRef RTB As RichTextBox)
        Dim TextMessage As String = ""
        RTB.Text = TextMessage
        Dim OperatError As Integer
        Dim ErrorRun As Integer
        Dim XpointNext As Long = 0
        Dim ProgPLK As Boolean
        Dim ReadDataByte As Byte
        Dim BufferData() As Byte
        Dim BufferPoint As Long
        Dim CheckFileLength As Long

        TextMessage = "Checking Program Flash Memory Lock Status. . ." + vbCrLf
        ' InsertTextInRTB returns the next insertion point, so XpointNext must be carried through
        ' every write to keep messages in order.
        XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Black)

        TextMessage = vbCrLf + vbCrLf + "Checking Data Flash Memory Lock Status. . ."
        XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Black)

        RTB.Refresh()

        OperatError = OpenDevice_EDP(B_Description, B_Serial, 94)
        If OperatError = 0 Then
            ' The command buffer is saved to command.tmp before the hardware call, which then uses
            ' write.tmp and read.tmp.
            CommandCalBufferLock(3) ' PLK Lock
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ErrorRun = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") ' Verify
            If ErrorRun <> 0 Then
                ' Every failure path closes the device before reporting and exiting.
                CloseDevice()
                TextMessage = "Failed !!"
                XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(OperatError, MSG_ISPBoard, True)
            TextMessage = "Failed !!"
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        ' The device is closed and given a short pause before read.tmp is parsed.
        Threading.Thread.Sleep(10)
        ' Index 1024 lies just past the 1024 requested bytes; a nonzero value there is treated as
        ' a length failure with AutoResult 1 and no text result.
        BufferData = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "") ' Read PLK
        BufferPoint = 1024
        If BufferData(BufferPoint) = 0 Then ' Check File's Valid Length
        Else
            AutoResult = 1
            Exit Sub
        End If
        ' Only the low nibble of byte 4 is used: 3 means normal access and 0 means no readback, so
        ' a byte of &HF3 counts as normal access.
        ReadDataByte = BufferData(4) And &HF ' ProgPLK OK

        ' TextMessage still holds the data-lock heading, so undoing it puts the program-lock
        ' result right after the first heading.
        XpointNext = UndoTextInRTB(RTB, XpointNext, TextMessage)

        ' No Readback Access sets no code here; the later Else branch sets AutoResult to 1.
        If ReadDataByte = 0 Then
            TextMessage = "No Readback Access"
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
        ElseIf ReadDataByte = 3 Then
            TextMessage = "Normal Access"
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Blue)
        Else
            TextMessage = "Unclassified !!"
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
            AutoResult = 1
        End If

        TextMessage = vbCrLf + vbCrLf + ". . ."
        XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Black)
        RTB.Refresh()

        ' A full read-back and compare happen only when the lock status showed normal access.
        If ReadDataByte = 3 Then ' Verify OK
            CommandCalBufferLock(5) ' DLK Lock
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            ' The length of write.tmp sets both the read size and the compare range. For a
            ' 2048-byte file, 2048 bytes are read, index 2048 is checked, and bytes 0 to 2047 are
            ' compared.
            CheckFileLength = FileLen("write.tmp")
            OperatError = OpenDevice_EDP(B_Description, B_Serial, 94)
            If OperatError = 0 Then
                ErrorRun = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") ' Verify
                If ErrorRun <> 0 Then
                    CloseDevice()
                    TextMessage = "Failed !!"
                    XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(OperatError, MSG_ISPBoard, True)
                TextMessage = "Failed !!"
                XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()
            Threading.Thread.Sleep(10)
            BufferData = ReadBinaryToBuffer(FillNotUsedByteProgramOld, CheckFileLength, "read.tmp", "") ' Read DLK
            BufferPoint = CheckFileLength
            If BufferData(BufferPoint) = 0 Then ' Check File's Valid Length
            Else
                AutoResult = 1
                Exit Sub
            End If

            ' Calculate Checksum
            CalculateCheckSumByDevice(2, BufferData)

            ' A compare failure only sets AutoResult to 1; the checksum is still reported
            ' afterwards.
            ErrorRun = DC_Verify(CheckFileLength, "write.tmp", "read.tmp", 0, CheckFileLength - 1, 1)

            TextMessage = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Black)
            If ErrorRun = 0 Then
                TextMessage = "Done !!"
                XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Blue)
            Else
                TextMessage = "Failed !!"
                XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
                AutoResult = 1
            End If

            ' CheckSum(2) is the value filled by CalculateCheckSumByDevice(2, ...), and Right
            ' keeps the last four hex digits, so 1ABCD prints as ABCD.
            TextMessage = vbCrLf + vbCrLf + "Check Sum for Program Flash Memory: 0x" + Right(Hex(CheckSum(2)), 4)
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Black)

        Else ' ProgPLK NG
            ' Without normal access, both verify steps are reported as failed without reading
            ' memory.
            TextMessage = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Black)
            TextMessage = "Failed !!"
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)

            TextMessage = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Black)
            TextMessage = "Failed !!"
            XpointNext = InsertTextInRTB(RTB, XpointNext, TextMessage, Color.Red)
            AutoResult = 1
        End If
        ' The caret is left at the end of the written log.
        RTB.SelectionStart = XpointNext
        RTB.Refresh()
    End Sub


End Module
