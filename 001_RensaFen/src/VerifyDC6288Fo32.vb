' Reads a target chip's flash lock status and, if the chip is readable, reads its flash back and
' compares it with the data in write.tmp, writing each step's outcome into a rich text box.
' RunT_VerifyDC6288Fo32 reloads the file, then picks a routine by the exact programmer board name.
' Run3_VerifyDC6288Fo32 passes each device command through command.tmp and read.tmp, opening the
' device before each command and closing it after. The result goes out through the shared
' AutoResult: 1 for a failed check or termination, 2 for a failed device command, 3 for a device
' that would not open.
Option Explicit On
Module VerifyDC6288Fo32

    Public Function RunT_VerifyDC6288Fo32(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox) As Integer

        ' AutoResult is shared module state, so it is cleared first and the value returned holds
        ' only this run's outcome. A nonzero reload result is returned as is, and no board is
        ' contacted.
        AutoResult = 0
        Dim ReloadResult As Integer = ReloadFile2_DC6288Fo32()
        If ReloadResult <> 0 Then
            Return ReloadResult
        End If

        ' The board name must match exactly. A name that matches neither branch runs nothing and
        ' returns 0.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6288Fo32(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6288Fo32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return AutoResult
    End Function


    Public Sub Run3_VerifyDC6288Fo32(ByRef RTB As RichTextBox)

        Dim Str1 As String = ""
        Dim ST As Integer
        Dim i, j, k As Integer
        Dim FlashSecurity As Byte
        Dim ByteArray() As Byte
        Dim termindex, RTBIndex, totalpagenum As Long

        ' RTBIndex is the insertion point that each InsertTextInRTB call returns. Each status line
        ' is appended at that point, and the box is refreshed so the text shows while the device
        ' calls block.
        RTB.Text = Str1
        RTBIndex = 0

        Str1 = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Black)
        RTB.Refresh()

        ' This first session sends command 3, which reads the lock status into read.tmp. If the
        ' command fails, the device is closed before exiting with code 2.
        ST = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If ST = 0 Then
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            i = CInt(hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp"))
            If i <> 0 Then
                Str1 = "Failed !!"
                RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ' The device was never opened here, so it is not closed. Code 3 marks an open failure.
            ShowErrA(ST, MSG_ISPBoard, True)
            Str1 = "Failed !!"
            RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        System.Threading.Thread.Sleep(10)

        ' Index 1024, one past the 1024 bytes requested, is read as the termination flag. A
        ' nonzero value ends the check with AutoResult 1 and prints no status text.
        ByteArray = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        termindex = 1024

        If ByteArray(CInt(termindex)) <> 0 Then 'Check termination signal
            AutoResult = 1
        Else
            ' Byte 4 holds the lock state. &H33 means readable; any value other than 0 or &H33
            ' also fails with AutoResult 1.
            FlashSecurity = ByteArray(4)
            Select Case FlashSecurity
                Case &H0
                    Str1 = "No Readback Access"
                    RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
                Case &H33
                    Str1 = "Normal Access"
                    RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Blue)
                Case Else
                    Str1 = "Unclassified !!"
                    RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
                    AutoResult = 1

            End Select

            Str1 = vbCrLf & vbCrLf & ". . ."
            RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Black)
            RTB.Refresh()

            If FlashSecurity = &H33 Then

                'Verify Program Flash Memory
                CommandCalBufferLock(5)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' The readback length is the byte length of write.tmp. For example, a 4096-byte
                ' file reads 4096 bytes and checks the termination flag at index 4096.
                totalpagenum = FileLen("write.tmp")
                ST = OpenDevice_EDP(B_Description, B_Serial, &H25)
                If ST = 0 Then
                    j = CInt(hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp"))
                    If j <> 0 Then
                        Str1 = "Failed !!"
                        RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
                        RTB.Refresh()
                        AutoResult = 2
                        CloseDevice()
                        Exit Sub
                    End If
                Else
                    ShowErrA(ST, MSG_ISPBoard, True)
                    Str1 = "Failed !!"
                    RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Sub
                End If
                CloseDevice()

                System.Threading.Thread.Sleep(10)

                ByteArray = ReadBinaryToBuffer(FillNotUsedByteProgramOld, totalpagenum, "read.tmp", "")
                termindex = totalpagenum

                If ByteArray(CInt(termindex)) <> 0 Then 'Check termination signal
                    AutoResult = 1
                    Exit Sub
                End If

                ' The checksums printed below are read from CheckSum(2) and CheckSum(4) after this
                ' call has run over the readback buffer.
                CalculateCheckSumByDevice(2, ByteArray)

                ' j compares the program region, from 0 up to CalBufferSize(ProgSize, 2) - 1. k
                ' compares the region from that size up to the combined last program and data
                ' indexes.
                j = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
                k = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

                Str1 = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
                RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Black)
                ' Within this method, only j sets AutoResult directly; k is only handed to
                ' Display_Data_Flash_Result.
                If j = 0 Then
                    Str1 = "Done !!"
                    RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Blue)
                Else
                    Str1 = "Failed !!"
                    RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
                    AutoResult = 1
                End If
                Select Case SelectWhichPartNo2
                    Case "DC6288FO32(TC_12)"
                        ' Single.Parse throws if SelectFlashSize is not numeric. The data flash
                        ' result is shown only for this part when the size is below 31.
                        If Single.Parse(SelectFlashSize) < 31 Then
                            Display_Data_Flash_Result(k, Str1, RTBIndex, RTB)
                        End If
                End Select
                ' Right(Hex(...), 4) keeps the last four hex digits: &H12ABCD prints as ABCD, and
                ' &H3F prints as 3F with no padding.
                Str1 = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
                Select Case SelectWhichPartNo2
                    Case "DC6288FO32(TC_12)"
                        If Single.Parse(SelectFlashSize) < 31 Then
                            Str1 = Str1 & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                        End If
                End Select
                RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Black)

            Else
                ' A locked or unclassified chip skips the readback. It is reported as failed, and
                ' for this part the data flash result is shown as failed too.
                Str1 = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
                RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Black)
                Str1 = "Failed !!"
                RTBIndex = InsertTextInRTB(RTB, RTBIndex, Str1, Color.Red)
                Select Case SelectWhichPartNo2
                    Case "DC6288FO32(TC_12)"
                        Display_Data_Flash_Result(1, Str1, RTBIndex, RTB)

                End Select
                AutoResult = 1

            End If
            ' The caret is moved to the end of the inserted text.
            RTB.SelectionStart = CInt(RTBIndex)
            RTB.Refresh()
        End If

    End Sub

End Module
