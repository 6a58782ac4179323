''' <summary>
''' Checks a programmed chip against the loaded image, logging to a RichTextBox and leaving the
''' outcome in the shared AutoResult that RunT_VerifyDC6688BT96U resets and returns. After reloading
''' the file into ProjectProfileTarget, that function dispatches on the board name in eMSG_ISPBoard,
''' and for one board on the USB sub ID, to Run2, Run3 or Run4. Run3 and Run4 read a status reply,
''' accept only &amp;H33 in one byte, then read back the image and compare program and data ranges
''' through DC_Verify. Every other status ends in Unclassified_DC6688BT96U, which logs failures and
''' sets AutoResult to 1.
''' </summary>
Module VerifyDC6688BT96U

    Function RunT_VerifyDC6688BT96U(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox,
                                ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox) As Integer
        Dim iRet As Integer

        AutoResult = 0                                                          'AutoResult = 0   ==> OK
                                                                                'AutoResult = 1   ==> NG 
                                                                                'AutoResult = 2   ==> Something is wrong
                                                                                'AutoResult = 3   ==> Abort

        '-----[Mark_Reload File]
        iRet = ReloadFile2_DC6688BT96U(ProjectProfileTarget)
        ' A failed reload returns its own code at once; no hardware is touched.
        If iRet <> 0 Then
            Return iRet
        End If

        ' If the board name matches no branch, no routine runs and the 0 set above is returned.
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' Only this board needs the sub ID; when AutoResult is nonzero after the call, nothing
            ' is verified.
            Call GetUSBsubID(AutoResult)
            If AutoResult = 0 Then
                ' BD_ID(6)(3) selects Run4, BD_ID(8)(3) selects Run3; an unmatched sub ID runs
                ' nothing and leaves AutoResult 0.
                If USBSubID_Txt = BD_ID(6)(3) Then
                    Call Run4_VerifyDC6688BT96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                ElseIf USBSubID_Txt = BD_ID(8)(3) Then
                    Call Run3_VerifyDC6688BT96U(Auto_RTB)
                End If
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            Call Run4_VerifyDC6688BT96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            ' The result of this routine reaches the caller only through AutoResult, returned
            ' below.
            Call Run2_DC6688BT96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If

        Return AutoResult

    End Function

    ''' <summary>
    ''' Writes a red program-flash failure and sets AutoResult to 1 on every call; since lCurPos is
    ''' ByRef, the caller keeps the advanced caret.
    ''' </summary>
    Private Sub Unclassified_DC6688BT96U(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        Dim tmpMessage As String

        tmpMessage = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Black)
        tmpMessage = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Red)

        ' For part DC6688BT96UZ a data-flash failure is added when SelectFlashSize is under 95:
        ' "94" adds it, "95" does not. Single.Parse throws on non-numeric text.
        Select Case SelectWhichPartNo2
            Case "DC6688BT96UZ"
                If Single.Parse(SelectFlashSize) < 95 Then
                    tmpMessage = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Black)
                    tmpMessage = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Red)
                End If

        End Select

        AutoResult = 1
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    ''' <summary>
    ''' Run3 assumes power and channel are already set, and returns as soon as a hardware call
    ''' leaves AutoResult nonzero.
    ''' </summary>
    Sub Run3_VerifyDC6688BT96U(ByRef RTB As RichTextBox)
        Dim tmpMessage As String
        Dim byteRead1() As Byte
        Dim cnt1, lVerifyLen As Long
        Dim ProgRet, DataRet As Integer
        Dim ProtectBit As Byte

        tmpMessage = ""
        RTB.Text = tmpMessage
        Dim lCurPos As Long = 0

        tmpMessage = "Checking Whole Flash Memory Lock Status. . ." + vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Black)
        RTB.Refresh()

        ' The settings name write.tmp and read.tmp, which the following status read and DC_Verify
        ' calls also use.
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        Call GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5E, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        ' The file size of read.tmp sets the buffer length.
        cnt1 = FileLen("read.tmp")
        byteRead1 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, cnt1, "read.tmp", "")

        lVerifyLen = cnt1
        ' A nonzero byte at index cnt1, the file length, ends the run with AutoResult 1 and no
        ' message.
        If byteRead1(lVerifyLen) <> 0 Then                                              '---'Something is wrong
            AutoResult = 1
            Exit Sub
        End If

        ' Index 4 holds the status: 0 logs "No Readback Access" but leaves AutoResult as it is,
        ' &H33 logs "Normal Access", anything else sets 1. Because only &H33 is read back, a 0
        ' still reaches Unclassified_DC6688BT96U and ends as NG.
        ProtectBit = byteRead1(4)
        If ProtectBit = 0 Then
            tmpMessage = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Red)
        ElseIf ProtectBit = &H33 Then
            tmpMessage = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Blue)
        Else
            tmpMessage = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Red)
            AutoResult = 1
        End If

        tmpMessage = vbCrLf + vbCrLf + ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Black)
        RTB.Refresh()

        If ProtectBit = &H33 Then
            Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ' byteRead1 is handed over as the image buffer and is then checksummed.
            Call ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, byteRead1, Hw1)
            If AutoResult <> 0 Then
                Exit Sub
            End If

            Call CalculateCheckSumByDevice(2, byteRead1, ProjectProfileTarget)
            ' Program is compared from 0 to CalBufferSize(eProgSize, 2) - 1 and data from
            ' CalBufferSize(eProgSize, 2) to eLastBufferProgramIndex + eLastBufferDataIndex - 1;
            ' with a size of 8192, program covers 0 to 8191 and data begins at 8192.
            ProgRet = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
            DataRet = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), (ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1), 1)
            Call DisplayResult_DC6688BT96U(RTB, lCurPos, ProgRet, DataRet, ProjectProfileTarget)

        Else
            Call Unclassified_DC6688BT96U(RTB, lCurPos)
        End If

    End Sub

    ''' <summary>
    ''' Run4 sets up profiles, UI values, controller firmware, voltage, channel and power itself, so
    ''' every failure after the firmware step jumps to L888 for power-off and channel reset.
    ''' </summary>
    Private Sub Run4_VerifyDC6688BT96U(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox,
                                       ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox)
        Dim tmpMessage As String
        Dim cnt1 As Long

        Dim mybytes(1) As Byte
        Dim BytesCur As Byte = &HFF
        Dim Buffer2(4) As Byte
        Dim mybytesCheck As Byte
        Dim ProgRet, DataRet As Integer

        tmpMessage = ""
        RTB.Text = tmpMessage
        Dim lCurPos As Long = 0

        Call Initial_Target_Profile()
        Call Initial_Controller_Profile()

        Call UI_SettingsA(TB, TMPCO_TB)

        Call UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' On abort the routine exits before L888, so power and channel are left as they are.
        If AutoResult = 3 Then                                                          'Abort
            Exit Sub
        End If

        ' Any other nonzero result skips the Else body and goes straight to L888.
        If AutoResult <> 0 Then
        Else
            Call SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
            If AutoResult <> 0 Then
                GoTo L888
            End If

            Call SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
            If AutoResult <> 0 Then
                GoTo L888
            End If

            Call PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
            If AutoResult <> 0 Then
                GoTo L888
            End If

            tmpMessage = vbCrLf + vbCrLf + "Checking Whole Flash Memory Lock Status. . ." + vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Black)
            RTB.Refresh()

            ' Setting 23 with 4 and GetProductInfo4 replace Run3's setting 3 with 2 and
            ' GetProductInfo3.
            Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            Call GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, &H40, &H55, Hw1)
            If AutoResult <> 0 Then
                GoTo L888
            End If

            ' Size is read from read.tmp but content from Hw1.DesFile; the byte at index cnt1 must
            ' again be 0.
            Dim cnt2 As Long = FileLen("read.tmp")
            mybytes = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, cnt2, Hw1.DesFile, "")

            cnt1 = cnt2
            If mybytes(cnt1) <> 0 Then                                              '---'Something is wrong
                AutoResult = 1
                GoTo L888
            End If

            ' Run4 takes the status from index 2 rather than 4, with the same three outcomes as
            ' Run3.
            mybytesCheck = mybytes(2)
            If mybytesCheck = 0 Then
                tmpMessage = "No Readback Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Red)
            ElseIf mybytesCheck = &H33 Then
                tmpMessage = "Normal Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Blue)
            Else
                tmpMessage = "Unclassified !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Red)
                AutoResult = 1
            End If

            tmpMessage = vbCrLf + vbCrLf + ". . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmpMessage, System.Drawing.Color.Black)
            RTB.Refresh()


            ' The target is power-cycled after the status read regardless of the status, and a
            ' failure skips the read-back.
            Call PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)
            If AutoResult <> 0 Then
                GoTo L888
            End If

            If mybytesCheck = &H33 Then
                Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                ' mybytes is passed as the image buffer, then checksummed and verified over the
                ' same two adjacent ranges as in Run3.
                Call ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, &H4D, mybytes, Hw1)
                If AutoResult <> 0 Then
                    GoTo L888
                End If
                Call CalculateCheckSumByDevice(2, mybytes, ProjectProfileTarget)
                ProgRet = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
                DataRet = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), (ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1), 1)
                Call DisplayResult_DC6688BT96U(RTB, lCurPos, ProgRet, DataRet, ProjectProfileTarget)

            Else
                Call Unclassified_DC6688BT96U(RTB, lCurPos)
            End If
        End If

' Every GoTo, NG and success path ends here: the target is powered off and channel 0 is selected.
L888:
        Call PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        Call SelectProgChannel(RTB, lCurPos, 0)

    End Sub
End Module
