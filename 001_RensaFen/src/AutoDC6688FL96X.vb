''' <summary>
''' Builds a settings image for the part selected in the DC6688FL* choices, writes it with the
''' program and data images through temporary files, and drives an ISP board through programming and
''' verification while logging progress into a RichTextBox. RunT_DC6688FL96X reloads the selected
''' files, then picks a path by the MSG_ISPBoard string: Run2 for SLP boards (read user ID, build
''' image, write it, program the IC, with retries) or Run3 for the EDP board (program, verify,
''' optional lock, customer-info check). The steps share module-wide state, chiefly AutoResult,
''' BufferWholeBodyTx, BufferLock and the CheckSum/Model/Version texts. They pass data through
''' write.tmp, read.tmp, command.tmp and command2.tmp. Most steps return early once AutoResult is
''' nonzero, so the order of calls matters, and OutFile_DC6688FL96X builds the same image for saving
''' to disk instead.
''' </summary>
Module AutoDC6688FL96X
    ''' <summary>
    ''' Returns ReloadFile2's code (1 to 5) when a file fails to reload. Otherwise it returns the
    ''' AutoResult left by the board routine: 0 for success, 1 for a failed verify, read-back or
    ''' voltage check, 2 for a failed board command, 3 for a device that would not open, and 27, 28
    ''' or 29 for a runtime error trapped in P1, P2 or P3. A board name matching neither branch runs
    ''' nothing and returns 0.
    ''' </summary>
    Function RunT_DC6688FL96X(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, _
                           ByVal VOLT_TB As System.Windows.Forms.TextBox, _
                           ByVal PLK_CKB As System.Windows.Forms.CheckBox, _
                           ByVal DEV_CBB As System.Windows.Forms.ComboBox, _
                           ByVal QTY_TB As System.Windows.Forms.TextBox, _
                           ByVal MSK_TB As System.Windows.Forms.TextBox, _
                           ByVal ID_CKB As System.Windows.Forms.CheckBox, _
                           ByVal QTY_CKB As System.Windows.Forms.CheckBox, _
                           ByVal BUZ_CKB As System.Windows.Forms.CheckBox, _
                           ByVal ProgIC As Boolean, _
                           ByVal item As Int16, _
                           ByRef TSPB As System.Windows.Forms.ToolStripProgressBar, _
                           ByRef TSL As System.Windows.Forms.ToolStripStatusLabel) As Integer
        ' AutoResult is module-wide; each step below sets it on failure and later steps test it,
        ' so it must start at 0 for every run.
        AutoResult = 0
        Dim msgResult As Integer = ReloadFile2_DC6688FL96X()
        If (msgResult <> 0) Then Return msgResult

        'for DC6688EDP-USB Rev2.0
        If (MSG_ISPBoard = "DC6688EDP-USB Rev2.0") Then
            ' Run3 builds no settings image and has no retry loop; it passes the existing
            ' write.tmp to the board commands.
            Run3_DC6688FL96X(Auto_RTB, PLK_CKB)
        ElseIf (MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                MSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
            ' The SLP path takes all the form controls because it rebuilds the settings image on
            ' every attempt.
            Run2_DC6688FL96X(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If

        Return AutoResult
    End Function
    ''' <summary>
    ''' Runs the SLP flow. Normally it loops up to three times: read the programmer's user ID (P4),
    ''' rebuild BufferWholeBodyTx with P1, save it as write.tmp, write it with P2, then program the
    ''' IC with P3 when ProgIC is set. With GenTmp set it only builds write.tmp, using a ProgUserID
    ''' of 255, and never opens the device.
    ''' </summary>
    Sub Run2_DC6688FL96X(ByRef RTB As System.Windows.Forms.RichTextBox, _
                           ByVal TB As System.Windows.Forms.TextBox, _
                           ByVal PLK_CKB As System.Windows.Forms.CheckBox, _
                           ByVal CBB As System.Windows.Forms.ComboBox, _
                           ByVal QTY_TB As System.Windows.Forms.TextBox, _
                           ByVal MSK_TB As System.Windows.Forms.TextBox, _
                           ByVal ID_CKB As System.Windows.Forms.CheckBox, _
                           ByVal QTY_CKB As System.Windows.Forms.CheckBox, _
                           ByVal BUZ_CKB As System.Windows.Forms.CheckBox, _
                           ByVal ProgIC As Boolean, _
                           ByVal item As Int16, _
                           ByRef TSPB As System.Windows.Forms.ToolStripProgressBar, _
                           ByRef TSL As System.Windows.Forms.ToolStripStatusLabel)


        AutolCurPos = 0  'AutoResult reset at RunT() AutoResult = 0
        ' Err_ShowEn stays True for the Gen-tmp branch; the retry branch turns it off at the
        ' start.
        Err_ShowEn = True

        'No Gen tmp
        If GenTmp = False Then
            ' Error dialogs are held back on early attempts and re-enabled before the last one.
            ' Trace: RetryCount goes 3 to 2 after attempt one, then 2 to 1 after attempt two,
            ' which sets Err_ShowEn True, so only attempt three can show a dialog.
            Err_ShowEn = False
            Dim RetryCount As Integer = 3
            Do
                AutoResult = 0
                ' Display_Retry receives the zero-based attempt number: 0, 1, then 2.
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - RetryCount)
                ' P4 must run first: it sets ProgUserID, which P1 copies into byte 31 of the
                ' image.
                AutolCurPos = Run2_DC6688FL96X_P4(AutolCurPos, RTB)
                'verify fail
                If AutoResult <> 0 Then
                    'retry
                Else
                    '-------------------- Loading Buffer_Whole by object ------------------------
                    ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

                    '-------------------- SL Info. ------------------------
                    If Run2_DC6688FL96X_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                        ' write.tmp is the image that P2 sends, and it is saved only when P1
                        ' succeeded. When P1 fails, AutoResult is 1 or 27 and the loop moves on to
                        ' the next attempt.
                        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                        ' When OwTmpF returns False, the whole sub ends at once with no further
                        ' attempt.
                        If OwTmpF() = False Then Exit Sub

                        '-------------------------------- Step 1 ----------------------------
                        'SL step 2.0 Programming Option byte
                        Run2_DC6688FL96X_P2(AutolCurPos, RTB)

                        '--------------------------------------------------------------------
                        'SL Step 2.1 Programming. . .(25seconds)
                        'SL Step2.2 ISP Failed, Bring Up GENMASK Page.
                        If (AutoResult = 0) And ProgIC Then Run2_DC6688FL96X_P3(AutolCurPos, RTB, item)


                    Else
                        'Do Not Finish ISP Procedure.
                    End If
                End If

                RetryCount = RetryCount - 1
                If RetryCount = 1 Then Err_ShowEn = True
                ' A 3 second pause separates attempts, with none after the last. The loop repeats
                ' while RetryCount is nonzero and AutoResult reports a failure.
                If RetryCount <> 0 Then System.Threading.Thread.Sleep(3000)
            Loop While RetryCount And (AutoResult <> 0)
        Else
            ' No device is read in this branch, so the user-ID byte is fixed at 255 instead of
            ' coming from P4.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688FL96X_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            Debug.Print("Gen tmp only, not execute ISPProcedure.")
        End If
    End Sub
    ''' <summary>
    ''' Fills BufferWholeBodyTx with the settings fields for the selected part and form options.
    ''' Callers run ClrSLInfoB on the buffer first, and P1 then writes its own offsets and calls
    ''' helpers for the clock, customer, LCD, pin-location, signature and project-ID fields. Returns
    ''' False with AutoResult 1 when the voltage box fails CheckVoltageTextBox, or with AutoResult
    ''' 27 on any runtime error.
    ''' </summary>
    Private Function Run2_DC6688FL96X_P1(ByVal VOLT_TB As System.Windows.Forms.TextBox, _
                                ByVal PLK_CKB As System.Windows.Forms.CheckBox, _
                                ByVal DEV_CBB As System.Windows.Forms.ComboBox, _
                                ByVal QTY_TB As System.Windows.Forms.TextBox, _
                                ByVal MSK_TB As System.Windows.Forms.TextBox, _
                                ByVal ID_CKB As System.Windows.Forms.CheckBox, _
                                ByVal QTY_CKB As System.Windows.Forms.CheckBox, _
                                ByVal BUZ_CKB As System.Windows.Forms.CheckBox) As Boolean
        On Error GoTo L2
        Dim i As Long, NumberOfStep As Long
        Dim TXT_SELECT_58 As String
        ' A result of 1 stops the build before any byte is written.
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6688FL96X_P1 = False
            AutoResult = 1
            Exit Function
        End If
        '=========================default=========================
        BufferWholeBodyTx(40) = 51
        ' Byte 40 is 51 unless the PLK box is checked, in which case it is 0.
        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = 0
        End If
        ' --------------17-20 Step Count ------------
        ' --------------21-24 Step Count ------------
        TXT_SELECT_58 = SelectWhichPartNo2
        ' Byte 8 depends on the part: &HF for the 96 part and 13 for the 64 part. Other parts
        ' leave it untouched.
        Select Case TXT_SELECT_58
            Case "DC6688FL96E/ET"
                BufferWholeBodyTx(8) = &HF
            Case "DC6688FL64E/ET/EE/EET"
                BufferWholeBodyTx(8) = 13
        End Select
        ' --------------21-24 Step Count ------------
        ' --------------25-34 Step_LV_OP_CD_STR ------
        NumberOfStep = DEV_CBB.SelectedItem
        ' Bytes 16 to 25 hold one byte per step: the first NumberOfStep bytes get 0 and the rest
        ' get 0xFF. With 3 selected, bytes 16 to 18 become 0 and bytes 19 to 25 become 0xFF.
        i = 0
        While i < NumberOfStep
            BufferWholeBodyTx(16 + i) = 0
            i = i + 1
        End While
        While i < 10
            BufferWholeBodyTx(16 + i) = &HFF
            i = i + 1
        End While

        ' --------------25-34 Step_LV_OP_CD_STR ------
        '-----------------------write clock selection---------
        LoadClockSelectionToWholwBodyTx()
        '----------------------Custom Info------------------- 
        CustomInfo_.StoreCustomerInfoB_SL_V2_0()
        '----------------------LCD Info.-------------------
        LoadLCDisplayToWholwBodyTx()
        '----------------------SystemOption----------------
        ' ------------ start write proram-------------- 
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)
        ' NumberOfStep is reused here to hold the value returned by osc_frequency.
        NumberOfStep = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        ' Adding &H10000 pads the hex text to five digits, so for a value under &H10000,
        ' Mid(…,2,2) gives the high byte and Right(…,2) the low byte. For example, 12000 is
        ' &H2EE0, which becomes "12EE0", so byte 88 gets "2E" and byte 89 gets "E0".
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(NumberOfStep) + &H10000), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(NumberOfStep) + &H10000), 2))
        ' ----------- End write Program -------------- 

        If frm_login.Account = "develop" Or frm_login.Account = "tester01" Then
            LoadProgQty((QTY_TB.Text), QTY_CKB)
        End If
        If frm_login.Account = "develop" Or frm_login.Account = "tester01" Then
            LoadCheckID((MSK_TB.Text), ID_CKB)
        End If
        '--------------------login prog_user-------------
        BufferWholeBodyTx(31) = ProgUserID
        '--------------------Buzzer -------------- 
        If BUZ_CKB.Checked = True Then
            ' Byte 85 is 255 when the buzzer box is checked and 85 otherwise.
            BufferWholeBodyTx(85) = 255
        Else
            BufferWholeBodyTx(85) = 85
        End If
        '-------------Load isp_photo_prog_pinloc
        PROG_PinLocation()
        '-------------Load Signature-------------
        BufferWholeBodyTx(84) = &HD5
        '-------------Load Secure Bootloader is ON).
        BufferWholeBodyTx(86) = 20
        '---------------------------- Signature -----------------
        '------------------------ProjectID-----------------
        PutSignature()
        PutProjectID()
        Return True
