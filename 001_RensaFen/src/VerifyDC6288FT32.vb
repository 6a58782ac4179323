''' <summary>
''' Verifies a programmed part against the project image and prints the lock status and compare
''' results into a RichTextBox, with the shared AutoResult value as the status that every step sets
''' and checks. RunT_VerifyDC6288FT32 reloads the project file, then picks a routine by the board
''' name in ProjectProfileTarget. Run4_VerifyDC6288FT32 does full power and channel setup,
''' Run3_VerifyDC6288FT32 runs on the EDP board when its USB sub-ID differs from the table entry,
''' and Run2_DC6288FT32 handles the SLP boards. Both verify routines shown read a lock byte first
''' and read back and compare the image only when that byte is 51; otherwise Unclassified_DC6288FT32
''' prints a failure. The files write.tmp and read.tmp carry data between the hardware steps and the
''' compare.
''' </summary>
Module VerifyDC6288FT32

    ''' <summary>
    ''' Returns the reload error code unchanged if reloading fails. Otherwise it returns AutoResult,
    ''' which stays 0 when the board name matches none of the branches, so such a board gets no
    ''' verify run at all.
    ''' </summary>
    Public Function RunT_VerifyDC6288FT32(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox) As Integer
        AutoResult = 0
        Dim r As Integer
        r = AutoDC6288FT32.ReloadFile2_DC6288FT32(ProjectProfileTarget)
        If r <> 0 Then Return r
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' If AutoResult is nonzero after the sub-ID read, no verify routine runs and that
            ' value is returned.
            GetUSBsubID(AutoResult)
            If AutoResult = 0 Then
                ' On this board the sub-ID decides the path: a match with BD_ID(6)(3) takes the
                ' powered Run4 routine, and any other value takes Run3, which does no power or
                ' channel handling of its own.
                If USBSubID_Txt = BD_ID(6)(3) Then
                    Run4_VerifyDC6288FT32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                Else
                    Run3_VerifyDC6288FT32(Auto_RTB)
                End If
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            Run4_VerifyDC6288FT32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6288FT32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return AutoResult
    End Function
    ''' <summary>
    ''' Prints a failed program-flash verify and sets AutoResult to 1. For the three listed part
    ''' numbers it also calls Display_Data_Flash_Result when SelectFlashSize, converted with CSng,
    ''' is below that part's limit: DC6288FT16 with size 12 qualifies because 12 &lt; 16, but size
    ''' 16 does not. Any other part number gets only the program-flash message.
    ''' </summary>
    Private Sub Unclassified_DC6288FT32(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        Dim ResultTxt As String
        '----------------------
        ResultTxt = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Black)
        ResultTxt = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Red)
        Select Case SelectWhichPartNo2
            Case "DC6288FT32"
                If CSng(SelectFlashSize) < 31 Then
                    Display_Data_Flash_Result(1, ResultTxt, lCurPos, RTB)
                End If
            Case "DC6288FT16"
                If CSng(SelectFlashSize) < 16 Then
                    Display_Data_Flash_Result(1, ResultTxt, lCurPos, RTB)
                End If
            Case "DC6288FT8"
                If CSng(SelectFlashSize) < 8 Then
                    Display_Data_Flash_Result(1, ResultTxt, lCurPos, RTB)
                End If
        End Select
        AutoResult = 1
        ' lCurPos is ByRef, so the caller's insertion point continues after the failure text.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Any nonzero AutoResult after a hardware step exits at once, leaving RTB only partly filled.
    ''' </summary>
    Public Sub Run3_VerifyDC6288FT32(ByRef RTB As RichTextBox)
        Dim bIsReadLockOK As Integer, eIsVerifyOK As Integer
        Dim ResultTxt As String = ""
        RTB.Text = ResultTxt
        Dim ReadLockByte As Byte
        Dim ReadBuffer() As Byte, lLastOffset As Long, lCurPos As Long
        Dim lLastLength As Long
        lCurPos = 0
        '1. Read pass, block, timing options and result
        ResultTxt = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Black)
        RTB.Refresh()
        '2. Read back lock settings
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub
        lLastLength = FileLen("read.tmp")
        ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lLastLength, "read.tmp", "")
        lLastOffset = lLastLength
        ' The byte at the index equal to the file length serves as a status flag. Any nonzero
        ' value fails the run without printing a lock status.
        If ReadBuffer(lLastOffset) <> 0 Then
            AutoResult = 1
        Else
            ' Offset 4 is used here, while Run4 takes its lock byte from offset 2 of its buffer.
            ReadLockByte = ReadBuffer(4)
            If ReadLockByte = 0 Then 'read back protection enable
                ResultTxt = "No Readback Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Red)
            ElseIf ReadLockByte = 51 Then 'Normal Access
                ResultTxt = "Normal Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Blue)
            Else
                ResultTxt = "Unclassified !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Red)
                AutoResult = 1
            End If
            ResultTxt = vbCrLf & vbCrLf & ". . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Black)
            RTB.Refresh()
            '3. Read back; normal access
            If ReadLockByte = 51 Then
                Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ' ReadIC_Image2 refills ReadBuffer with the device image, and a nonzero AutoResult
                ' stops before any compare.
                ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, 37, ReadBuffer, Hw1)
                If AutoResult <> 0 Then Exit Sub
                'entry check sum
                CalculateCheckSumByDevice(2, ReadBuffer, ProjectProfileTarget)
                'verify process
                bIsReadLockOK = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
                eIsVerifyOK = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                                        CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + _
                                        ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
                DisplayResult_DC6288FT32(RTB, lCurPos, bIsReadLockOK, eIsVerifyOK, ProjectProfileTarget)
            Else
                ' Reached for lock byte 0 as well as for unknown values, so a read-protected part
                ' also ends with "Failed !!" and AutoResult 1.
                Unclassified_DC6288FT32(RTB, lCurPos)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Before any read, it reinitialises the target and controller profiles, applies the UI values,
    ''' updates the controller firmware, sets the supply voltage, selects the port and powers the
    ''' part. Each step runs only while AutoResult is 0. Every failure after the firmware step falls
    ''' through or jumps to PowerOff, so the part is powered down and the channel is set back to 0.
    ''' </summary>
    Private Sub Run4_VerifyDC6288FT32(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox)
        Dim bIsReadLockOK As Integer, eIsVerifyOK As Integer
        Dim ResultTxt As String = ""
        RTB.Text = ResultTxt
        Dim ReadLockByte As Byte
        Dim ReadBuffer() As Byte, lLastOffset As Long, lCurPos As Long
        Dim lLastLength As Long
        Dim CodeOption(4) As Byte
        ReDim ReadBuffer(1)
        lCurPos = 0
        '0. GUI - device setting; software - project Setting
        'Initial system environment, Port 1
        ReadLockByte = 255
        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsA(TB, TMPCO_TB)
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' Any nonzero value other than 3 skips every later step in the nested checks but still
        ' reaches PowerOff.
        If AutoResult = 3 Then Exit Sub
        If AutoResult = 0 Then
            SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
            If AutoResult = 0 Then
                SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
                If AutoResult = 0 Then
                    PowerOffOnIC(RTB, lCurPos, 1, 3, ProjectProfileController)
                    If AutoResult = 0 Then
                        '1. Read pass, block, timing options and result
                        ResultTxt = vbCrLf & vbCrLf & "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
                        lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Black)
                        RTB.Refresh()
                        '2. Read back lock settings
                        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                        GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, 64, 85, Hw1)
                        If AutoResult = 0 Then
                            lLastLength = FileLen("read.tmp")
                            ' The length is taken from read.tmp, while the buffer is filled from
                            ' Hw1.DesFile, and the lLastOffset index below uses that length.
                            ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lLastLength, Hw1.DesFile, "")
                            lLastOffset = lLastLength
                            ' A nonzero status byte skips the lock report and the second power
                            ' call and goes straight to PowerOff with AutoResult 1.
                            If ReadBuffer(lLastOffset) <> 0 Then
                                AutoResult = 1
                                GoTo PowerOff
                            End If
                            ' Offset 2 is used here, not offset 4 as in Run3. The 255 set earlier
                            ' is never tested, because this line always overwrites it before use.
                            ReadLockByte = ReadBuffer(2)
                            If ReadLockByte = 0 Then 'read back protection enable
                                ResultTxt = "No Readback Access"
                                lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Red)
                            ElseIf ReadLockByte = 51 Then 'Normal Access
                                ResultTxt = "Normal Access"
                                lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Blue)
                            Else
                                ResultTxt = "Unclassified !!"
                                lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Red)
                                AutoResult = 1
                            End If
                            ResultTxt = vbCrLf & vbCrLf & ". . ."
                            lCurPos = InsertTextInRTB(RTB, lCurPos, ResultTxt, Color.Black)
                            RTB.Refresh()
                            ' This second power call sits between the lock read and the image
                            ' read. It runs for every lock value, and its status gates the
                            ' read-back step.
                            PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
                            If AutoResult = 0 Then
                                '3. Read back; normal access
                                If ReadLockByte = 51 Then
                                    Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                                    ' On a read failure the compare is skipped, but PowerOff still
                                    ' runs.
                                    ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, 77, ReadBuffer, Hw1)
                                    If AutoResult <> 0 Then GoTo PowerOff
                                    'entry check sum
                                    CalculateCheckSumByDevice(2, ReadBuffer, ProjectProfileTarget)
                                    'verify process
                                    bIsReadLockOK = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, _
                                        CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
                                    ' This is the same two-range compare over write.tmp and
                                    ' read.tmp as in Run3_VerifyDC6288FT32.
                                    eIsVerifyOK = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                                                            CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + _
                                                            ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
                                    DisplayResult_DC6288FT32(RTB, lCurPos, bIsReadLockOK, eIsVerifyOK, ProjectProfileTarget)
                                Else
                                    ' Lock byte 0 also lands here, so a read-protected part is
                                    ' reported as a failed verify.
                                    Unclassified_DC6288FT32(RTB, lCurPos)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached on every path except result 3, which leaves before this.
PowerOff:
        ' Power-down and channel 0 selection run after success and after every failure past the
        ' firmware step, so each run ends with the channel selection back at 0.
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)
    End Sub
End Module
