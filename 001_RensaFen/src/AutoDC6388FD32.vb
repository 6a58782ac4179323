''' <summary>
''' Reloads the selected program, data and custom files, builds the image buffer BufferWholeBodyTx,
''' writes it to a programming board and reads it back for comparison, logging progress into a
''' RichTextBox. RunT_DC6388FD32 first calls ReloadFile2_DC6388FD32, then picks a flow from the
''' board string MSG_ISPBoard. One board goes to Run3_DC6388FD32. Five others go to Run2_DC6388FD32,
''' which retries up to three times the sequence P4 (read the user ID), P1 (build the image and save
''' write.tmp), P2 (write and verify the image) and, on request, P3 (program the IC). The steps
''' share module state and files: BufferWholeBodyTx, BufferLock, command.tmp, command2.tmp,
''' write.tmp, read.tmp and the result code AutoResult, which the steps set on failure and later
''' code tests. OutFile_DC6388FD32 reuses P1 to export the same image as a .bin file, and
''' UPdateCustomerInfo_DC6388FD32 keeps the model, version and checksum texts that the image and the
''' Run3 compare both use.
''' </summary>
Module AutoDC6388FD32
    ''' <summary>
    ''' Gives the status value EC_OK a local name so the results of device calls can be compared
    ''' against no_error.
    ''' </summary>
    Private Enum EDP_def
        no_error = EC_OK
    End Enum
    ' Whether the last program attempt of P3 failed with status -252 (1) or not (0).
    Private ComErrorFlag As Integer

    ''' <summary>
    ''' Returns the reload status, 1 to 5, when ReloadFile2_DC6388FD32 fails; otherwise it returns
    ''' the AutoResult left by the chosen flow, so 0 means every step that ran succeeded. A board
    ''' string that matches neither branch does no device work and returns 0. Only the RichTextBox
    ''' and the lock check box reach Run3_DC6388FD32; the other controls are used by the Run2 path
    ''' alone.
    ''' </summary>
    Function RunT_DC6388FD32(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As System.Windows.Forms.ToolStripProgressBar, ByRef TSL As System.Windows.Forms.ToolStripStatusLabel) As Integer

        ' AutoResult is shared module state, so it is cleared first to keep an earlier run's
        ' failure from steering the Run2 retry loop, which tests it to decide which steps run and
        ' whether to retry.
        AutoResult = 0
        Dim Reload_File_Status As Integer = 0

        ' A nonzero reload status is returned before any device is opened, so AutoResult stays 0
        ' in that case.
        Reload_File_Status = ReloadFile2_DC6388FD32()
        If Reload_File_Status <> 0 Then
            Return Reload_File_Status
        End If

        ' Only this board string takes the Run3 flow, which programs from the write.tmp already on
        ' disk; this branch does not rebuild it.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6388FD32(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
               MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                    MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                         MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Call Run2_DC6388FD32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If

        Return AutoResult
    End Function
    ''' <summary>
    ''' When GenTmp is False, each pass reads the user ID (P4), rebuilds the image (P1), saves it as
    ''' write.tmp and writes and verifies it (P2). When ProgIC is True and P2 succeeded, the pass
    ''' also programs the IC (P3). When GenTmp is True, the image is only built and saved, with no
    ''' device access.
    ''' </summary>
    Sub Run2_DC6388FD32(ByRef RTB As System.Windows.Forms.RichTextBox, ByVal TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As System.Windows.Forms.ToolStripProgressBar, ByRef TSL As System.Windows.Forms.ToolStripStatusLabel)
        Dim Run As Boolean = False
        Dim i As Integer


        ' AutolCurPos is the insertion point in the RichTextBox; each step receives it and the
        ' caller stores the value the step returns.
        AutolCurPos = 0
        Err_ShowEn = True
        If GenTmp = False Then
            ' Err_ShowEn is False on the first two passes and is handed to ShowErrA in P3, so only
            ' the last pass passes True there.
            Err_ShowEn = False
            ' i counts the passes left, so at most three passes run; Display_Retry gets the pass
            ' number 3 - i, which is 0, 1 and then 2.
            i = 3
            Do
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - i)
                AutolCurPos = Run2_DC6388FD32_P4(AutolCurPos, RTB)
                ' Image building runs only if the user-ID read left AutoResult at 0, because P1
                ' stores the ProgUserID that P4 just read at offset 0x1F.
                If AutoResult = 0 Then
                    ' The buffer is cleared on every pass before P1 fills it, so each retry builds
                    ' the image afresh.
                    ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
                    Run = Run2_DC6388FD32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB)
                    If Run = True Then
                        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                        ' When OwTmpF returns False the sub leaves at once, with no further retry
                        ' and with AutoResult left as it was.
                        Run = OwTmpF()
                        If Run = False Then Exit Sub
                        ' P2 runs whenever the image was built and saved; P3 runs only if P2 left
                        ' AutoResult at 0 and ProgIC asks for programming.
                        AutolCurPos = Run2_DC6388FD32_P2(AutolCurPos, RTB)
                        If AutoResult = 0 And ProgIC = True Then AutolCurPos = Run2_DC6388FD32_P3(AutolCurPos, RTB, item)
                    End If
                End If
                i = i - 1
                ' After the second pass i is 1, so the third and last pass shows its errors.
                If i = 1 Then Err_ShowEn = True
                ' The 3-second pause runs only between passes, not after the last one, because i
                ' is 0 by then.
                If i Then Threading.Thread.Sleep(3000)
            Loop While i And AutoResult <> 0
        Else
            ' With GenTmp True no user ID is read from a device, so 255 goes into offset 0x1F
            ' instead.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            Run = Run2_DC6388FD32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB)
            If Run = True Then SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        End If

    End Sub