' Reached on any runtime error above, with the buffer left partly filled.
L2:

            AutoResult = 27

            Return False
    End Function
    ''' <summary>
    ''' Writes the image to the board and checks it. The option-byte step DN_mcs_A runs first, then
    ''' command 7 through hardware_settings_usb_02 sends write.tmp and returns read.tmp, and finally
    ''' the read-back is compared byte for byte with write.tmp. lCurPos is ByRef, so the caller's
    ''' cursor advances even when the function exits early. Sets AutoResult 2 on a failed command, 3
    ''' when the device will not open, 1 on a failed read-back or verify, and 28 on a runtime error.
    ''' </summary>
    Private Function Run2_DC6688FL96X_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        On Error GoTo L0

        ''--------------------------------------- Option Byte Programming ------------------------------------------
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)

        'SL Step2.1.0.1 Verify Failed Red Bold=1-ISP_BS
        If AutoResult Then
            ' A nonzero AutoResult from the option-byte step stops here, before anything else is
            ' sent.
            Return (lCurPos)
        End If

        '            'SL Step2.1.0.2 Verify Success
        '------------------------------------- Option Byte End --------------------------------------------------

        '--------------------------------------- Programming -----------------------------------------------------
        Dim result As Integer = 0, Status As Integer = 0
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf + vbCrLf + "b) Image File" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . .(25seconds)", Color.Black)
        RTB.Refresh()
        System.Windows.Forms.Application.DoEvents()
        ' Both command buffers are built in BufferLock and saved in turn: the write command as
        ' command.tmp and the read command as command2.tmp. Each SaveFile must follow its own
        ' build call, because the second build reuses BufferLock.
        CommandCalBufferLock_w(1)

        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(1)

        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        Dim Length_Write As Long, Data As Byte
        ' Taken before the transfer; it sets both the read-back size and the verify range below.
        Length_Write = FileLen("write.tmp")
        ' A failed open sets AutoResult 3 without calling CloseDevice, while a failed command
        ' closes the device and sets 2.
        Status = OpenDevice(B_Description, B_Serial, 2)
        If Status = 0 Then
            result = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If result Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Return (lCurPos)
            End If
        Else
            ShowErrA(Status, MSG_ISPBoard, True)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Return (lCurPos)
        End If

        System.Threading.Thread.Sleep(1300)
        '-------------------------------------- End Programming ------------------------------------------------


        '--------------------------------------- Reset xilinx ----------------------------------------------------
        ' 1.if you use ResetXilinx command before communicating with XilinxCPLD,
        '   then you should close devices and reopen device to setting communication configuration first.
        ' 2.If vcc turn on and off, you must reopen the device to setting communication configuration
        ResetXilinx(20, 1300)
        CloseDevice()
        '------------------------------------------------ End Reset Xilinx ---------------------------------------

        Dim X_Time_ISP() As Byte
        Dim X_Byte_ISP As Long
        X_Time_ISP = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Length_Write, "read.tmp", "")
        X_Byte_ISP = Length_Write
        ' The byte at index Length_Write, just past the read-back data, is tested; a nonzero value
        ' means failure and sets AutoResult 1.
        If X_Time_ISP(X_Byte_ISP) Then
            AutoResult = 1
            Exit Function
        Else
        End If
        'SL Step2.1.3 Verifying
        Dim Result_V1 As Integer
        ' Compares bytes 0 through Length_Write-1 of the two files. The first argument is the
        ' length in 16-byte units, so 1024 bytes gives 64.
        Result_V1 = DC_Verify(Length_Write / 16, "write.tmp", "read.tmp", 0, Length_Write - 1, 1)
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf + vbCrLf + "Verifying Image File. . .", Color.Black)
        If Result_V1 = 0 Then
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!", Color.Blue)
        Else
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        End If
        If Result_V1 Then
            AutoResult = 1
            Exit Function
        Else
        End If

        ' A log entry is added only when every step above succeeded.
        If AutoResult = 0 Then Add_LogFile()

        RTB.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Return (lCurPos)
L0:
            AutoResult = 28
            Exit Function

    End Function
    ''' <summary>
    ''' Programs the target IC through the board with command item, trying up to three times. The
    ''' timeout sent to the board comes from CalTimeout_DC6688FL96X for the selected frequency.
    ''' AutoResult reflects the third try: 2 for a failed command and 3 for a failed open. It is 29
    ''' on a runtime error.
    ''' </summary>
    Function Run2_DC6688FL96X_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Int16) As Long
        On Error GoTo L0

        Dim msgResult As String

        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf + vbCrLf + "2) Programming IC" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . .", Color.Black)
        RTB.ScrollToCaret()
        System.Windows.Forms.Application.DoEvents()

        'for develop auto, =>	<=
        CommandCalBufferLock_w(item)

        ' command.tmp and command2.tmp are built from BufferLock for the given item, in the same
        ' order as in P2.
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)

        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        ' runtime is the board timeout from the frequency formula; at a frequency of 12 it is 110.
        Dim runtime As Integer = CalTimeout_DC6688FL96X(SelectWhichFrequency)
        Dim Result As Integer, Status As Integer, check_no As Integer, curTry As Integer
        check_no = 0
        ' curTry counts down 3, 2, 1, and the failure paths give up only when curTry reaches 1.
        For curTry = 3 To 1 Step -1
            Status = OpenDevice5(B_Description, B_Serial, 11)
            If Status = 0 Then
                ' check_no carries state between tries: after a result of 772 the next command is
                ' sent with its last argument set to 1, otherwise 0.
                If check_no = 0 Then
                    Result = hardware_settings_usb_02(item, "", runtime, 0, "write.tmp", "read.tmp", 0)
                Else
                    Result = hardware_settings_usb_02(item, "", runtime, 0, "write.tmp", "read.tmp", 1)
                End If
                ' Success closes the device, prints the LED note and leaves the loop, skipping the
                ' 1 second pause.
                If Result = 0 Then
                    CloseDevice3()
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!" + vbCrLf + vbCrLf, Color.Blue)
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Result checks LED on board.", Color.Black)

                    RTB.Refresh()
                    Exit For
                Else
                    If Result = 772 Then
                        check_no = 1
                    Else
                        check_no = 0
                    End If
                    ' The device is closed and given 1.3 s before the next open.
                    CloseDevice3()
                    System.Threading.Thread.Sleep(1300)
                End If
                If curTry = 1 Then
                    ' On the last failed command, the driver is reloaded before the failure is
                    ' reported.
                    Reload_Driver(&H11DD, &H301)
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Function
                End If
            Else
                ' A failed open also closes the device, reloads the driver and waits 300 ms, so
                ' the next try starts from a fresh open.
                CloseDevice3()
                Reload_Driver(&H11DD, &H301)
                System.Threading.Thread.Sleep(300)
                If curTry = 1 Then
                    ' Unlike P2 and Run3, the dialog here follows Err_ShowEn, so under Run2's
                    ' retry loop it appears only on the final outer attempt.
                    ShowErrA(Status, MSG_ISPBoard, Err_ShowEn)
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If
            ' A 1 second pause follows both failure paths before the next try.
            System.Threading.Thread.Sleep(1000)
        Next
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Return (lCurPos)

L0:
            AutoResult = 29
            Exit Function

    End Function
    ''' <summary>
    ''' Reads the programmer's stored bytes with Read_AT29LV_128byte. When that leaves AutoResult at
    ''' 0, byte 31 of the result becomes ProgUserID, which P1 writes back into the image.
    ''' </summary>
    Private Function Run2_DC6688FL96X_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        'SL Step3.2 Read ProgUserID SPI	E19000	400	9F010001
        Dim TestBuffer(1) As Byte
        Read_AT29LV_128byte(lCurPos, RTB, TestBuffer)
        If AutoResult = 0 Then ProgUserID = TestBuffer(31)

        Return (lCurPos)
    End Function
    ''' <summary>
    ''' Runs the EDP-board flow. It sends command 1 and then command 5, each on its own open and
    ''' close, reads back read.tmp, and verifies the program region (and, for smaller flash sizes,
    ''' the data region) against write.tmp, printing the checksums. When CKB is checked it locks the
    ''' part with commands 4 and 3 and checks the lock byte. It then writes customer info with
    ''' commands 6 and 3 and compares the model, version and checksum bytes. Verify mismatches only
    ''' set AutoResult 1 and continue, while command or open failures return at once.
    ''' </summary>
    Sub Run3_DC6688FL96X(ByRef RTB As System.Windows.Forms.RichTextBox, _
                         ByVal CKB As System.Windows.Forms.CheckBox)
        Dim msgResult As String = "", Ovm As String, WR_SW As String
        ' Clears the output box before the new run.
        RTB.Text = msgResult
        Dim Vdd_V() As Byte
        Dim StartVddProg As Byte
        StartVddProg = &HFF
        '--------------------------------------------------------------
        Dim lCurPos As Long = 0
        Dim Data As Byte
        Dim ReadChipID() As Byte
        Dim Result_ProgramFlash As Integer
        Dim Result_DataFlash As Integer
        Dim Result_Signature As Integer
        Dim Result_V0 As Integer
        Dim Result_V1 As Integer
        Dim Result_Boot As Integer
        Dim Boot_V() As Byte, BootData As Byte

        Dim Length_Write As Long, Length_Program As Long, Length_Data As Long
        Dim Status As Integer

        msgResult = "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Black)
        RTB.Refresh()

        'for develop auto, =>	<=
        CommandCalBufferLock(1)


        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Length_Write = FileLen("write.tmp")

        ' Each command gets its own OpenDevice_EDP and CloseDevice pair. A failed open sets
        ' AutoResult 3 without closing, while a failed command closes the device and sets 2.
        Status = OpenDevice_EDP(B_Description, B_Serial, 94)
        If Status = 0 Then
            Result_DataFlash = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result_DataFlash Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If

        Else
            ShowErrA(Status, MSG_ISPBoard, True)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        '-----------------------------------
        Status = OpenDevice_EDP(B_Description, B_Serial, 37)
        If Status = 0 Then
            Result_DataFlash = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result_DataFlash Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If

        Else
            ShowErrA(Status, MSG_ISPBoard, True)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        '-----------------------------------

        '-----------------------------------
        '-----------------------------------

        'SL Step2.1.4	E13000	400	58003100AAFFFFFF....FF	58003100AA555555AAFFFFAA....FFAA00feFF......FF	-	  -
        'SL Step2.1.5	E13200	280	58003100AA....AA	-	-
        'SL Step2.2 ISP Failed, Bring Up GENMASK Page.	-	-	-
        '-----------------------------------

        'SL Step 2.1.6
        'SL Step 2.1.8 Programming Fail
        System.Threading.Thread.Sleep(10)
        '-------------------------------------------------------
        Dim X_Time_ISP() As Byte
        Dim X_Byte_ISP As Long
        X_Time_ISP = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Length_Write, "read.tmp", "")
        X_Byte_ISP = Length_Write
        ' This is the same failure flag as in P2: the byte at index Length_Write, past the
        ' read-back data, must be 0.
        If X_Time_ISP(X_Byte_ISP) Then
            AutoResult = 1
            Exit Sub
        Else
        End If
        ' Runs on the read-back buffer before the CheckSum values are printed below.
        Call CalculateCheckSumByDevice(2, X_Time_ISP)

        'SL Step2.2.0.1	E13000	E00	58003100AA....AA	58003100AA....AA
        'SL Step2.2.0.2	E13FC0	40	58003100AA....AA	58003100AA....AA
        '=================Program Flash Memory Starting=========================
        Length_Program = ProgSize + DataSize
        ' The program region is bytes 0 to CalBufferSize(ProgSize, 2)-1. The data region starts
        ' right after it and ends at LastBufferProgramIndex+LastBufferDataIndex-1. Both calls pass
        ' ProgSize+DataSize as the length argument.
        Result_V0 = DC_Verify(Length_Program, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)

        'SL Step2.2.1.1 Verify Failed Red Bold=1-ISP_BS
        'SL Step2.2.1.2 Verify Success
        '=================Data Flash Memory Starting============================
        Length_Program = ProgSize + DataSize
        Result_V1 = DC_Verify(Length_Program, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

        'SL Step2.2.2.2 Verify Failed Red Bold=1-ISP_BS_300003FLK_BS
        'SL Step2.2.2.3 Verify Success
        '-----------------------------------
        msgResult = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Black)
        If Result_V0 = 0 Then
            msgResult = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Blue)
        Else
            msgResult = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Red)
            AutoResult = 1
        End If


        ' The data-flash result is reported only below a flash size of 95 for the 96 part or 63.5
        ' for the 64 part. Other parts and sizes never report it, so a data mismatch there does
        ' not fail the run.
        Select Case SelectWhichPartNo2
            Case "DC6688FL96E/ET"
                If Single.Parse(SelectFlashSize) < 95 Then
                    msgResult = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Black)
                    If Result_V1 = 0 Then
                        msgResult = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Blue)
                    Else
                        msgResult = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Red)
                        AutoResult = 1
                    End If
                End If
            Case "DC6688FL64E/ET/EE/EET"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    msgResult = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Black)
                    If Result_V1 = 0 Then
                        msgResult = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Blue)
                    Else
                        msgResult = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Red)
                        AutoResult = 1
                    End If
                End If
        End Select


        'SL Step 2.2.3
        msgResult = vbCrLf + vbCrLf + "Check Sum for Program Flash Memory: 0x" + Right(Hex(CheckSum(2) + &H10000), 4)

        ' The data checksum is appended under the same flash-size limits as the data verify. Hex(x
        ' + &H10000) then Right 4 keeps the low 16 bits zero-padded, so &H12 prints as 0012.
        Select Case SelectWhichPartNo2
            Case "DC6688FL96E/ET"
                If Single.Parse(SelectFlashSize) < 95 Then msgResult = msgResult + vbCrLf + vbCrLf + "Check Sum for Data Flash Memory: 0x" + Right(Hex(CheckSum(4) + &H10000), 4)
            Case "DC6688FL64E/ET/EE/EET"
                If Single.Parse(SelectFlashSize) < 63.5 Then msgResult = msgResult + vbCrLf + vbCrLf + "Check Sum for Data Flash Memory: 0x" + Right(Hex(CheckSum(4) + &H10000), 4)
        End Select
        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        ' Locking runs only when CKB is checked, with commands 4 and 3 sent on a single open.
        If CKB.CheckState = CheckState.Checked Then

            'SL Step2.2.4 Lock Secure Option ON
            msgResult = vbCrLf + vbCrLf + "Locking," + vbCrLf + "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Black)

            RTB.Refresh()

            'for develop auto, =>122	<=123
            Status = OpenDevice_EDP(B_Description, B_Serial, 94)
            If Status = 0 Then
                ' BufferLock is built for command 4 and its byte 2 is cleared before saving. It is
                ' then rebuilt for command 3 and saved again, so each save must follow its own
                ' build because both commands share command.tmp.
                CommandCalBufferLock(4)


                'SL Step 2.2.4
                'Lock Secure Option Byte
                If CKB.CheckState = CheckState.Checked Then BufferLock(2) = 0
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Result_Signature = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                CommandCalBufferLock(3)


                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' A failure of command 4 or of command 3 is reported as a failed lock.
                Result_Signature = Result_Signature Or hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                If Result_Signature Then
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    CloseDevice()
                    Exit Sub
                End If
            Else
                ShowErrA(Status, MSG_ISPBoard, True)
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()

            'SL Step2.2.5 Lock Security Failed
            'SL Step2.2.6 Verify X1050 SPI 400 98 00
            '================================================
            System.Threading.Thread.Sleep(10)

            'Check Lock Secure OK, read FLH.TST or read.TST
            '================================================
            Dim X_Time_ISP_Lock() As Byte
            Dim X_Byte_ISP_Lock As Long
            ' After the lock, read.tmp is read as &H400 bytes. With the flag byte at &H400 clear,
            ' byte 4 must be 0 for the lock to count as done.
            X_Time_ISP_Lock = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
            X_Byte_ISP_Lock = &H400
            If X_Time_ISP_Lock(X_Byte_ISP_Lock) Then
                AutoResult = 1
                Exit Sub
            Else
            End If
            BootData = X_Time_ISP_Lock(4)

            If CKB.CheckState = CheckState.Checked And BootData = 0 Then
                msgResult = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Blue)
            Else
                msgResult = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        'SL Step2.3 Checking. . .	-	-	-
        msgResult = vbCrLf + vbCrLf + "Verifying Customer Info" + vbCrLf + ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Black)
        RTB.Refresh()


        'for develop auto, =>	<=
        Status = OpenDevice_EDP(B_Description, B_Serial, 94)
        If Status = 0 Then
            CommandCalBufferLock(6)

            'Store Customer Info
            CustomInfo_.StoreCustomerInfo_ISP_bySPI()

            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            Result_Signature = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            CommandCalBufferLock(3)


            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Result_Signature = Result_Signature Or hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result_Signature Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(Status, MSG_ISPBoard, True)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        System.Threading.Thread.Sleep(10)
        CloseDevice()

        'SL Step2.3 Checking. . .	-	-	-
        '------------------------------------------
        'E19000	400	98000200 10 05 12 05 32 FF FF 31 FF FF 00 00	58003100AA....AA
        '------------------------------------------
        Dim X_Time_ISP_Verf() As Byte

        Dim X_Byte_ISP_Verf As Long
        ' Read-back of &H400 bytes, with the same flag byte at index &H400.
        X_Time_ISP_Verf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
        X_Byte_ISP_Verf = &H400
        If X_Time_ISP_Verf(X_Byte_ISP_Verf) Then
            AutoResult = 1
            Exit Sub
        End If
        Dim CompareResult As Integer
        ' Bytes 8 to 13 must equal Model_Txt, Version_Txt and CheckSum_Txt, each stored as low
        ' byte then high byte. With Model_Txt "0012", byte 8 must equal Hex2Bin("12") and byte 9
        ' Hex2Bin("00"). These texts come from UPdateCustomerInfo_DC6688FL96X during the reload.
        If X_Time_ISP_Verf(8) = Hex2Bin(Right(Model_Txt, 2)) And _
            X_Time_ISP_Verf(9) = Hex2Bin(Left(Model_Txt, 2)) And _
            X_Time_ISP_Verf(10) = Hex2Bin(Right(Version_Txt, 2)) And _
            X_Time_ISP_Verf(11) = Hex2Bin(Left(Version_Txt, 2)) And _
            X_Time_ISP_Verf(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And _
            X_Time_ISP_Verf(13) = Hex2Bin(Left(CheckSum_Txt, 2)) Then
            CompareResult = 0
        Else
            CompareResult = 1
        End If
        If CompareResult = 0 Then
            msgResult = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Blue)
        Else
            msgResult = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, msgResult, Color.Red)
            AutoResult = 1
        End If

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub
    ''' <summary>
    ''' Builds the same settings image as Run2 without any device and offers it as a .bin file.
    ''' After P1 succeeds, LoadProgQty2 overwrites the quantity block and the result is saved as
    ''' write2.tmp. If P1 fails, the sub ends before any dialog.
    ''' </summary>
    Sub OutFile_DC6688FL96X( _
                         ByVal VOLT_TB As System.Windows.Forms.TextBox, _
                         ByVal PLK_CKB As System.Windows.Forms.CheckBox, _
                         ByVal DEV_CBB As System.Windows.Forms.ComboBox, _
                         ByVal QTY_TB As System.Windows.Forms.TextBox, _
                         ByVal MSK_TB As System.Windows.Forms.TextBox, _
                         ByVal ID_CKB As System.Windows.Forms.CheckBox, _
                         ByVal QTY_CKB As System.Windows.Forms.CheckBox, _
                         ByVal BUZ_CKB As System.Windows.Forms.CheckBox, _
                         ByVal Save_DB As System.Windows.Forms.SaveFileDialog)
        Dim temSel As Long = 0

        ReloadFile2_DC6688FL96X()
        '----------------------- Loading Buffer_Whole -------------------- by object ------------------------
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
        '----------------------- ISP Buffer ------------------------
        If Run2_DC6688FL96X_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = False Then Exit Sub
        'for out file special black space
        LoadProgQty2()
        ' Because LoadProgQty2 ran just above, the saved file carries 128 at byte 97 and 0xFF in
        ' the quantity and checksum bytes, whatever the account or QTY box.
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)


        ' Errors before this line are not handled here. After it, any error, including a failed
        ' rename or copy, is reported and the temporary files are removed.
        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        ' The dialog does not ask for confirmation when an existing file name is chosen.
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"

        ' A cancelled dialog clears FileName, which sends control to the delete branch.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            Dim dirpath As String = My.Application.Info.DirectoryPath
            ' write2.tmp is renamed in the application folder to the chosen file name.
            ' FileCopy_Renamed then copies it to GetFilepath of the chosen path, and the local
            ' copy is deleted.
            Rename(dirpath + "\write2.tmp", dirpath + "\" + System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(dirpath + "\" + System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(dirpath + "\" + System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
        End If
        Exit Sub

L0:
        ' Reports the error text and removes write2.tmp.
        DisplayErrMessage(ShowMsgMode, "Output File Fail! " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
        DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
    End Sub

    ''' <summary>
    ''' Recomputes Model_Txt, Version_Txt and CheckSum_Txt, each as four hex digits, for the
    ''' customer-info check in Run3. CheckSum_Txt is CheckSum(1), plus CheckSum(3) below the size
    ''' limit, plus &amp;H1FE00 for the 96 and 64 parts except at their largest sizes (95.5 and 64);
    ''' only the low 16 bits are kept. For example, CheckSum(1)=&amp;H1000 and CheckSum(3)=&amp;H200
    ''' at a size below 95 give &amp;H31000, which is kept as "1000". A size matching no branch
    ''' leaves CheckSum_Txt unchanged.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6688FL96X()

        ' Adding &H10000 before Hex zero-pads to four digits: CustModel &H12 gives "10012", which
        ' is kept as "0012".
        Model_Txt = Right(Hex(CustModel + &H10000), 4)
        Version_Txt = Right(Hex(CustVersion + &H10000), 4)
        '-------------------------------------------------------------------------------------------------------
        'Boot Section= 2 byte      (2 à 6)      
        'Bootloader, Security lock (7 à 11)
        'Prog. Section = 2 byte    (12 à 16)


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Check with Prod. for DC6688FL96A3FL96X, found CheckSum=4C00+FFF2

        'CheckSum [0]-Boot(for 16FLH)
        '          [1]-Custom(for 16FLH)
        '          [2]-Program
        '          [3]-Data
        '          [4]-Signature

        '		%		Start		End		Fixed Value   #0         #1			#2 		#3
        'RomProgSize	Sumcheck (1)	80C0		7FBF		FFF2          FFFF       3118        -                                          
        'RomProgSize	Sumcheck (2)    0		    7FBF		      	          3118 		-                                          
        'RomProgSize	Sumcheck (3)	0		    7FFF			     	                     -                                          
        'DataSize    	Sumcheck (4) 	8000		9FFF                           2CE5        2CE5


        '----------------
        Select Case SelectWhichPartNo2
            Case "DC6688FL96E/ET"
                If Single.Parse(SelectFlashSize) < 95 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL64E/ET/EE/EET"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 64 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL48E/ET"
                If Single.Parse(SelectFlashSize) < 48 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H10000), 4)
                Else
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Writes the LCD text at bytes 48 to 79. The block is first filled with spaces, then gets the
    ''' part name at 48, the project ID via PutProjectID_to_LCD, the model at 64 to 67, ':' at 68,
    ''' the version at 69 to 72, ':' at 73 and the checksum text at 74 to 77. The checksum branches
    ''' repeat those in UPdateCustomerInfo_DC6688FL96X, so the same CheckSum values give the same
    ''' text; change the two together.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim i As Integer
        Dim TXT_SELECT_58 As String

        TXT_SELECT_58 = SelectWhichPartNo2

        '----------------------------makes the space----------------------------
        For i = 48 To 79
            BufferWholeBodyTx(i) = 32
        Next
        Select Case TXT_SELECT_58
            Case "DC6688FL96E/ET"
                StringToCharArray("DC6688FL96E", 48)
            Case "DC6688FL64E/ET/EE/EET"
                StringToCharArray("DC6688FL64E", 48)
            Case "DC6688FL48E/ET"
                StringToCharArray("DC6688FL48E", 48)
        End Select
        PutProjectID_to_LCD()
        StringToCharArray(Right(Hex(CustModel + &H10000), 4), 64)
        BufferWholeBodyTx(68) = &H3A
        StringToCharArray(Right(Hex(CustVersion + &H10000), 4), 69)
        BufferWholeBodyTx(73) = &H3A
        '-------------------------------------------------------------------------------------------------------
        '----------------
        Select Case TXT_SELECT_58
            Case "DC6688FL96E/ET"
                If Single.Parse(SelectFlashSize) < 95 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4), 74)
                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4), 74)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H10000), 4), 74)
                End If
            Case "DC6688FL64E/ET/EE/EET"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4), 74)
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4), 74)
                ElseIf Single.Parse(SelectFlashSize) = 64 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H10000), 4), 74)
                End If
            Case "DC6688FL48E/ET"
                If Single.Parse(SelectFlashSize) < 48 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + CheckSum(3) + &H10000), 4), 74)
                Else
                    StringToCharArray(Right(Hex(CheckSum(1) + &H10000), 4), 74)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' When checked, byte 99 becomes 0 and bytes 100 to 103 take the hex pairs of StrA at Left 2,
    ''' Mid 3, Mid 5 and Right 2, so "12345678" gives 12, 34, 56 and 78, and an eight-character StrA
    ''' keeps the pairs separate. When unchecked, all five bytes become 255.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox)
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(99) = 255 * 0
            BufferWholeBodyTx(100) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(103) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(99) = 255
            BufferWholeBodyTx(100) = 255
            BufferWholeBodyTx(101) = 255
            BufferWholeBodyTx(102) = 255
            BufferWholeBodyTx(103) = 255
        End If
    End Sub
    ''' <summary>
    ''' When checked, byte 97 becomes 0 and StrA, read as a decimal number, is split into four
    ''' two-digit groups at bytes 132 to 135. Adding 100000000 pads it to nine digits, and Mid at
    ''' positions 2, 4, 6 and 8 skips the leading 1. For example, "1234" becomes "100001234", giving
    ''' "00", "00", "12" and "34", each passed to Hex2Bin.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox)
        Dim i As Long
        Dim CheckSum4 As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = 255 * 0
            BufferWholeBodyTx(132) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))
            BufferWholeBodyTx(133) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))
            BufferWholeBodyTx(134) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))
            BufferWholeBodyTx(135) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))

            '@@ checksum
            For i = 128 To 253
                ' CheckSum4 starts at 0, and the bytes 128 to 253 are added to it. The result plus
                ' 10 keeps its low 16 bits, high byte at 254 and low byte at 255. For example, a
                ' sum of &H1F3 plus 10 gives "01FD", so the bytes are 01 and FD.
                CheckSum4 = CheckSum4 + BufferWholeBodyTx(i)
            Next i
            CheckSum4 = CheckSum4 + 10

            'for Buffer_Whole CheckSum its 2 byte
            Dim CheckSumStr As String
            CheckSumStr = Right(Hex(CheckSum4 + &H10000), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(CheckSumStr, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(CheckSumStr, 2))

            ' The copy runs after the checksum, so the mirror at 256 to 383 includes bytes 254 and
            ' 255.
            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next i
        Else
            BufferWholeBodyTx(97) = 255
            BufferWholeBodyTx(132) = 255
            BufferWholeBodyTx(133) = 255
            BufferWholeBodyTx(134) = 255
            BufferWholeBodyTx(135) = 255

            BufferWholeBodyTx(254) = 255
            BufferWholeBodyTx(255) = 255

            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Fixed quantity block for OutFile: byte 97 is 128, the quantity and checksum bytes are 0xFF,
    ''' no sum is computed, and the same copy of 128 to 255 into 256 to 383 follows.
    ''' </summary>
    Private Sub LoadProgQty2()
        Dim i As Long
        BufferWholeBodyTx(97) = 128
        BufferWholeBodyTx(132) = 255
        BufferWholeBodyTx(133) = 255
        BufferWholeBodyTx(134) = 255
        BufferWholeBodyTx(135) = 255


        BufferWholeBodyTx(254) = 255
        BufferWholeBodyTx(255) = 255

        For i = 128 To 255
            BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
        Next i
    End Sub

    ''' <summary>
    ''' Computes (0.34 + 10.73 × 12 / frequency) × 10 and truncates it. At a frequency of 12 that is
    ''' 11.07 × 10, giving 110; at 6 it is 21.80 × 10, giving 218, so lower frequencies give longer
    ''' timeouts.
    ''' </summary>
    Private Function CalTimeout_DC6688FL96X(ByVal SelectWhichFrequency As Single) As Integer
        'Description   OSC    Internal  1M/2M/3M/4/5/6/7/8/9M
        '        External  1.8M-25.6M (resonator)
        '                  1.8M-25.6M (crystol)
        'Len=0.34+((10.73*(IRC(12M)+OSC(12M)))/FOSC(12M))
        'Len=0.34+((10.73*(IRC(12M)+OSC(7.14M)))/FOSC(7.14M))

        Dim TimeoutValue As Single
        TimeoutValue = 0.34 + ((10.73 * (12 / SelectWhichFrequency)))

        CalTimeout_DC6688FL96X = Int(TimeoutValue * 10)

    End Function

    ''' <summary>
    ''' Re-checks and reloads each selected file in order: program, then data, then custom, and an
    ''' empty file name skips that file. It returns at the first failure: 1 for the program check, 2
    ''' for the program load, 3 for the data check, 4 for the data load and 5 for the custom load,
    ''' and 0 when all selected files load. After each successful load,
    ''' UPdateCustomerInfo_DC6688FL96X refreshes the customer texts.
    ''' </summary>
    Public Function ReloadFile2_DC6688FL96X() As Integer

        'Program
        If SelectedFileNameProgram <> "" Then
            '-----------------------------------Programming--------------------------------------------------
            If (CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0) Then
                DisplayErrMessage(ShowMsgMode, "Program" + " File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            End If

            ' A nonzero return from the second load step returns 2 with no message here, unlike
            ' the check failure above.
            If LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                LoadFileProgramSubProcedure3(SelectedFileNameProgram)

            Else
                Return 2
            End If
            UPdateCustomerInfo_DC6688FL96X()
        End If
        'Data
        If SelectedFileNameData <> "" Then
            '-----------------------------------Programming--------------------------------------------------
            If (CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0) Then
                DisplayErrMessage(ShowMsgMode, "Data" + " File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            End If

            If LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                LoadFileDataSubProcedure3(SelectedFileNameData)
            Else
                Return 4
            End If
            UPdateCustomerInfo_DC6688FL96X()
        End If
        'Custom
        If SelectedFileNameCustom <> "" Then
            '-----------------------------------Programming--------------------------------------------------
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 6) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            End If
            UPdateCustomerInfo_DC6688FL96X()
        End If

        Return (0)
    End Function
End Module
