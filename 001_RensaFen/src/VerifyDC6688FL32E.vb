''' <summary>
''' Verifies a flash device through an ISP board, writes progress into a RichTextBox and leaves the
''' outcome in Public1.AutoResult. RunT_VerifyDC6688FL32E reloads the file, then picks a path by
''' MSG_ISPBoard: the EDP board uses Run3_VerifyDC6688FL32E here, the listed SLP boards use
''' AutoDC6688FL32E.Run2_DC6688FL32E, and any other name does nothing. Run3 opens the device twice,
''' and each time it saves command.tmp, exchanges write.tmp and read.tmp, then closes. The first
''' session reads the lock status; the second, run only on normal access, reads the flash back and
''' compares it.
''' </summary>
Module VerifyDC6688FL32E

    Public Function RunT_VerifyDC6688FL32E(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, _
                                           ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, _
                                           ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16) As Integer
        ' Reset first, so any nonzero result the caller sees was set during this run.
        Public1.AutoResult = 0

        Dim ErrorID = AutoDC6688FL32E.ReloadFile2_DC6688FL32E()
        ' A nonzero reload code is returned as is, and no verification runs.
        If ErrorID Then Return ErrorID
        ' A board name that matches neither branch returns 0 with no device work.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688FL32E(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            AutoDC6688FL32E.Run2_DC6688FL32E(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, _
                                      QTY_CKB, BUZ_CKB, ProgIC, item)
        End If
        Return Public1.AutoResult
    End Function

    Public Sub Run3_VerifyDC6688FL32E(ByRef RTB As RichTextBox)
        Dim Str As String = "", ErrCode As Integer
        Dim CT As Integer, CT2 As Integer
        Dim Temp1 As Byte, Temp2() As Byte
        Dim Index As Long, Index2 As Long
        ' TextLength is the insert offset: each InsertTextInRTB call returns the new end, so the
        ' next text goes after the last.
        RTB.Text = Str
        Dim TextLength As Long = 0

        Str = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
        RTB.Refresh()

        ErrCode = OpenDevice_EDP(B_Description, B_Serial, 94)
        If ErrCode = 0 Then
            ' The command buffer is built for mode 3 and saved before the transfer, which is also
            ' called with mode 3.
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            CT = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ' A nonzero transfer result closes the device and stops with AutoResult 2.
            If CT Then
                CloseDevice()
                Str = "Failed !!"
                TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
                RTB.Refresh()
                Public1.AutoResult = 2
                Return
            End If
        Else
            ' The open failed, so there is no CloseDevice here; AutoResult 3 marks this case.
            ShowErrA(ErrCode, MSG_ISPBoard, True)
            Str = "Failed !!"
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
            RTB.Refresh()
            Public1.AutoResult = 3
            Return
        End If
        CloseDevice()
        System.Threading.Thread.Sleep(10)
        ' 1024 bytes are read back from read.tmp. A nonzero byte at index 1024, just past them, is
        ' treated as a failure flag: AutoResult becomes 1 and nothing more is printed.
        Temp2 = Public1.ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        Index = 1024&
        If Temp2(Index) Then
            Public1.AutoResult = 1
            Return
        End If
        ' Offset 4 of the readback holds the lock status byte.
        Temp1 = Temp2(4)

        ' 0 prints "No Readback Access", &H33 prints "Normal Access", and any other value fails as
        ' unclassified. Only &H33 leads on to the flash readback below.
        If Temp1 = 0 Then
            Str = "No Readback Access"
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
        ElseIf Temp1 = &H33 Then
            Str = "Normal Access"
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Blue)
        Else
            Str = "Unclassified !!"
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
            Public1.AutoResult = 1
        End If

        Str = vbCrLf & vbCrLf & ". . ."
        TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
        RTB.Refresh()

        If Temp1 = &H33 Then
            CommandCalBufferLock(5)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            ' The length of write.tmp sets how much is read back, so the readback matches the
            ' reference size, and Temp2(Index2) is again the flag byte.
            Index2 = FileLen("write.tmp")

            ErrCode = OpenDevice_EDP(B_Description, B_Serial, 37)
            If ErrCode = 0 Then
                CT = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If CT Then
                    CloseDevice()
                    Str = "Failed !!"
                    TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
                    RTB.Refresh()
                    Public1.AutoResult = 2
                    Return
                End If
            Else
                ShowErrA(ErrCode, MSG_ISPBoard, True)
                Str = "Failed !!"
                TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
                RTB.Refresh()
                Public1.AutoResult = 3
                Return
            End If
            CloseDevice()
            System.Threading.Thread.Sleep(10)
            Temp2 = Public1.ReadBinaryToBuffer(FillNotUsedByteProgramOld, Index2, "read.tmp", "")
            Index = Index2
            If Temp2(Index) Then
                Public1.AutoResult = 1
                Return
            End If

            ' The report below prints CheckSum(2) and CheckSum(4) after this call on the readback.
            CalculateCheckSumByDevice(2, Temp2)
            ' CT compares the program range, from 0 to CalBufferSize(ProgSize, 2) - 1. CT2
            ' compares the data range from that offset to LastBufferProgramIndex +
            ' LastBufferDataIndex - 1. 0 means a match. CT2 is computed even when the part shows
            ' no data line.
            CT = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
            CT2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

            Str = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
            If CT = 0 Then
                Str = "Done !!"
                TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Blue)
            Else
                Str = "Failed !!"
                TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
                Public1.AutoResult = 1
            End If

            ' The data flash line always appears for FL16E. For FL32E it appears only when
            ' SelectFlashSize parses below 31.5: "24" shows it, and "32" hides it. A non-numeric
            ' size makes Single.Parse throw.
            Select Case SelectWhichPartNo2
                Case "DC6688FL32E/ET"
                    If (Single.Parse(SelectFlashSize) < 31.5) Then
                        Str = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
                        If CT2 = 0 Then
                            Str = "Done !!"
                            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Blue)
                        Else
                            Str = "Failed !!"
                            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
                            Public1.AutoResult = 1
                        End If
                    End If
                Case "DC6688FL16E/ET"
                    Str = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
                    If CT2 = 0 Then
                        Str = "Done !!"
                        TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Blue)
                    Else
                        Str = "Failed !!"
                        TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
                        Public1.AutoResult = 1
                    End If
            End Select

            ' Right(Hex(x), 4) keeps only the last four hex digits, with no padding: &H12ABC
            ' prints 2ABC and &HAB prints AB.
            Str = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
            Select Case SelectWhichPartNo2
                Case "DC6688FL32E/ET"
                    If (Single.Parse(SelectFlashSize) < 31.5) Then
                        Str = Str & vbCrLf & vbCrLf & "Check Sum for " & "Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                    End If
                Case "DC6688FL16E/ET"
                    Str = Str & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
            End Select
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
        Else
            ' There was no normal access, so both sections print as failed under the same part
            ' rules, and AutoResult becomes 1.
            Str = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
            Str = "Failed !!"
            TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)

            Select Case SelectWhichPartNo2
                Case "DC6688FL32E/ET"
                    If (Single.Parse(SelectFlashSize) < 31.5) Then
                        Str = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
                        Str = "Failed !!"
                        TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
                    End If
                Case "DC6688FL16E/ET"
                    Str = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Black)
                    Str = "Failed !!"
                    TextLength = Public1.InsertTextInRTB(RTB, TextLength, Str, Color.Red)
            End Select

            Public1.AutoResult = 1
        End If


        ' Moves the caret to the end of the text written by this run.
        RTB.SelectionStart = TextLength
        RTB.Refresh()
    End Sub

End Module
