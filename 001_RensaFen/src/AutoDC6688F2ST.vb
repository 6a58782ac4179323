''' <summary>
''' Builds a programming image for the target chip in the shared buffer BufferWholeBodyTx, saves it
''' as write.tmp, sends it to a USB programmer board with hardware_settings calls, and checks the
''' read-back in read.tmp. RunT_DC6688F2ST first reloads the program, data and custom files, then
''' picks a path from the exact text of MSG_ISPBoard. One board name uses Run3, which reads the
''' trim, programs and verifies flash, optionally locks, and checks the stored customer info. The
''' other listed names use Run2, which retries up to three times: P4 reads the user ID, P1 fills the
''' buffer, P2 downloads and verifies the image, and P3 programs the IC. Every step reports through
''' the global AutoResult, where 0 means success, and passes lCurPos to append status text to the
''' RichTextBox. OutFile_DC6688F2ST builds the same buffer and saves it to a file the user picks.
''' </summary>
Module AutoDC6688F2ST
    ' Option_1 of CalculateCheckSumByDevice: 2 computes the checksums of the selected device.
    Private Enum Device
        DC6688F2ST = 2
    End Enum


    ''' <summary>
    ''' Returns the reload code (5 to 9) when reloading fails, otherwise the AutoResult left by the
    ''' path that ran: 1, 2 or 3 from device steps, or 27 to 29 from runtime errors. If the board
    ''' name matches none of the listed strings, nothing is programmed and the result is 0.
    ''' </summary>
    Public Function RunT_DC6688F2ST(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer

        ' Later steps go on only while AutoResult is 0 and write it only on failure, so a value
        ' left from an earlier run would skip every step.
        AutoResult = 0

        ' The buffer and the customer-info text must be built from the current file contents, so
        ' the reload runs before either path.
        Dim iReload As Integer = ReloadFile2_DC6688F2ST()
        If iReload <> 0 Then Return iReload   'Reload File 

        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6688F2ST(Auto_RTB, PLK_CKB, DLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or
                    MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or
                    MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or
                    MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or
                    MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

            ' Only this path receives ProgIC and item, which decide whether P3 programs the IC
            ' after the image download.
            Run2_DC6688F2ST(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If

        Return AutoResult
    End Function

    Public Sub Run2_DC6688F2ST(ByRef RTB As System.Windows.Forms.RichTextBox, ByVal TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)

        'If this is for Autochcker1, update TextBox
        AutolCurPos = 0
        ' Stays True for the GenTmp branch. In the retry branch it is False until the last
        ' attempt, so errors are shown only once.
        Err_ShowEn = True

        ' With GenTmp set, no hardware is touched. Only write.tmp is produced, with ProgUserID
        ' forced to &HFF so buffer byte 31 gets &HFF.
        If GenTmp = False Then

            Err_ShowEn = False

            ' Trace: attempt 1 ends with RetryN 2 and a 3-second wait, attempt 2 ends with 1,
            ' enabling error display, and attempt 3 ends with 0, which stops the loop. The Loop
            ' While test ANDs True (-1) with RetryN, so it repeats only while AutoResult is
            ' nonzero and RetryN is nonzero.
            Dim RetryN As Integer = 3

            Do
                ' Receives the attempt index 0, 1 or 2 (3 - RetryN).
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - RetryN)

                '--------------------------------------------------------------
                'Programming File
                '--------------------------------------------------------------
                AutolCurPos = Run2_DC6688F2ST_P4(AutolCurPos, RTB)
                ' P4 leaves AutoResult nonzero when the board read fails, and then this attempt
                ' builds nothing.
                If AutoResult = 0 Then

                    ' Refills the start of the buffer with &HFF, so fields P1 does not write hold
                    ' the erased value and not bytes from a previous attempt.
                    Call ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)   '20180410 Clear whole content

                    ' P1 returns False after setting AutoResult to 1 for a bad voltage or 27 for a
                    ' runtime error. Then write.tmp is not rewritten on this attempt.
                    If Run2_DC6688F2ST_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then
                        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

                        ' A False result leaves the sub at once, skipping the remaining retries
                        ' and the counter update.
                        If OwTmpF() = False Then Return
                        ' P2 returns 0 on failure, so AutolCurPos restarts at 0 for the next
                        ' attempt's display.
                        AutolCurPos = Run2_DC6688F2ST_P2(AutolCurPos, RTB)

                        ' The IC is programmed only after the image download and verify succeeded,
                        ' and only when the caller asked for it.
                        If AutoResult = 0 And ProgIC Then
                            AutolCurPos = Run2_DC6688F2ST_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If

                RetryN = RetryN - 1
                If RetryN = 1 Then Err_ShowEn = True
                If RetryN <> 0 Then System.Threading.Thread.Sleep(3000)

            Loop While CBool(AutoResult) And RetryN

        Else
            '20180410 Self-test
            ProgUserID = &HFF 'not use

            Call ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)   '20180410 Clear whole content
            If Run2_DC6688F2ST_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then  '20180410 Generate EDP Wholebody file only
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills BufferWholeBodyTx. Byte 40 holds the lock bits, 16-25 the device selection, 48-79 the
    ''' LCD text, 80 the voltage, 85 the buzzer, 88-89 the oscillator, 97-103 the check ID and
    ''' 128-383 the quantity block. It also loads the trim program and stores signature and project
    ''' ID. Returns True on success. A runtime error in this function or in anything it calls, or a
    ''' trim load failure, goes to L0, which sets AutoResult to 27 and returns False.
    ''' </summary>
    Private Function Run2_DC6688F2ST_P1(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal TMPCO_TB As TextBox) As Boolean
        'Create Write File
        On Error GoTo L0

        '1. Check ProgramVoltage
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            ' CheckVoltageTextBox reports a format error as 1, and the buffer is left partly
            ' built.
            Run2_DC6688F2ST_P1 = False
            AutoResult = 1   'Format error
            Exit Function
        End If

        '2. PLK DLK  20170809
        BufferWholeBodyTx(40) = &H33
        ' Starting from &H33, program lock keeps &H03 and data lock keeps &H30. With both checked,
        ' &H33 And &H03 And &H30 gives 0.
        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H3
        End If
        If DLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H30
        End If

        '3. DEV_CBB
        BufferWholeBodyTx(8) = &H20 'SL Code
        ' j comes from the selected combo item, so a non-numeric or missing selection raises an
        ' error and ends at L0 with AutoResult 27.
        Dim i As Long, j As Long
        j = DEV_CBB.SelectedItem
        ' The first j of bytes 16-25 become 0 and the rest &HFF. For example, j = 3 clears bytes
        ' 16-18 and sets 19-25 to &HFF.
        For i = 0 To j - 1        'ProgDevSN to 0 (fromm 16-25 , total= 10)  '20180410
            BufferWholeBodyTx(16 + i) = 0
        Next

        For i = j To 9  ' to &HFF
            BufferWholeBodyTx(16 + i) = &HFF
        Next

        LoadClockSelectionToWholwBodyTx()
        Call StoreCustomerInfoB_SL_V2_0()
        LoadLCDisplayToWholwBodyTx()  'LC Display

        ' Depends on ProgramVoltage already holding the value checked from the text box above.
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

        'AutoP12-Oscillator
        i = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        ' Adding &H10000 forces at least five hex digits, so Mid takes the high byte and Right the
        ' low byte. For example, &H1F4 becomes "101F4", giving byte 88 = &H01 and byte 89 = &HF4.
        ' This holds for values 0 to &HFFFF.
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(i) + &H10000), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(i) + &H10000), 2))

        '5. Change QTY
        Dim str As String
        ' Only these accounts may set a quantity. For any other login, bytes 97 and 128-383 keep
        ' what the clear or earlier steps left.
        If (frm_login.Account = "develop") Or (frm_login.Account = "tester01") Or (frm_login.Account = "tester02") Then
            str = QTY_TB.Text
            LoadProgQty(str, QTY_CKB)
        End If

        '6. Change SN
        If (frm_login.Account = "develop") Or (frm_login.Account = "tester01") Then
            str = MSK_TB.Text
            LoadCheckID(str, ID_CKB)
        End If

        '7.Lock Code
        BufferWholeBodyTx(31) = ProgUserID

        '8. Buzzer
        If BUZ_CKB.Checked Then
            ' &HFF enables the buzzer setting and &H55 marks it off. P1 always writes one or the
            ' other.
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If

        ''''''''''''''''''''''''''''''
        ' ISP Program Part
        ''''''''''''''''''''''''''''''
        BufferWholeBodyTx(6) = &H4
        ' Byte 6 gets a default here that the text box below may override. The trim program is
        ' then loaded, and a nonzero result from that loader jumps to L0.
        BufferWholeBodyTx(7) = &H1B

        '2016/05/14
        BufferWholeBodyTx(30) = &H55

        '2016/3/30 Load trim_prog_f2t_r1_2.hex to NewLicense6688F2
        If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_f2t_r1_2.hex") Then GoTo L0

        ' VB compares a string to Nothing as to an empty string, so an empty box keeps the default
        ' byte 6.
        If TMPCO_TB.Text <> Nothing Then
            BufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
        End If

        ' Must come after the optional override so the copy at 8576 matches the final byte 6.
        BufferWholeBodyTx(8576) = BufferWholeBodyTx(6)
        Data_Program_Size(16, 2000)
        PROG_PinLocation()

        'Verify Byte
        BufferWholeBodyTx(84) = &HD5 'D5
        'Verify Code
        BufferWholeBodyTx(86) = &H1A '1A

        ' The signature and project ID are written last, after all field bytes are in place.
        PutSignature()
        PutProjectID()

        Return True
' Reached only through an error or the trim-load jump. The function returns its default False.
L0:
        AutoResult = 27
    End Function

    ''' <summary>
    ''' Prepares the programmer with DN_mcs_A, runs command 7 to write write.tmp to the board,
    ''' resets it, then compares read.tmp with write.tmp over the whole length. Returns the new text
    ''' position on success and 0 on any failure. Failures set AutoResult to 3 for open, 2 for the
    ''' command, 1 for read-back or verify, or 28 for a runtime error.
    ''' </summary>
    Private Function Run2_DC6688F2ST_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        'Isp 16678F2 V:1.1.0.5
        On Error GoTo L0

        Call DN_mcs_A("v00001050",
                          "SettingFile\0x00001050\SL_0x00001050-ID.tmp",
                          "SettingFile\0x00001050\SL_0x00001050-program.tmp",
                           AutoResult,
                          lCurPos, RTB, B_Description, B_Serial)
        ' DN_mcs_A reports failure through the AutoResult argument it receives by reference.
        If AutoResult Then Return 0

        'Programming
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbNewLine & vbNewLine & "b) Image File" & vbNewLine & _
                                 "Erasing," & vbNewLine & _
                                 "Programming," & vbNewLine & _
                                 "Verifying. . .(25seconds)", Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' Command buffers for item 1 are saved as command.tmp (write) and command2.tmp (read)
        ' before the device is opened, so the hardware call can find them.
        CommandCalBufferLock_w(1) '20170613
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(1) '20170721
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' Taken before the transfer. This length sizes the read-back buffer and the verify range
        ' below.
        Dim lProgLen As Long = FileLen("write.tmp")
        ' OpenDevice returns 0 on success. Any other code is shown through ShowErrA and maps to
        ' AutoResult 3.
        Dim lRetCode As Long = OpenDevice(B_Description, B_Serial, 2)
        Dim iPassN As Integer

        If lRetCode = 0 Then
            ' A nonzero result means the board command failed. The device is closed before
            ' returning.
            iPassN = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If iPassN Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Return 0
            End If
        Else
            ShowErrA(lRetCode, MSG_ISPBoard, True)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Return 0
        End If

        ' Waits and resets the board before releasing the device. The read-back file is read only
        ' after this.
        System.Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()

        '20170209
        Dim FileBuffer() As Byte
        ' ReadBinaryToBuffer returns one element past the data. A nonzero value at index lProgLen
        ' marks a failed read.
        FileBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lProgLen, "read.tmp", "")
        If FileBuffer(lProgLen) Then
            AutoResult = 1
            Return 0
        End If

        'Verify
        Dim iResult As Integer
        ' The first argument is lProgLen / 16, for example 256 for a 4096-byte file. The compared
        ' range runs from 0 to lProgLen - 1.
        iResult = DC_Verify(lProgLen / 16, "write.tmp", "read.tmp", 0, lProgLen - 1, 1)

        lCurPos = InsertTextInRTB(RTB, lCurPos, vbNewLine & vbNewLine & "Verifying Image File. . .", Color.Black)
        If iResult = 0 Then
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!", Color.Blue)
        Else
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        End If

        If iResult Then
            AutoResult = 1
            Return 0
        End If

        '2016/07/01 Add BruningCounter
        If AutoResult = 0 Then Add_LogFile()

        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos

' On a runtime error the function returns its default 0, so the caller's position resets.
L0: AutoResult = 28

    End Function

    ''' <summary>
    ''' Programs the target IC through the board with command item. It uses a timeout from the
    ''' selected frequency and opens the device in mode 11. On success it tells the operator to read
    ''' the LED. Returns the new position, or 0 after failure: AutoResult 3 for open, 2 for the
    ''' command, or 29 for a runtime error.
    ''' </summary>
    Private Function Run2_DC6688F2ST_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        'Isp 16678F2 V:2.1.0.4
        On Error GoTo L0

        lCurPos = InsertTextInRTB(RTB, lCurPos, vbNewLine & vbNewLine & "2) Programming IC" & vbNewLine & _
                                 "Erasing," & vbNewLine & _
                                 "Programming," & vbNewLine & _
                                 "Verifying. . .", Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        CommandCalBufferLock_w(item) '20170613
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item) '20170721
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' See CalTimeout_DC6688F2ST. A zero frequency raises an error here that ends at L0 with
        ' AutoResult 29.
        Dim iTimeOut As Integer = CalTimeout_DC6688F2ST(SelectWhichFrequency)
        Dim iPassN As Integer
        Dim lRetCode As Long = OpenDevice(B_Description, B_Serial, 11)
        '20180105
        If lRetCode = 0 Then
            iPassN = hardware_settings_usb_02(item, "", iTimeOut, 0, "write.tmp", "read.tmp", 0)
            '20180105
            If iPassN Then
                ' The board is reset before the failure is reported and the device closed.
                ResetXilinx(20, 1300)
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Return 0
            Else
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!" & vbNewLine & vbNewLine, Color.Blue)
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Result checks LED on board.", Color.Black)
                RTB.Refresh()
            End If
        Else
            ShowErrA(lRetCode, MSG_ISPBoard, True)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Return 0
        End If

        CloseDevice()
        ' Moves the caret to the end of the appended text.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos

L0: AutoResult = 29
    End Function

    ''' <summary>
    ''' Reads the board's 128-byte info block into bInfo. On success, byte &amp;H1F (31) becomes
    ''' ProgUserID, which P1 writes back to buffer byte 31, so the new image keeps the board's user
    ''' ID. On failure ProgUserID keeps its old value.
    ''' </summary>
    Private Function Run2_DC6688F2ST_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long

        Dim bInfo(1) As Byte
        Read_AT29LV_128byte(lCurPos, RTB, bInfo)
        If AutoResult = 0 Then  '20170623  Renew each time
            ProgUserID = bInfo(&H1F)
        End If
        Return lCurPos
    End Function

    'By User Interface
    '20170801
    Public Sub Run3_DC6688F2ST(ByRef RTB As RichTextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox)

        '20160517
        '0151 for Trim selection
        'Function implementation

        Dim iResult As Integer
        Dim iResultData As Integer
        ' A fixed 128-character buffer handed to OpenDevice_EDP2 and then to
        ' Read_FTDI_EEPROM_TRIM.
        Dim sMsgStr As String = Space(128)
        Dim Port_Trimming_Text As String = ""
        Dim sStatusMsg As String = ""
        Dim lRetCode As Long
        Dim iRetCode As Integer
        Dim lCurPos As Long
        Dim Temp() As Byte
        ' Starting lock byte. Checked locks clear nibbles of it before the lock command is saved.
        Dim LockCodeA As Byte = &HFF
        Dim LockCodeB As Byte
        Dim LockCodeC As Byte

        Dim FileSize As Long
        sStatusMsg = ""
        ' Runs four stages, each opening and closing the device: read product info and trim,
        ' program and verify flash, optionally lock, then write and check customer info. Open
        ' failures set AutoResult 3 and command failures 2, and both leave at once. Verify
        ' mismatches set 1 but the later stages still run.
        RTB.Text = sStatusMsg   'Clear

        lCurPos = 0

        LockCodeB = &HFF

        sStatusMsg = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Black)
        RTB.Refresh()

        If TrimEMT = True Then
            '20140107
            lRetCode = OpenDevice_EDP2(B_Description, B_Serial, &H5E, sMsgStr)
            ' When trimming through the EEPROM, the trim text, stripped of double quotes, goes to
            ' eTrim_Txt. A failure reported in AutoResult leaves the sub.
            Read_FTDI_EEPROM_TRIM(lRetCode, sMsgStr, Port_Trimming_Text, lCurPos, RTB, AutoResult, True) '20151218
            'eTrim_Txt
            ProjectProfileTarget.eMVC.eTrim_Txt = Port_Trimming_Text.Trim(Chr(&H22))
            If AutoResult Then Exit Sub
            CloseDevice()
            System.Threading.Thread.Sleep(10)

        Else

            lRetCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If lRetCode = 0 Then
                '20170613
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' Command 3 reads product info into read.tmp. Its bytes &HE and &HF supply the
                ' factory trim below.
                iRetCode = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")  '20170721
            Else
                ShowErrA(lRetCode, MSG_ISPBoard, True)
                sStatusMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            If iRetCode Then
                sStatusMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If

            CloseDevice()
            System.Threading.Thread.Sleep(10)

            FileSize = FileLen("read.tmp")

            Dim FileBuffer() As Byte
            FileBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileSize, "read.tmp", "")
            ' The element at index FileSize flags a failed read, as in P2.
            If FileBuffer(FileSize) Then
                sStatusMsg = "Failed !!" & vbNewLine
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                AutoResult = 1
                Exit Sub
            End If

            '20160516 Listrim factory trim
            sStatusMsg = "Done !!" & vbNewLine
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Blue)
            If TrimOE_Enable = False Then '20170609
                ' Trim_Txt takes the low four hex digits. For example, FacTrim &H1A3 gives "101A3"
                ' and then "01A3". With TrimOE_Enable set, Trim_Txt comes from
                ' UPdateCustomerInfo_DC6688F2ST instead.
                FacTrim = GetTrimValue(FileBuffer(&HF), FileBuffer(&HE))
                Trim_Txt = Right(Hex(FacTrim + &H10000), 4)
            End If
        End If

        'Programming
        sStatusMsg = "Erasing," & vbNewLine & "Programming," & vbNewLine & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Black)
        RTB.Refresh()

        ' Command 1 programs the part. Command 5 follows in a separate device session, and its
        ' read.tmp is the data verified below.
        CommandCalBufferLock(1)  '20170831
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        ' The length of write.tmp sizes the read-back buffer for both verify ranges.
        FileSize = FileLen("write.tmp")

        lRetCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)  '20170525
        If lRetCode = 0 Then
            iRetCode = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")  '20170721
            If iRetCode Then
                sStatusMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(lRetCode, MSG_ISPBoard, True)
            sStatusMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()

        '20170525
        lRetCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If lRetCode = 0 Then
            iRetCode = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If iRetCode Then
                sStatusMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(lRetCode, MSG_ISPBoard, True)
            sStatusMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        CloseDevice()

        System.Threading.Thread.Sleep(10)

        '20170609
        Temp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, FileSize, "read.tmp", "")
        If Temp(FileSize) Then
            AutoResult = 1
            Exit Sub
        End If

        ' Runs on the read-back buffer, before CheckSum(2) and CheckSum(4) are printed below.
        CalculateCheckSumByDevice(Device.DC6688F2ST, Temp)

        'Verify Program and Data
        iResult = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), CalBufferSize(ProgSize + DataSize, 2) - 1, 1)
        ' Data occupies 0 to CalBufferSize(DataSize, 2) - 1. Program space follows it up to
        ' CalBufferSize(ProgSize + DataSize, 2) - 1. Both ranges compare write.tmp with read.tmp.
        iResultData = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)

        sStatusMsg = vbNewLine & vbNewLine & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Black)
        If iResult = 0 Then
            sStatusMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Blue)
        Else
            sStatusMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
            ' Sets the failure code but does not leave, so locking and the customer-info check
            ' still run.
            AutoResult = 1
        End If

        sStatusMsg = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Black)
        If iResultData = 0 Then
            sStatusMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Blue)
        Else
            sStatusMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
            AutoResult = 1
        End If

        ' Right(..., 4) shows only the low 16 bits of each sum.
        sStatusMsg = vbNewLine & vbNewLine & "Check Sum for Program Flash Memory: 0x" & Right(Hex(CheckSum(2)), 4) & _
                vbNewLine & vbNewLine & "Check Sum for Data Flash Memory: 0x" & Right(Hex(CheckSum(4)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        If PLK_CKB.CheckState = CheckState.Checked Or
            DLK_CKB.CheckState = CheckState.Checked Then  '20170811

            sStatusMsg = vbNewLine & vbNewLine & "Locking," & vbNewLine & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Black)
            RTB.Refresh()

            lRetCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If lRetCode = 0 Then
                CommandCalBufferLock(4)

                ' From &HFF, program lock keeps &H0F and data lock keeps &HF0. With both checked,
                ' the byte becomes 0.
                BufferLock(2) = LockCodeA

                If PLK_CKB.CheckState = CheckState.Checked Then BufferLock(2) = BufferLock(2) And &HF
                If DLK_CKB.CheckState = CheckState.Checked Then BufferLock(2) = BufferLock(2) And &HF0

                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                iRetCode = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                '20170731
                'The DC661EVP-USB-Rev1.3 can accept any test function immediately after completing a lock test.
                'Our customer uses two projects to perform test in parallel.
                'Studio performes Verify and UI will reset the device during Verify.
                'Because Studio and UI access the same board at the same time, the device can lock the project, resulting in failed verify.
                'Solution: Add a CommandID=3 to check all lock function good or not.
                'If we can see COntrol function good in the Result View of Studio, the problem maybe solve.
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' iRetCode from the lock command is replaced here, so the check below tests the
                ' command-3 read-back.
                iRetCode = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") '20170721

                If iRetCode Then
                    sStatusMsg = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    CloseDevice()
                    Exit Sub
                End If
            Else
                ShowErrA(lRetCode, MSG_ISPBoard, True)
                sStatusMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            CloseDevice()
            System.Threading.Thread.Sleep(10)

            ' Reads 1024 bytes. Index &H400 is the failure flag.
            Temp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
            If Temp(&H400) Then
                AutoResult = 1
                Exit Sub
            End If

            ' The low nibble of byte 4 is the program-lock state and the high nibble the data-lock
            ' state. For example, &H30 gives B = 0 and C = 3, which passes with only program lock
            ' checked and fails with data lock checked.
            LockCodeB = Temp(&H4) And &HF
            LockCodeC = Temp(&H4) \ &H10

            ' "Done" is shown only when every checked lock reads back as 0.
            If (PLK_CKB.CheckState <> CheckState.Checked Or LockCodeB = 0) And (DLK_CKB.CheckState <> CheckState.Checked Or LockCodeC = 0) Then
                sStatusMsg = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Blue)
            Else
                sStatusMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                AutoResult = 1
            End If

            RTB.SelectionStart = lCurPos
            RTB.Refresh()

        End If

        '20170523

        sStatusMsg = vbNewLine & vbNewLine & "Verifying Customer Info" & vbNewLine & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Black)
        RTB.Refresh()

        'TA X 5
        lRetCode = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If lRetCode = 0 Then

            ' Command 6 writes the customer info, and command 3 reads it back. Only the read-back
            ' result is tested.
            CommandCalBufferLock(6)
            StoreCustomerInfo3_ISP_bySPI()

            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            iRetCode = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            iRetCode = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            If iRetCode Then
                sStatusMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(lRetCode, MSG_ISPBoard, True)
            sStatusMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        System.Threading.Thread.Sleep(10)
        CloseDevice()

        Dim iComp As Integer 'Fuse Code

        ' The whole 1024-byte reply is loaded. Index 1024 flags a failed read.
        Temp = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        '20170830  Use 1024 fo all device
        If Temp(1024) Then
            AutoResult = 1
            Exit Sub
        End If

        'Model , Version , Trimming , LockCode, Fuse Code

        If CByte(Temp(8)) = Hex2Bin(Right(Model_Txt, 2)) And
            CByte(Temp(9)) = Hex2Bin(Left(Model_Txt, 2)) And
            CByte(Temp(10)) = Hex2Bin(Right(Version_Txt, 2)) And
            CByte(Temp(11)) = Hex2Bin(Left(Version_Txt, 2)) And
            CByte(Temp(12)) = Hex2Bin(Right(CheckSum_Txt, 2)) And
            CByte(Temp(13)) = Hex2Bin(Left(CheckSum_Txt, 2)) And
            CByte(Temp(14)) = Hex2Bin(Right(Trim_Txt, 2)) And
            CByte(Temp(15)) = Hex2Bin(Left(Trim_Txt, 2)) And
            Temp(&H10) = OTP_CTRL(1) And
            Temp(&H11) = OTP_CTRL(2) And
            Temp(&H12) = OTP_CTRL(3) And
            Temp(&H13) = OTP_CTRL(4) And
            Temp(&H14) = OTP_CTRL(5) And
            Temp(&H15) = OTP_CTRL(6) And
            Temp(&H16) = OTP_CTRL(7) Then   '20170809
            ' The reply must hold, low byte first, the model in bytes 8-9, version in 10-11,
            ' checksum in 12-13 and trim in 14-15, then OTP_CTRL(1) to OTP_CTRL(7) in &H10-&H16.
            ' For example, Model_Txt "12AB" needs byte 8 = &HAB and byte 9 = &H12.
            iComp = 0
        Else
            iComp = 1
        End If

        If iComp = 0 Then
            sStatusMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Blue)
        Else
            sStatusMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sStatusMsg, Color.Red)
            AutoResult = 1
        End If

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Exit Sub

    End Sub


