''' <summary>
''' Verifies a DC6688FL32TH chip's flash against the prepared image and reports the outcome both in
''' a rich text box and in the module-wide AutoResult. RunT_VerifyDC6688FL32TH reloads the image,
''' then picks the verify routine by the exact ISP board name. Run3_VerifyDC6688FL32TH talks to the
''' EDP board only through files: it builds a command into BufferLock, saves it as command.tmp, runs
''' a USB exchange and parses read.tmp. The first exchange reads the lock status, and only if access
''' is normal does a second exchange read the flash back for comparison with write.tmp. AutoResult
''' is set to 1, 2 or 3 at the points of failure and is otherwise left as it was.
''' </summary>
Module VerifyDC6688FL32TH
    Function RunT_VerifyDC6688FL32TH(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        ' Reset first because the run routines only write AutoResult on failure, so the value
        ' returned at the end is whatever they left.
        AutoResult = 0
        Dim RespondCode As Integer = ReloadFile2_DC6688FL32TH()
        ' A nonzero reload code is returned unchanged and no board is contacted.
        If RespondCode <> 0 Then Return RespondCode
        ' Names must match exactly; with any other board name nothing runs and the function
        ' returns 0.
        If (MSG_ISPBoard = "DC6688EDP-USB Rev2.0") Then
            Run3_VerifyDC6688FL32TH(Auto_RTB)
        ElseIf (MSG_ISPBoard = "DCT-SLP Rev3.3") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (MSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
            Run2_DC6688FL32TH(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return AutoResult
    End Function

    Sub Run3_VerifyDC6688FL32TH(ByRef RTB As RichTextBox)
        Dim Response As String = "", InsertMode As Long = 0
        ' Response is still empty here, so this clears the box. InsertMode carries the insertion
        ' position from each InsertTextInRTB call into the next.
        RTB.Text = Response
        Dim Res As Integer
        Dim VerifyCodeProgramResult As Integer, VerifyCodeDataResult As Integer
        Dim t As Integer

        Dim data_allFF As Byte, allFF_buffer() As Byte, allFF_length_int As Long
        '''''  Readback Check  '''''
        Response = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Black)
        RTB.Refresh()

        ' A zero result means the board opened; any other value goes to ShowErrA.
        t = OpenDevice_EDP(B_Description, B_Serial, 94)

        If t = 0 Then
            ' Command 3 is built and saved as command.tmp before the exchange runs with the same
            ' mode 3.
            Call CommandCalBufferLock(3)
            Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Res = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ' The device is closed before leaving so the next open is not blocked.
            If Res <> 0 Then
                CloseDevice()
                Response = "Failed !!"
                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ' The open failed, so there is nothing to close; AutoResult 3 marks this case.
            Call ShowErrA(t, MSG_ISPBoard, True)
            Response = "Failed !!"
            InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()

        System.Threading.Thread.Sleep(10)

        ' The element at index 1024, just past the 1024 read bytes, is treated as a status flag;
        ' nonzero ends the run with AutoResult 1 and no message.
        allFF_buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        allFF_length_int = 1024
        If allFF_buffer(allFF_length_int) <> &H0 Then
            AutoResult = 1
            Exit Sub
        Else
            ' Byte 4 of the reply classifies the lock. 0x00 means no readback, 0x33 means normal
            ' access, and any other value is a failure.
            data_allFF = allFF_buffer(4)
            If data_allFF = &H0 Then
                Response = "No Readback Access"
                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
            ElseIf data_allFF = &H33 Then
                Response = "Normal Access"
                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Blue)
            Else
                Response = "Unclassified !!"
                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
                AutoResult = 1
            End If

            Response = vbCrLf & vbCrLf & ". . ."
            InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Black)
            RTB.Refresh()

            '''''  UnLock  '''''
            If data_allFF = &H33 Then
                ' UnLock for DC6688FL32TH UnLock Command
                Call CommandCalBufferLock(5)
                Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' The readback length follows write.tmp so that both files cover the same span.
                ' With a 32768-byte image, the status flag is then checked at index 32768.
                Dim FileL As Long = FileLen("write.tmp")
                t = OpenDevice_EDP(B_Description, B_Serial, 37)
                If t = 0 Then
                    Res = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    If Res <> 0 Then
                        CloseDevice()
                        Response = "Failed !!"
                        InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
                        RTB.Refresh()
                        AutoResult = 2
                        Exit Sub
                    End If
                Else
                    Call ShowErrA(t, MSG_ISPBoard, True)
                    Response = "Failed !!"
                    InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Sub
                End If
                CloseDevice()

                System.Threading.Thread.Sleep(10)

                ' The same status-flag rule as the first read applies here, at index FileL.
                allFF_buffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileL, "read.tmp", "")
                allFF_length_int = FileL
                If allFF_buffer(allFF_length_int) <> &H0 Then
                    AutoResult = 1
                    Exit Sub
                End If

                ' Fills CheckSum from the read-back buffer; entries 2 and 4 are printed below as
                ' the program and data sums.
                Call CalculateCheckSumByDevice(2, allFF_buffer)
                ' The program region spans indices 0 to CalBufferSize(ProgSize, 2) - 1, and the
                ' data region starts at the next index. Both are compared before either result is
                ' reported.
                VerifyCodeProgramResult = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
                VerifyCodeDataResult = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)
                Response = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Black)
                If VerifyCodeProgramResult = 0 Then
                    Response = "Done !!"
                    InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Blue)
                Else
                    Response = "Failed !!"
                    InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
                    AutoResult = 1
                End If

                ' The data result is shown only for part DC6688FL32TH6(ES_B6) with a flash size
                ' below 31. A size of "30" reports it, while "32" or any other part ignores it.
                ' Single.Parse throws if SelectFlashSize is not numeric.
                Select Case SelectWhichPartNo2
                    Case "DC6688FL32TH6(ES_B6)"
                        If (Single.Parse(SelectFlashSize) < 31) Then
                            Response = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Black)
                            If VerifyCodeDataResult = 0 Then
                                Response = "Done !!"
                                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Blue)
                            Else
                                Response = "Failed !!"
                                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
                                AutoResult = 1
                            End If
                        End If
                End Select

                ' Right(Hex(...), 4) keeps the low four hex digits, so a sum of &H12ABCD prints as
                ' 0xABCD.
                Response = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)

                Select Case SelectWhichPartNo2
                    Case "DC6688FL32TH6(ES_B6)"
                        If (Single.Parse(SelectFlashSize) < 31) Then
                            Response = Response & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                        End If
                End Select

                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Black)
            Else
                ' No readback was attempted, so each region that would have been verified is
                ' reported as failed.
                Response = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Black)
                Response = "Failed !!"
                InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)

                Select Case SelectWhichPartNo2
                    Case "DC6688FL32TH6(ES_B6)"
                        If (Single.Parse(SelectFlashSize) < 31) Then
                            Response = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                            InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Black)
                            Response = "Failed !!"
                            InsertMode = InsertTextInRTB(RTB, InsertMode, Response, System.Drawing.Color.Red)
                        End If
                End Select

                AutoResult = 1
            End If


            ' Leaves the caret after the last inserted text. It is reached only when the first
            ' status flag was zero.
            RTB.SelectionStart = InsertMode
            RTB.Refresh()
        End If
    End Sub
End Module