#Region "Run2_DC6388FD32_P1()  Reading Program File"
    ''' <summary>
    ''' Fills BufferWholeBodyTx from the form controls and the shared selections and returns True
    ''' when done. If CheckVoltageTextBox rejects the voltage text box, it returns False with
    ''' AutoResult 1. Any runtime error here, or in a loader it calls, jumps to L11 and gives False
    ''' with AutoResult 27.
    ''' </summary>
    Private Function Run2_DC6388FD32_P1(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox) As Boolean

        On Error GoTo L11
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6388FD32_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ' Offset 40 is 0x33 by default and 0x00 when the lock check box is checked.
        BufferWholeBodyTx(40) = &H33
        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = &H0
        End If
        Dim i As Long, comarison_i As Long
        Dim SelectWhichPartNo2R As String = SelectWhichPartNo2
        BufferWholeBodyTx(8) = &H21
        ' The selected item is converted to a count n. Offsets 0x10 to 0x10+n-1 become 0x00 and
        ' the rest up to 0x19 become 0xFF; with n = 3, offsets 0x10 to 0x12 are 0x00 and 0x13 to
        ' 0x19 are 0xFF.
        comarison_i = DEV_CBB.SelectedItem
        For i = 0 To comarison_i - 1
            BufferWholeBodyTx(&H10 + i) = &H0
        Next i
        For i = comarison_i To 9
            BufferWholeBodyTx(&H10 + i) = &HFF
        Next i

        ' LoadLCDisplayToWholwBodyTx writes the text field at 0x30 to 0x4F, which does not overlap
        ' the voltage, frequency and buzzer bytes written below.
        LoadClockSelectionToWholwBodyTx()
        StoreCustomerInfoB_SL_V2_0()
        LoadLCDisplayToWholwBodyTx()
        '48-49 reserved

        BufferWholeBodyTx(&H50) = LoadProgramVoltage(ProgramVoltage)
        ' The frequency value is split into a high byte at 0x58 and a low byte at 0x59. Adding
        ' 65536 forces five hex digits, so 0x2EE0 becomes 12EE0, which gives 2E and E0. This keeps
        ' the low 16 bits as long as the sum stays at five hex digits.
        i = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        BufferWholeBodyTx(&H58) = Hex2Bin(Mid(Hex(Int(i) + 65536), 2, 2))
        BufferWholeBodyTx(&H59) = Hex2Bin(Right(Hex(Int(i) + 65536), 2))


        ' The quantity and check-ID fields are written only for the develop and fieldadmin
        ' accounts; for other accounts those bytes keep whatever the clear before P1 left.
        If frm_login.Account = "develop" Or frm_login.Account = "fieldadmin" Then LoadProgQty(QTY_TB.Text, QTY_CKB)
        If frm_login.Account = "develop" Or frm_login.Account = "fieldadmin" Then LoadCheckID(MSK_TB.Text, ID_CKB)

        ' Offset 0x1F is 31, the same index P4 reads the user ID from in the block it fetches.
        BufferWholeBodyTx(&H1F) = ProgUserID

        ' The buzzer byte at 0x55 is 0xFF when the box is checked and 0x55 otherwise.
        If BUZ_CKB.Checked Then
            BufferWholeBodyTx(&H55) = &HFF
        Else
            BufferWholeBodyTx(&H55) = &H55
        End If


        ' The program size given to Data_Program_Size depends on the part string; a string that
        ' matches none of these cases skips the call.
        Select Case SelectWhichPartNo2R
            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                Call Data_Program_Size(&H0, &H17C00)
            Case "DC6388FD32A4", "DC6388FD32D4"
                Call Data_Program_Size(&H0, &H7C00)
            Case "DC6388FD16T4/A4", "DC6388FD16D4"
                Call Data_Program_Size(&H0, &H4000)
            Case "DC6388FD8T4/A4"
                Call Data_Program_Size(&H0, &H2000)
        End Select

        Call PROG_PinLocation()
        BufferWholeBodyTx(&H54) = &HD5
        BufferWholeBodyTx(&H56) = &H14
        Call PutSignature()
        PutProjectID()

        Run2_DC6388FD32_P1 = True
        Exit Function
L11:
            Run2_DC6388FD32_P1 = False
            AutoResult = 27
    End Function
