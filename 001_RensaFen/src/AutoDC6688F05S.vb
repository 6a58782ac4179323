''' <summary>
''' Runs one automatic programming pass for the DC6688F05S target. It reloads the selected program
''' and custom files, builds a settings image in BufferWholeBodyTx and exchanges it with the board
''' through write.tmp, command.tmp and read.tmp. RunT_DC6688F05S reloads the files, then calls
''' Run2_DC6688F05S for the listed board revisions only; Run2 reads the user ID (P4), builds the
''' image (P1), writes and verifies it (P2) and can then program the IC (P3). The steps share module
''' globals, chiefly AutoResult, AutolCurPos, ProgUserID and BufferWholeBodyTx, and each step sets
''' AutoResult nonzero to stop the ones after it. With GenTmp set, no hardware is used and only
''' write.tmp is produced.
''' </summary>
Module AutoDC6688F05S
    Private Const EXIT_SUCCESS As Integer = EC_OK
    Private Const EXIT_FAILURE As Integer = 1 ' as CheckVoltageTextBox returns on failure
    Private Const EXIT_TIMEOUT As Integer = EC_HSU_NG ' the hardware_settings call failed

    ''' <summary>
    ''' A failed reload returns its code (1, 2 or 3) before any hardware step; otherwise AutoResult
    ''' is returned, which stays EXIT_SUCCESS when the board string matches none of the revisions,
    ''' because it is reset first.
    ''' </summary>
    Function RunT_DC6688F05S(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16) As Integer
        AutoResult = EXIT_SUCCESS
        Dim ReloadResult As Integer = ReloadFile2_DC6688F05S()
        If ReloadResult Then Return ReloadResult

        If (MSG_ISPBoard = "DCT-SLP Rev3.3") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (MSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
            Run2_DC6688F05S(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, BUZ_CKB, ProgIC, item)
        End If

        Return AutoResult
    End Function

    Sub Run2_DC6688F05S(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16)
        ' Messages are placed from position 0 because P4 and P2 both empty the text box before
        ' writing.
        AutolCurPos = 0

        Err_ShowEn = True
        If GenTmp = False Then
            ' P4 must run before the image is rebuilt, since it sets ProgUserID, which P1 copies
            ' into byte 31.
            AutolCurPos = Run2_DC6688F05S_P4(AutolCurPos, RTB)
            If AutoResult Then Exit Sub

            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F05S_P1(TB, PLK_CKB, CBB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                ' If OwTmpF returns False, the pass stops after write.tmp is saved, and this sub
                ' leaves AutoResult unchanged.
                If Not OwTmpF() Then Exit Sub
                ' On failure P2 leaves through Exit Function, so it returns 0 and AutolCurPos is
                ' reset to 0; the AutoResult test keeps P3 from running.
                AutolCurPos = Run2_DC6688F05S_P2(AutolCurPos, RTB)
                If AutoResult = EXIT_SUCCESS And ProgIC Then AutolCurPos = Run2_DC6688F05S_P3(AutolCurPos, RTB, item)
            End If
        Else
            ' With no board read, byte 31 of the generated image gets 255.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F05S_P1(TB, PLK_CKB, CBB, BUZ_CKB) Then
                ' write.tmp load each custom definition
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when the voltage check fails, and sets AutoResult to EXIT_FAILURE.
    ''' Otherwise it writes fixed offsets of BufferWholeBodyTx and returns True; the caller saves
    ''' the buffer as write.tmp.
    ''' </summary>
    Function Run2_DC6688F05S_P1(VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, BUZ_CKB As CheckBox) As Boolean
        If CheckVoltageTextBox(VOLT_TB) = EXIT_FAILURE Then
            Run2_DC6688F05S_P1 = False
            AutoResult = EXIT_FAILURE
            Exit Function
        End If


        Dim LoopVarI As Long
        BufferWholeBodyTx(40) = &H33 '進入SLP model check byte
        If PLK_CKB.CheckState = CheckState.Checked Then
            ' 0x33 And 0x03 gives 0x03, which clears bits 4 and 5.
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H3  ' 0x33 = 0011 0011,Disable read and write PMD Register
        End If
        BufferWholeBodyTx(8) = 0

        Dim DEV_CBB__Select_Item As Long
        ' A combo box with no selection gives Nothing, which converts to 0. In that case the first
        ' loop does nothing and all ten slots become 0xFF.
        DEV_CBB__Select_Item = CType(DEV_CBB.SelectedItem, Long)
        For LoopVarI = 0 To DEV_CBB__Select_Item - 1
            BufferWholeBodyTx(16 + LoopVarI) = 0 '選起來的第1顆到最後1顆enable
        Next

        ' After the first loop, LoopVarI holds the selected count, so this loop continues from
        ' there. For example, with 3 selected, bytes 16 to 18 get 0 and bytes 19 to 25 get 0xFF.
        For LoopVarI = LoopVarI To 9
            BufferWholeBodyTx(16 + LoopVarI) = &HFF '不被選起來的第1顆到最後1顆disable
        Next

        'Auto Clock Selection - Start
        Call LoadClockSelectionToWholwBodyTx()
        'Auto Clock Selection - End

        StoreCustomerInfoB_SL_V2_0()
        LoadLCDisplayToWholwBodyTx()
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

        '-------------------------------------------------------
        Dim DeviceFrequency As Long
        DeviceFrequency = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)    '讀入目標機的Frequency之前，必須先從GUI得到目前device的part no
        ' Adding 0x10000 pads the hex text to five digits, so the middle two digits are the high
        ' byte and the last two are the low byte. For example, 4000 gives "10FA0", so byte 88 gets
        ' 0F and byte 89 gets A0.
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(DeviceFrequency) + &H10000), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(DeviceFrequency) + &H10000), 2))
        '-------------------------------------------------------

        BufferWholeBodyTx(31) = ProgUserID '避免ReloadFile影響到動態UserID 

        ' Byte 85 is 0xFF when the buzzer box is checked, and 0x55 otherwise.
        If BUZ_CKB.Checked Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        PutSignature()
        PutProjectID()
        Run2_DC6688F05S_P1 = True
    End Function

    ''' <summary>
    ''' Writes write.tmp to the board with command 7, then reads the board's data back into read.tmp
    ''' and compares the two. It returns the text position on success and 0 on any failure, with
    ''' AutoResult set to 1, 3 or EXIT_TIMEOUT.
    ''' </summary>
    Function Run2_DC6688F05S_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long

        Dim VerifyResult As Integer, EraseResult As Integer

        Dim dev_ret As Integer
        Dim MsgStr As String = ""
        Dim ByteCnt As Long

        RTB.Text = MsgStr

        ' A nonzero AutoResult after DN_mcs_A ends P2 before the image is sent.
        DN_mcs_A("v00000450", "SettingFile\0x00000450\SL_0x00000450-ID.tmp", "SettingFile\0x00000450\SL_0x00000450-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult Then
            Exit Function
        End If

        MsgStr = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        ' The length of write.tmp is taken before the exchange. It sets both how many bytes are
        ' read back and the range that is compared.
        ByteCnt = FileLen("write.tmp")
        dev_ret = OpenDevice(B_Description, B_Serial, 2)
        If dev_ret = 0 Then
            ' A nonzero result from command 7, run with zero timeout, closes the device and gives
            ' EXIT_TIMEOUT.
            EraseResult = hardware_settings_usb_DC6688F05S(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            If EraseResult Then
                CloseDevice()
                MsgStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Red)
                RTB.Refresh()
                AutoResult = EXIT_TIMEOUT
                Exit Function
            End If
        Else
            ShowErrA(dev_ret, MSG_ISPBoard, True)
            MsgStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Red)
            RTB.Refresh()
            ' A failure to open the device gives code 3, which is kept apart from a transfer
            ' failure.
            AutoResult = 3
            Exit Function
        End If

        ' The read-back is parsed only after this wait, the reset and the close.
        Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()

        Dim VerifyBuffer As Byte()
        VerifyBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ByteCnt, "read.tmp", "")
        ' The element at index ByteCnt, just past the bytes requested, is checked. If it is
        ' nonzero, the step fails without a compare.
        If VerifyBuffer(ByteCnt) Then
            AutoResult = EXIT_FAILURE
        Else
            ' The first argument is ByteCnt / 16 rounded by CInt, so 1024 bytes gives 64. The
            ' compared range is 0 to ByteCnt - 1.
            VerifyResult = DC_Verify(CInt(ByteCnt / 16), "write.tmp", "read.tmp", 0, ByteCnt - 1, 1)
            MsgStr = vbCrLf & vbCrLf & "Verifying Image File. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Black)
            If VerifyResult = 0 Then
                MsgStr = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Blue)
            Else
                MsgStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Red)
            End If


            ' The failure branch has no Return, so the function ends with its default value, 0.
            If VerifyResult Then
                AutoResult = EXIT_FAILURE
            Else
                ' The log entry is written only when both the transfer and the compare succeeded.
                If AutoResult = EXIT_SUCCESS Then Add_LogFile()

                RTB.Refresh()
                Application.DoEvents()
                Return lCurPos
            End If
        End If

    End Function


    ''' <summary>
    ''' The timeout is 1.51 + 2.596 × (4 / f) + 3.5, then multiplied by 10 and truncated. For
    ''' example, f = 4 gives 7.606, so 76, and f = 8 gives 63. A frequency of 0 gives an infinite
    ''' Single, and CInt then throws an OverflowException.
    ''' </summary>
    Private Function CalTimeout_DC6688F05S(ByVal SelectWhichFrequency As Single) As Integer
        Dim TempTimeOut As Single
        TempTimeOut = 1.51 + 2.596 * (4 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6688F05S = CInt(Int(TempTimeOut * 10))
    End Function

    ''' <summary>
    ''' The return code shows which stage failed: 1 for the program file check, 2 for the program
    ''' load, 3 for the custom load. Empty file names skip their stage.
    ''' </summary>
    Function ReloadFile2_DC6688F05S() As Integer
        'Reload Program file information
        If SelectedFileNameProgram <> "" Then
            If CheckFile7(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld) Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return EXIT_FAILURE
            End If
            ' When this returns True, the function returns 2 and skips both the subprocedure 3
            ' call and the customer info update.
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") Then
                Return 2
            Else
                Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
            End If

            UPdateCustomerInfo_DC6688F05S()
        End If

        'Reload Custom file information
        If SelectedFileNameCustom <> "" Then
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 6) = EXIT_FAILURE Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            End If

            UPdateCustomerInfo_DC6688F05S()
        End If

        Return EXIT_SUCCESS
    End Function


