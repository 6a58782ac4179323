''' <summary>
''' Programs a target chip through a USB programmer board and logs each step into a RichTextBox.
''' RunT_DC6688FSE reloads the selected image files, then picks a path by board name. SLP boards go
''' through Run2: read the stored user ID (P4), fill a 1024-byte settings buffer (P1), save it as
''' write.tmp, send and verify it (P2), then optionally program the IC (P3). The EDP board instead
''' runs erase, write, verify, lock and customer-info checks directly in Run3_DC6688FSE_Opt1. Steps
''' share module globals: AutoResult is the error code (0 = success) each step sets and the next
''' checks, and lCurPos/AutolCurPos is the log insertion point.
''' </summary>
Module AutoDC6688FSE
    ''' <summary>
    ''' Returns ReloadFile2's code (5 to 9) when a reload fails, otherwise AutoResult after the
    ''' board-specific run. AutoResult is reset first, so a board name matching neither branch
    ''' returns 0 without touching the device.
    ''' </summary>
    Function RunT_DC6688FSE(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer
        Dim ErrorCode As Integer
        AutoResult = 0
        ErrorCode = ReloadFile2_DC6688FSE(ProjectProfileTarget)
        If ErrorCode <> 0 Then
            Return ErrorCode
        End If
        ' The EDP board takes the direct erase/write path and never builds write.tmp here; the
        ' listed SLP board revisions go through the buffered Run2 path.
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6688FSE_Opt1(Auto_RTB, PLK_CKB, DLK_CKB)
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688FSE(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If

        Return AutoResult
    End Function
    ''' <summary>
    ''' With GenTmp set, only the settings file is produced and no device is opened; otherwise up to
    ''' three full attempts are made, each repeating P4, P1, P2 and P3.
    ''' </summary>
    Sub Run2_DC6688FSE(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel)
        AutolCurPos = 0
        ' Err_ShowEn is the flag P3 passes to ShowErrA when the board cannot be opened.
        Err_ShowEn = True
        If GenTmp = False Then
            ' Error display stays off for the first attempts and is turned back on only when Retry
            ' reaches 1, so only the last attempt can raise it.
            Err_ShowEn = False
            Dim Retry As Integer = 3
            Do
                AutoResult = 0
                ' The attempt index passed to Display_Retry is 3 - Retry, giving 0, 1 and 2 on
                ' successive passes.
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - Retry)
                ' P4 must run before P1, because P1 copies the ProgUserID it reads into byte 31 of
                ' the buffer.
                AutolCurPos = Run2_DC6688FSE_P4(AutolCurPos, RTB)
                If AutoResult = 0 Then
                    ' ClrSLInfoB runs over the 0..1024 range before every P1 call, so each attempt
                    ' starts from the same buffer state rather than from the previous attempt's
                    ' fields.
                    ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
                    If Run2_DC6688FSE_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = True Then
                        SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
                        ' A False result from OwTmpF ends Run2 at once, skipping P2, P3 and any
                        ' further attempt.
                        If OwTmpF() = False Then Exit Sub
                        AutolCurPos = Run2_DC6688FSE_P2(AutolCurPos, RTB, ProjectProfileTarget)
                        ' The IC is programmed only when the settings image was sent and verified
                        ' and the caller asked for IC programming.
                        If AutoResult = 0 And ProgIC Then Run2_DC6688FSE_P3(AutolCurPos, RTB, item)
                    End If
                End If
                ' The loop test (Retry And AutoResult <> 0) = 0 relies on True being -1. After a
                ' failure with Retry 2, 2 And -1 = 2, so the loop repeats; after a success, 2 And
                ' 0 = 0, so it stops. It also stops once Retry reaches 0, whatever the result.
                Retry = Retry - 1
                If Retry = 1 Then Err_ShowEn = True
                ' The 3-second pause comes only between attempts, never after the last one.
                If Retry <> 0 Then Threading.Thread.Sleep(3000)
            Loop Until (Retry And AutoResult <> 0) = 0

        Else
            ' With no device read in this mode, the user ID byte is forced to 255; write.tmp is
            ' written only when P1 accepts the inputs.
            ProgUserID = 255
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688FSE_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the settings fields into the 1024-byte transmit buffer at fixed offsets: lock byte
    ''' 40, checksum address 8, device select 16 to 25, LCD text 48 to 79, voltage 80, buzzer 85,
    ''' oscillator divider 88 and 89, user ID 31, and the quantity area. Returns False with
    ''' AutoResult 1 for a rejected voltage, or 27 for any runtime error.
    ''' </summary>
    Private Function Run2_DC6688FSE_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByRef Profile As ProjectProfile) As Boolean
        ' Any exception in the helpers below, such as non-numeric quantity text in LoadProgQty,
        ' lands on Err2 and yields AutoResult 27.
        On Error GoTo Err2
        Dim Address, DevSel As Long
        Dim SelectWhichFamily As String = Profile.eSelectWhichFamily
        Dim SelectWhichDevice As String = Profile.eSelectWhichDevice
        Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
        Dim SelectWhichFrequency As Single = Profile.eSelectWhichFrequency

        ''''''****************Check Target Voltage ***************''''''
        Select Case CheckVoltageTextBox(VOLT_TB, Profile.eVoltage)
            ' Only a result of 1 stops the build; every other value from CheckVoltageTextBox lets
            ' it continue.
            Case 1 'Error
                Run2_DC6688FSE_P1 = False
                AutoResult = 1
                Exit Function
        End Select
        ''''''****************Initial Program IC Value ***************''''''
        Profile.eFile.eBufferWholeBodyTx(40) = &H33  'B5 Lock,D5 Lock,Bootprotect
        ' Byte 40 starts at &H33. The program lock keeps only &H03, and the data lock keeps only
        ' &H30. With both checked, &H33 And &H03 And &H30 = 0.
        If PLK_CKB.CheckState = CheckState.Checked Then Profile.eFile.eBufferWholeBodyTx(40) = Profile.eFile.eBufferWholeBodyTx(40) And &H3
        If DLK_CKB.CheckState = CheckState.Checked Then Profile.eFile.eBufferWholeBodyTx(40) = Profile.eFile.eBufferWholeBodyTx(40) And &H30
        'Lock,Osc,ID and Boot Area
        Profile.eFile.eBufferWholeBodyTx(8) = &H18 'Checksum Address A0[9:8]
        ''''''****************Load Device Select and Code Rate ***************''''''
        DevSel = DEV_CBB.SelectedItem
        ''''''****************Load Device Select and Code Rate ***************''''''
        For Address = 0 To DevSel - 1
            Profile.eFile.eBufferWholeBodyTx(16 + Address) = &H0 'A0[47:32]
        Next
        ' Together with the loop above, this covers offsets 16 to 25. For example, DevSel 3 puts 0
        ' at 16, 17 and 18 and &HFF at 19 to 25; DevSel 0 leaves the first loop empty, so all ten
        ' bytes become &HFF.
        For Address = DevSel To 9
            Profile.eFile.eBufferWholeBodyTx(16 + Address) = &HFF 'A0[47:32]
        Next

        ''''''****************Load Clock Selection to Buffer ***************''''''
        LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)
        ''''''****************Load Customer Information ***************''''''
        StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
        ''''''****************Load LCD Display to Buffer ***************''''''
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx)
        ' The voltage byte is written after the LCD text, which ends at 79, so the two never
        ' overlap.
        Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)
        ''''''****************Load OSC Selection and Divider Setting to Buffer ***************''''''
        DevSel = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        ' DevSel is reused for the oscillator value. Adding 65536 forces a five-digit hex string
        ' for values 0 to 65535, so Mid(…, 2, 2) is the high byte and Right(…, 2) the low byte.
        ' For example, 1234 gives "104D2", so "04" goes to byte 88 and "D2" to byte 89.
        Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(DevSel) + 65536), 2, 2)) 'A0[47:32]
        Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(DevSel) + 65536), 2)) 'A0[47:32]
        Profile.eFile.eBufferWholeBodyTx(96) = &H0 'PRG/DAT Counter
        'LOAD QTY to Buffer                                         
        If frm_login.Account = "develop" Or frm_login.Account = "staff01" Or frm_login.Account = "staff02" Then LoadProgQty(QTY_TB.Text, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        ' ProgUserID comes from byte 31 of the P4 read, or is 255 in GenTmp mode, so the value
        ' written back lands at the same offset it was read from.
        Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID
        If BUZ_CKB.Checked = True Then
            Profile.eFile.eBufferWholeBodyTx(85) = &HFF 'MTP_Th
        Else
            Profile.eFile.eBufferWholeBodyTx(85) = &H55 'MTP_Th
        End If
        ' LOAD ISP SOCKET PIN 
        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)

        ' Bytes 84 and 86 are set after PROG_PinLocation, so these values win over anything that
        ' call puts at those offsets.
        Profile.eFile.eBufferWholeBodyTx(84) = &HD5 'MTP_Th
        Profile.eFile.eBufferWholeBodyTx(86) = &H14
        'LOAD Signature and CodeVersion
        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)
        ' This line is reached only when no helper raised an error; the Err2 label below handles
        ' the failure exit.
        Return True
