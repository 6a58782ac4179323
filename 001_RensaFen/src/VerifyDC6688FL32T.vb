' Checks a DC6688FL32T target's flash by reading it back and comparing it with the project data,
' choosing a path from the ISP board name in the project profile. RunT_VerifyDC6688FL32T reloads
' the project file and then hands off to Run4 (full board setup, power cycling and channel reset),
' Run3 (no board setup) or AutoDC6688FL32T.Run2. Run3 and Run4 each read a product-info reply into
' a buffer and take a flash status byte from it. Only when that byte is &H33 do they read the
' image back and compare it in two ranges with DC_Verify. The module-level AutoResult carries each
' step's status: any nonzero value stops the path, and RunT returns it.
Imports System.Threading

Module VerifyDC6688FL32T
    ''' <summary>
    ''' A nonzero result from the reload is returned as is. Otherwise AutoResult is returned after
    ''' the chosen path runs. A board name that matches no branch runs no path and returns 0.
    ''' </summary>
    Public Function RunT_VerifyDC6688FL32T(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer

        Dim Rtn As Integer

        ' Cleared first so that a value left over from an earlier run can neither stop the paths
        ' below nor be returned.
        AutoResult = 0
        Rtn = AutoDC6688FL32T.ReloadFile2_DC6688FL32T(ProjectProfileTarget)
        If (Rtn) Then
            RunT_VerifyDC6688FL32T = Rtn
        Else
            If (ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0") Then

                ' GetUSBsubID reports through AutoResult. If it is nonzero, no verify runs and
                ' that value is returned.
                GetUSBsubID(AutoResult)
                If AutoResult = 0 Then
                    ' A sub ID equal to Chip_Board.BD_ID(6)(3) selects the full Run4 sequence; any
                    ' other ID selects Run3.
                    If USBSubID_Txt = Chip_Board.BD_ID(6)(3) Then
                        Run4_VerifyDC6688FL32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                    Else
                        Run3_VerifyDC6688FL32T(Auto_RTB)
                    End If
                End If
            ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0") Then
                Run4_VerifyDC6688FL32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
            ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
                AutoDC6688FL32T.Run2_DC6688FL32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
            End If
            RunT_VerifyDC6688FL32T = AutoResult
        End If
    End Function
    ''' <summary>
    ''' Called whenever the status byte is not &amp;H33. It writes the verify heading with "Failed
    ''' !!" and, for the listed part numbers, also shows the data flash result when the selected
    ''' flash size is below that part's limit. For example, an FL32T part with eSelectFlashSize 30
    ''' passes 30 &lt; 31, but 31 does not; FL16 parts compare against 16.
    ''' </summary>
    Private Sub Unclassified_DC6688FL32T(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        Dim Target_TmpTxt As String

        Target_TmpTxt = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Black)
        Target_TmpTxt = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Red)
        Select Case (ProjectProfileTarget.eSelectWhichPartNo2)
            Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                If ProjectProfileTarget.eFlashSize.eSelectFlashSize < (32 - 1) Then
                    Display_Data_Flash_Result((1), Target_TmpTxt, lCurPos, RTB)
                End If
            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                If ProjectProfileTarget.eFlashSize.eSelectFlashSize < 16 Then
                    Display_Data_Flash_Result((1), Target_TmpTxt, lCurPos, RTB)
                End If
        End Select
        ' Set on every call, so a &H00 status, which the callers report without setting a failure,
        ' still ends as a failed verify.
        AutoResult = 1

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Runs without controller setup, voltage, channel selection or power cycling, and leaves by
    ''' Exit Sub with nothing to undo. It uses Hw_SettingsB modes 3 and 5 with GetProductInfo3 and
    ''' ReadIC_Image2.
    ''' </summary>
    Public Sub Run3_VerifyDC6688FL32T(ByRef RTB As RichTextBox)
        Dim Target_TmpTxt As String
        Dim lCurPos As Long 'initial cursor position
        Dim FLS_Status As Byte
        Dim FlashWriteBuffer2() As Byte
        Dim endpos As Long
        Dim rtn1 As Integer
        Dim rtn2 As Integer
        Dim act_endAddr As Long

        Target_TmpTxt = ""
        ' Clearing the box makes insert position 0 the start of the text.
        RTB.Text = Target_TmpTxt

        lCurPos = 0

        'check whole flash memory lock status
        Target_TmpTxt = "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Black)
        RTB.Refresh()
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5EUI, Hw1) 'send "_get_product_info" command
        If (AutoResult) Then
            Exit Sub
        End If
        ' The length of read.tmp sets both the read size and the index checked below. A nonzero
        ' byte at index endpos is treated as a failed read.
        endpos = FileLen("read.tmp")
        FlashWriteBuffer2 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, endpos, "read.tmp", "")
        act_endAddr = endpos
        If FlashWriteBuffer2(act_endAddr) Then
            AutoResult = 1
            Exit Sub
        End If
        ' In this reply the status is at offset 4; Run4's reply carries it at offset 2.
        FLS_Status = FlashWriteBuffer2(4) 'Read Flash Status

        If (FLS_Status = &H0) Then
            Target_TmpTxt = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Red)
        ElseIf (FLS_Status = &H33) Then
            Target_TmpTxt = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Blue)
        Else
            Target_TmpTxt = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Red)
            ' Any status other than &H00 or &H33 is a failure. It still falls through to
            ' Unclassified below.
            AutoResult = 1
        End If
        Target_TmpTxt = vbCrLf & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Black)
        RTB.Refresh()

        If (FLS_Status = &H33) Then 'if flash memory allows readback, verify whole flash memory

            Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, 37, FlashWriteBuffer2, Hw1) 'send "_send_image" command
            If (AutoResult) Then
                Exit Sub
            End If
            CalculateCheckSumByDevice(2, FlashWriteBuffer2, ProjectProfileTarget)
            ' The image is compared in two ranges that meet at CalBufferSize(eProgSize, 2). If
            ' that returns 1000, rtn1 covers indices 0 to 999 and rtn2 runs from 1000 to
            ' eLastBufferProgramIndex + eLastBufferDataIndex - 1.
            rtn1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
            rtn2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), (ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1), 1)

            ' Both range results go to the shared display routine, which reports the final
            ' outcome.
            AutoDC6688FL32T.DisplayResult_DC6688FL32T(RTB, lCurPos, rtn1, rtn2, ProjectProfileTarget)
        Else
            Unclassified_DC6688FL32T(RTB, lCurPos)
        End If
    End Sub
    ''' <summary>
    ''' Reinitialises both profiles, applies the UI settings, then detects the check board, sets
    ''' Vadj, selects the channel and power cycles before reading. Every failure jumps to label 1,
    ''' so the closing power and channel calls still run, except AutoResult 3 from the firmware
    ''' step.
    ''' </summary>
    Private Sub Run4_VerifyDC6688FL32T(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox)
        Dim Target_TmpTxt As String
        Dim lCurPos As Long 'initial cursor position
        Dim FLS_Status As Byte
        Dim FlashWriteBuffer2() As Byte
        Dim endpos As Long
        Dim rtn1 As Integer
        Dim rtn2 As Integer
        Dim act_endAddr As Long
        Dim startBuf1(4) As Byte
        Dim dwProductID As Byte = 255

        Target_TmpTxt = ""
        RTB.Text = Target_TmpTxt

        lCurPos = 0

        ReDim FlashWriteBuffer2(1)
        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsA(TB, TMPCO_TB)
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI) 'auto detect which Check Board is connected
        ' 3 leaves at once, skipping label 1; any other nonzero result goes to the cleanup.
        If (AutoResult = 3) Then
            Exit Sub
        ElseIf (AutoResult) Then
            GoTo 1
        End If

        ' The order is voltage, then channel, then power cycle, each stopping the run if it sets
        ' AutoResult.
        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage) 'set Vadj to Target board
        If (AutoResult) Then
            GoTo 1
        End If

        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If (AutoResult) Then
            GoTo 1
        End If

        PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
        If (AutoResult) Then
            GoTo 1
        End If

        'check whole flash memory lock status
        Target_TmpTxt = vbCrLf & vbCrLf & "Checking Whole Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Black)
        RTB.Refresh()
        ' Mode 23 with 4, where Run3 uses 3 with 2. The reply buffer is read from Hw1.DesFile,
        ' while its length comes from read.tmp.
        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, 64, &H55UI, Hw1) 'send "_get_product_info" command
        If (AutoResult) Then
            GoTo 1
        End If
        endpos = FileLen("read.tmp")
        FlashWriteBuffer2 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, endpos, Hw1.DesFile, "")
        act_endAddr = endpos
        If FlashWriteBuffer2(act_endAddr) Then
            AutoResult = 1
            GoTo 1
        End If
        ' Here the status is taken from offset 2.
        FLS_Status = FlashWriteBuffer2(2) 'Read Flash Status

        If (FLS_Status = &H0) Then
            Target_TmpTxt = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Red)
        ElseIf (FLS_Status = &H33) Then
            Target_TmpTxt = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Blue)
        Else
            Target_TmpTxt = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Red)
            AutoResult = 1
        End If
        Target_TmpTxt = vbCrLf & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Target_TmpTxt, Color.Black)
        RTB.Refresh()

        ' This power cycle runs after the status check whatever the status was. If it fails, the
        ' jump skips both the compare and Unclassified.
        PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)
        If (AutoResult) Then
            GoTo 1
        End If

        If (FLS_Status = &H33) Then 'if flash memory allows readback, verify whole flash memory

            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ' This path reads the image with ReadIC_Image1 and 77, where Run3 uses ReadIC_Image2
            ' and 37. The compare that follows is the same.
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, 77, FlashWriteBuffer2, Hw1) 'send "_send_image" command
            If (AutoResult) Then
                GoTo 1
            End If
            CalculateCheckSumByDevice(2, FlashWriteBuffer2, ProjectProfileTarget)
            rtn1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
            rtn2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), (ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1), 1)

            AutoDC6688FL32T.DisplayResult_DC6688FL32T(RTB, lCurPos, rtn1, rtn2, ProjectProfileTarget)
        Else
            Unclassified_DC6688FL32T(RTB, lCurPos)
        End If

1:      PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)
    End Sub
End Module
