''' <summary>
''' Checks a DC6688F2SCN target on the ISP board named in ProjectProfileTarget by reading its flash
''' lock status and, only when the status is normal access, reading back the flash and comparing it
''' with write.tmp. The module-wide AutoResult is the shared state that every step writes, and the
''' code checks it after each step. Any failure jumps to l_Close, which powers the socket off and
''' moves the channel back to TB0. A UUT_NO_POWER result after the firmware update returns at once
''' and skips l_Close.
''' </summary>
Module VerifyDC6688F2SCN
    Private Enum eResult
        PASS = EC_OK
        FAIL = 1
        ''' <summary>
        ''' Run4 returns on this value without running the l_Close power-off or the channel reset.
        ''' </summary>
        UUT_NO_POWER = 3 ' no power on the target after UpdateControllerFirmware
    End Enum

    ' pProgState of PowerOffOnIC and port of SelectProgChannel.
    Private Enum eTB As Byte
        ''' <summary>
        ''' Run4 uses TB7 in every PowerOffOnIC call and parks the port on TB0 when it finishes.
        ''' </summary>
        TB0 = 0
        TB7 = 7
    End Enum

    ' Item numbers of Hw_SettingsB.
    Private Enum eIspToolStringIndex As Short
        ''' <summary>
        ''' Value 23 configures Hw_SettingsB before the lock-status read, and value 25 configures it
        ''' before the image read.
        ''' </summary>
        DC6688_READ_LOCKs_ = 23
        DC6688_CHG_150ms_NO_READ_ = 25
    End Enum

    ''' <summary>
    ''' AutoResult must start at PASS because the steps run by Run4 only ever overwrite it. A
    ''' nonzero result from ReloadFile2 is returned before any board is contacted.
    ''' </summary>
    Public Function RunT_VerifyDC6688F2SCN(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox,
                                   MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16) As Integer

        AutoResult = eResult.PASS

        Dim sResult1 As Integer = ReloadFile2_DC6688F2SCN(ProjectProfileTarget)
        If sResult1 <> 0 Then Return sResult1

        If ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            Run4_VerifyDC6688F2SCN(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or
             ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

        End If

        ' This is whatever the last step inside Run4 left in AutoResult.
        Return AutoResult

    End Function

#Region "Unclassified"

    ''' <summary>
    ''' Run4 calls this when the lock status is not 3. It prints the verify heading and a red
    ''' failure and forces FAIL, so a status-0 part fails even though its "No Readback Access"
    ''' message left AutoResult at PASS.
    ''' </summary>
    Private Sub Unclassified_DC6688F2SCN(ByRef RTB As RichTextBox, ByRef lCurPos As Long)

        Dim sMSG As String = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMSG, Color.Black)

        sMSG = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMSG, Color.Red)

        AutoResult = eResult.FAIL
        ' The caret is moved to the end of the inserted text so later inserts continue from there.
        RTB.SelectionStart = CInt(lCurPos)
        RTB.Refresh()

    End Sub

#End Region

#Region "Run4_VerifyDC6688F2SCN"

    Private Sub Run4_VerifyDC6688F2SCN(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox,
                               ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16)

        Dim lCurPos As Long = 0
        Dim sMSG As String = ""
        Dim ucReadByte As Byte
        Dim Mask As Byte = &HFF
        Dim ucBuffer(1) As Byte
        Dim lIndex, lFileLen As Long
        Dim sResult1 As Integer

        ' sMSG is still empty here, so this clears the log box.
        RTB.Text = sMSG
        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsB(TB)

        ' The controller firmware is updated first because every later step depends on it.
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        If AutoResult = eResult.UUT_NO_POWER Then Return
        If AutoResult <> eResult.PASS Then GoTo l_Close

        '-----------------------------------------------------------------------------------------
        '   Checks Adjust Voltage Level
        '-----------------------------------------------------------------------------------------
        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
        ' From here on, each failed step goes to l_Close so the socket is still powered off.
        If AutoResult <> eResult.PASS Then GoTo l_Close
        '-----------------------------------------------------------------------------------------
        '  Host selects the respective ISP Programming Port to program the first target board
        '-----------------------------------------------------------------------------------------
        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If AutoResult <> eResult.PASS Then GoTo l_Close

        PowerOffOnIC(RTB, lCurPos, GlobalForms.eSocketPowerState.Active, eTB.TB7, ProjectProfileController)
        If AutoResult <> eResult.PASS Then GoTo l_Close

        '-----------------------------------------------------------------------------------------
        '   Get Program Flash Memory Lock / ReadBack Protection Status
        '-----------------------------------------------------------------------------------------
        sMSG = vbCrLf & vbCrLf & "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMSG, Color.Black)

        ' Item 23 makes the tool exchange data through write.tmp and read.tmp for the lock-status
        ' read.
        Hw_SettingsB(eIspToolStringIndex.DC6688_READ_LOCKs_, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, &H40, FTDI_DIV_DC6688F2SCN_Rd(CUInt(ProjectProfileTarget.eSelectWhichFrequency)), Hw1)

        If AutoResult <> eResult.PASS Then
            '-----------------------------------------------------------------------------------------
            '   User click Stop Button or Power off the programmer.
            '-----------------------------------------------------------------------------------------
            GoTo l_Close
        End If

        ' The length of read.tmp is used both as the byte count to load and as the index of the
        ' trailing status byte.
        lFileLen = FileLen("read.tmp")
        ucBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lFileLen, Hw1.DesFile, "")
        lIndex = lFileLen

        ' The byte at index lFileLen must be 0. For example, if read.tmp holds 4 bytes,
        ' ucBuffer(4) is checked.
        If ucBuffer(CInt(lIndex)) <> &H0 Then
            AutoResult = eResult.FAIL
            GoTo l_Close
        End If

        ' The lock status is the low nibble of byte 2. For example, 0x23 gives 3, which means
        ' normal access, and 0x25 gives 5, which is unclassified.
        ucReadByte = CByte(ucBuffer(2) And &HF)

        If ucReadByte = &H0 Then
            sMSG = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMSG, Color.Red)

        ElseIf ucReadByte = &H3 Then
            sMSG = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMSG, Color.Blue)

        Else
            sMSG = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMSG, Color.Red)
            AutoResult = eResult.FAIL

        End If

        sMSG = vbCrLf & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMSG, Color.Black)
        RTB.Refresh()

        ' The socket is power-cycled between the lock read and the data read. If the status was
        ' unclassified, AutoResult is already FAIL, so this jumps to l_Close and skips
        ' verification.
        PowerOffOnIC(RTB, lCurPos, GlobalForms.eSocketPowerState.Inactive_Recover, eTB.TB7, ProjectProfileController)
        If AutoResult <> eResult.PASS Then GoTo l_Close


        '-----------------------------------------------------------------------------------------
        '    Verifies the correctness of data.
        '-----------------------------------------------------------------------------------------
        If ucReadByte = &H3 Then
            Hw_SettingsB(eIspToolStringIndex.DC6688_CHG_150ms_NO_READ_, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ' The image read overwrites ucBuffer, which held the lock-status bytes until now.
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SCN_Rd(CUInt(ProjectProfileTarget.eSelectWhichFrequency)), ucBuffer, Hw1)
            If AutoResult <> eResult.PASS Then GoTo l_Close
            '-----------------------------------------------------------------------------------------
            '  Calculate Check Sum
            '-----------------------------------------------------------------------------------------
            CalculateCheckSumByDevice(GlobalForms.eChecksumType.Program_Flash_CheckSum_2Bytes, ucBuffer, ProjectProfileTarget)
            '-----------------------------------------------------------------------------------------
            '  Verifies the correctness of data.
            '-----------------------------------------------------------------------------------------
            sResult1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize, "write.tmp", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex - 1, eChecksumType.NO_CheckSum)
            ' DC_Verify compares indices 0 through eLastBufferProgramIndex−1 of write.tmp and
            ' read.tmp without a checksum, and its code is reported here.
            DisplayResult_DC6688F2SCN(RTB, lCurPos, sResult1, ProjectProfileTarget)

        Else
            ' Status 0 reaches this point with AutoResult still at PASS, and this call turns it
            ' into FAIL.
            Unclassified_DC6688F2SCN(RTB, lCurPos)

        End If

' Both successful and failed runs end here, leaving the socket inactive and the channel on TB0.
l_Close:
        PowerOffOnIC(RTB, lCurPos, GlobalForms.eSocketPowerState.Inactive, eTB.TB7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, eTB.TB0)

    End Sub

#End Region

End Module
