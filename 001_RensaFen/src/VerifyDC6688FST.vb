''' <summary>
''' Verifies a DC6688-family target's flash against the loaded image, choosing a procedure from the
''' ISP board name in ProjectProfileTarget. RunT_VerifyDC6688FST reloads the project file, then
''' hands off to Run4_VerifyDC6688FST, Run3_VerifyDC6688FST_Opt1 or AutoDC6688FST.Run2_DC6688FST.
''' The Run3 and Run4 paths follow the same pattern: read a status block, split one byte into a
''' program lock nibble and a data lock nibble, and, when either nibble is 3, read the chip image
''' and compare write.tmp with read.tmp through DC_Verify. Each step reports through the module-wide
''' AutoResult, where 0 means carry on. Output goes into the RichTextBox at a running caret
''' position, lCurPos, that is passed through every call.
''' </summary>
Module VerifyDC6688FST

    '======================================================================================
    ' For DC6688-USB
    ' For DC6688SLP-USB
    ' For DC6688EDP-USB
    '======================================================================================
    Public Function RunT_VerifyDC6688FST(ByRef Auto_RTB As RichTextBox,
                                         ByVal VOLT_TB As TextBox,
                                         ByVal PLK_CKB As CheckBox,
                                         ByVal DLK_CKB As CheckBox,
                                         ByVal DEV_CBB As ComboBox,
                                         ByVal QTY_TB As TextBox,
                                         ByVal MSK_TB As TextBox,
                                         ByVal ID_CKB As CheckBox,
                                         ByVal QTY_CKB As CheckBox,
                                         ByVal BUZ_CKB As CheckBox,
                                         ByVal ProgIC As Boolean,
                                         item As Short,
                                         ByRef TSPB As ToolStripProgressBar,
                                         ByRef TSL As ToolStripStatusLabel,
                                         ByVal TMPCO_TB As TextBox) As Integer
        ' AutoResult is shared state that the called routines set, so it is cleared here and the
        ' value returned at the end reflects only this run.
        AutoResult = 0
        Dim reloadResult As Integer = AutoDC6688FST.ReloadFile2_DC6688FST(ProjectProfileTarget)
        ' A nonzero reload result is returned unchanged, and no board path runs.
        If reloadResult <> 0 Then
            Return (reloadResult)
        End If
        ' Board names are matched as exact strings. A name that fits no branch runs nothing and
        ' returns the 0 set above.
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' GetUSBsubID reports through its ByRef argument. If that is nonzero, neither verify
            ' routine runs and the nonzero value is returned.
            GetUSBsubID(AutoResult)
            If AutoResult = 0 Then
                ' A sub ID equal to BD_ID(6)(3) takes the full Run4 flow with power and channel
                ' control; any other ID takes the Run3 status-and-verify path.
                If USBSubID_Txt = BD_ID(6)(3) Then
                    Run4_VerifyDC6688FST(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                Else
                    Run3_VerifyDC6688FST_Opt1(Auto_RTB)
                End If
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            Run4_VerifyDC6688FST(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            ' Only this branch passes DLK_CKB, which the Run4 signature does not take.
            AutoDC6688FST.Run2_DC6688FST(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        ' Returns whatever the chosen path left in AutoResult.
        Return (AutoResult)

    End Function

    ''' <summary>
    ''' Reports both program and data verification as failed without reading the chip. The Run paths
    ''' call it when neither lock nibble equals 3, so no region can be compared. lCurPos is ByRef,
    ''' so the caller's output continues after this text.
    ''' </summary>
    Private Sub Unclassified_DC6688FST(ByRef RTB As RichTextBox, ByRef lCurPos As Long)

        Dim sMsgData As String
        '------------------------------------------------------------------------------------------------------
        sMsgData = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
        sMsgData = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)        '20160926
        sMsgData = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
        sMsgData = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)        '20160926
        ' Marks the run as failed whatever the earlier nibble checks set.
        AutoResult = 1
        ' Moves the caret to the end of the written text before repainting.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    '=============================================================================================================================
    ' For DCT-EDP
    '=============================================================================================================================
    Public Sub Run3_VerifyDC6688FST_Opt1(ByRef RTB As RichTextBox)

        ' Run3 path: reads the status block, reports both lock states, then verifies or reports
        ' failure. It does no power or channel control of its own, unlike Run4.
        Dim passCount As Integer, failCount As Integer
        Dim sMsgData As String = ""
        ' Clears earlier output, which is why lCurPos starts at 0.
        RTB.Text = sMsgData
        '------------------------------------------------------------------------------------------------------
        Dim reg1 As Byte, reg2 As Byte, bufferUsed() As Byte, lCurPos As Long = 0
        Dim lDataSize As Long, lPosition As Long
        '------------------------------------------------------------------------------------------------------
        sMsgData = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
        RTB.Refresh()
        '------------------------------------------------------------------------------------------------------
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult = 0 Then
            ' The length of read.tmp sets both the buffer size requested and the index of the flag
            ' byte checked next.
            lDataSize = FileLen("read.tmp")
            bufferUsed = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lDataSize, "read.tmp", "")
            lPosition = lDataSize
            ' The byte at index lDataSize, one past the file's length, must be zero. Any other
            ' value fails the run silently, with no lock report and no verify.
            If bufferUsed(lPosition) <> 0 Then
                AutoResult = 1
            Else
                '------------------------------------------------------------------------------------------------------
                reg1 = bufferUsed(4) And &HF    'Check Program Flash Memory Lock Byte - Granularity
                If reg1 = 0 Then
                    sMsgData = "No Readback Access"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
                ElseIf reg1 = 3 Then
                    sMsgData = "Normal Access"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Blue)
                Else
                    sMsgData = "Unclassified !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
                    ' An unclassified value marks failure but does not stop the data check. The
                    ' verify below still runs if the other nibble is 3.
                    AutoResult = 1
                End If
                '------------------------------------------------------------------------------------------------------
                reg2 = (bufferUsed(4) \ 16)   'Checking Data Flash Memory Lock Byte - Granularity
                sMsgData = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
                If reg2 = 0 Then
                    sMsgData = "No Readback Access"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
                ElseIf reg2 = 3 Then
                    sMsgData = "Normal Access"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Blue)
                Else
                    sMsgData = "Unclassified !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
                    AutoResult = 1
                End If
                sMsgData = vbCrLf & vbCrLf & ". . ."
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
                RTB.Refresh()
                '------------------------------------------------------------------------------------------------------
                If reg1 = 3 Or reg2 = 3 Then
                    Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, 37, bufferUsed, Hw1)		'20170802
                    ' A failed image read ends the method before any verify result is shown.
                    If AutoResult <> 0 Then Exit Sub
                    CalculateCheckSumByDevice(2, bufferUsed, ProjectProfileTarget)		'20170609
                    ' Both DC_Verify calls cover program plus data size from the same two files
                    ' but over different index ranges. With eLastBufferProgramIndex = 1023, this
                    ' range is 64 to 1086 and the next is 0 to 63.
                    passCount = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 64, ProjectProfileTarget.eFile.eLastBufferProgramIndex + 64 - 1, 1)
                    failCount = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, 63, 1)
                    ' Displays the two counts from the ranges above.
                    DisplayResult_DC6688FST(RTB, lCurPos, passCount, failCount, ProjectProfileTarget)
                Else
                    Unclassified_DC6688FST(RTB, lCurPos)
                End If
            End If
        End If

    End Sub

    '=============================================================================================================================
    ' For DC6688EDP-USB, DCT-EDP and FT2232D TEST
    '=============================================================================================================================
    Private Sub Run4_VerifyDC6688FST(ByRef RTB As RichTextBox,
                                     ByVal TB As TextBox,
                                     ByVal PLK_CKB As CheckBox,
                                     ByVal CBB As ComboBox,
                                     ByVal QTY_TB As TextBox,
                                     ByVal MSK_TB As TextBox,
                                     ByVal ID_CKB As CheckBox,
                                     ByVal QTY_CKB As CheckBox,
                                     ByVal BUZ_CKB As CheckBox,
                                     ByVal ProgIC As Boolean,
                                     item As Short,
                                     ByRef TSPB As ToolStripProgressBar,
                                     ByRef TSL As ToolStripStatusLabel,
                                     ByVal TMPCO_TB As TextBox)

        ' Run4 path: refreshes the controller, sets voltage and channel, powers the target, checks
        ' the lock byte and verifies. Every failing step jumps to PowerOffExit so the target is
        ' left powered down.
        Dim passCount As Integer, failCount As Integer
        Dim sMsgData As String = ""
        RTB.Text = sMsgData
        '------------------------------------------------------------------------------------------------------
        Dim reg1 As Byte, reg2 As Byte, bufferUsed() As Byte, docode As Byte = &HFF, lCurPos As Long = 0
        Dim lDataSize As Long, lPosition As Long
        '------------------------------------------------------------------------------------------------------
        ReDim bufferUsed(1)
        '------------------------------------------------------------------------------------------------------
        Initial_Target_Profile()
        Initial_Controller_Profile()										'20170522
        UI_SettingsA(TB, TMPCO_TB)                                     '20160919 Modify
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' Code 3 from the firmware update leaves at once and skips PowerOffExit, so no power-off
        ' or channel reset is sent. Any other nonzero code still goes through the shutdown steps.
        If AutoResult = 3 Then Exit Sub
        If AutoResult <> 0 Then GoTo PowerOffExit
        ' Voltage, then channel, then power cycle. Each must succeed before the next, and any
        ' failure goes to the shutdown steps.
        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)          '20170703
        If AutoResult <> 0 Then GoTo PowerOffExit
        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)           '20170703
        If AutoResult <> 0 Then GoTo PowerOffExit
        PowerOffOnIC(RTB, lCurPos, 1, 3, ProjectProfileController)          '20170703
        If AutoResult <> 0 Then GoTo PowerOffExit
        '------------------------------------------------------------------------------------------------------
        sMsgData = vbCrLf & vbCrLf & "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
        ' Uses operation 23 and a 4 where Run3 uses 3 and 2, matching GetProductInfo4 instead of
        ' GetProductInfo3.
        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")    '20150715 add ProjectProfileTarget.eMSG_ISPBoard
        GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, 64, 85, Hw1)    '20170804
        If AutoResult <> 0 Then GoTo PowerOffExit
        lDataSize = FileLen("read.tmp")
        ' The length comes from read.tmp while the bytes are read from Hw1.DesFile.
        bufferUsed = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lDataSize, Hw1.DesFile, "")
        lPosition = lDataSize
        ' Same flag-byte rule as Run3, but this failure also passes through PowerOffExit.
        If bufferUsed(lPosition) <> 0 Then
            AutoResult = 1
            GoTo PowerOffExit
        Else
            '------------------------------------------------------------------------------------------------------
            reg1 = bufferUsed(2) And &HF    'Check Program Flash Memory Lock Byte - Granularity
            If reg1 = 0 Then
                sMsgData = "No Readback Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
            ElseIf reg1 = 3 Then
                sMsgData = "Normal Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Blue)
            Else
                sMsgData = "Unclassified !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
                AutoResult = 1
            End If
            '------------------------------------------------------------------------------------------------------
            reg2 = (bufferUsed(2) \ 16)   'Checking Data Flash Memory Lock Byte - Granularity
            sMsgData = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
            If reg2 = 0 Then
                sMsgData = "No Readback Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
            ElseIf reg2 = 3 Then
                sMsgData = "Normal Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Blue)
            Else
                sMsgData = "Unclassified !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Red)
                AutoResult = 1
            End If
            sMsgData = vbCrLf & vbCrLf & ". . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsgData, Color.Black)
            RTB.Refresh()
            '------------------------------------------------------------------------------------------------------
            PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)          '20170703
            If AutoResult <> 0 Then GoTo PowerOffExit
            '------------------------------------------------------------------------------------------------------
            If reg1 = 3 Or reg2 = 3 Then
                ' Operation 25 prepares the image read, which ReadIC_Image1 then performs with its
                ' own parameter.
                Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")  '20150820
                ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, 77, bufferUsed, Hw1)
                If AutoResult <> 0 Then GoTo PowerOffExit
                CalculateCheckSumByDevice(2, bufferUsed, ProjectProfileTarget)		'20170609
                ' Same range split as Run3: index 64 up to eLastBufferProgramIndex + 63, then
                ' index 0 to 63.
                passCount = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 64, ProjectProfileTarget.eFile.eLastBufferProgramIndex + 64 - 1, 1)
                failCount = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, 63, 1)
                DisplayResult_DC6688FST(RTB, lCurPos, passCount, failCount, ProjectProfileTarget)
            Else
                Unclassified_DC6688FST(RTB, lCurPos)
            End If
        End If
        '------------------------------------------------------------------------------------------------------
PowerOffExit:
        ' Reached by falling through after success and by every GoTo above, so the target is
        ' powered off whenever this method ran past the firmware step.
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController) '20170703
        ' Returns the programming channel to 0 as the last step.
        SelectProgChannel(RTB, lCurPos, 0)

    End Sub

End Module