Err2:
        AutoResult = 27
        Return False
    End Function
    ''' <summary>
    ''' Sends the settings image to the board and checks it. DN_mcs_A runs first; then the command
    ''' files are built, the board is opened, write.tmp is sent, the reply is taken from read.tmp,
    ''' and the reply is checked and compared. Result codes: 2 for a failed command, 3 when the
    ''' board won't open, 5 for a nonzero status byte, 1 for a verify mismatch, and 28 for a runtime
    ''' error.
    ''' </summary>
    Private Function Run2_DC6688FSE_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
        On Error GoTo Err2
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        ' Exiting here returns the current text position, which the caller assigns back.
        If AutoResult <> 0 Then Return lCurPos
        Dim strMsg As String
        Dim ErrCmd, UnitSel, bErr As Integer
        Dim IFF() As Byte
        Dim FileLen, i As Long

        strMsg = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        RTB.Refresh()
        Application.DoEvents()
        ' Both SaveFile calls take Profile.eFile.eBufferLock, so each file is saved right after
        ' the call that prepares it; each file then holds the buffer as it stood after its own
        ' command call.
        CommandCalBufferB_w(1, Profile)
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        ' The length of write.tmp is taken here; it later sizes the read-back of read.tmp and the
        ' verify block count.
        FileLen = FileSystem.FileLen("write.tmp")
        UnitSel = DLL.OpenDevice(B_Description, B_Serial, 2)
        ' UnitSel 0 means the board opened; any other value is passed to ShowErrA as the error
        ' code.
        If UnitSel = 0 Then
            ErrCmd = DLL.hardware_settings_usb_02(7, "", 0, 0, ("write.tmp"), ("read.tmp"), 0)
            If ErrCmd <> 0 Then
                strMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                DLL.CloseDevice()
                Return lCurPos
            End If
        Else

            ShowErrA(UnitSel, Profile.eMSG_ISPBoard, True)
            strMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Return lCurPos
        End If
        ' A 1.3-second wait and ResetXilinx come before CloseDevice and before read.tmp is read
        ' back.
        Threading.Thread.Sleep(1300)
        DLL.ResetXilinx(20, 1300)
        DLL.CloseDevice()
        IFF = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, FileLen, "read.tmp", "")
        i = FileLen
        ' IFF(FileLen), the byte just past the image length, must be 0; any other value fails the
        ' step with 5 before any comparison is made.
        If IFF(i) <> 0 Then
            AutoResult = 5
            Return lCurPos
        End If
        ' The file is compared in 16-byte units over indices 0 to count - 1; a 1024-byte write.tmp
        ' gives 64 units, 0 to 63.
        bErr = DC_Verify((FileLen / (16)), "write.tmp", "read.tmp", 0, (FileLen / (16)) - 1, 1)
        strMsg = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        If bErr = 0 Then
            strMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Blue)
        Else
            strMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
        End If
        If bErr <> 0 Then
            AutoResult = 1
            Return lCurPos
        End If
        ' The log entry is added only when every check above passed.
        If AutoResult = 0 Then Add_LogFile()
        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos
' The error exit also closes the device, since the exception may come after OpenDevice succeeded.
Err2:
        AutoResult = 28
        DLL.CloseDevice()
        Return lCurPos
    End Function
    ''' <summary>
    ''' Programs the IC through the board. The inner loop tries open-and-command up to three times,
    ''' with a driver reload after failures. A runtime error jumps to L1, which allows one full
    ''' restart from resend1. Result codes: 2 for a failed command, 3 when the board won't open, 29
    ''' after a second runtime error.
    ''' </summary>
    Function Run2_DC6688FSE_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim strMsg As String
        Dim ErrCmd, UnitSel As Integer

        Dim Retry As Integer = 2
        On Error GoTo L1
        strMsg = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()
resend1:
        ' After resend1, the command files are rebuilt from BufferLock for this item, so a restart
        ' after an error resends fresh command files.
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Dim CommandPara As Integer = 55 '37+18
        SaveTextB("Machine_status.txt", "Start" & vbCrLf, False)
        Dim PROG_Mode As Integer = 0
        For LL As Integer = 3 To 1 Step -1
            SaveTextB("debug.txt", "Open:" & LL & "DATE=" & """" & Date.Now & """" & vbCrLf, File_M_Append)
            UnitSel = DLL.OpenDevice5(B_Description, B_Serial, 11)
            If UnitSel = 0 Then
                SaveTextB("debug.txt", "Auto Start: DATE=" & """" & Date.Now & """" & vbCrLf, File_M_Append)
                ' PROG_Mode picks the last argument of the command. It becomes 1 only after an
                ' attempt returns 769 + 3 (772); any other failure sets it back to 0. So a 772 on
                ' the first try makes the second try send 1.
                If PROG_Mode = 0 Then
                    ErrCmd = DLL.hardware_settings_usb_02(item, ("Value9"), CommandPara, 0, ("write.tmp"), ("read.tmp"), 0)
                Else
                    ErrCmd = DLL.hardware_settings_usb_02(item, ("Value9"), CommandPara, 0, ("write.tmp"), ("read.tmp"), 1)
                End If
                SaveTextB("debug.txt", "Auto Stop: DATE=" & """" & Date.Now & """" & vbCrLf, File_M_Append)
                ' On success the device is closed here and Exit For skips the failure handling and
                ' the pauses below.
                If ErrCmd = 0 Then
                    DLL.CloseDevice3()
                    SaveTextB("Machine_status.txt", "Complete" & vbCrLf, False)
                    strMsg = "Done !!" & vbCrLf & vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Blue)
                    strMsg = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
                    RTB.Refresh()
                    Exit For
                ElseIf ErrCmd = 769 + 3 Then
                    PROG_Mode = 1
                Else
                    PROG_Mode = 0
                End If
                DLL.CloseDevice3()
                Threading.Thread.Sleep(1300)
                SaveTextB("debug.txt", "CMD_01 Fail: " & ErrCmd & vbCrLf, File_M_Append)
                ' Only the last attempt (LL = 1) reports failure; earlier failures fall through to
                ' the pause and retry.
                If LL = 1 Then
                    DLL.Reload_Driver(4573, &H301)
                    strMsg = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Function
                End If
            Else
                ' When the board won't open, the device is closed and the driver reloaded before
                ' the next open attempt.
                DLL.CloseDevice3()
                DLL.Reload_Driver(4573, &H301)
                SaveTextB("debug.txt", "CloseDevice3:" & LL & "DATE=" & """" & Date.Now & """" & vbCrLf, File_M_Append)
                SaveTextB("debug.txt", "CMD_02 Fail: " & UnitSel & vbCrLf, File_M_Append)
                Threading.Thread.Sleep(300)

                If LL = 1 Then
                    ShowErrA(UnitSel, MSG_ISPBoard, Err_ShowEn)
                    strMsg = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If
            ' This one-second pause follows every failed attempt, including the one before the
            ' final report, but is skipped on success.
            Threading.Thread.Sleep(1000)
        Next
        ' The caret is moved to the end of the inserted text only on the success path; failure
        ' paths leave through Exit Function.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
' L1 closes the device, reloads the driver and logs the error. Retry starts at 2, so the first
' error resumes at resend1 and a second error sets 29. Exits from here leave the return value
' unset, but the only call shown ignores it and gets lCurPos through ByRef.
L1:
        DLL.CloseDevice3()
        DLL.Reload_Driver(4573, &H301)
        SaveTextB("debug.txt", "Unexpected Error: DATE=" & """" & Date.Now & """" & vbCrLf, File_M_Append)
        Threading.Thread.Sleep(500)
        Retry = Retry - 1
        If Retry > 0 Then Resume resend1
        AutoResult = 29
    End Function
    ''' <summary>
    ''' Reads 128 bytes from the board and keeps byte 31 as ProgUserID; on failure AutoResult stays
    ''' set and Run2 skips the buffer build.
    ''' </summary>
    Private Function Run2_DC6688FSE_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim data(1) As Byte
        Read_AT29LV_128byte(lCurPos, RTB, data)
        If AutoResult <> 0 Then
            Return lCurPos
        Else
            ProgUserID = data(31)
        End If
        Return lCurPos
    End Function
    ''' <summary>
    ''' Direct sequence for the EDP board, with no retries. It erases and writes, reads customer
    ''' info, and verifies the program range and the first 64 units. It then optionally locks and
    ''' reads back the lock, and finally writes customer info and checks model, version and
    ''' checksum. Each device stage returns as soon as AutoResult is nonzero; the later verify
    ''' stages set 1 on a mismatch.
    ''' </summary>
    Sub Run3_DC6688FSE_Opt1(ByRef RTB As RichTextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox)
        RTB.Text = ""
        Dim strMsg As String
        Dim i, PASS, bErr As Integer
        Dim IFF(1) As Byte
        Dim lCurPos As Long = 0
        ' Lock starts at &HFF. A checked program lock keeps only the low nibble (&H0F), and a
        ' checked data lock keeps only the high nibble (&HF0); both together give 0.
        Dim Lock As Byte = &HFF
        strMsg = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        RTB.Refresh()
        Dim FileLen As Long
        FileLen = FileSystem.FileLen("write.tmp")
        ' Each device call below is preceded by Hw_SettingsB with its own mode number (1, 5, 4, 3,
        ' 6, 3), and the pairs keep that order.
        Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, ("write.tmp"), ("read.tmp")) 'Erase/Write (last 1024 bytes)
        EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub
        Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")  'Read IMG customer information
        ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, 37, IFF, Hw1) 'Read CustomerInfo (IMG)
        If AutoResult <> 0 Then Exit Sub
        ' This runs before DisplayResult_DC6688FSE, which prints eMVC.eCheckSum(2) and (4).
        CalculateCheckSumByDevice(2, IFF, ProjectProfileTarget) 'Get IFF Per Block CheckSum
        ' bErr covers units 64 to eLastBufferProgramIndex + 63, and PASS covers units 0 to 63. For
        ' a last index of 1023, that is 64 to 1087. PASS is shown as the data flash result.
        bErr = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, ("write.tmp"), ("read.tmp"), 64, ProjectProfileTarget.eFile.eLastBufferProgramIndex + 64 - 1, 1)
        PASS = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, ("write.tmp"), ("read.tmp"), 0, 64 - 1, 1)
        DisplayResult_DC6688FSE(RTB, lCurPos, bErr, PASS, ProjectProfileTarget)
        ' The lock stage runs only when at least one lock box is checked; otherwise the flow goes
        ' straight to the customer-info check.
        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            strMsg = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
            RTB.Refresh()
            Dim LockTmp As Byte = Lock
            If PLK_CKB.CheckState = CheckState.Checked Then LockTmp = LockTmp And &HF
            If DLK_CKB.CheckState = CheckState.Checked Then LockTmp = LockTmp And &HF0
            Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            WriteLock1(RTB, lCurPos, ProjectProfileTarget, 94, Hw1, LockTmp)
            If AutoResult <> 0 Then Exit Sub
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
            If AutoResult <> 0 Then Exit Sub
            FileLen = FileSystem.FileLen("read.tmp")
            IFF = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FileLen, "read.tmp", "")
            i = FileLen
            ' Same trailing status-byte test as in P2, but a failure here gives AutoResult 1.
            If IFF(i) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            Dim LockR1, LockR2 As Byte
            LockR1 = IFF(4) And &HF
            LockR2 = IFF(4) \ 16
            ' This passes only when every checked lock reads back zero in its own nibble. For
            ' example, byte 4 = &H0F gives LockR1 15 and LockR2 0.
            If (PLK_CKB.CheckState <> CheckState.Checked Or LockR1 = 0) And (DLK_CKB.CheckState <> CheckState.Checked Or LockR2 = 0) Then
                strMsg = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Blue)
            Else
                strMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If
        strMsg = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        RTB.Refresh()
        Dim FF As Integer = 0
        Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") 'r/w Customer information
        WriteMVC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") 'Get ProductInfo & Get start/end Data
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub
        'Check if file returned is valid
        FileLen = FileSystem.FileLen("read.tmp")
        IFF = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FileLen, "read.tmp", "")
        i = FileLen
        If IFF(i) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' Check Model,Version,CheckSum
        If IFF(8) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And IFF(9) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And IFF(10) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And IFF(11) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And IFF(12) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And IFF(13) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) Then
            FF = 0
        Else
            FF = 1
        End If
        ' Display Result
        If FF = 0 Then
            strMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Blue)
        Else
            strMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Prints pass or fail for program and data flash and sets AutoResult to 1 on any nonzero
    ''' status; it never sets AutoResult back to 0, so an earlier failure survives.
    ''' </summary>
    Public Sub DisplayResult_DC6688FSE(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal ProgramStatus As Integer, ByVal DataStatus As Integer, ByRef Profile As ProjectProfile)
        Dim strMsg As String
        strMsg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        If ProgramStatus = 0 Then 'For Program Flash
            strMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Blue)
        Else
            strMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
            AutoResult = 1
        End If
        strMsg = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        If DataStatus = 0 Then
            strMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Blue)
        Else
            strMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Red)
            AutoResult = 1
        End If

        ' Right(Hex(x), 4) does not pad with zeros, so a checksum of &H1A3 prints as "1A3".
        strMsg = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, strMsg, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub
    ''' <summary>
    ''' Builds the same buffer through P1, then LoadProgQty2 overwrites the quantity area. The
    ''' buffer is saved as write2.tmp and exported under the name the user picks. The rename uses
    ''' My.Application.Info.DirectoryPath, so write2.tmp has to sit where that points. Cancelling
    ''' deletes write2.tmp.
    ''' </summary>
    Sub OutFile_DC6688FSE(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim FileLen As Long = 0
        If ReloadFile2_DC6688FSE(ProjectProfileTarget) <> 0 Then Exit Sub
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6688FSE_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = False Then Exit Sub
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        ' From here on, any error jumps to ErrHand, which shows the error text, and the routine
        ' returns.
        On Error GoTo ErrHand
        'Open temp file for save different format
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' The file is renamed inside the application folder, copied to the chosen location, then
        ' the renamed copy is deleted, so only the chosen location keeps the output.
        If Save_DB.ShowDialog() = DialogResult.OK AndAlso Save_DB.FileName <> "" Then
            Dim Path As String = My.Application.Info.DirectoryPath
            Rename(Path & "\write2.tmp", Path & "\" & IO.Path.GetFileName(Save_DB.FileName)) 'Rename
            FileCopy_Renamed(Path & "\" & IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName)) 'Copy to SaveTo Path
            DeleteFile(Path & "\" & IO.Path.GetFileName(Save_DB.FileName)) 'Delete Rename file
        Else
            DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
ErrHand:
        DisplayErrMessage(ShowMsgMode, "Output File Fail! " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)

    End Sub

    ''' <summary>
    ''' Turns the numeric fields into four-digit hex text: adding 65536 forces five digits and Right
    ''' 4 keeps the lower four with leading zeros, so &amp;H2A becomes "002A". Run3 compares these
    ''' texts against the device at its final check.
    ''' </summary>
    Private Sub UPdateCustomerInfo_DC6688FSE(ByRef Profile As ProjectProfile)
        Profile.eMVC.eModel_Txt = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        Profile.eMVC.eVersion_Txt = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
        Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(1) + 65536), 4)
    End Sub
    ''' <summary>
    ''' Bytes 48 to 79 are first set to ASCII spaces. The part name goes at 48 and text
    ''' "MMMM:VVVV:CCCC" at 64 to 77. For example, model &amp;H1234, version 1 and checksum
    ''' &amp;HBEEF give "1234:0001:BEEF". A part number matching no case leaves the name area as
    ''' spaces.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, Optional ByVal StrAddr As Integer = 0)
        Dim TEMP_STR As String
        Dim i As Integer
        Dim SelectWhichPartNo2 As String

        SelectWhichPartNo2 = Profile.eSelectWhichPartNo2
        For i = 48 To 79 'LC Display = 32 Character
            BufferA(i) = &H20
        Next

        i = StrAddr + 48
        Select Case SelectWhichPartNo2
            Case "DC6688F2SE/SET" 'E3,E5
                TEMP_STR = "DC6688F2SE"
                StringToCharArray(TEMP_STR, i, BufferA)
            Case "DC6688F4SE/SET" 'E3,E5
                TEMP_STR = "DC6688F4SE"
                StringToCharArray(TEMP_STR, i, BufferA)
            Case "DC6688F8SE/SET" 'E3,E5
                TEMP_STR = "DC6688F8SE"
                StringToCharArray(TEMP_STR, i, BufferA)
            Case "DC6688F16SE/SET" 'E3,E5
                TEMP_STR = "DC6688F16SE"
                StringToCharArray(TEMP_STR, i, BufferA)
            Case "DC6688F16SEEE" 'E3,E5
                TEMP_STR = "DC6688F16SEEE"
                StringToCharArray(TEMP_STR, i, BufferA)
            Case "DC6688F24SE/SET" 'E3,E5
                TEMP_STR = "DC6688F24SE"
                StringToCharArray(TEMP_STR, i, BufferA)
            Case "DC6688F30SE/SET/SEE" 'E3,E5
                TEMP_STR = "DC6688F30SE"
                StringToCharArray(TEMP_STR, i, BufferA)
        End Select
        PutProjectID_to_LCD(BufferA)

        TEMP_STR = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        i = StrAddr + 64
        StringToCharArray(TEMP_STR, i, BufferA)
        BufferA(StrAddr + 68) = Asc(":")
        TEMP_STR = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
        i = StrAddr + 69
        StringToCharArray(TEMP_STR, i, BufferA)
        BufferA(StrAddr + 73) = Asc(":")
        TEMP_STR = Right(Hex(Profile.eMVC.eCheckSum(1) + 65536), 4)
        i = StrAddr + 74
        StringToCharArray(TEMP_STR, i, BufferA)
    End Sub
    ''' <summary>
    ''' When checked, adding 100000000 makes a nine-digit number, and its digit pairs 2–3, 4–5, 6–7
    ''' and 8–9 go through Hex2Bin into &amp;H84 to &amp;H87. For example, "1234" gives 100001234,
    ''' so the pairs are "00", "00", "12" and "34". Quantities of 900,000,000 or more give ten
    ''' digits and shift the pairs. The sum of &amp;H80 to &amp;HFD plus 10, at most 32140, is
    ''' stored high byte first at &amp;HFE and &amp;HFF. Finally, &amp;H80 to &amp;HFF is copied to
    ''' &amp;H100 to &amp;H17F.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte)
        Dim W As Long
        Dim PRQ As Long
        Dim SumStr As String
        If QTY_CKB.CheckState = CheckState.Checked Then
            'SST
            BufferA(&H61) = &H0
            BufferA(&H84) = Hex2Bin(Mid((CInt(StrA) + 100000000), 2, 2))
            BufferA(&H85) = Hex2Bin(Mid((CInt(StrA) + 100000000), 4, 2))
            BufferA(&H86) = Hex2Bin(Mid((CInt(StrA) + 100000000), 6, 2))
            BufferA(&H87) = Hex2Bin(Mid((CInt(StrA) + 100000000), 8, 2))
            For W = &H80 To &HFD
                PRQ = PRQ + BufferA(W)
            Next
            PRQ = PRQ + 10
            SumStr = Right(Hex(PRQ + 65536), 4)
            BufferA(&HFE) = Hex2Bin(Left(SumStr, 2)) 'DAT Counter
            BufferA(&HFF) = Hex2Bin(Right(SumStr, 2)) 'A0[31:24]
            For W = &H80 To &HFF
                BufferA(W + &H80) = BufferA(W)
            Next
        Else
            'SST
            BufferA(&H61) = &HFF
            BufferA(&H84) = &HFF
            BufferA(&H85) = &HFF
            BufferA(&H86) = &HFF
            BufferA(&H87) = &HFF
            BufferA(&HFE) = &HFF 'DAT Counter
            BufferA(&HFF) = &HFF 'A0[31:24]
            For W = &H80 To &HFF
                BufferA(W + &H80) = BufferA(W)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same markers as the unchecked branch of LoadProgQty, except byte &amp;H61 is &amp;H80; only
    ''' the exported file uses this.
    ''' </summary>
    Private Sub LoadProgQty2(ByRef BufferA() As Byte)
        Dim W As Long
        'SST
        BufferA(&H61) = &H80
        BufferA(&H84) = &HFF
        BufferA(&H85) = &HFF
        BufferA(&H86) = &HFF
        BufferA(&H87) = &HFF
        BufferA(&HFE) = &HFF 'DAT Counter
        BufferA(&HFF) = &HFF 'A0[31:24]
        For W = &H80 To &HFF
            BufferA(W + &H80) = BufferA(W)
        Next
    End Sub
    ''' <summary>
    ''' Timeout in tenths: a frequency of 12 gives 0.34 + 3.715 + 3.5 = 7.555, so 75; a frequency of
    ''' 24 gives 5.6975, so 56.
    ''' </summary>
    Private Function CalTimeout_DC6688FSE(ByVal SelectWhichFrequency As Single) As Integer
        Dim CMD2_Timeout As Single
        CMD2_Timeout = 0.34 + 3.715 * (12 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6688FSE = Int(CMD2_Timeout * 10)
    End Function
    ''' <summary>
    ''' Reloads each file whose name is not empty, in the order program, data, custom. It returns 5
    ''' or 6 for the program file, 7 or 8 for data, 9 for custom, and 0 otherwise. The load and
    ''' customer-info calls work on ProjectProfileTarget whatever Profile is passed, and the text
    ''' fields are refreshed after each successful load.
    ''' </summary>
    Function ReloadFile2_DC6688FSE(ByRef Profile As ProjectProfile) As Integer
        Dim ErrorCode As Integer
        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            'Reload Prog Image File
            ErrorCode = CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1))
            If ErrorCode <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            Else
                If LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                    LoadFileProgramSubProcedure3(ProjectProfileTarget)
                Else
                    Return 6
                End If
                UPdateCustomerInfo_DC6688FSE(ProjectProfileTarget)
            End If
        End If
        If Profile.eFile.eSelectedFileNameData <> "" Then
            'Reload Data Image File
            ErrorCode = CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, Launch_Wizard.NowCheckSum(3))
            If ErrorCode <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 7
            Else
                If LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
                    LoadFileDataSubProcedure3(ProjectProfileTarget)
                Else
                    Return 8
                End If
                UPdateCustomerInfo_DC6688FSE(ProjectProfileTarget)
            End If
        End If
        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            'Reload Custom Image File
            ErrorCode = LoadFileCustomSubProcedure(ProjectProfileTarget, 6)
            ' Only ErrorCode 1 counts as a failed custom reload; every other value refreshes the
            ' customer info and continues.
            If ErrorCode = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 9
            Else
                UPdateCustomerInfo_DC6688FSE(ProjectProfileTarget)
            End If
        End If
        Return 0
    End Function

End Module
