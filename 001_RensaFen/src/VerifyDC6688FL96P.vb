''' <summary>
''' Checks the lock status of a DC6688FL96P device and, when it reads as open, reads the whole flash
''' back and compares it with the image in write.tmp. RunT_VerifyDC6688FL96P reloads the file, then
''' picks a routine by the ISP board name. Run3_VerifyDC6688FL96P reports into the RichTextBox and
''' sets the shared AutoResult: 1 for a verify or status failure, 2 for a failed hardware command, 3
''' for a failed open. Each hardware step follows the same order: save command.tmp, open the device,
''' run the command, close it, pause, then read read.tmp.
''' </summary>
Module VerifyDC6688FL96P
    ''' <summary>
    ''' Returns the reload error code when it is nonzero. Otherwise it returns AutoResult from the
    ''' chosen routine. A board name that matches no branch returns 0 without verifying anything.
    ''' </summary>
    Public Function RunT_VerifyDC6688FL96P(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer
        ' Reset first, because Run3_VerifyDC6688FL96P only writes AutoResult on failure paths, so
        ' a leftover value would otherwise carry into this run.
        AutoResult = 0
        Dim ReloadTemp As Integer = AutoDC6688FL96P.ReloadFile2_DC6688FL96P()
        If ReloadTemp <> 0 Then
            Return ReloadTemp
        End If
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688FL96P(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            AutoDC6688FL96P.Run2_DC6688FL96P(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        Return AutoResult
    End Function
    ''' <summary>
    ''' Runs two device passes: a lock-status read, then, only when the device is open, a full
    ''' readback. The readback is compared by region and checksums are shown.
    ''' </summary>
    Public Sub Run3_VerifyDC6688FL96P(ByRef RTB As RichTextBox)
        Dim Result2 As Integer, Result3 As Integer, ErrCode As Integer
        Dim msg As String = ""
        Dim security As Byte
        Dim readbackbuf() As Byte
        Dim fillnotused As Long
        Dim lenread As Long
        Dim readbacknumber As Long
        Dim counter As Long = 0

        RTB.Text = msg

        msg = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        ' counter holds the insert position returned by each InsertTextInRTB call. It is threaded
        ' through every call and finally used to place the caret.
        counter = InsertTextInRTB(RTB, counter, msg, Color.Black)
        RTB.Refresh()
        ErrCode = DLL.OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If ErrCode = 0 Then
            ' Result3 is only assigned for the listed part name. For any other part it keeps its
            ' default 0 and the step counts as passed.
            Select Case SelectWhichPartNo2
                Case "DC6688FL96P(TC_A4)"
                    CommandCalBufferLock(&H3)
                    ' BufferLock, filled by CommandCalBufferLock for command &H3, is saved to
                    ' command.tmp before the hardware call.
                    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    Result3 = DLL.hardware_settings_usb2_01(&H3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            End Select
            If Result3 <> 0 Then
                msg = "Failed !!"
                counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                DLL.CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(ErrCode, MSG_ISPBoard, True)
            msg = "Failed !!"
            counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        ' The device is closed and given a short pause before read.tmp is read.
        DLL.CloseDevice()
        Threading.Thread.Sleep(10)
        readbackbuf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        fillnotused = 1024
        ' Index 1024 is one past the 1024 requested bytes. A nonzero value there ends the routine
        ' with AutoResult 1 and no message.
        If readbackbuf(fillnotused) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        'readbackbuf[4]= 51 means open
        'readbackbuf[4]= 0x00 means locked
        security = readbackbuf(4)
        ' Status byte 4 decides the branch. A value of 0 (locked) does not set AutoResult here,
        ' but it later falls into the failure branch, which sets it to 1.
        If security = 0 Then                'Lock and Erase and Program and Read not Working  
            msg = "No Readback Access"
            counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
        ElseIf security = 51 Then           'Can Erase and Program and Read Working  
            msg = "Normal Access"
            counter = InsertTextInRTB(RTB, counter, msg, Color.Blue)
        Else
            msg = "Unclassified !!"
            counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
            AutoResult = 1
        End If

        'Reading Part

        msg = vbCrLf & vbCrLf & ". . ."
        counter = InsertTextInRTB(RTB, counter, msg, Color.Black)
        RTB.Refresh()

        ' The readback and compare run only for 51. Any other status skips the device and reports
        ' both regions as failed.
        If security = 51 Then
            'read part
            CommandCalBufferLock(&H5)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' The readback length is taken from write.tmp, so read.tmp is read at the same size as
            ' the image it is compared with.
            lenread = FileLen("write.tmp")

            ErrCode = DLL.OpenDevice_EDP(B_Description, B_Serial, &H25) '37->use For verify

            If ErrCode = 0 Then
                Select Case SelectWhichPartNo2
                    Case "DC6688FL96P(TC_A4)"
                        Result3 = DLL.hardware_settings_usb2_01(&H5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                End Select
                If Result3 <> 0 Then
                    msg = "Failed !!"
                    counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    DLL.CloseDevice()
                    Exit Sub
                End If
            Else
                ShowErrA(ErrCode, MSG_ISPBoard, True)
                msg = "Failed !!"
                counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            DLL.CloseDevice()
            Threading.Thread.Sleep(10)
            readbackbuf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lenread, "read.tmp", "")
            readbacknumber = lenread
            ' This applies the same check as after the status read, at index lenread, one past the
            ' requested length.
            If readbackbuf(readbacknumber) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            CalculateCheckSumByDevice(2, readbackbuf)

            'Verify Part
            Result2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, _
                                CalBufferSize(ProgSize, 2) - 1, 1)
            ' The program region covers bytes 0 to CalBufferSize(ProgSize, 2) - 1. The data region
            ' runs from there to LastBufferProgramIndex + LastBufferDataIndex - 1. Both results
            ' are computed before either is reported.
            Result3 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), _
                                LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

            msg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            counter = InsertTextInRTB(RTB, counter, msg, Color.Black)
            If Result2 = 0 Then
                msg = "Done !!"
                counter = InsertTextInRTB(RTB, counter, msg, Color.Blue)
            Else
                msg = "Failed !!"
                counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
                AutoResult = 1
            End If
            'check data memory if part number is DC6688FL96P(TC_A4)
            Select Case SelectWhichPartNo2
                Case "DC6688FL96P(TC_A4)"
                    ' The data region is reported only when SelectFlashSize parses below 95. For
                    ' "64" it is shown; for "96" Result3 is ignored and cannot set AutoResult.
                    ' Single.Parse throws on non-numeric text.
                    If Single.Parse(SelectFlashSize) < 95 Then
                        msg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        counter = InsertTextInRTB(RTB, counter, msg, Color.Black)
                        If Result3 = 0 Then
                            msg = "Done !!"
                            counter = InsertTextInRTB(RTB, counter, msg, Color.Blue)
                        Else
                            msg = "Failed !!"
                            counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
                            AutoResult = 1
                        End If
                    End If
            End Select

            msg = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x"
            ' Right(Hex(...), 4) keeps the last four hex digits, so &H12345 shows as 2345. Values
            ' below &H1000 show fewer digits, for example &HAB shows as AB.
            msg = msg & Right(Hex(CheckSum(2)), 4)
            Select Case SelectWhichPartNo2
                Case "DC6688FL96P(TC_A4)"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        msg = msg & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x"
                        msg = msg & Right(Hex(CheckSum(4)), 4)
                    End If
            End Select
            counter = InsertTextInRTB(RTB, counter, msg, Color.Black)
        Else
            ' A locked or unclassified device is never read back, so both regions are reported as
            ' failed without any comparison.
            msg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            counter = InsertTextInRTB(RTB, counter, msg, Color.Black)
            msg = "Failed !!"
            counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
            Select Case SelectWhichPartNo2
                Case "DC6688FL96P(TC_A4)"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        msg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        counter = InsertTextInRTB(RTB, counter, msg, Color.Black)
                        msg = "Failed !!"
                        counter = InsertTextInRTB(RTB, counter, msg, Color.Red)
                    End If
            End Select
            AutoResult = 1
        End If
        ' Moves the caret to the end of the inserted text before the final refresh.
        RTB.SelectionStart = counter
        RTB.Refresh()
    End Sub
End Module
