''' <summary>
''' Verifies a DC6688FL-family chip's flash against the reloaded project file, picking a route from
''' the exact ISP board name in ProjectProfileTarget. RunT_VerifyDC6688FL96U dispatches: on the USB
''' Rev2.0 board a matching USB sub ID selects Run4_VerifyDC6688FL96U and any other ID selects
''' Run3_VerifyDC6688FL96U; the EDP and FT2232D boards use Run4; the SLP boards use
''' Run2_DC6688FL96U. Run3 and Run4 read a lock-status byte from the product info, and only the
''' value 51 leads to an image read, a checksum and two DC_Verify comparisons of write.tmp against
''' read.tmp. Every other status goes to Unclassified_DC6688FL96U. All steps report through the
''' shared AutoResult, which callers check after each helper.
''' </summary>
Module VerifyDC6688FL96U
    Private Const RET_SUCCESS As Integer = EC_OK
    Private Const RET_FAIL As Integer = 1
    Public Function RunT_VerifyDC6688FL96U(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox) As Integer
        ' Cleared first because the helpers called below only write AutoResult when they set it,
        ' and its final value is what this function returns.
        AutoResult = RET_SUCCESS
        ' A nonzero reload result is returned at once, before any board access.
        RunT_VerifyDC6688FL96U = ReloadFile2_DC6688FL96U(ProjectProfileTarget)
        If RunT_VerifyDC6688FL96U <> RET_SUCCESS Then
            Exit Function
        End If

        ' Board names must match exactly. An unlisted name runs no branch and returns RET_SUCCESS
        ' unchanged.
        If (ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0") Then
            ' GetUSBsubID reports through AutoResult. On failure no verify runs and that code is
            ' returned.
            GetUSBsubID(AutoResult)
            If AutoResult = RET_SUCCESS Then
                ' A sub ID equal to BD_ID(6)(3) takes the Run4 path with power and channel setup;
                ' any other ID takes the shorter Run3 path.
                If (USBSubID_Txt = BD_ID(6)(3)) Then
                    Run4_VerifyDC6688FL96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item,
                                           TSPB, TSL, TMPCO_TB)
                Else
                    Run3_VerifyDC6688FL96U(Auto_RTB)
                End If
            End If
        ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0") Then
            Run4_VerifyDC6688FL96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item,
                                   TSPB, TSL, TMPCO_TB)
        ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2") _
            Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0") _
            Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
            Run2_DC6688FL96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item,
                             TSPB, TSL, TMPCO_TB)
        End If

        ' AutoResult is returned rather than the reload code, so failures set inside Run3, Run4 or
        ' the Run2 path reach the caller here.
        Return AutoResult
    End Function

    ''' <summary>
    ''' Reports a verify failure without comparing anything. The program-flash line is always
    ''' printed, and a data-flash line is added only when the selected flash size is below the
    ''' part's full size. Example: for DC6688FL64TT/TH, a size of "60" is below 63.5 and prints both
    ''' lines, while "64" prints only the program line. Unlisted part names print only the program
    ''' line.
    ''' </summary>
    Private Sub Unclassified_DC6688FL96U(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        Dim Txt As String = ""

        Txt = vbNewLine & vbNewLine & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
        Txt = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
        Select Case ProjectProfileTarget.eSelectWhichPartNo2
            Case "DC6688FL96TH4", "DC6688FL96TT/TH"
                ' Single.Parse throws if eSelectFlashSize is not numeric text.
                If Single.Parse(ProjectProfileTarget.eFlashSize.eSelectFlashSize) >= 95.0 Then
                    Exit Select
                End If
                Txt = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
                Txt = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
            Case "DC6688FL64TT/TH"
                If Single.Parse(ProjectProfileTarget.eFlashSize.eSelectFlashSize) >= 63.5 Then
                    Exit Select
                End If
                Txt = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
                Txt = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
            Case "DC6688FL48TT/TH"
                If Single.Parse(ProjectProfileTarget.eFlashSize.eSelectFlashSize) >= 48.0 Then
                    Exit Select
                End If
                Txt = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
                lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
                Txt = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
        End Select
        ' Set on every path, including the "No Readback Access" status, so any non-51 status
        ' counts as a failed verify.
        AutoResult = RET_FAIL
        ' Leaves the caret after the last inserted text.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
    Public Sub Run3_VerifyDC6688FL96U(ByRef RTB As RichTextBox)
        Dim i, i2 As Integer
        Dim Txt As String = ""
        Dim FlashStatus As Byte
        Dim buffer() As Byte
        Dim ProductIDLen As Long
        Dim lCurPos As Long = 0

        ' Txt is still empty here, so this clears the box before output starts at position 0.
        RTB.Text = Txt

        Txt = "Checking Whole Flash Memory Lock Status. . ." & vbNewLine
        lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
        RTB.Refresh()

        ' Prepares the hardware exchange through write.tmp and read.tmp, which GetProductInfo3 and
        ' the later image read rely on.
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult <> RET_SUCCESS Then
            Exit Sub
        End If
        ' The buffer is sized from the file length. The element at index ProductIDLen must be
        ' zero; otherwise the routine fails without printing a message.
        ProductIDLen = FileLen("read.tmp")
        buffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, ProductIDLen, "read.tmp", "")

        If (buffer(ProductIDLen) <> 0) Then
            AutoResult = RET_FAIL
            Exit Sub
        End If

        ' In this path the status is at index 4; Run4 reads index 2.
        FlashStatus = buffer(4)
        If FlashStatus = 0 Then
            Txt = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
        ElseIf FlashStatus = 51 Then
            Txt = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Blue)
        Else
            Txt = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
            AutoResult = RET_FAIL
        End If

        Txt = vbNewLine & vbNewLine & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
        RTB.Refresh()

        ' The image is read and compared only for status 51. Both 0 and unknown values are
        ' reported as failures.
        If FlashStatus = 51 Then
            Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, 37, buffer, Hw1)
            If AutoResult <> RET_SUCCESS Then
                Exit Sub
            End If

            CalculateCheckSumByDevice(2, buffer, ProjectProfileTarget)

            ' The first comparison covers the program region, 0 to CalBufferSize(eProgSize, 2) -
            ' 1. Example: if that size were 1000, indexes 0 through 999 are compared.
            i = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                          0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
            ' The second comparison starts right after the program region, at
            ' CalBufferSize(eProgSize, 2), and ends at eLastBufferProgramIndex +
            ' eLastBufferDataIndex - 1.
            i2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                           CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex _
                           + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
            ' Prints the outcome from the two comparison results i and i2.
            DisplayResult_DC6688FL96U(RTB, lCurPos, i, i2, ProjectProfileTarget)
        Else
            Unclassified_DC6688FL96U(RTB, lCurPos)
        End If
    End Sub

    Public Function Run2_VerifyDC6688FL96U(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, _
          QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short, _
          ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox) As Integer
        Dim RetryCounter As Integer
        Dim buffer() As Byte
        AutoResult = RET_SUCCESS

        ' The function's return value stays this reload code. AutoResult from the later read is
        ' not returned.
        Run2_VerifyDC6688FL96U = ReloadFile2_DC6688FL96U(ProjectProfileTarget)
        If Run2_VerifyDC6688FL96U <> RET_SUCCESS Then
            Exit Function
        End If

        AutolCurPos = 0
        Err_ShowEn = True
        ' When GenTmp is true, nothing runs past this point and Err_ShowEn stays True.
        If Not CBool(GenTmp) Then
            Err_ShowEn = False
            RetryCounter = 3
            ' With RetryCounter at 3, the attempt number shown is 3 - 3 = 0.
            AutolCurPos = Display_Retry(AutolCurPos, Auto_RTB, TSL, TSPB, (3 - RetryCounter))
            ReDim buffer(0 To 1)
            ' Reads into a two-byte buffer at address &H1C000. Both outcomes then leave the
            ' function.
            Read_AT29LV_Anybyte(AutolCurPos, Auto_RTB, buffer, &H1C000, ProjectProfileTarget)
            If AutoResult <> RET_SUCCESS Then
                Exit Function
            End If
            Exit Function
        End If

    End Function

    Private Sub Run4_VerifyDC6688FL96U(ByRef RTB As RichTextBox, ByVal TB As TextBox, _
          ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, _
          ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, _
          ByVal BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox)
        Dim Txt As String = ""
        Dim FlashStatus, Temp1 As Byte
        Dim buffer() As Byte
        Dim FWtemp(0 To 4) As Byte
        Dim ProductIDLen As Long
        Dim lCurPos As Long = 0
        Dim i, i2 As Integer

        ' Clears the output box, since Txt is still empty.
        RTB.Text = Txt
        ReDim buffer(0 To 1)
        Temp1 = &HFF

        ' The target and controller profiles are reset before the UI settings and firmware update
        ' below.
        Initial_Target_Profile()
        Initial_Controller_Profile()

        UI_SettingsA(TB, TMPCO_TB)
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' A result of 3 returns immediately and skips the PowerOff steps. Any other failure still
        ' runs them.
        If AutoResult = 3 Then
            Exit Sub
        ElseIf AutoResult <> RET_SUCCESS Then
            GoTo PowerOff
        End If

        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
        If AutoResult <> RET_SUCCESS Then
            GoTo PowerOff
        End If

        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If AutoResult <> RET_SUCCESS Then
            GoTo PowerOff
        End If

        ' This power step must succeed before the lock status is read.
        PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
        If AutoResult <> RET_SUCCESS Then
            GoTo PowerOff
        End If

        Txt = vbNewLine & vbNewLine & "Checking Whole Flash Memory Lock Status. . ." & vbNewLine
        lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
        RTB.Refresh()

        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, 64, 85, Hw1)
        If AutoResult <> RET_SUCCESS Then
            GoTo PowerOff
        End If
        ProductIDLen = FileLen("read.tmp")
        ' The length is taken from read.tmp, while the bytes come from Hw1.DesFile.
        buffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, ProductIDLen, Hw1.DesFile, "")

        ' A nonzero element at index ProductIDLen fails without a message, but the routine still
        ' powers down.
        If buffer(ProductIDLen) <> 0 Then
            AutoResult = RET_FAIL
            GoTo PowerOff
        End If

        ' The status is at index 2 here, unlike index 4 in Run3.
        FlashStatus = buffer(2)
        If FlashStatus = 0 Then
            Txt = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
        ElseIf FlashStatus = 51 Then
            Txt = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Blue)
        Else
            Txt = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Red)
            AutoResult = RET_FAIL
        End If

        Txt = vbNewLine & vbNewLine & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Txt, Color.Black)
        RTB.Refresh()

        ' Runs for every status, including unknown ones, before the image is read.
        PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)
        If AutoResult <> RET_SUCCESS Then
            GoTo PowerOff
        End If

        If FlashStatus = 51 Then
            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, 77, buffer, Hw1)
            If AutoResult <> RET_SUCCESS Then
                GoTo PowerOff
            End If

            ' The checksum is computed from the image just read, before the two range comparisons.
            ' These split at the same program/data boundary as in Run3.
            CalculateCheckSumByDevice(2, buffer, ProjectProfileTarget)
            i = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                          0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
            i2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                           CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex _
                           + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
            DisplayResult_DC6688FL96U(RTB, lCurPos, i, i2, ProjectProfileTarget)
        Else
            Unclassified_DC6688FL96U(RTB, lCurPos)
        End If

' Reached on every path except AutoResult = 3, including normal fall-through. Here power is set
' with mode 0 and the channel is reset to 0.
PowerOff:
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)
    End Sub

End Module