#Region "Utility Function"
    Sub UPdateCustomerInfo_DC6688F05S()
        ' Adding 0x10000 before taking the right four digits keeps leading zeros, so 0x12 becomes
        ' "0012".
        Model_Txt = Right(Hex(CustModel + &H10000), 4)
        Version_Txt = Right(Hex(CustVersion + &H10000), 4)
        CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
    End Sub

    ''' <summary>
    ''' Fills bytes 48 to 79 with spaces, then writes the target name at 48 and "MMMM:VVVV:CCCC" at
    ''' 64 to 77, where the parts are model, version and checksum in hex. Bytes 78 and 79 stay as
    ''' spaces.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim LoopVarI As Integer

        For LoopVarI = 48 To 79
            BufferWholeBodyTx(LoopVarI) = &H20
        Next
        StringToCharArray("DC6688F05S", 48)
        PutProjectID_to_LCD()
        StringToCharArray(Right(Hex(CustModel + &H10000), 4), 64)
        BufferWholeBodyTx(68) = &H3A
        StringToCharArray(Right(Hex(CustVersion + &H10000), 4), 69)
        BufferWholeBodyTx(73) = &H3A
        StringToCharArray(Right(Hex(CheckSum(1) + &H10000), 4), 74)
    End Sub

    ''' <summary>
    ''' Sends operation item to the board with a timeout computed from the frequency, after P2 has
    ''' placed write.tmp. It returns the text position, or 0 after a failure.
    ''' </summary>
    Function Run2_DC6688F05S_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, item As Int16) As Long

        Dim ProgResult As Integer


        Dim dev_ret As Integer
        Dim MsgStr As String
        Dim TimeOutVar As Integer

        MsgStr = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Black)

        RTB.ScrollToCaret()
        Application.DoEvents()

        ' The same item value builds command.tmp and is passed as the operation code below.
        CommandCalBufferLock(item)

        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        TimeOutVar = CalTimeout_DC6688F05S(SelectWhichFrequency)

        dev_ret = OpenDevice(B_Description, B_Serial, 11)
        If dev_ret = 0 Then
            ProgResult = hardware_settings_usb_DC6688F05S(item, MSG_ISPBoard, CShort(TimeOutVar), 0, "write.tmp", "read.tmp")
            If ProgResult Then
                ' Only the failure path resets before closing. The success path closes further
                ' down without a reset.
                ResetXilinx(20, 1300)
                CloseDevice()

                MsgStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Red)
                RTB.Refresh()
                AutoResult = EXIT_TIMEOUT
                Exit Function
            Else
                MsgStr = "Done !!" & vbCrLf & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Blue)
                MsgStr = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Black)
                RTB.Refresh()
            End If
        Else
            ShowErrA(dev_ret, MSG_ISPBoard, True)
            MsgStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If


        CloseDevice()

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
    End Function

    ''' <summary>
    ''' Reads the board's current user ID into ProgUserID before the image is built. It sends a
    ''' 128-byte zero file with command 12 and returns 0 on failure.
    ''' </summary>
    Function Run2_DC6688F05S_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long

        Dim dev_ret As Integer
        Dim MsgStr As String = ""
        Dim ByteCnt As Long

        Dim DummyByte() As Byte

        RTB.Text = MsgStr

        lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' ReDim with 127 gives 128 zeroed bytes. Their file length later sets how many bytes are
        ' read back.
        ReDim DummyByte(127)
        SaveFile("write.tmp", ProgramDirectoryPath, DummyByte)
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        ByteCnt = FileLen("write.tmp")  'Get UserID in user code
        dev_ret = OpenDevice(B_Description, B_Serial, 2)
        If dev_ret = 0 Then
            Dim ProgResult As Integer
            ProgResult = hardware_settings_usb_DC6688F05S(12, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            If ProgResult <> 0 Then
                CloseDevice()
                MsgStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Red)
                RTB.Refresh()
                AutoResult = EXIT_TIMEOUT
                Exit Function
            End If
        Else
            ShowErrA(dev_ret, MSG_ISPBoard, True)
            MsgStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MsgStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        CloseDevice()

        Dim VerifyBuffer As Byte()
        VerifyBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ByteCnt, "read.tmp", "")

        ' The same check as in P2: if the element just past the requested bytes is nonzero, the
        ' read fails.
        If VerifyBuffer(ByteCnt) Then
            AutoResult = EXIT_FAILURE
        Else
            ' P1 later writes this byte 31 value back into byte 31 of the image it builds.
            ProgUserID = VerifyBuffer(31)
            Return lCurPos
        End If

    End Function

#End Region

End Module