#Region "Output File"
    '[2020/01/10] edit
    Public Sub OutFile_DC6688F2ST(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog, ByVal TMPCO_TB As TextBox)
        ' Builds the same image as P1, replaces the quantity fields with LoadProgQty2, and saves
        ' it as write2.tmp. After the user picks a name, the file is renamed to that name, copied
        ' to the chosen folder and deleted locally. Cancelling deletes write2.tmp.
        Dim lResult As Long = 0

        ' A reload failure ends the export. The reload itself shows messages for codes 5, 7 and 9.
        If ReloadFile2_DC6688F2ST() <> 0 Then Exit Sub
        '20170811
        Call ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)   '20170809 Clear whole content
        If Not Run2_DC6688F2ST_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then Exit Sub
        ' Runs after P1 so these values override whatever LoadProgQty wrote.
        LoadProgQty2() '20191106
        ' The rename below looks for write2.tmp under My.Application.Info.DirectoryPath, so it
        ' finds this file only when ProgramDirectoryPath is that same folder.
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

        ' Any error from here jumps to L0, which shows a message and ends.
        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False  '不顯示覆寫檔案警告窗
        Save_DB.RestoreDirectory = False  '關閉時不記憶目前所在的目錄
        Save_DB.FileName = "Output1"    '預設檔名
        ' A cancelled dialog clears FileName so the Else branch removes the temporary file.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then

            Dim fileName As String = My.Application.Info.DirectoryPath

            ' Only the file-name part of the chosen path is used for the local rename. GetFilepath
            ' supplies the destination folder for the copy.
            Rename(fileName & "\write2.tmp", fileName & "\" & System.IO.Path.GetFileName(Save_DB.FileName))

            Call FileCopy_Renamed(fileName & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))

            Call DeleteFile(fileName & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            Call DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
L0:
        ' Any failure from the dialog onward ends here with a message.
        DisplayErrMessage(ShowMsgMode, "Output File Save Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Model, version and CheckSum(1) become four-digit hex strings. Adding &amp;H10000 keeps
    ''' leading zeros, so &amp;H12 gives "0012". Run3 compares these strings with the bytes read
    ''' from the chip.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6688F2ST()

        Model_Txt = Right(Hex(CustModel + &H10000), 4)
        Version_Txt = Right(Hex(CustVersion + &H10000), 4)
        CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)

        ' Trim_Txt is refreshed here only with TrimOE_Enable set. Otherwise Run3 sets it from the
        ' read-back.
        If TrimOE_Enable Then
            Trim_Txt = Right(Hex(FacTrim + &H10000), 4)
        End If

    End Sub

    ''' <summary>
    ''' Bytes 48-79 start as spaces. Then the name goes at 48, the model at 64-67, ':' at 68, the
    ''' version at 69-72, ':' at 73, the checksum at 74-77, and the trim-method letter at 79.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim i As Integer

        For i = 48 To 79     '20170721
            BufferWholeBodyTx(i) = &H20
        Next

        Dim StrC As String

        StrC = "DC6688F2ST"

        StringToCharArray(StrC, 48) '1078 ~1087, 10 bytes,

        PutProjectID_to_LCD()

        StrC = Right(Hex(CustModel + &H10000), 4)
        StringToCharArray(StrC, 64)

        BufferWholeBodyTx(68) = &H3A
        StrC = Right(Hex(CustVersion + &H10000), 4)
        StringToCharArray(StrC, 69)

        BufferWholeBodyTx(73) = &H3A
        StrC = Right(Hex(CheckSum(1) + &H10000), 4)
        StringToCharArray(StrC, 74)

        ' Trim_Method selects "F". Otherwise "O".
        If Trim_Method Then  '20160809  1134,F; 0131,O  
            StrC = "F"
        Else
            StrC = "O"
        End If
        StringToCharArray(StrC, 79)

    End Sub

    ''' <summary>
    ''' Checked: byte 99 = 0 and bytes 100-103 come from the eight hex digits in order, so
    ''' "12345678" gives &amp;H12, &amp;H34, &amp;H56, &amp;H78. Unchecked: all five bytes are
    ''' &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox)

        If ID_CKB.CheckState = CheckState.Checked Then

            BufferWholeBodyTx(99) = 0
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
    ''' Checked: byte 97 = 0, and the count becomes four bytes. Its decimal digits are split into
    ''' pairs and parsed as hex, so "1234" gives 100001234 and bytes 132-135 = &amp;H00, &amp;H00,
    ''' &amp;H12, &amp;H34. Counts above 99,999,999 give a ten-digit string and the pairs shift. A
    ''' non-numeric count raises an error that P1 turns into AutoResult 27.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox)
        Dim i As Long
        Dim sum As Long

        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = 0
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))

            sum = 0
            ' Bytes 128-253 are summed, plus 10, and the low 16 bits are stored high byte first.
            ' For example, 1000 + 10 = &H3F2 gives byte 254 = &H03 and byte 255 = &HF2.
            For i = 128 To 253
                sum = sum + BufferWholeBodyTx(i)
            Next

            sum = sum + 10
            Dim StrC As String
            StrC = Right(Hex(sum + &H10000), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(StrC, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(StrC, 2))

            ' The block 128-255 is mirrored to 256-383 in both branches.
            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next
        Else
            BufferWholeBodyTx(97) = &HFF
            BufferWholeBodyTx(132) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(135) = &HFF
            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF

            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next
        End If
    End Sub

    '20191106
    Private Sub LoadProgQty2()
        ' Marks byte 97 with &H80 and erases the count and its checksum to &HFF, then mirrors
        ' 128-255 to 256-383 as LoadProgQty does.
        Dim i As Long

        BufferWholeBodyTx(97) = &H80 '20191028
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF

        For i = 128 To 255
            BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
        Next
    End Sub

    Private Function CalTimeout_DC6688F2ST(ByVal SelectWhichFrequency As Single) As Integer
        Dim s As Single

        ' For example, frequency 4 gives 0.35 + 0.727 + 3.5 = 4.577, so the result is 45.
        ' Frequency 8 gives 4.2135, so the result is 42. Higher frequencies lower the value toward
        ' Int(38.5) = 38.
        s = 0.35 + 0.7270000000000001 * (4 / SelectWhichFrequency) + 3.5 '20170614
        CalTimeout_DC6688F2ST = Int(s * 10)

    End Function

    ''' <summary>
    ''' Re-reads each file whose name is set and refreshes the customer-info text after each
    ''' success. Returns 0 on success. Failures return 5 or 6 for the program file, 7 or 8 for the
    ''' data file, and 9 for the custom file. An empty name skips that file.
    ''' </summary>
    Public Function ReloadFile2_DC6688F2ST() As Integer

        Dim tSelectWhichFamily As String
        Dim tSelectWhichDevice As String
        Dim tSelectWhichPartNo2 As String

        tSelectWhichFamily = SelectWhichFamily
        tSelectWhichDevice = SelectWhichDevice
        tSelectWhichPartNo2 = SelectWhichPartNo2

        'Still Using
        '"Program File"
        If SelectedFileNameProgram <> "" Then

            ' A true result from the check is a failure. The check is made against
            ' Launch_Wizard.NowCheckSum(1).
            If LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            End If

            ' 0 means loaded. Only then does the second loader run.
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                '20191105 For New Programmer
                Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
            Else
                Return 6
            End If

            UPdateCustomerInfo_DC6688F2ST()

        End If

        '"Data File"
        If SelectedFileNameData <> "" Then
            ' Same pattern as the program file, using DataSize and NowCheckSum(3).
            If LoadCusInfo.CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 7
            End If

            If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                '20191105 For New Programmer
                Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
            Else
                Return 8
            End If

            UPdateCustomerInfo_DC6688F2ST()
        End If

        '"Custom File"
        If SelectedFileNameCustom <> "" Then
            ' Only a return of 1 counts as failure. Any other value continues.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, CustomFileSize(tSelectWhichFamily, tSelectWhichDevice, tSelectWhichPartNo2)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 9
            End If

            UPdateCustomerInfo_DC6688F2ST()
        End If
        Return 0
    End Function

End Module
