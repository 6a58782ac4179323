''' <summary>
''' Checks a device's flash contents against a prepared image and writes a colored progress log into
''' a RichTextBox. RunT_VerifyDC6688FLX reloads the file, then chooses a path by exact board name:
''' the EDP board runs Run3_VerifyDC6688FLX, and the listed SLP boards go to
''' AutoDC6688FLX.Run2_DC6688FLX. Run3 exchanges data with the hardware through command.tmp,
''' write.tmp and read.tmp. It first reads the lock status, and only on normal access does it read
''' back the whole memory, compare the program and data regions and print checksums. Run3 reports
''' its outcome through the shared AutoResult: 1 for a readback, lock or compare failure, 2 for a
''' failed hardware command and 3 for a failed device open.
''' </summary>
Module VerifyDC6688FLX
    Public Function RunT_VerifyDC6688FLX(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer
        ' Run3 only writes AutoResult on failure, so it is reset here and a clean pass returns 0.
        AutoResult = 0
        Dim i As Integer = AutoDC6688FLX.ReloadFile2_DC6688FLX()
        ' A nonzero reload code is returned unchanged, and the device is never touched.
        If i <> 0 Then Return i
        ' The board names must match exactly. Any other board name runs neither branch and returns
        ' 0.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688FLX(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            AutoDC6688FLX.Run2_DC6688FLX(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If
        Return AutoResult
    End Function
    ''' <summary>
    ''' Runs two hardware exchanges: a lock-status read, then a full readback that happens only when
    ''' the lock byte is &amp;H33. Every exit leaves the device closed.
    ''' </summary>
    Public Sub Run3_VerifyDC6688FLX(ByRef RTB As RichTextBox)
        Dim Result1_TS As Long = 0
        Dim DataStr As String = ""
        ' Result1_TS is the running insertion point. Each InsertTextInRTB call takes the previous
        ' position and returns the next one, so the log stays in order.
        RTB.Text = DataStr

        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim i4 As Integer
        Dim lockdata As Byte
        Dim FileDataX() As Byte
        Dim f As Long
        Dim bf As Long
        Dim FileLen_EDP As Long
        DataStr = "Checking Whole Flash Memory Lock Status. . ." & vbNewLine
        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
        RTB.Refresh()

        ' An open result of 0 means success. Any other code is shown through ShowErrA and ends the
        ' sub with AutoResult 3.
        i4 = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If i4 = 0 Then
            ' The command built into BufferLock must be saved as command.tmp before the hardware
            ' call, which then uses write.tmp and read.tmp. This step uses command 3, and the full
            ' readback later uses command 5.
            CommandCalBufferLock(3)
            Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            i3 = CInt(hardware_settings_usb2_DC6688FLX(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp"))
            If i3 <> 0 Then
                CloseDevice()
                DataStr = "Failed !!"
                Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(i4, MSG_ISPBoard, True)
            DataStr = "Failed !!"
            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        ' The device is closed and the code pauses briefly before read.tmp is loaded from disk.
        CloseDevice()
        Threading.Thread.Sleep(10)
        FileDataX = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")

        f = 1024
        ' The byte at index 1024, just past the requested length, must be zero. Otherwise the sub
        ' leaves silently with AutoResult 1.
        If FileDataX(f) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        ' Byte 4 of the readback is classified. Only &H33 leads to full verification. A value of 0
        ' does not set AutoResult here, but it falls into the final Else branch, which sets
        ' AutoResult to 1.
        lockdata = FileDataX(4)
        If lockdata = 0 Then
            DataStr = "No Readback Access"
            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
        ElseIf lockdata = &H33 Then
            DataStr = "Normal Access"
            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Blue)
        Else
            DataStr = "Unclassified !!"
            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
            AutoResult = 1
        End If

        DataStr = vbNewLine & vbNewLine & ". . ."
        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)


        RTB.Refresh()
        If lockdata = &H33 Then
            CommandCalBufferLock(5)
            Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' The readback length is the size of write.tmp, taken before the exchange. For
            ' example, a 65536-byte image gives a 65536-byte read, and the check byte is then at
            ' index 65536.
            FileLen_EDP = FileLen("write.tmp")
            i4 = OpenDevice_EDP(B_Description, B_Serial, &H25)
            If i4 = 0 Then
                i3 = CInt(hardware_settings_usb2_DC6688FLX(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp"))
                If i3 <> 0 Then
                    CloseDevice()
                    DataStr = "Failed !!"
                    Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(i4, MSG_ISPBoard, True)
                DataStr = "Failed !!"
                Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()
            Threading.Thread.Sleep(10)
            FileDataX = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileLen_EDP, "read.tmp", "")
            bf = FileLen_EDP
            If FileDataX(bf) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If
            ' The checksums printed below are read from CheckSum(2) and CheckSum(4) after this
            ' call.
            CalculateCheckSumByDevice(2, FileDataX)
            ' i1 covers the program region from 0 to CalBufferSize(ProgSize, 2) - 1. i2 starts at
            ' that boundary and ends at LastBufferProgramIndex + LastBufferDataIndex - 1. Both
            ' results are computed before anything is reported.
            i1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
            i2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)
            DataStr = vbNewLine & vbNewLine & "Verifying Program Flash Memory. . ."
            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
            If i1 = 0 Then
                DataStr = "Done !!"
                Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Blue)
            Else
                DataStr = "Failed !!"
                Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                AutoResult = 1
            End If

            ' The data region is reported only when the selected flash size is below the full
            ' size. For example, "60" on DC6688FL64X/XE gives 60 < 63.5, so it is reported. "64"
            ' skips the report, and i2 is ignored. Part numbers not listed here never report data
            ' flash. Single.Parse throws on text that is not a number.
            Select Case SelectWhichPartNo2
                Case "DC6688FL64X/XE"

                    If Single.Parse(SelectFlashSize) < 63.5 Then
                        DataStr = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
                        If i2 = 0 Then
                            DataStr = "Done !!"
                            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Blue)
                        Else
                            DataStr = "Failed !!"
                            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                            AutoResult = 1
                        End If
                    End If
                Case "DC6688FL48X"

                    If Single.Parse(SelectFlashSize) < 48 Then
                        DataStr = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
                        If i2 = 0 Then
                            DataStr = "Done !!"
                            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Blue)
                        Else
                            DataStr = "Failed !!"
                            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                            AutoResult = 1
                        End If
                    End If
            End Select

            ' Hex does not pad, and Right keeps the last four digits. So 0x12ABCD prints as
            ' "ABCD", and 0x3F prints as "3F".
            DataStr = vbNewLine & vbNewLine & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
            Select Case SelectWhichPartNo2
                Case "DC6688FL64X/XE"

                    If Single.Parse(SelectFlashSize) < 63.5 Then
                        DataStr = DataStr & vbNewLine & vbNewLine & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                    End If
                Case "DC6688FL48X"

                    If Single.Parse(SelectFlashSize) < 48 Then
                        DataStr = DataStr & vbNewLine & vbNewLine & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                    End If
            End Select

            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
        Else
            ' Without normal access, nothing is read back. Program flash, and data flash where the
            ' part's size rule applies, are reported failed, and AutoResult becomes 1.
            DataStr = vbNewLine & vbNewLine & "Verifying Program Flash Memory. . ."
            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
            DataStr = "Failed !!"
            Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
            Select Case SelectWhichPartNo2
                Case "DC6688FL64X/XE"

                    If Single.Parse(SelectFlashSize) < 63.5 Then
                        DataStr = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
                        DataStr = "Failed !!"
                        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                    End If
                Case "DC6688FL48X"

                    If Single.Parse(SelectFlashSize) < 48 Then
                        DataStr = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Black)
                        DataStr = "Failed !!"
                        Result1_TS = InsertTextInRTB(RTB, Result1_TS, DataStr, Color.Red)
                    End If
            End Select

            AutoResult = 1
        End If


        ' The caret is moved to the end of the inserted log text.
        RTB.SelectionStart = CInt(Result1_TS)
        RTB.Refresh()
    End Sub
End Module