#End Region
#Region "Run2_DC6388FD32_P2() Erasing Chip "


    ''' <summary>
    ''' Finishes the checksum area of the built image, writes it through the board with command 7
    ''' and compares read.tmp with write.tmp. On success it returns the updated position. Every
    ''' failure exit leaves the return value at its default of 0, which Run2_DC6388FD32 then stores
    ''' as its position. Failure codes are 28 for a block-offset or runtime error, 2 for a failed
    ''' command, 3 for a failed open and 1 for a read-back or compare failure.
    ''' </summary>
    Private Function Run2_DC6388FD32_P2(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        Dim ECC_Check As Integer
        Dim ImageFileSize As Long
        Dim image_len() As Byte
        Dim ReadImageDataSize As Long

        On Error GoTo L0

        Call Data_Fill_Old_to_New()

        With BufferWholeBodyTx
            'clr info2 to checksum
            ClrSLInfoB(BufferWholeBodyTx, &H7B8, &HBFF)
            ' A nonzero result from offset_24_set means the three bytes would not fit in the
            ' buffer, so AutoResult becomes 28 and the function returns 0.
            If BMDS.offset_24_set(&H7F8, BufferWholeBodyTx, &H17C0000) <> 0 Then AutoResult = 28 : Return 0
            If BMDS.offset_24_set(&H2000 - &H10, BufferWholeBodyTx, &H17A0000) <> 0 Then AutoResult = 28 : Return 0
            'Calculate Checksum Value
            CalculateCheckSum3V2_0(1, BufferWholeBodyTx, &H1000, &H7FFF, 0)
        End With


        ''----------Erasing Image Flash to X'FF'
        Call DN_mcs_A("v00001110", "SettingFile\0x00001110\SL_0x00001110-ID.tmp", "SettingFile\0x00001110\SL_0x00001110-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        ' DN_mcs_A reports through AutoResult, which is passed by reference, so its outcome is
        ' tested here and not through a return value.
        If AutoResult <> 0 Then Return 0

        Dim ClearTDUCheckSum As Integer
        Dim ClearTDUOpen As Integer

        'Erasing Image Flash to X'FF'
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)", Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' BufferLock is rebuilt for each block and saved right away, because building the read
        ' block for item 1 overwrites the write block that command.tmp needs.
        CommandCalBufferLock_w(&H1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        ' The size of write.tmp sets how many bytes of read.tmp are read back and compared below.
        ImageFileSize = FileLen("write.tmp")


        ' The open and command calls return EDP_def.no_error on success. A command failure closes
        ' the device first; an open failure reports its status through ShowErrA.
        ClearTDUOpen = OpenDevice(B_Description, B_Serial, &H2)

        If ClearTDUOpen = EDP_def.no_error Then

            ClearTDUCheckSum = hardware_settings_usb_02(&H7, "", &H0, &H0, "write.tmp", "read.tmp")
            If ClearTDUCheckSum <> EDP_def.no_error Then
                CloseDevice()
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(ClearTDUOpen, MSG_ISPBoard)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        ' The pause and the ResetXilinx call with 20 and 1300 happen while the device is still
        ' open; read.tmp is read only after CloseDevice.
        Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()
        ' A nonzero byte at index ImageFileSize, one past the image data, is treated as a failed
        ' read and gives AutoResult 1.
        image_len = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ImageFileSize, "read.tmp")
        ReadImageDataSize = ImageFileSize
        If image_len(ReadImageDataSize) Then
            AutoResult = 1
            Exit Function
        End If
        ' Compares write.tmp and read.tmp over bytes 0 to ImageFileSize - 1; the first argument is
        ' the size in 16-byte units, so a 4096-byte file gives 256.
        ECC_Check = DC_Verify(ImageFileSize / &H10, "write.tmp", "read.tmp", 0, ImageFileSize - 1, 1)

        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Verifying Image File. . . ", Color.Black)
        If ECC_Check = 0 Then
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!", Color.Blue)
        Else
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        End If
        ' The result is printed first. A nonzero compare result then sets AutoResult 1 and returns
        ' 0 without logging.
        If ECC_Check Then
            AutoResult = 1
            Exit Function
        End If
        ' The log entry and the refresh of the customer-info texts happen only on this success
        ' path.
        If AutoResult = 0 Then Add_LogFile()
        RTB.Refresh()
        Application.DoEvents()
        UPdateCustomerInfo_DC6388FD32()
        Run2_DC6388FD32_P2 = lCurPos
        Exit Function
L0:
        AutoResult = 28
        Exit Function
    End Function

    ''' <summary>
    ''' Copies the data-file fill option from the module field into the target profile.
    ''' </summary>
    Private Sub Data_Fill_Old_to_New()
        ProjectProfileTarget.eFile.eFillNotUsedByteData = FillNotUsedByteDataOld
    End Sub

    ''' <summary>
    ''' CalculateCheckSum over StartIndex to EndIndex inclusive, plus InitValue, returned in k.
    ''' </summary>
    Private Sub CalculateCheckSum3V2_0(ByRef k As Long, ByRef BufferA() As Byte, ByVal StartIndex As Long, ByVal EndIndex As Long, ByVal InitValue As Long)
        ' CalculateCheckSum receives EndIndex + 1, so P2's call with 0x1000 and 0x7FFF passes
        ' 0x8000. InitValue is added afterwards; P2 passes 0.
        CalculateCheckSum(k, BufferA, StartIndex, EndIndex + 1)
        k += InitValue
    End Sub

    ''' <summary>
    ''' Holds only the shared helper offset_24_set, which P2 uses to place three-byte values.
    ''' </summary>
    Private Class BMDS
        ''' <summary>
        ''' Writes bits 8 to 31 of Value at Offset as three bytes, low byte first, so &amp;H17C0000
        ''' gives 00 7C 01. Returns 1 without writing when the three bytes do not fit in BufferA,
        ''' otherwise 0.
        ''' </summary>
        Public Shared Function offset_24_set(ByVal Offset As Integer, ByRef BufferA() As Byte, ByVal Value As Long) As Integer
            ' Offset + 2 must be a valid index. With a 1024-byte buffer, whose UBound is 1023,
            ' offset 1021 is accepted and 1022 is refused.
            If Offset < 0 Or Offset + 2 > UBound(BufferA) Then Return 1
            ' BitConverter.GetBytes of a Long gives eight bytes in platform order; using indexes 1
            ' to 3 drops the lowest byte and everything above bit 31.
            Dim SizeByte() As Byte = BitConverter.GetBytes(Value)
            BufferA(Offset) = SizeByte(1)
            BufferA(Offset + 1) = SizeByte(2)
            BufferA(Offset + 2) = SizeByte(3)
            Return 0
        End Function
    End Class
#End Region

#Region "Run2_DC6388FD32_P3() Programming Chip"

    ''' <summary>
    ''' Programs the IC with the command named by item and reports the result in the RichTextBox.
    ''' The timeout comes from CalTimeout_DC6388FD32. For item 0xD, custom info is first loaded from
    ''' write.tmp; any other item sends an empty write-file name. Failure codes are 2 for a failed
    ''' command, 3 for a failed open and 29 for a runtime error, or whatever LoadCustomInfo2 set.
    ''' </summary>
    Public Function Run2_DC6388FD32_P3(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox, ByVal item As Short) As Long
        Dim ECC_Char As String
        Dim OpenDev_Status As Integer
        Dim ECC_Status1 As Integer
        Dim CalTimeout As Integer
        Dim LoadCusCommandFilePath As String = ""
        Dim i As Integer


        On Error GoTo L0

        ECC_Char = vbCrLf & vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, ECC_Char, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()
        ' The write and read blocks for item are each built in BufferLock and saved before the
        ' next one is built, because each build overwrites the previous one.
        CommandCalBufferLock_w(item)

        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        CommandCalBufferLock_r(item)

        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        CalTimeout = CalTimeout_DC6388FD32(SelectWhichFrequency)

        ' Only item 0xD sends write.tmp with the command. If LoadCustomInfo2 sets AutoResult, the
        ' function stops before the device is opened.
        If item = &HD Then
            LoadCusCommandFilePath = "write.tmp"
            LoadCustomInfo2(lCurPos, RTB, LoadCusCommandFilePath)
            If AutoResult Then Exit Function
        End If

         
        ' i runs 2, 1, 0, but every outcome of the i = 1 pass leaves the function. So at most two
        ' attempts run: the first with last argument 0 and the retry with 1.
        For i = 2 To 0 Step -1
            OpenDev_Status = OpenDevice5(B_Description, B_Serial, 11)

            If OpenDev_Status = EDP_def.no_error Then
                If i = 2 Then
                    ECC_Status1 = hardware_settings_usb_02(item, "", CalTimeout, 0, LoadCusCommandFilePath, "read.tmp", 0)
                Else
                    ECC_Status1 = hardware_settings_usb_02(item, "", CalTimeout, 0, LoadCusCommandFilePath, "read.tmp", 1)
                End If

                ' A failed status falls through the empty branch to the cleanup below; success
                ' closes the device, prints Done and returns.
                If ECC_Status1 <> EDP_def.no_error Then

                Else
                    CloseDevice3()
                    ECC_Char = "Done !!" & vbCrLf & vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, ECC_Char, Color.Blue)
                    ECC_Char = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, ECC_Char, Color.Black)
                    RTB.Refresh()
                    Exit Function
                End If
                If ECC_Status1 = -252 Then
                    ComErrorFlag = 1
                Else
                    ComErrorFlag = 0
                End If
                ' After a failed command the device is closed and given 1.3 s. On the retry pass
                ' the driver is then reloaded, Failed is printed and AutoResult becomes 2.
                CloseDevice3()
                Threading.Thread.Sleep(1300)
                If i = 1 Then
                    Call Reload_Driver(&H11DD, &H301)
                    ECC_Char = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, ECC_Char, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Function
                End If
            Else
                ' On an open failure the driver is reloaded on every pass. After 0.3 s, the retry
                ' pass reports the status through ShowErrA with Err_ShowEn, which Run2 sets False
                ' on its first two passes, and sets AutoResult 3.
                CloseDevice3()
                Call Reload_Driver(&H11DD, &H301)
                Threading.Thread.Sleep(300)
                If i = 1 Then
                    ShowErrA(OpenDev_Status, MSG_ISPBoard, Err_ShowEn)
                    ECC_Char = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, ECC_Char, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If
            ' One second separates the first attempt from the retry.
            Threading.Thread.Sleep(1000)
        Next i

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Run2_DC6388FD32_P3 = lCurPos
        Exit Function
L0:
        AutoResult = 29
        Exit Function
    End Function
#End Region

#Region "Run2_DC6388FD32_P4()  Reading User ID "
    ''' <summary>
    ''' Fills image_len1 through Read_AT29LV_128byte and keeps byte 31 as ProgUserID. If the read
    ''' sets AutoResult, ProgUserID keeps its previous value.
    ''' </summary>
    Private Function Run2_DC6388FD32_P4(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        Dim image_len1(1) As Byte

        Read_AT29LV_128byte(lCurPos, RTB, image_len1)
        If AutoResult Then Return lCurPos
        ProgUserID = image_len1(31)
        Return lCurPos
    End Function
#End Region

    ''' <summary>
    ''' Runs the whole flow for the board that RunT sends here. It erases and programs with commands
    ''' 1 and 5, reads back and compares the program and data regions, and locks with commands 4 and
    ''' 3 when asked. It then writes customer info with commands 6 and 3 and compares bytes 8 to 0xD
    ''' with the stored texts. Open failures (3) and command failures (2) end the sub. Compare
    ''' failures set AutoResult 1 while later steps still run; read failures set AutoResult 1 and
    ''' end the sub.
    ''' </summary>
    Public Sub Run3_DC6388FD32(ByRef RTB As System.Windows.Forms.RichTextBox, ByVal CKB As System.Windows.Forms.CheckBox)

        Dim ECC_Char As String = ""
        Dim ECC_Check As New Integer
        Dim CurrentPos As Long
        Dim SingleByteVariable As Byte
        Dim ECC_Check_lock As New Integer
        Dim lockbyte As Byte
        Dim ImageFileSize As New Long
        Dim image_len() As Byte
        Dim ReadImageDataSize As Long

        ' ECC_Char is still empty here, so this clears the log box, and positions start from 0.
        RTB.Text = ECC_Char

        '-----Step 2 Erasing Fuse Flash to 0xFF

        CurrentPos = 0
        SingleByteVariable = &HFF
        ECC_Char = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
        RTB.Refresh()

        ' Only command.tmp is written in this flow; the Run2 steps also write command2.tmp.
        CommandCalBufferLock(&H1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        ImageFileSize = FileLen("write.tmp")
        Dim VerifyMachineFlash As Integer
        Dim VerifyDataFlash As Integer
        Dim OpenDev_Status As Integer

        ' Each command runs in its own open and close cycle, opened with 0x5E for command 1 and
        ' with 0x25 for command 5.
        OpenDev_Status = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If OpenDev_Status = EDP_def.no_error Then
            VerifyMachineFlash = hardware_settings_usb2_02(&H1, MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")
            If VerifyMachineFlash <> EDP_def.no_error Then
                CloseDevice()
                ECC_Char = "Failed !!"
                CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(OpenDev_Status, MSG_ISPBoard, True)
            ECC_Char = "Failed !!"
            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        OpenDev_Status = OpenDevice_EDP(B_Description, B_Serial, &H25)
        If OpenDev_Status = EDP_def.no_error Then
            VerifyMachineFlash = hardware_settings_usb2_02(&H5, MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")
            If VerifyMachineFlash <> EDP_def.no_error Then
                CloseDevice()
                ECC_Char = "Failed !!"
                CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(OpenDev_Status, MSG_ISPBoard, True)
            ECC_Char = "Failed !!"
            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()

        Threading.Thread.Sleep(10)

        ''---------Verifying Image File. . .
        image_len = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ImageFileSize, "read.tmp", "")
        ReadImageDataSize = ImageFileSize
        If image_len(ReadImageDataSize) Then
            AutoResult = 1
            Exit Sub
        End If

        ' CalculateCheckSumByDevice is given 2 and the read-back image before the checksums are
        ' printed below.
        CalculateCheckSumByDevice(&H2, image_len)

        ' The program region runs from 0 to CalBufferSize(ProgSize, 2) - 1, and the data region
        ' from CalBufferSize(ProgSize, 2) to LastBufferProgramIndex + LastBufferDataIndex - 1.
        ' Both compares run here, but the data result is used only for some flash sizes.
        VerifyMachineFlash = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
        VerifyDataFlash = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

        ECC_Char = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
        If VerifyMachineFlash = 0 Then
            ECC_Char = "Done !!"
            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Blue)
        Else
            ECC_Char = "Failed !!"
            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
            AutoResult = 1
        End If

        ' The data region is reported only when SelectFlashSize is below the part's limit of 95,
        ' 31, 16 or 8. At or above the limit VerifyDataFlash is ignored, and a part string outside
        ' these cases prints nothing.
        Select Case SelectWhichPartNo2

            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                If Single.Parse(SelectFlashSize) < 95 Then
                    ECC_Char = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
                    If VerifyDataFlash = 0 Then
                        ECC_Char = "Done !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Blue)
                    Else
                        ECC_Char = "Failed !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                        AutoResult = 1
                    End If
                End If
            Case "DC6388FD32A4", "DC6388FD32D4"
                If Single.Parse(SelectFlashSize) < 31 Then
                    ECC_Char = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
                    If VerifyDataFlash = 0 Then
                        ECC_Char = "Done !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Blue)
                    Else
                        ECC_Char = "Failed !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                        AutoResult = 1
                    End If
                End If

            Case "DC6388FD16T4/A4", "DC6388FD16D4"
                If Single.Parse(SelectFlashSize) < 16 Then
                    ECC_Char = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
                    If VerifyDataFlash = 0 Then
                        ECC_Char = "Done !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Blue)
                    Else
                        ECC_Char = "Failed !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                        AutoResult = 1
                    End If
                End If

            Case "DC6388FD8T4/A4"
                If Single.Parse(SelectFlashSize) < 8 Then
                    ECC_Char = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
                    If VerifyDataFlash = 0 Then
                        ECC_Char = "Done !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Blue)
                    Else
                        ECC_Char = "Failed !!"
                        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                        AutoResult = 1
                    End If
                End If
        End Select

        ' Right(Hex(x + &H10000), 4) prints the low 16 bits as four digits with leading zeros. For
        ' x = 0x3 the sum is 10003, printed as 0003; for x = 0x1A2B it is printed as 1A2B.
        ECC_Char = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(&H2) + &H10000), 4)

        ' The data-flash checksum line is added under the same per-part size limits as the data
        ' compare above.
        Select Case SelectWhichPartNo2

            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                If Single.Parse(SelectFlashSize) < 95 Then
                    ECC_Char = ECC_Char & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right(Hex(CheckSum(&H4) + &H10000), 4)
                End If
            Case "DC6388FD32A4", "DC6388FD32D4"
                If Single.Parse(SelectFlashSize) < 31 Then
                    ECC_Char = ECC_Char & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right(Hex(CheckSum(&H4) + &H10000), 4)
                End If

            Case "DC6388FD16T4/A4", "DC6388FD16D4"
                If Single.Parse(SelectFlashSize) < 16 Then
                    ECC_Char = ECC_Char & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right(Hex(CheckSum(&H4) + &H10000), 4)
                End If

            Case "DC6388FD8T4/A4"
                If Single.Parse(SelectFlashSize) < 8 Then
                    ECC_Char = ECC_Char & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right(Hex(CheckSum(&H4) + &H10000), 4)
                End If
        End Select

        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)

        '-------Step 9 Lock Fuse Flash to 1E H
        RTB.SelectionStart = CurrentPos
        RTB.Refresh()

        ' Locking runs only when the lock box is checked. After the block for command 4 is built,
        ' BufferLock(2) is set to 0x00.
        If CKB.CheckState = CheckState.Checked Then
            ECC_Char = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."

            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
            RTB.Refresh()

            OpenDev_Status = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If OpenDev_Status = EDP_def.no_error Then

                CommandCalBufferLock(&H4)
                If CKB.CheckState = CheckState.Checked Then BufferLock(2) = &H0
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' ECC_Check_lock is overwritten by the command 3 call, so only that status decides
                ' the Failed branch.
                ECC_Check_lock = hardware_settings_usb2_02(&H4, MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")

                CommandCalBufferLock(&H3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ECC_Check_lock = hardware_settings_usb2_02(&H3, MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")

                If ECC_Check_lock <> EDP_def.no_error Then
                    CloseDevice()
                    ECC_Char = "Failed !!"
                    CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(OpenDev_Status, MSG_ISPBoard, True)
                ECC_Char = "Failed !!"
                CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()

            Threading.Thread.Sleep(10)

            ' The lock read-back is a fixed 1024 bytes, and the lock byte at index 4 must be 0x00
            ' for Done.
            ImageFileSize = 1024    '(0x400 = 1024)
            image_len = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ImageFileSize, "read.tmp", "")
            ReadImageDataSize = ImageFileSize
            If image_len(ReadImageDataSize) Then
                AutoResult = 1
                Exit Sub
            End If

            lockbyte = image_len(&H4)

            If CKB.CheckState = CheckState.Checked And lockbyte = &H0 Then
                ECC_Char = "Done !!"
                CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Blue)
            Else
                ECC_Char = "Failed !!"
                CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red) : AutoResult = 1
            End If

            RTB.SelectionStart = CurrentPos
            RTB.Refresh()

        End If


        ''-------Step 10 Write Customer Info. Fuse Flash to 1E H
        ECC_Char = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Black)
        RTB.Refresh()

        OpenDev_Status = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If OpenDev_Status = EDP_def.no_error Then

            ' StoreCustomerInfo_ISP_bySPI runs between building the item 6 block and saving
            ' command.tmp.
            CommandCalBufferLock(&H6)
            StoreCustomerInfo_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ECC_Check_lock = hardware_settings_usb2_02(&H6, MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")

            CommandCalBufferLock(&H3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ECC_Check_lock = hardware_settings_usb2_02(&H3, MSG_ISPBoard, &H0, &H2, "write.tmp", "read.tmp")
            If ECC_Check_lock <> EDP_def.no_error Then
                CloseDevice()
                ECC_Char = "Failed !!"
                CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(OpenDev_Status, MSG_ISPBoard, True)
            ECC_Char = "Failed !!"
            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        Threading.Thread.Sleep(10)
        CloseDevice()

        ImageFileSize = 1024    '(0x400 = 1024)
        image_len = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ImageFileSize, "read.tmp", "")
        ReadImageDataSize = ImageFileSize
        If image_len(ReadImageDataSize) Then
            AutoResult = 1
            Exit Sub
        End If

        ' Each two-byte value is stored low byte first: with Model_Txt 12AB, byte 8 must be 0xAB
        ' and byte 9 must be 0x12. The texts come from UPdateCustomerInfo_DC6388FD32, so they must
        ' be current before this compare.
        If image_len(&H8) = Hex2Bin(Right(Model_Txt, 2)) And _
            image_len(&H9) = Hex2Bin(Left(Model_Txt, 2)) And _
            image_len(&HA) = Hex2Bin(Right(Version_Txt, 2)) And _
            image_len(&HB) = Hex2Bin(Left(Version_Txt, 2)) And _
            image_len(&HC) = Hex2Bin(Right(CheckSum_Txt, 2)) And _
            image_len(&HD) = Hex2Bin(Left(CheckSum_Txt, 2)) Then ECC_Check = EDP_def.no_error Else _
        ECC_Check = 1

        If ECC_Check = EDP_def.no_error Then
            ECC_Char = "Done !!"
            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Blue)
        Else
            ECC_Char = "Failed !!"
            CurrentPos = InsertTextInRTB(RTB, CurrentPos, ECC_Char, Color.Red) : AutoResult = 1
        End If
        RTB.SelectionStart = CurrentPos
        RTB.Refresh()

    End Sub

#Region "----------OutFile Button"
    ''' <summary>
    ''' Builds the image as P1 does and saves it as a .bin file the user chooses. A reload failure
    ''' stops the export.
    ''' </summary>
    Public Sub OutFile_DC6388FD32(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal Save_DB As System.Windows.Forms.SaveFileDialog)
        Dim CheckSum_Status As Long = 0
        Dim Reload_File_Status As Integer = 0
        Reload_File_Status = ReloadFile2_DC6388FD32()
        If Reload_File_Status <> 0 Then Exit Sub
        ' The buffer is cleared from 0 to 0x3FF before P1 fills it; if P1 fails, the export ends
        ' before write2.tmp is saved.
        ClrSLInfoB(BufferWholeBodyTx, 0, &H3FF)
       
        If Not Run2_DC6388FD32_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then Exit Sub
        ' LoadProgQty2 replaces any quantity fields P1 wrote, so the exported file always carries
        ' the form with 0x61 set to 0x80 and 0xFF quantity bytes.
        LoadProgQty2()
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        Dim FullPathFilename As String
        Dim path As String

        ' From here, a runtime error jumps to the end of the sub, which shows a message.
        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        ' With OverwritePrompt False, choosing an existing name gives no prompt.
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False

        '------Return default file name.
        Save_DB.FileName = "Output1"
        If Save_DB.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso Save_DB.FileName <> "" Then

            FullPathFilename = Save_DB.FileName
            ' write2.tmp is renamed in My.Application.Info.DirectoryPath to the chosen file name,
            ' copied to the chosen folder and then deleted from there. Errors from Rename alone
            ' are ignored.
            path = My.Application.Info.DirectoryPath
            On Error Resume Next
            Rename(path & "\" & "write2.tmp", path & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            On Error GoTo L0
            FileCopy_Renamed(path & "\" & System.IO.Path.GetFileName(Save_DB.FileName), FileManage.GetFilepath(Save_DB.FileName))
            DeleteFile(path & "\" & System.IO.Path.GetFileName(Save_DB.FileName))

        Else
            ' On cancel, or when the name is empty, the temporary file is deleted and nothing is
            ' exported.
            DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
L0:
        DisplayErrMessage(ShowMsgMode, "Output File Fail!", sFile_SYS, ErrLineNo, 0, Nothing)

    End Sub
#End Region

    ''' <summary>
    ''' Derives Model_Txt, Version_Txt and CheckSum_Txt as four hex digits each, from CustModel,
    ''' CustVersion and the CheckSum entries. These match what LoadLCDisplayToWholwBodyTx writes
    ''' into the image and what Run3 compares. A flash size with no matching branch, such as 96 for
    ''' the 96 parts, leaves CheckSum_Txt as it was.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6388FD32()

        Model_Txt = Right(Hex(CustModel + 65536), 4)
        Version_Txt = Right(Hex(CustVersion + 65536), 4)


        Select Case SelectWhichPartNo2

            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                ' Below the size limit, the program and data sums are added together with 0x1FE00;
                ' at exactly 95, only the program sum is added with 0x1FE00; at 95.5, the program
                ' sum stands alone. For example, 0x1234 + 0x0100 + 0x1FE00 + 0x10000 = 0x31134,
                ' printed as 1134.
                If Single.Parse(SelectFlashSize) < 95 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + CheckSum(&H3) + &H1FE00 + &H10000), 4)

                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + &H10000), 4)
                End If
            Case "DC6388FD32A4", "DC6388FD32D4"
                If Single.Parse(SelectFlashSize) < 31 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + CheckSum(&H3) + &H1FE00 + &H10000), 4)

                ElseIf Single.Parse(SelectFlashSize) = 31 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + &H10000), 4)
                End If

            ' The 16 and 8 parts add no 0x1FE00 and use the program sum alone at or above their
            ' limit.
            Case "DC6388FD16T4/A4", "DC6388FD16D4"
                If Single.Parse(SelectFlashSize) < 16 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + CheckSum(&H3) + &H10000), 4)

                Else
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + &H10000), 4)
                End If

            Case "DC6388FD8T4/A4"
                If Single.Parse(SelectFlashSize) < 8 Then
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + CheckSum(&H3) + &H10000), 4)

                Else
                    CheckSum_Txt = Right(Hex(CheckSum(&H1) + &H10000), 4)
                End If
        End Select

    End Sub


