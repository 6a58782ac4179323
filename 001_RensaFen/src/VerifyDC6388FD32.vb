''' <summary>
''' Verifies a DC6388FD-series chip against the prepared write image, reports progress in a
''' RichTextBox and leaves a status code in the shared AutoResult. RunT_VerifyDC6388FD32 resets
''' AutoResult and reloads the file, then picks a routine from the ISP board name in MSG_ISPBoard:
''' the EDP board goes to Run3_VerifyDC6388FD32 and the listed SLP boards go to Run2_DC6388FD32.
''' Run3 opens the device twice. The first session sends command &amp;H3 to read the lock status,
''' and the second, made only when the lock byte reads &amp;H33, sends command &amp;H5 to read back
''' the flash and compare it with write.tmp. Each step exchanges data through command.tmp, write.tmp
''' and read.tmp, and the device is closed before the next file read. The codes used are 0 for pass,
''' 1 for a verify or readback failure, 2 for a failed command and 3 for a device that could not be
''' opened.
''' </summary>
Module VerifyDC6388FD32
    ''' <summary>
    ''' Returns the reload error code unchanged if ReloadFile2_DC6388FD32 gives nonzero; otherwise
    ''' it returns AutoResult as the chosen routine left it. A board name that matches neither
    ''' branch returns 0 with nothing verified. All arguments after Auto_RTB are only passed through
    ''' to Run2_DC6388FD32.
    ''' </summary>
    Public Function RunT_VerifyDC6388FD32(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox,
                     MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short,
                        ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer
        ' Cleared first because the routines below set AutoResult only on failure, so a value from
        ' an earlier run would otherwise come back as this run's result.
        AutoResult = 0

        Dim RRR2 As Integer = ReloadFile2_DC6388FD32()
        If RRR2 <> 0 Then Return RRR2

        ' Exact string comparison: any other revision text, including a difference in spacing or
        ' case, falls through both branches.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6388FD32(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or
               MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6388FD32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If

        Return AutoResult
    End Function

    ''' <summary>
    ''' Writes progress into RTB, which is emptied first. RTBPosition tracks where the next
    ''' InsertTextInRTB call appends, and each call returns the updated position. The routine sets
    ''' AutoResult only on failure and returns no value.
    ''' </summary>
    Public Sub Run3_VerifyDC6388FD32(ByRef RTB As RichTextBox)
        Dim sMsg As String = ""
        RTB.Text = sMsg
        Dim iTmp As Integer, iIndex As Long
        Dim B0 As Byte, BBuf() As Byte, lFileLen As Long
        Dim ProgBufferCheckSum As Integer, DataBufferCheckSum As Integer
        Dim RTBPosition As Long = 0

        sMsg = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
        RTB.Refresh()

        Dim tempRet1 As Integer
        ' A nonzero return means the open failed; that code goes to ShowErrA and the routine ends
        ' with result 3.
        tempRet1 = OpenDevice_EDP(B_Description, B_Serial, 94)
        If tempRet1 = 0 Then
            '----- Verify Buffer Lock -----
            CommandCalBufferLock(&H3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            iTmp = hardware_settings_usb2_02(&H3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If (iTmp <> 0) Then
                ' The device is closed on this failure path as well, before result 2 is set.
                CloseDevice()
                sMsg = "Failed !!"
                RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(tempRet1, MSG_ISPBoard, True)
            sMsg = "Failed !!"
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        Threading.Thread.Sleep(10)
        ' Reads &H400 bytes of read.tmp. The byte at index &H400, just past the requested length,
        ' must be zero, or the routine ends with result 1 and writes no message.
        BBuf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
        iIndex = &H400
        If BBuf(iIndex) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' Byte 4 of the lock readback selects the path: 0 and &H33 get their own messages, and any
        ' other value is flagged with result 1. Only &H33 goes on to the program verify below. A
        ' value of 0 or an unclassified value falls to the Else branch.
        B0 = BBuf(&H4)
        If (B0 = &H0) Then
            sMsg = "No Readback Access"
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
        ElseIf (B0 = &H33) Then
            sMsg = "Normal Access"
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Blue)
        Else
            sMsg = "Unclassified !!"
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
            AutoResult = 1
        End If
        sMsg = vbCrLf & vbCrLf & ". . ."
        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
        RTB.Refresh()

        If B0 = &H33 Then
            '----- Verify Program -----
            CommandCalBufferLock(&H5)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            ' Length of the write image, taken before the readback and then used as the read
            ' length.
            lFileLen = FileLen("write.tmp")

            Dim tempRet2 As Integer
            ' A second open for the program readback, because the device was closed after the lock
            ' check.
            tempRet2 = OpenDevice_EDP(B_Description, B_Serial, 37)
            If tempRet2 = 0 Then
                iTmp = hardware_settings_usb2_02(&H5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If (iTmp <> 0) Then
                    CloseDevice()
                    sMsg = "Failed !!"
                    RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(tempRet2, MSG_ISPBoard, True)
                sMsg = "Failed !!"
                RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()

            Threading.Thread.Sleep(10)
            ' Same trailing-byte check as in the lock read, now at index lFileLen. For a
            ' 0x8000-byte write.tmp, BBuf(&H8000) is the byte checked.
            BBuf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileLen, "read.tmp", "")
            iIndex = lFileLen
            If BBuf(iIndex) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If
            ' Runs before the display section, which reads CheckSum indices &H2 and &H4.
            CalculateCheckSumByDevice(2, BBuf) '2:PFM DFM

            ' DC_Verify compares the two files over two index ranges, and a return of 0 counts as
            ' a match. The program range ends at CalBufferSize(ProgSize, 2) - 1. The data range
            ' starts right after it and ends at LastBufferProgramIndex + LastBufferDataIndex - 1.
            ProgBufferCheckSum = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
            DataBufferCheckSum = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)
            sMsg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
            If (ProgBufferCheckSum = 0) Then
                sMsg = "Done !!"
                RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Blue)
            Else
                sMsg = "Failed !!"
                RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                AutoResult = 1
            End If

            ' Data flash is reported only when the parsed SelectFlashSize is below the part's
            ' limit of 95, 31, 16 or 8. For example, DC6388FD32A4 with "30" gives 30 < 31, so the
            ' data result is shown. With "32" the data result is hidden, and a data mismatch then
            ' leaves AutoResult unchanged. Parts not listed here never report data flash.
            ' Single.Parse throws if SelectFlashSize is not numeric text.
            Select Case SelectWhichPartNo2
                Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        '----- Verify EEPROM -----
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        If (DataBufferCheckSum = 0) Then
                            sMsg = "Done !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Blue)
                        Else
                            sMsg = "Failed !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                            AutoResult = 1
                        End If
                    End If
                Case "DC6388FD32A4", "DC6388FD32D4"
                    If Single.Parse(SelectFlashSize) < 31 Then
                        '----- Verify EEPROM -----
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        If (DataBufferCheckSum = 0) Then
                            sMsg = "Done !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Blue)
                        Else
                            sMsg = "Failed !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                            AutoResult = 1
                        End If
                    End If
                Case "DC6388FD16T4/A4", "DC6388FD16D4"
                    If Single.Parse(SelectFlashSize) < 16 Then
                        '----- Verify EEPROM -----
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        If (DataBufferCheckSum = 0) Then
                            sMsg = "Done !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Blue)
                        Else
                            sMsg = "Failed !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                            AutoResult = 1
                        End If
                    End If
                Case "DC6388FD8T4/A4"
                    If Single.Parse(SelectFlashSize) < 8 Then
                        '----- Verify EEPROM -----
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        If (DataBufferCheckSum = 0) Then
                            sMsg = "Done !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Blue)
                        Else
                            sMsg = "Failed !!"
                            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                            AutoResult = 1
                        End If
                    End If
            End Select

            '----- Display CheckSum -----
            sMsg = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(&H2)), 4)
            ' Right(Hex(...), 4) keeps the low four hex digits without padding, so 0x12AB3 shows
            ' 2AB3 and 0xAB shows AB. The data checksum line is appended under the same part and
            ' size conditions as the data verify above.
            Select Case SelectWhichPartNo2
                Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        sMsg = sMsg & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(&H4)), 4)
                    End If
                Case "DC6388FD32A4", "DC6388FD32D4"
                    If Single.Parse(SelectFlashSize) < 31 Then
                        sMsg = sMsg & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(&H4)), 4)
                    End If
                Case "DC6388FD16T4/A4", "DC6388FD16D4"
                    If Single.Parse(SelectFlashSize) < 16 Then
                        sMsg = sMsg & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(&H4)), 4)
                    End If
                Case "DC6388FD8T4/A4"
                    If Single.Parse(SelectFlashSize) < 8 Then
                        sMsg = sMsg & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(&H4)), 4)
                    End If
            End Select
            ' Both checksum lines are written in one insert.
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
        Else
            ' Reached when the lock byte is not &H33. No program readback is done, and both
            ' memories are reported as failed under the same part and size rules.
            sMsg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
            sMsg = "Failed !!"
            RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)

            Select Case SelectWhichPartNo2
                Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        sMsg = "Failed !!"
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                    End If
                Case "DC6388FD32A4", "DC6388FD32D4"
                    If Single.Parse(SelectFlashSize) < 31 Then
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        sMsg = "Failed !!"
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                    End If
                Case "DC6388FD16T4/A4", "DC6388FD16D4"
                    If Single.Parse(SelectFlashSize) < 16 Then
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        sMsg = "Failed !!"
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                    End If
                Case "DC6388FD8T4/A4"
                    If Single.Parse(SelectFlashSize) < 8 Then
                        sMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Black)
                        sMsg = "Failed !!"
                        RTBPosition = InsertTextInRTB(RTB, RTBPosition, sMsg, Color.Red)
                    End If
            End Select
            ' Set whichever access message was shown, so "No Readback Access" also ends as result
            ' 1.
            AutoResult = 1
        End If
        ' Places the caret at the end of the inserted text.
        RTB.SelectionStart = RTBPosition
        RTB.Refresh()
    End Sub

End Module
