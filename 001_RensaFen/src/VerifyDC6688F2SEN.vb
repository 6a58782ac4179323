''' <summary>
''' Verifies the program flash of a DC6688F2SEN target through an ISP board and reports each step
''' into a RichTextBox. RunT_VerifyDC6688F2SEN reloads the project file and, for two board names,
''' runs Run4_VerifyDC6688F2SEN. That routine sets the supply voltage, selects the channel and
''' power-cycles the chip. It then reads the lock status and verifies the read-back image only when
''' access is normal. Every step shares the module-level AutoResult, where 0 means continue, and
''' RunT returns its final value.
''' </summary>
Module VerifyDC6688F2SEN

    Public Function RunT_VerifyDC6688F2SEN(ByRef Auto_RTB As RichTextBox,
    ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox,
    ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox,
    ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer
        Dim retValue As Integer
        ' Reset first because every later step only reports through AutoResult, so a value left
        ' from an earlier run would stop this one at once.
        AutoResult = 0

        ' A nonzero reload result is returned unchanged before any hardware is touched, and
        ' AutoResult stays 0.
        retValue = ReloadFile2_DC6688F2SEN(ProjectProfileTarget)
        If (retValue <> 0) Then
            Return retValue
        End If

        ' Only these two board names lead to the verify sequence; the result comes back through
        ' AutoResult, not through a return value.
        If (ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0") Then
            Run4_VerifyDC6688F2SEN(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3") Or
        (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then

        End If

        Return AutoResult
    End Function

    Private Sub Unclassified_DC6688F2SEN(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        Dim strText As String

        strText = "" + vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strText, Drawing.Color.Black)

        strText = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, strText, Drawing.Color.Red)

        ' Setting 1 makes the run count as failed, so RunT_VerifyDC6688F2SEN returns 1 for any
        ' lock state other than normal access.
        AutoResult = 1

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    Private Sub Run4_VerifyDC6688F2SEN(ByRef RTB As RichTextBox, ByVal TB As TextBox,
            ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox,
            ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox,
            ByVal ProgIC As Boolean, ByVal item As Short)
        Dim retValue As Integer
        Dim strText As String = ""
        Dim lCurPos As Long = 0
        Dim lengthOfHexFile As Long
        Dim lIndex As Long

        ' The log box is emptied and lCurPos starts at 0, so each message is added from the top
        ' and its position is passed from call to call.
        RTB.Text = strText

        Dim ArrayTemp(1) As Byte

        Dim PageConfig As Byte = 255
        Dim CurrentLock As Byte

        Initial_Target_Profile()
        Initial_Controller_Profile()

        'User Interface Assignments
        UI_SettingsB(TB)

        'Update Firmware To Controller
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' AutoResult 3 returns at once and skips the channel and power cleanup at L0; any other
        ' nonzero value falls through the empty branch to L0.
        If (AutoResult = 3) Then
            Return
        ElseIf (AutoResult <> 0) Then
        Else
            '===========================================================================
            SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
            If (AutoResult <> 0) Then GoTo L0

            '============================================================Select programming channel
            SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
            If (AutoResult <> 0) Then GoTo L0

            '==============================================================================PowerOffOnIC
            PowerOffOnIC(RTB, lCurPos, 1, 3, ProjectProfileController)
            If (AutoResult <> 0) Then GoTo L0

            strText = "" + vbCrLf + vbCrLf + "Checking Program Flash Memory Lock Status. . ." + vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, strText, Color.Black)
            Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, 64, FTDI_DIV_DC6688F2SEN_Rd(ProjectProfileTarget.eSelectWhichFrequency), Hw1)
            If (AutoResult <> 0) Then GoTo L0
            ' The length of read.tmp becomes the index of a status byte in the returned buffer; a
            ' nonzero byte there fails the run.
            lengthOfHexFile = FileLen("read.tmp")
            ArrayTemp = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lengthOfHexFile, Hw1.DesFile, "")
            lIndex = lengthOfHexFile

            If (ArrayTemp(lIndex) <> &H0) Then
                AutoResult = 1
                GoTo L0
            End If

            ' Only the low nibble of byte 2 counts; for example 0x53 gives 3 (normal access) and
            ' 0xA0 gives 0 (no readback access).
            CurrentLock = ArrayTemp(&H2) And &HF
            ' No readback access does not set AutoResult here, but verification is later skipped
            ' and the run is marked failed.
            If CurrentLock = &H0 Then
                strText = "No Readback Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strText, Color.Red)
            ElseIf CurrentLock = &H3 Then
                strText = "Normal Access"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strText, Color.Blue)
            Else
                strText = "Unclassified !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strText, Color.Red)
                AutoResult = 1
            End If

            strText = "" + vbCrLf + vbCrLf + ". . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, strText, Color.Black)

            ' The refresh shows the status text before the chip is power-cycled again.
            RTB.Refresh()
            '==============================================================================PowerOffOnIC
            PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
            If (AutoResult <> 0) Then GoTo L0

            ' Only normal access reads the image, works out its checksum and verifies it over
            ' buffer indexes 0 to eLastBufferProgramIndex - 1.
            If (CurrentLock = &H3) Then
                Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SEN_Rd(ProjectProfileTarget.eSelectWhichFrequency), ArrayTemp, Hw1)
                If (AutoResult <> 0) Then GoTo L0

                CalculateCheckSumByDevice(2, ArrayTemp, ProjectProfileTarget)
                '=====================================================================Verify Program Memory
                retValue = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize, "write.tmp", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex - 1, 1)
                DisplayResult_DC6688F2SEN(RTB, lCurPos, retValue, ProjectProfileTarget)
            Else
                Unclassified_DC6688F2SEN(RTB, lCurPos)
            End If

        End If
' Cleanup runs after success and after every GoTo: the channel is set to 0 and the chip is powered
' down.
L0:
        SelectProgChannel(RTB, lCurPos, &H0)
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
    End Sub


End Module