#Region "Info17_LCDisplay----Display"
    ''' <summary>
    ''' Builds the 32-byte text field at 0x30 to 0x4F. Spaces go in first, then the part label at
    ''' 0x30 and the PutProjectID_to_LCD call. Then come the model at 0x40 to 0x43, a colon at 0x44,
    ''' the version at 0x45 to 0x48, a colon at 0x49 and four checksum digits at 0x4A to 0x4D.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim SelectWhichPartNo2R As String = SelectWhichPartNo2
        'User Info. Setting,Pattern Number+space
        Dim i As Integer
        ' Filling with 0x20 first means a label shorter than its slot is followed by spaces rather
        ' than old bytes.
        For i = &H30 To &H4F
            BufferWholeBodyTx(i) = &H20
        Next i


        Select Case SelectWhichPartNo2R
            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                ' The 96 parts use a label that differs from the selector text. The longest label
                ' has 15 characters and ends at 0x3E, before the model field.
                StringToCharArray("DC6688FD96", &H30)
            Case "DC6388FD32D4"
                StringToCharArray("DC6388FD32D4", &H30)
            Case "DC6388FD32A4"
                StringToCharArray("DC6388FD32A4", &H30)
            Case "DC6388FD16D4"
                StringToCharArray("DC6388FD16D4", &H30)
            Case "DC6388FD16T4/A4"
                StringToCharArray("DC6388FD16T4/A4", &H30)
            Case "DC6388FD8T4/A4"
                StringToCharArray("DC6388FD8T4/A4", &H30)
        End Select

        PutProjectID_to_LCD()

        'User Info. Setting,Model Number
        StringToCharArray(Right(Hex(CustModel + 65536), 4), &H40)
        BufferWholeBodyTx(&H44) = &H3A    '":" Symbol


        'User Info. Setting,Version
        StringToCharArray(Right(Hex(CustVersion + 65536), 4), &H45)
        BufferWholeBodyTx(&H49) = &H3A    '":" Symbol


        ' The checksum digits follow the same per-part branches as UPdateCustomerInfo_DC6388FD32,
        ' so the text field and CheckSum_Txt agree; a size with no matching branch writes no
        ' digits and leaves spaces.
        Select Case SelectWhichPartNo2R
            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                If Single.Parse(SelectFlashSize) < 95 Then
                    StringToCharArray(Right(Hex([CheckSum](&H1) + CheckSum(&H3) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    StringToCharArray(Right(Hex([CheckSum](&H1) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    StringToCharArray(Right(Hex([CheckSum](&H1) + &H10000), 4), &H4A)
                End If
            Case "DC6388FD32A4", "DC6388FD32D4"
                If Single.Parse(SelectFlashSize) < 31 Then
                    StringToCharArray(Right(Hex([CheckSum](&H1) + CheckSum(&H3) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 31 Then
                    StringToCharArray(Right(Hex([CheckSum](&H1) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    StringToCharArray(Right(Hex(CheckSum(&H1) + &H10000), 4), &H4A)
                End If
            Case "DC6388FD16T4/A4", "DC6388FD16D4"
                If Single.Parse(SelectFlashSize) < 16 Then
                    StringToCharArray(Right(Hex([CheckSum](&H1) + CheckSum(&H3) + &H10000), 4), &H4A)
                Else
                    StringToCharArray(Right(Hex([CheckSum](&H1) + &H10000), 4), &H4A)
                End If
            Case "DC6388FD8T4/A4"
                If Single.Parse(SelectFlashSize) < 8 Then
                    StringToCharArray(Right(Hex([CheckSum](&H1) + CheckSum(&H3) + &H10000), 4), &H4A)
                Else
                    StringToCharArray(Right(Hex([CheckSum](&H1) + &H10000), 4), &H4A)
                End If
        End Select


    End Sub
#End Region
#Region "Loading CheckID"
    ''' <summary>
    ''' When checked, 0x63 becomes 0x00 and the mask text is split into four two-character pairs for
    ''' 0x64 to 0x67, so 1A2B3C4D gives 1A, 2B, 3C and 4D. When unchecked, all five bytes are 0xFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As System.Windows.Forms.CheckBox)

        'User Setting ,Check ID
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(&H63) = &H0
            BufferWholeBodyTx(&H64) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(&H65) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(&H66) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(&H67) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(&H63) = &HFF
            BufferWholeBodyTx(&H64) = &HFF
            BufferWholeBodyTx(&H65) = &HFF
            BufferWholeBodyTx(&H66) = &HFF
            BufferWholeBodyTx(&H67) = &HFF
        End If

    End Sub
#End Region

#Region "Loading ProgQty"
    ''' <summary>
    ''' When checked, 0x61 becomes 0x00 and the quantity is written as four pairs of decimal digits.
    ''' Adding 100000000 gives a nine-digit number, so 1234 becomes 100001234, and the pairs 00, 00,
    ''' 12 and 34 go to Hex2Bin for 0x84 to 0x87. Text that CInt cannot convert, or a sum beyond
    ''' Integer range, raises an error that P1 turns into AutoResult 27.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As System.Windows.Forms.CheckBox)
        'User Setting ,Program Quantity
        Dim i As Long
        Dim j As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(&H61) = &H0
            BufferWholeBodyTx(&H84) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(&H85) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(&H86) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(&H87) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))

            ' The block checksum is the sum of bytes 0x80 to 0xFD plus 10, kept as its low 16
            ' bits, with the high byte at 0xFE and the low byte at 0xFF. A sum of 0x1234 gives
            ' 0x123E, so the bytes are 0x12 and 0x3E.
            For i = &H80 To &HFD
                j = j + BufferWholeBodyTx(i)
            Next
            j = j + 10
            Dim tmp As String
            tmp = Right(Hex(j + &H10000), 4)
            BufferWholeBodyTx(&HFE) = Hex2Bin(Left(tmp, 2))
            BufferWholeBodyTx(&HFF) = Hex2Bin(Right(tmp, 2))
            ' The block 0x80 to 0xFF is copied to 0x100 to 0x17F after the checksum, so both
            ' copies carry it; the unchecked branch makes the same copy without computing a
            ' checksum.
            For i = &H80 To &HFF
                BufferWholeBodyTx(i + &H80) = BufferWholeBodyTx(i)
            Next

        Else
            BufferWholeBodyTx(&H61) = &HFF
            BufferWholeBodyTx(&H84) = &HFF
            BufferWholeBodyTx(&H85) = &HFF
            BufferWholeBodyTx(&H86) = &HFF
            BufferWholeBodyTx(&H87) = &HFF
            BufferWholeBodyTx(&HFE) = &HFF
            BufferWholeBodyTx(&HFF) = &HFF
            For i = &H80 To &HFF
                BufferWholeBodyTx(i + &H80) = BufferWholeBodyTx(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Used by the export: it sets 0x61 to 0x80, sets the quantity and checksum bytes to 0xFF, and
    ''' copies 0x80 to 0xFF into 0x100 to 0x17F as LoadProgQty does.
    ''' </summary>
    Private Sub LoadProgQty2()
        'User Setting ,Program Quantity
        Dim i As Long
        BufferWholeBodyTx(&H61) = &H80
        BufferWholeBodyTx(&H84) = &HFF
        BufferWholeBodyTx(&H85) = &HFF
        BufferWholeBodyTx(&H86) = &HFF
        BufferWholeBodyTx(&H87) = &HFF
        BufferWholeBodyTx(&HFE) = &HFF
        BufferWholeBodyTx(&HFF) = &HFF
        For i = &H80 To &HFF
            BufferWholeBodyTx(i + &H80) = BufferWholeBodyTx(i)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Computes 0.34 + 10.73 x (12 / f) + 3.5, multiplies it by 10 and truncates it. At f = 12 this
    ''' is 14.57, giving 145; at f = 24 it is 9.205, giving 92. A frequency of 0 makes the quotient
    ''' infinite, and the conversion to Integer raises an error that P3 turns into AutoResult 29.
    ''' </summary>
    Private Function CalTimeout_DC6388FD32(ByVal SelectWhichFrequency As Single) As Integer

        Dim CalTime As Single
        CalTime = 0.34 + 10.73 * ((12 / SelectWhichFrequency)) + 3.5

        CalTimeout_DC6388FD32 = Int(CalTime * 10)

    End Function
    '=====================================================ReloadFile2_DC6388FD32
    Function ReloadFile2_DC6388FD32() As Integer
        Dim ChkFileExist As Integer
        If SelectedFileNameProgram <> "" Then
            ChkFileExist = LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(&H1))
            If ChkFileExist <> 0 Then DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return 1
            If LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                LoadFileProgramSubProcedure3(SelectedFileNameProgram)
            Else
                Return 2
            End If
            UPdateCustomerInfo_DC6388FD32()
        End If
        If SelectedFileNameData <> "" Then
            ChkFileExist = LoadCusInfo.CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(&H3))
            If ChkFileExist <> 0 Then DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return 3
            If LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                Call LoadFileDataSubProcedure3(SelectedFileNameData)
            Else
                Return 4
            End If
            UPdateCustomerInfo_DC6388FD32()
        End If
        If SelectedFileNameCustom <> "" Then
            Dim ChkInfo As Integer
            ChkInfo = LoadFileCustomSubProcedure(SelectedFileNameCustom, &H6)
            If ChkInfo = 1 Then DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return 5
            UPdateCustomerInfo_DC6388FD32()
        End If
        Return 0
    End Function
    '--------------------------------------------------------------
End Module
