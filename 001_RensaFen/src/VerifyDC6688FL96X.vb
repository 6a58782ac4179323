''' <summary>
''' Checks a DC6688FL96X-family part over an ISP board and reports each stage in a rich text box,
''' using the shared AutoResult code: 0 for a pass, 1 for a verify or status failure, 2 when a
''' hardware step returns nonzero, and 3 when the device cannot be opened. The entry point reloads
''' the image file and then picks a routine by the exact board-name string. For the EDP board, each
''' hardware step follows the same order: build the command buffer, save it to command.tmp, run the
''' step, close the device, pause, and then read read.tmp. A lock-status read comes first, and only
''' a part with normal access has its flash read back and compared with write.tmp.
''' </summary>
Module VerifyDC6688FL96X
    Public Function RunT_VerifyDC6688FL96X(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As System.Windows.Forms.ToolStripProgressBar, ByRef TSL As System.Windows.Forms.ToolStripStatusLabel) As Integer
        ' Resetting AutoResult here means a clean run returns 0, since the routines below only
        ' raise it. A board name that matches neither branch also returns 0 without verifying
        ' anything.
        AutoResult = 0

        ' A nonzero reload code is passed straight back, and no board is contacted.
        Dim Reload As Integer = ReloadFile2_DC6688FL96X()
        If Reload <> 0 Then
            Return Reload
        End If
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688FL96X(Auto_RTB)

        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688FL96X(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If

        Return AutoResult
    End Function

    Public Sub Run3_VerifyDC6688FL96X(ByRef RTB As System.Windows.Forms.RichTextBox)
        Dim B As Byte, BU() As Byte, iE As Long, j As Long, B1 As Integer, B2 As Integer, OpenStatus As Integer
        Dim MSG As String = "", ii As Long = 0
        ' ii is the insertion position returned by each InsertTextInRTB call, and it is passed
        ' into the next call so that messages append in order.
        RTB.Text = MSG
        MSG = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
        RTB.Refresh()

        OpenStatus = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If OpenStatus = 0 Then
            ' The step-3 command buffer is written to command.tmp before the hardware call runs
            ' step 3. VB treats any nonzero B1 as True, so it is handled as a failure.
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            B1 = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If B1 Then
                Call CloseDevice()
                MSG = "Failed !!"
                ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            Call ShowErrA(OpenStatus, MSG_ISPBoard, True)
            MSG = "Failed !!"
            ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        ' The device is closed and given a 10 ms pause before read.tmp is loaded.
        Call CloseDevice()
        System.Threading.Thread.Sleep(10)
        ' Index &H400 equals the requested length, so this checks a byte just past the data. If
        ' that byte is nonzero, the routine ends with result 1 and writes no further text.
        BU = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
        iE = &H400
        If BU(iE) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        ' Byte 4 carries the lock status. 0 means no readback, &H33 means normal access, and any
        ' other value sets result 1.
        B = BU(4)
        Select Case B
            Case 0
                MSG = "No Readback Access"
                ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
            Case &H33
                MSG = "Normal Access"
                ii = InsertTextInRTB(RTB, ii, MSG, Color.Blue)
            Case Else
                MSG = "Unclassified !!"
                ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                AutoResult = 1
        End Select

        MSG = vbCrLf & vbCrLf & ". . ."
        ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
        RTB.Refresh()

        ' A full readback happens only for status &H33. Any other status reports both sections as
        ' failed without reading flash.
        If B = &H33 Then
            CommandCalBufferLock(5)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' j is the length of write.tmp, taken before step 5 runs, so the readback below is
            ' sized to the expected image.
            j = FileLen("write.tmp")
            OpenStatus = OpenDevice_EDP(B_Description, B_Serial, &H25)
            If OpenStatus = 0 Then
                B1 = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If B1 Then
                    Call CloseDevice()
                    MSG = "Failed !!"
                    ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                Call ShowErrA(OpenStatus, MSG_ISPBoard, True)
                MSG = "Failed !!"
                ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            Call CloseDevice()
            System.Threading.Thread.Sleep(10)
            BU = ReadBinaryToBuffer(FillNotUsedByteProgramOld, j, "read.tmp", "")
            iE = j
            ' This is the same past-the-end status check as before, now at index j.
            If BU(iE) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            ' Checksums are computed from the readback buffer and then shown from CheckSum(2) for
            ' program flash and CheckSum(4) for data flash.
            CalculateCheckSumByDevice(2, BU)

            ' The comparison is split at CalBufferSize(ProgSize, 2). B1 covers index 0 up to that
            ' boundary minus 1, and B2 covers from the boundary up to LastBufferProgramIndex +
            ' LastBufferDataIndex - 1. Zero means the range matched.
            B1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
            B2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

            MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
            If B1 = 0 Then
                MSG = "Done !!"
                ii = InsertTextInRTB(RTB, ii, MSG, Color.Blue)
            Else
                MSG = "Failed !!"
                ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                AutoResult = 1
            End If

            ' Data-flash results are shown only when the selected flash size is below the part's
            ' limit. For example, with FL96E/ET, "80" shows the data result and "96" hides it.
            ' Other part names never show B2. Single.Parse throws if SelectFlashSize is not
            ' numeric.
            Select Case SelectWhichPartNo2
                Case "DC6688FL96E/ET"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
                        If B2 = 0 Then
                            MSG = "Done !!"
                            ii = InsertTextInRTB(RTB, ii, MSG, Color.Blue)
                        Else
                            MSG = "Failed !!"
                            ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                            AutoResult = 1
                        End If
                    End If
                Case "DC6688FL64E/ET/EE/EET"
                    If Single.Parse(SelectFlashSize) < 63.5 Then
                        MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
                        If B2 = 0 Then
                            MSG = "Done !!"
                            ii = InsertTextInRTB(RTB, ii, MSG, Color.Blue)
                        Else
                            MSG = "Failed !!"
                            ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                            AutoResult = 1
                        End If
                    End If
            End Select

            ' Right(Hex(x), 4) keeps the last four hex digits, so &H1ABCD prints as ABCD. Smaller
            ' values are not padded: &H2F prints as 2F.
            MSG = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4)
            Select Case SelectWhichPartNo2
                Case "DC6688FL96E/ET"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        MSG = MSG & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                    End If
                Case "DC6688FL64E/ET/EE/EET"
                    If Single.Parse(SelectFlashSize) < 63.5 Then
                        MSG = MSG & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
                    End If
            End Select
            ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
        Else
            ' The "Failed" lines follow the same flash-size rules as a real verify, so the layout
            ' matches the pass case.
            MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
            ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
            MSG = "Failed !!"
            ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)

            Select Case SelectWhichPartNo2
                Case "DC6688FL96E/ET"
                    If Single.Parse(SelectFlashSize) < 95 Then
                        MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
                        MSG = "Failed !!"
                        ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                    End If
                Case "DC6688FL64E/ET/EE/EET"
                    If Single.Parse(SelectFlashSize) < 63.5 Then
                        MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                        ii = InsertTextInRTB(RTB, ii, MSG, Color.Black)
                        MSG = "Failed !!"
                        ii = InsertTextInRTB(RTB, ii, MSG, Color.Red)
                    End If
            End Select
            AutoResult = 1
        End If

        ' The caret is moved to the end of the appended text.
        RTB.SelectionStart = ii
        RTB.Refresh()
    End Sub

End Module
