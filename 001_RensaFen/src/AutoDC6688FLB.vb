''' <summary>
''' Runs an automatic program-and-verify pass for one chip family through a USB programmer board.
''' RunT_DC6688FLB reloads the selected program, data and custom files, then picks a sequence from
''' the part number and the board string in MSG_ISPBoard. Run2_DC6688FLB reads a user ID back from
''' the board (P4), builds a settings image in BufferWholeBodyTx (P1), sends and verifies it (P2)
''' and optionally programs the IC (P3). Run4_DC6688FLB instead programs, verifies, locks and writes
''' customer info in a series of device sessions. All steps share module globals: AutoResult carries
''' NO_ERROR or a failure code (1 for check or verify mismatches, 2 for a failed board command, 3
''' for a failed open), and the files write.tmp, command.tmp and read.tmp pass data to and from the
''' hardware calls.
''' </summary>
Module AutoDC6688FLB
    ''' <summary>
    ''' Every success test in the module compares against this alias, so AutoResult and the returned
    ''' codes share one success value.
    ''' </summary>
    Private Const NO_ERROR As Integer = EC_OK
    ''' <summary>
    ''' Returns the reload error code unchanged if a file reload fails; otherwise returns AutoResult
    ''' as left by the chosen sequence. A part number or board string that matches no branch runs
    ''' nothing and returns NO_ERROR.
    ''' </summary>
    Function RunT_DC6688FLB(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short) As Integer
        ' Reset first, so a failure code from an earlier run cannot be returned when this run
        ' performs no steps.
        AutoResult = NO_ERROR
        Dim SelectPartNo As String = SelectWhichPartNo2

        ' Files are reloaded before each run so the images and the customer-info text reflect the
        ' files as they are now.
        Dim RET As Integer = ReloadFile2_DC6688FLB()
        If RET <> NO_ERROR Then
            Return RET
        Else
            ' Both part numbers dispatch the same way; only the board string decides between the
            ' two sequences.
            If SelectPartNo = "DC6688FL16B/FL16BT" Then
                ' This one board string uses the sequence that takes only the two lock checkboxes.
                If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Run4_DC6688FLB(Auto_RTB, PLK_CKB, DLK_CKB)
                ElseIf (MSG_ISPBoard = "DCT-SLP Rev3.3") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (MSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
                    Run2_DC6688FLB(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
                End If
            ElseIf SelectPartNo = "DC6688FL32B" Then
                If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Run4_DC6688FLB(Auto_RTB, PLK_CKB, DLK_CKB)
                ElseIf (MSG_ISPBoard = "DCT-SLP Rev3.3") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (MSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (MSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
                    Run2_DC6688FLB(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
                End If
            End If
            Return AutoResult
        End If
    End Function
    Sub Run2_DC6688FLB(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short)
        ' AutolCurPos is the caret offset in the text box; it is passed through P4, P2 and P3, and
        ' each one returns the offset after the text it added.
        AutolCurPos = 0
        Err_ShowEn = True
        ' When GenTmp is True, only write.tmp is produced and no board session is opened.
        If GenTmp = False Then
            ' P4 has to run before P1, because P1 copies the ProgUserID that P4 reads back into
            ' offset 31 of the image. P4 also overwrites write.tmp, so the image is saved only
            ' after it.
            AutolCurPos = Run2_DC6688FLB_P4(AutolCurPos, RTB)
            If AutoResult <> NO_ERROR Then
                Exit Sub
            End If

            ' Must precede P1, which writes only selected offsets and leaves every other byte with
            ' the reset contents.
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

            If Run2_DC6688FLB_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                ' P2 sends this write.tmp to the board and uses its length for the readback and
                ' verify range.
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

                ' Exits without changing AutoResult, so the caller still sees NO_ERROR.
                If OwTmpF() = False Then
                    Exit Sub
                End If

                AutolCurPos = Run2_DC6688FLB_P2(AutolCurPos, RTB)
                ' The IC is programmed only after the image verified, and only if the caller asked
                ' for it.
                If AutoResult = NO_ERROR And ProgIC = True Then
                    AutolCurPos = Run2_DC6688FLB_P3(AutolCurPos, RTB, item)
                End If
            End If
        Else ' 產生projec.tmp  將show ProgUserID設為255 否則過不了
            ' P4 is not run in this branch, so ProgUserID is not refreshed from the board; the
            ' fixed value is what P1 copies to offset 31.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688FLB_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the settings image from the form controls and the global selections. It returns False,
    ''' with AutoResult = 1, only when the voltage check fails; otherwise it returns True.
    ''' </summary>
    Private Function Run2_DC6688FLB_P1(VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox) As Boolean
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6688FLB_P1 = False
            AutoResult = 1
            Exit Function
        End If
        ' The lock byte starts at 0x33. Checking PLK clears the high nibble (0x03), checking DLK
        ' clears the low nibble (0x30), and checking both leaves 0x00.
        BufferWholeBodyTx(40) = &H33

        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H3
        End If
        If DLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H30
        End If

        ' For any other device string, offset 8 keeps its reset value.
        If SelectWhichDevice = "DC6688FLB" Then
            BufferWholeBodyTx(8) = &HA
        End If

        Dim i As Long
        Dim Max As Long

        ' SelectedItem converts to a number: the first Max of the ten bytes from offset 16 become
        ' 0x00 and the rest 0xFF. For example, 3 gives offsets 16–18 = 0x00 and 19–25 = 0xFF. No
        ' selection converts to 0, so all ten are 0xFF.
        Max = DEV_CBB.SelectedItem
        i = 0
        Do While i < Max
            BufferWholeBodyTx(16 + i) = &H0
            i = i + 1
        Loop
        Do While i < 10
            BufferWholeBodyTx(16 + i) = &HFF
            i = i + 1
        Loop

        ' These fill the clock, customer-info and display-text fields. The display text occupies
        ' offsets 48–79.
        LoadClockSelectionToWholwBodyTx()
        StoreCustomerInfoB_SL_V2_0()
        LoadLCDisplayToWholwBodyTx()

        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

        Dim tFreq As Long
        tFreq = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        ' Adding 65536 forces a five-digit hex string, so the two middle digit pairs give the high
        ' and low bytes. For example, 1000 becomes 103E8, which puts 0x03 in offset 88 and 0xE8 in
        ' offset 89.
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(tFreq) + 65536), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(tFreq) + 65536), 2))

        ' For any other account, the quantity fields keep their reset values.
        If frm_login.Account = "develop" Or frm_login.Account = "devadmin" Or frm_login.Account = "produser" Then
            LoadProgQty((QTY_TB.Text), QTY_CKB)
        End If

        ' The ID-mask fields are filled only for these two accounts.
        If frm_login.Account = "develop" Or frm_login.Account = "devadmin" Then
            LoadCheckID((MSK_TB.Text), ID_CKB)
        End If

        BufferWholeBodyTx(31) = ProgUserID

        ' The buzzer flag is 0xFF when the box is checked and 0x55 when it is not.
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If

        PROG_PinLocation()

        BufferWholeBodyTx(84) = &HD5
        BufferWholeBodyTx(86) = &H14


        PutSignature()
        PutProjectID()

        Run2_DC6688FLB_P1 = True
    End Function

    ''' <summary>
    ''' Sends the settings image with board command 7, reads it back into read.tmp and compares the
    ''' two. AutoResult is set to 1 for a readback or compare mismatch, 2 for a failed command and 3
    ''' for a failed open; a log entry is added only on success.
    ''' </summary>
    Private Function Run2_DC6688FLB_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim RET As Integer
        Dim ProgramBufferlen As Long
        Dim lReadLen As Long
        Dim TempStr As String = ""
        Dim TmpVal As Integer
        Dim OpenDvReturn As Integer

        RTB.Text = TempStr
        ' This first step uses fixed setting-file paths and reports its outcome through
        ' AutoResult; any failure ends P2 before the board is opened.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> NO_ERROR Then
            Exit Function
        End If

        TempStr = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        RTB.Refresh()
        ' DoEvents lets the box repaint before the long blocking board call.
        Application.DoEvents()

        ' command.tmp is rebuilt from BufferLock before the device is opened, so the board call
        ' sees the command set up for this step.
        CommandCalBufferLock(1)

        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        ProgramBufferlen = FileLen("write.tmp")

        OpenDvReturn = OpenDevice(B_Description, B_Serial, 2)
        If OpenDvReturn = NO_ERROR Then
            ' A command failure closes the device and sets 2. An open failure shows the board
            ' error and sets 3.
            TmpVal = hardware_settings_usb_DC6688FLB(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            If TmpVal <> NO_ERROR Then
                CloseDevice()
                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(OpenDvReturn, MSG_ISPBoard, True)

            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        ' The pause and ResetXilinx run while the device is still open, before CloseDevice.
        Threading.Thread.Sleep(1300)

        ResetXilinx(20, 1300)
        CloseDevice()

        ' The byte just past the data, at index ProgramBufferlen, must read 0x00. Otherwise
        ' AutoResult becomes 1 and no message is written to the box.
        Dim programreadbuffer() As Byte = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ProgramBufferlen, "read.tmp", "")
        lReadLen = ProgramBufferlen
        If programreadbuffer(lReadLen) <> &H0 Then
            AutoResult = 1
            Exit Function
        End If

        ' The block count is the length divided by 16, over the range 0 to length−1; for a
        ' 1024-byte file this gives 64 over 0–1023.
        RET = DC_Verify(ProgramBufferlen / 16, "write.tmp", "read.tmp", 0, ProgramBufferlen - 1, 1) ' Just verify program memory and UID.

        TempStr = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        If RET = NO_ERROR Then
            TempStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Blue)
        Else
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
        End If
        ' This is tested after the message, so the Done or Failed text appears before the early
        ' exit.
        If RET <> NO_ERROR Then
            AutoResult = 1
            Exit Function
        End If
        If AutoResult = NO_ERROR Then
            Add_LogFile()
        End If

        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos
    End Function
    ''' <summary>
    ''' Programs the target IC using the caller's command item, with a timeout derived from the
    ''' clock frequency. Success prints Done and a prompt to check the LED; no readback is compared
    ''' here.
    ''' </summary>
    Private Function Run2_DC6688FLB_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, item As Short) As Long
        Dim TempStr As String
        Dim RET As Integer

        TempStr = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        CommandCalBufferLock(item)

        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Dim TimeOut As Integer
        ' See CalTimeout_DC6688FLB: a frequency of 12 gives 86.
        TimeOut = CalTimeout_DC6688FLB(SelectWhichFrequency)

        Dim OpenDvReturn As Integer

        OpenDvReturn = OpenDevice(B_Description, B_Serial, 11)
        If OpenDvReturn = NO_ERROR Then
            RET = hardware_settings_usb_DC6688FLB(item, MSG_ISPBoard, TimeOut, 0, "write.tmp", "read.tmp")

            If RET <> NO_ERROR Then
                ' On a failed command, the board is reset and the device closed before the failure
                ' is reported.
                ResetXilinx(20, 1300)
                CloseDevice()

                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            Else
                TempStr = "Done !!" & vbCrLf & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Blue)
                TempStr = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
                RTB.Refresh()
            End If


        Else
            ShowErrA(OpenDvReturn, MSG_ISPBoard, True)
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3 ' open IC 失敗
            Exit Function
        End If

        CloseDevice()
        ' Moves the caret to the end of the text just added.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
    End Function

    ''' <summary>
    ''' Sends a zeroed 128-byte write.tmp with command 12 and reads back. It keeps readback byte 31
    ''' as ProgUserID, which P1 later writes to the same offset of the image.
    ''' </summary>
    Private Function Run2_DC6688FLB_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim RET As Integer
        Dim lReadLen As Long

        Dim TempStr As String = ""
        Dim OpenDvReturn As Integer
        RTB.Text = TempStr
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' Bounds 0–127 give 128 zero bytes, so both the transfer and the readback length are 128.
        Dim EmBuffer(127) As Byte
        SaveFile("write.tmp", ProgramDirectoryPath, EmBuffer)
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim ProgramBufferlen As Long
        ProgramBufferlen = FileLen("write.tmp")

        OpenDvReturn = OpenDevice(B_Description, B_Serial, 2)
        If OpenDvReturn = NO_ERROR Then
            RET = hardware_settings_usb_DC6688FLB(12, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            If (RET <> NO_ERROR) Then
                CloseDevice()
                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(OpenDvReturn, MSG_ISPBoard, True)
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        CloseDevice()

        Dim programreadbuffer() As Byte = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ProgramBufferlen, "read.tmp", "")
        lReadLen = ProgramBufferlen
        ' Index 128 is the byte just past the readback, and it must be 0x00.
        If programreadbuffer(lReadLen) <> &H0 Then
            AutoResult = 1
            Exit Function
        End If

        ProgUserID = programreadbuffer(31)
        Return lCurPos
    End Function

    ''' <summary>
    ''' Uses the write.tmp already on disk, which it never rewrites. Command 1 runs in one device
    ''' session and command 5 in a second one that fills read.tmp. It then verifies two ranges and
    ''' reports checksums. It optionally locks and verifies the lock, writes customer info, and
    ''' checks it against the hex text fields. Verify mismatches set AutoResult 1 but let later
    ''' steps continue; open or command failures exit at once.
    ''' </summary>
    Sub Run4_DC6688FLB(ByRef RTB As RichTextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox)
        Dim TempStr As String
        Dim ProgramLock As Byte
        Dim DataLock As Byte
        Dim RET1 As Integer
        Dim RET2 As Integer
        Dim RET4 As Integer
        Dim RET5 As Integer
        Dim ReadBufferProgram() As Byte
        Dim lReadLen As Long
        Dim tDataLen As Long

        TempStr = ""
        RTB.Text = TempStr
        Dim lCurPos As Long = 0

        ' 0xFF is the base the lock masks are applied to.
        ProgramLock = &HFF
        TempStr = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        RTB.Refresh()

        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        ' tDataLen sets the length of the readback that follows.
        tDataLen = FileLen("write.tmp")

        RET5 = OpenDevice_EDP(B_Description, B_Serial, 94)
        If RET5 = NO_ERROR Then
            RET4 = hardware_settings_usb2_DC6688FLB(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If (RET4 <> NO_ERROR) Then
                CloseDevice()
                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(RET5, MSG_ISPBoard, True)
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        RET5 = OpenDevice_EDP(B_Description, B_Serial, 37)
        If RET5 = NO_ERROR Then
            RET4 = hardware_settings_usb2_DC6688FLB(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If (RET4 <> NO_ERROR) Then
                CloseDevice()
                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(RET5, MSG_ISPBoard, True)
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        System.Threading.Thread.Sleep(10)

        ReadBufferProgram = ReadBinaryToBuffer(FillNotUsedByteProgramOld, tDataLen, "read.tmp", "")
        lReadLen = tDataLen
        If ReadBufferProgram(lReadLen) <> &H0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' The checksums printed below are read after this call on the readback buffer.
        CalculateCheckSumByDevice(2, ReadBufferProgram)

        ' RET1 covers the bytes from CalBufferSize(DataSize, 2) to the end of program plus data.
        ' RET2 covers the bytes from 0 below that boundary. The messages label them program flash
        ' and data flash.
        RET1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)
        RET2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)

        TempStr = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        If RET1 = NO_ERROR Then
            TempStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Blue)
        Else
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            AutoResult = 1
        End If
        TempStr = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        If RET2 = NO_ERROR Then
            TempStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Blue)
        Else
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            AutoResult = 1
        End If

        ' Right(Hex(...), 4) keeps the low 16 bits but does not pad, so 0x3E8 prints as 3E8.
        TempStr = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" + Right(Hex(CheckSum(2)), 4) + vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" + Right(Hex(CheckSum(4)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        ' Lock
        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            TempStr = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
            RTB.Refresh()
            RET5 = OpenDevice_EDP(B_Description, B_Serial, 94)
            If RET5 = NO_ERROR Then
                CommandCalBufferLock(4) ' Lock    
                ' Checking PLK keeps the low nibble (0x0F), checking DLK keeps the high nibble
                ' (0xF0), and both give 0x00. This uses different masks from P1's 0x33 image byte.
                BufferLock(2) = ProgramLock
                If PLK_CKB.CheckState = CheckState.Checked Then
                    BufferLock(2) = BufferLock(2) And &HF
                End If
                If DLK_CKB.CheckState = CheckState.Checked Then
                    BufferLock(2) = BufferLock(2) And &HF0
                End If
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                RET4 = hardware_settings_usb2_DC6688FLB(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") ' Lock

                If RET4 = NO_ERROR Then
                    ' Command 3 reads back the state that readback byte 4 is checked against
                    ' below.
                    CommandCalBufferLock(3) ' verify Lock
                    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    RET4 = hardware_settings_usb2_DC6688FLB(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") ' verify Lock
                End If

                If RET4 <> NO_ERROR Then
                    CloseDevice()
                    TempStr = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(RET5, MSG_ISPBoard, True)
                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()
            System.Threading.Thread.Sleep(10)

            ' Readback here is 1024 bytes, and the byte at index 1024 must be 0x00.
            ReadBufferProgram = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            lReadLen = 1024
            If ReadBufferProgram(lReadLen) <> &H0 Then
                AutoResult = 1
                Exit Sub
            End If
            ' Low nibble is the program lock, high nibble the data lock. For example, 0x50 gives 0
            ' and 5, which passes when only PLK is checked.
            ProgramLock = ReadBufferProgram(4) And &HF
            DataLock = Int(ReadBufferProgram(4) / &H10)

            ' Done is shown only when every checked lock reads back as 0.
            If (PLK_CKB.CheckState <> CheckState.Checked Or ProgramLock = &H0) And (DLK_CKB.CheckState <> CheckState.Checked Or DataLock = &H0) Then
                TempStr = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Blue)
            Else
                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        TempStr = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Black)
        RTB.Refresh()
        ' Programming Cust info 
        Dim RET6 As Integer

        RET5 = OpenDevice_EDP(B_Description, B_Serial, 94)
        If RET5 = NO_ERROR Then
            CommandCalBufferLock(6)
            ' Runs after CommandCalBufferLock(6) and before the save, so whatever it places in
            ' BufferLock goes into command.tmp.
            StoreCustomerInfo_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            RET4 = hardware_settings_usb2_DC6688FLB(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            If RET4 = NO_ERROR Then
                CommandCalBufferLock(3) ' verify Lock
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                RET4 = hardware_settings_usb2_DC6688FLB(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") ' verify Lock
            End If
            If RET4 <> NO_ERROR Then
                CloseDevice()
                TempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(RET5, MSG_ISPBoard, True)
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        System.Threading.Thread.Sleep(10)
        CloseDevice()
        ReadBufferProgram = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        lReadLen = 1024
        If ReadBufferProgram(lReadLen) <> &H0 Then
            AutoResult = 1
            Exit Sub
        End If

        ' Each 16-bit value is stored low byte first. With Model_Txt "12AB", byte 8 must be 0xAB
        ' and byte 9 0x12; bytes 10–11 hold the version and 12–13 the checksum in the same way.
        If (ReadBufferProgram(8) = Hex2Bin(Right(Model_Txt, 2))) And (ReadBufferProgram(9) = Hex2Bin(Left(Model_Txt, 2))) And (ReadBufferProgram(10) = Hex2Bin(Right(Version_Txt, 2))) And (ReadBufferProgram(11) = Hex2Bin(Left(Version_Txt, 2))) And (ReadBufferProgram(12) = Hex2Bin(Right(CheckSum_Txt, 2))) And (ReadBufferProgram(13) = Hex2Bin(Left(CheckSum_Txt, 2))) Then
            RET6 = NO_ERROR
        Else
            RET6 = 1
        End If

        If RET6 = NO_ERROR Then
            TempStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Blue)
        Else
            TempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TempStr, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub


    ''' <summary>
    ''' Builds the same image as P1 without opening the board and saves it as a user-chosen .bin
    ''' file. The reload result is ignored, and if P1 fails nothing is written.
    ''' </summary>
    Sub OutFile_DC6688FLB(VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, Save_DB As SaveFileDialog)
        Dim lCurPos As Long = 0

        ReloadFile2_DC6688FLB()

        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6688FLB_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = False Then Exit Sub

        ' Overrides anything LoadProgQty wrote: flag 0x80, count and checksum bytes 0xFF, mirrored
        ' to offsets 256–383.
        LoadProgQty2()
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        ' Any runtime error from here on jumps to L0 and ends the sub.
        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = True
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' A cancelled dialog clears the name, so the temp file is deleted instead.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            ChDir(My.Application.Info.DirectoryPath)
            ' The temp file is renamed in the application folder, copied to the chosen folder, and
            ' the local copy deleted.
            Rename(My.Application.Info.DirectoryPath + "\" + "write2.tmp", My.Application.Info.DirectoryPath + "\" + IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(My.Application.Info.DirectoryPath + "\" + IO.Path.GetFileName(Save_DB.FileName), (GetFilepath(Save_DB.FileName)))
            DeleteFile(My.Application.Info.DirectoryPath + "\" + IO.Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath + "\" + "write2.tmp")
        End If
L0:
    End Sub
    ''' <summary>
    ''' Adding 65536 and keeping four hex digits gives zero-padded, low-16-bit text. For example,
    ''' 0x12 gives "0012", −1 gives "FFFF", and 70000 gives "1170".
    ''' </summary>
    Sub UPdateCustomerInfo_DC6688FLB()
        Model_Txt = Right(Hex$(CustModel + 65536), 4)
        Version_Txt = Right(Hex$(CustVersion + 65536), 4)
        CheckSum_Txt = Right(Hex$(CheckSum(1) + 65536), 4)
    End Sub
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim SelectDevice As String = SelectWhichDevice
        Dim SelectPartNo As String = SelectWhichPartNo2
        Dim i As Integer
        ' Every display byte first becomes a space (0x20), so unwritten positions show blank.
        For i = 48 To 79
            BufferWholeBodyTx(i) = &H20
        Next
        If SelectDevice = "DC6688FLB" Then
            If SelectPartNo = "DC6688FL16B/FL16BT" Then
                Call StringToCharArray("DC6688FL16B", 48)
            ElseIf SelectPartNo = "DC6688FL32B" Then
                Call StringToCharArray("DC6688FL32B", 48)
            End If
        End If
        PutProjectID_to_LCD()
        ' Model at 64, colon (0x3A) at 68, version at 69, colon at 73, checksum at 74. Model
        ' 0x1234, version 0x0100 and checksum 0xBEEF give "1234:0100:BEEF" across 64–77.
        Call StringToCharArray(Right(Hex(CustModel + 65536), 4), 64)
        BufferWholeBodyTx(68) = &H3A
        Call StringToCharArray(Right(Hex(CustVersion + 65536), 4), 69)
        BufferWholeBodyTx(73) = &H3A
        Call StringToCharArray(Right(Hex(CheckSum(1) + 65536), 4), 74)
    End Sub

    ''' <summary>
    ''' Offset 99 is the enable flag: 0x00 when checked, 0xFF when not. The mask text is read as
    ''' four hex pairs, so "1A2B3C4D" gives 1A, 2B, 3C, 4D in offsets 100–103.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ID_CKB As CheckBox)
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(99) = &H0
            BufferWholeBodyTx(100) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(103) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(99) = &HFF
            BufferWholeBodyTx(100) = &HFF
            BufferWholeBodyTx(101) = &HFF
            BufferWholeBodyTx(102) = &HFF
            BufferWholeBodyTx(103) = &HFF
        End If
    End Sub
    ''' <summary>
    ''' Adding 100000000 makes a nine-digit decimal string; digit pairs 2–9 go through Hex2Bin, so
    ''' 1234 becomes bytes 00 00 12 34. Non-numeric text makes CInt throw. The block checksum is the
    ''' sum of offsets 128–253 plus 0x0A, stored high byte first in 254–255 (low 16 bits). The
    ''' 128-byte block is then mirrored to 256–383.
    ''' </summary>
    Private Function LoadProgQty(ByRef StrA As String, QTY_CKB As CheckBox) As Boolean
        Dim i As Long
        Dim X As Long
        Dim Y As String

        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = &H0
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))
            For i = 128 To 253
                X = X + BufferWholeBodyTx(i)
            Next i
            X = X + &HA
            Y = Right(Hex(X + 65536), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(Y, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(Y, 2))
            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next i
        Else
            ' Unchecked sets the count and checksum bytes to 0xFF without recomputing, then
            ' mirrors the block as well.
            BufferWholeBodyTx(97) = &HFF
            BufferWholeBodyTx(132) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(135) = &HFF
            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF
            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next i
        End If
    End Function
    Private Sub LoadProgQty2()
        Dim i As Long
        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF
        For i = 128 To 255
            BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
        Next i
    End Sub
    Private Function CalTimeout_DC6688FLB(SelectWhichFrequency As Single) As Integer
        Dim TimeOut As Single
        ' A frequency of 12 gives 0.34 + 4.774 + 3.5 = 8.614, and 24 gives 6.227; times 10 and
        ' truncated, these are 86 and 62. A zero frequency makes the quotient infinite, and CInt
        ' then throws OverflowException.
        TimeOut = (0.34 + 4.774 * (12 / SelectWhichFrequency) + 3.5)
        Return CInt(Int(TimeOut * 10))
    End Function
    ''' <summary>
    ''' Empty file names are skipped. Returns 1 or 2 for a program check or load failure, 3 or 4 for
    ''' data, and 5 for custom. The customer-info text is refreshed after each successful load.
    ''' </summary>
    Public Function ReloadFile2_DC6688FLB() As Integer
        Dim RET As Integer

        If SelectedFileNameProgram <> "" Then
            RET = CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) ' Reload program
            If RET <> NO_ERROR Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688FLB = 1
                Exit Function
            Else
                RET = Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program")
                If RET = NO_ERROR Then
                    Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                Else
                    ReloadFile2_DC6688FLB = 2
                    Exit Function
                End If
                UPdateCustomerInfo_DC6688FLB()
            End If
        End If

        If SelectedFileNameData <> "" Then
            RET = CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) ' Reload Data
            If RET <> NO_ERROR Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688FLB = 3
                Exit Function
            Else
                RET = Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data")
                If RET = NO_ERROR Then
                    Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                Else
                    ReloadFile2_DC6688FLB = 4
                    Exit Function
                End If
                UPdateCustomerInfo_DC6688FLB()
            End If
        End If

        If SelectedFileNameCustom <> "" Then
            RET = LoadFileCustomSubProcedure(SelectedFileNameCustom, 6)
            ' Only a return of 1 counts as a failure here; any other value continues.
            If RET = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688FLB = 5
                Exit Function
            End If
            UPdateCustomerInfo_DC6688FLB()
        End If
        ReloadFile2_DC6688FLB = NO_ERROR
    End Function

End Module
