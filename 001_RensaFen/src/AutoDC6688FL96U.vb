''' <summary>
''' Runs a programming job for DC6688FL parts, choosing a path by the programmer-board name stored
''' in ProjectProfileTarget. RunT_DC6688FL96U reloads the program, data and custom files, then hands
''' off to an ICP flow (Run2), an EDP flow (Run4 or Run8) or a direct USB erase/write flow (Run3).
''' Run2 builds a controller header buffer in P1, saves it as write.tmp, downloads it to the board
''' in P2 and can program the IC in P3, retrying the whole chain up to three times. Steps report
''' through the shared AutoResult, which callers test after each call. Each step's messages go into
''' a RichTextBox at a caret position that every helper takes and returns. Temporary files
''' (write.tmp, read.tmp, command.tmp, command2.tmp) carry buffers between the builders and the
''' hardware calls, and the remaining helpers write fixed offsets of that header buffer.
''' </summary>
Module AutoDC6688FL96U
    ''' <summary>
    ''' Block length that P2 divides the write.tmp byte length by to get the count argument for
    ''' DC_Verify.
    ''' </summary>
    Private Const BufferUA_DataLen As Integer = UnitSize
    ' Clk_Div of every OpenDevice here; 11 is the divisor the SLP program-IC steps use.
    Private Const OW_SL_Version As UInt32 = 11
    ''' <summary>
    ''' Entry point for one automatic run. A file-reload failure returns the reload code (1 to 5) at
    ''' once. Otherwise the result is AutoResult after the branch chosen by eMSG_ISPBoard. A board
    ''' name matching none of the three branches does no work and returns 0.
    ''' </summary>
    Public Function RunT_DC6688FL96U(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                               ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        ' Cleared first so the value returned at the end reflects only this run's steps.
        AutoResult = 0
        Dim Temp As Integer
        '===========================================================================
        Temp = ReloadFile2_DC6688FL96U(ProjectProfileTarget) ' Reload File
        If Temp <> 0 Then Return Temp
        '===========================================================================
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then ' USB MODE
            ' GetUSBsubID fills AutoResult by reference. A nonzero value skips every branch below
            ' and becomes the return value.
            GetUSBsubID(AutoResult)
            If AutoResult = 0 Then
                ' A sub-ID equal to Chip_Board.BD_ID(6)(3) takes the same CFU_en choice as the EDP
                ' boards. Any other sub-ID programs the IC directly through Run3.
                If USBSubID_Txt = Chip_Board.BD_ID(6)(3) Then
                    ' With CFU_en set, UI_SettingsA loads the voltage and temperature-coefficient
                    ' fields before Run8 uses OnePageConfig_UI. Otherwise Run4 performs its own
                    ' UI_SettingsA call.
                    If CFU_en Then
                        UI_SettingsA(VOLT_TB, TMPCO_TB)
                        Run8(Auto_RTB, OnePageConfig_UI)
                    Else
                        Run4_DC6688FL96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB,
                                        ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                    End If
                Else
                    Run3_DC6688FL96U(Auto_RTB, PLK_CKB)
                End If
            End If
            '----------------------------------------------------------------------------------------------------------------------------------------
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then ' EDP MODE

            If CFU_en Then
                UI_SettingsA(VOLT_TB, TMPCO_TB)
                Run8(Auto_RTB, OnePageConfig_UI)
            Else
                Run4_DC6688FL96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB,
                            ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
            End If
            '----------------------------------------------------------------------------------------------------------------------------------------
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then ' ICP MODE
            Run2_DC6688FL96U(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB,
                            ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
            '----------------------------------------------------------------------------------------------------------------------------------------
        End If
        ' Run2, Run3, Run4 and Run8 leave their outcome only in AutoResult, so that value is what
        ' the caller sees.
        RunT_DC6688FL96U = AutoResult
    End Function
    ''' <summary>
    ''' ICP flow. In normal mode it makes up to three attempts. Each attempt reads the stored user
    ''' ID (P4), rebuilds and saves the header (P1), downloads it (P2) and, when ProgIC is set,
    ''' programs the IC (P3). With GenTmp set it only builds the buffer and writes write.tmp,
    ''' without touching the hardware.
    ''' </summary>
    Public Sub Run2_DC6688FL96U(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                               ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        '========================================================================================================
        '   Function Selection
        '========================================================================================================
        Dim Retry As Integer
        ' Shared caret position in RTB. It restarts at 0 and is passed through Display_Retry and
        ' each phase, which return the advanced position.
        AutolCurPos = 0
        ' Error pop-ups stay on for the GenTmp path. The retry path turns them off until its last
        ' attempt.
        Err_ShowEn = True  ' Enable Err Show
        If GenTmp = False Then  ' Check Enable Generate Temp or not
            '========================================================================================================
            '   First tries do not show error messages
            '========================================================================================================
            Err_ShowEn = False  ' Disable  
            '========================================================================================================
            '   Retry Loop
            '========================================================================================================
            Retry = 3
            ' Attempt trace: Retry=3 runs attempt 0 and drops to 2. Attempt 1 drops it to 1, which
            ' re-enables pop-ups. Attempt 2 drops it to 0 and ends the loop. A zero AutoResult
            ' ends the loop early.
            Do
                ' The attempt index passed in is 0, 1 or 2.
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - Retry) ' insert text to RTB
                ' P4 reads the board and sets ProgUserID, which P1 writes back at offset 31. A
                ' read failure leaves AutoResult nonzero and skips the rest of this attempt.
                AutolCurPos = Run2_DC6688FL96U_P4(AutolCurPos, RTB)
                If AutoResult = 0 Then
                    ' Refills the first 1024 header bytes with 255 before P1 writes its fields, so
                    ' bytes from an earlier attempt do not carry over.
                    ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
                    ' P1 returns False after setting AutoResult to 1 or 102, and that value makes
                    ' the loop try again.
                    If Run2_DC6688FL96U_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = True Then
                        ' P2 later reads this file by the bare name write.tmp, so both places must
                        ' resolve to the same directory.
                        SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
                        ' When OwTmpF fails, the whole sub ends here with no further attempt and
                        ' AutoResult left unchanged.
                        If OwTmpF() = False Then Exit Sub
                        '========================================================================================================
                        '   P2: Programming Image File
                        '========================================================================================================
                        AutolCurPos = Run2_DC6688FL96U_P2(AutolCurPos, RTB, ProjectProfileTarget)
                        ' Without ProgIC the attempt stops once the controller image has been
                        ' downloaded and verified.
                        If AutoResult = 0 And ProgIC = True Then
                            '========================================================================================================
                            '   P3: Programming IC
                            '========================================================================================================
                            AutolCurPos = Run2_DC6688FL96U_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If
                Retry = Retry - 1
                ' Pop-ups come back on only for the final attempt, so only its failures are shown
                ' to the user.
                If Retry = 1 Then Err_ShowEn = True
                ' Waits 3 seconds between attempts but not after the last one.
                If Retry <> 0 Then Threading.Thread.Sleep(3000)
            Loop While (Retry <> 0) And AutoResult <> 0
        Else
            '==========================================================================================
            '   Mode: Generate Temp for PCB Auto Set
            '==========================================================================================
            ' P1: Build Buffer
            ProgUserID = 255
            ' In GenTmp mode the user ID is forced to 255 rather than read from the board, and the
            ' same 1024-byte clear is applied.
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
            ' On failure no write.tmp is saved, and AutoResult keeps the code P1 set.
            If Run2_DC6688FL96U_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
            End If
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Fills the controller header in Profile.eFile.eBufferWholeBodyTx at fixed offsets. These
    ''' cover the lock flag, quick start, device slots, clock and LCD text, voltage, frequency
    ''' divider, quantity and ID fields, user ID, buzzer, trim, program size, pins, signature and
    ''' project ID. It returns True on success. An invalid voltage sets AutoResult=1, and any
    ''' runtime error or trim-load failure sets AutoResult=102.
    ''' </summary>
    Private Function Run2_DC6688FL96U_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                               ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal TMPCO_TB As TextBox,
                               ByRef Profile As ProjectProfile) As Boolean
        ' Any runtime error in this method, such as a bad text conversion, lands at L3.
        On Error GoTo L3
        Dim SelectWhichFamily As String = Profile.eSelectWhichFamily
        Dim SelectWhichDevice As String = Profile.eSelectWhichDevice
        Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
        Dim SelectWhichFrequency As Single = Profile.eSelectWhichFrequency

        Dim i, k As Long
        ' CheckVoltageTextBox also stores the checked value into Profile.eVoltage, which
        ' LoadProgramVoltage uses below.
        If CheckVoltageTextBox(VOLT_TB, Profile.eVoltage) = 1 Then Run2_DC6688FL96U_P1 = False : AutoResult = 1 : Exit Function
        '  Build Controller Buffer
        Profile.eFile.eBufferWholeBodyTx(40) = &H33
        If PLK_CKB.CheckState = CheckState.Checked Then Profile.eFile.eBufferWholeBodyTx(40) = &H0
        Profile.eFile.eBufferWholeBodyTx(8) = &H22  ' 'Quick Start

        ' The selected combo-box item is converted to the number of devices to enable.
        k = DEV_CBB.SelectedItem                    ' 'Load Device Numers
        ' Ten device slots sit at offsets 16..25: the first k get 0x00 and the rest 0xFF. For
        ' example, k=3 gives 16..18 = 0x00 and 19..25 = 0xFF.
        For i = 0 To k - 1
            Profile.eFile.eBufferWholeBodyTx(16 + i) = &H0
        Next i
        For i = k To 9
            Profile.eFile.eBufferWholeBodyTx(16 + i) = &HFF
        Next i
        ' Clock selection, customer info and the LCD text (offsets 48..79) are written next,
        ' before the voltage and divider bytes.
        LoadClockSelectionToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx)
        CustomInfo_.StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)

        Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)
        ' i receives the oscillator divider for the chosen frequency, family, device and part
        ' number.
        i = OscDiv.osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        '------------------------------------------------------------------------------
        Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(i) + 65536), 2, 2))
        Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Microsoft.VisualBasic.Right(Hex(Int(i) + 65536), 2))
        ' The quantity and check-ID fields are filled only for the develop and fieldtest accounts.
        ' For other accounts those bytes keep whatever earlier steps left.
        If frm_login.Account = "develop" Or frm_login.Account = "fieldtest" Then LoadProgQty(QTY_TB.Text, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        If frm_login.Account = "develop" Or frm_login.Account = "fieldtest" Then LoadCheckID(MSK_TB.Text, ID_CKB, Profile.eFile.eBufferWholeBodyTx)
        ' ProgUserID comes from P4's board read, or is 255 in GenTmp mode.
        Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID
        ' Build Buzzer On/Off Selection
        If BUZ_CKB.Checked = True Then
            ' Buzzer byte at offset 85: 0xFF when enabled, 0x55 when disabled.
            Profile.eFile.eBufferWholeBodyTx(85) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(85) = &H55
        End If
        '===========================================================================
        Profile.eFile.eBufferWholeBodyTx(6) = 4
        Profile.eFile.eBufferWholeBodyTx(7) = 27
        If Trim_Method = True Then
            Profile.eFile.eBufferWholeBodyTx(6) = &HFF
            Profile.eFile.eBufferWholeBodyTx(7) = &HFF
        Else
            ' On-site trim path: byte 30 is set to 85, then the trim program image is loaded into
            ' the buffer at offset 8192.
            Profile.eFile.eBufferWholeBodyTx(30) = 85 'Trim Reserved
            '========================================================================================================
            '   Program Trim Code
            '========================================================================================================
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_R2_32.hex", Profile, 8192, "") <> 0 Then GoTo L3
            ' An empty temperature-coefficient box keeps the default 4 at offset 6. Otherwise its
            ' hex text replaces it.
            If TMPCO_TB.Text <> Nothing Then Profile.eFile.eBufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
            ' Offset 8576 is 384 bytes into the trim program that starts at 8192, and it receives
            ' the same coefficient. Run4_P1 keeps the same 384-byte distance (12800 to 13184).
            Profile.eFile.eBufferWholeBodyTx(8576) = Profile.eFile.eBufferWholeBodyTx(6)
        End If

        ' Program size by part: 97280 bytes (95 × 1024) for the FL96 parts and 65536 for FL64.
        ' Other part names, FL48 included, skip this call.
        Select Case SelectWhichPartNo2
            Case "DC6688FL96TH4", "DC6688FL96TT/TH"
                Data_Program_Size(0, 97280, Profile.eFile.eBufferWholeBodyTx, 0)
            Case "DC6688FL64TT/TH"
                Data_Program_Size(0, 65536, Profile.eFile.eBufferWholeBodyTx, 0)
        End Select

        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)  'Quick Start
        ' Fixed header values: 0xD5 at offset 84 and 20 at offset 86. Run4_P1 writes the same two
        ' values 14848 bytes further on.
        Profile.eFile.eBufferWholeBodyTx(84) = &HD5

        Profile.eFile.eBufferWholeBodyTx(86) = 20
        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0) ' 62 bytes
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)
        Run2_DC6688FL96U_P1 = True
        Exit Function
        '-----------------------------------------------------------
L3:     AutoResult = 102
        Run2_DC6688FL96U_P1 = False
    End Function
    ''' <summary>
    ''' Downloads the saved header image (write.tmp) to the board and verifies it. The sequence is:
    ''' DN_mcs_A, write the command files, open the device, transfer with item 7, wait and reset,
    ''' close, read read.tmp back, check the status byte, then compare. AutoResult becomes 3 when
    ''' the device won't open, 2 when the transfer fails, 1 for a bad status or mismatch, and 103 on
    ''' a runtime error.
    ''' </summary>
    Private Function Run2_DC6688FL96U_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
        On Error GoTo L0

        Dim myByte() As Byte, checksum As Integer
        Dim tempStr As String
        Dim lTargetFileSize As Long, lread As Long
        ' DN_mcs_A takes the setting-file paths and reports through AutoResult. The B_Description
        ' and B_Serial it receives are the ones OpenDevice uses below.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)

        If AutoResult <> 0 Then Exit Function

        Dim ErrThis As Integer
        Dim DllResult As Integer

        ' Progress text shown before the transfer, which takes about 25 seconds.
        tempStr = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        RTB.Refresh() ' bring up to date before executing anything

        ' Read and write commands are both built into the same eBufferLock, so each must be saved
        ' straight after it is built. Otherwise command.tmp would receive the read command.
        CommandCalBufferB_w(1, Profile)
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        ' The length of write.tmp sets both the read-back length and the verify range.
        lTargetFileSize = FileLen("write.tmp")
        DllResult = OpenDevice(B_Description, B_Serial, OW_SL_Version)


        If DllResult = 0 Then

            ' Item 7 transfers write.tmp and fills read.tmp. The timeout and size arguments are 0
            ' here.
            ErrThis = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0) '  myTimeout BufferDataSize

            ' A transfer error closes the device and stops with AutoResult=2.
            If ErrThis <> 0 Then
                CloseDevice()
                tempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'go to errorcode terminal 
                Exit Function
            End If
        Else
            ' An open failure always shows its pop-up (the third argument is True). No close is
            ' needed because the device never opened.
            ShowErrA(DllResult, Profile.eMSG_ISPBoard, True)
            tempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'go to errorcode terminal 
            Exit Function
        End If

        ' Waits 1.3 s, resets with ResetXilinx(20, 1300), and only then closes, before the
        ' read-back file is used.
        Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()
        ' -----------------------------------------------
        myByte = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, lTargetFileSize, "read.tmp", B_Description)
        lread = lTargetFileSize
        If myByte(lread) <> 0 Then
            ' A nonzero status fails the step without writing any text to RTB.
            AutoResult = 1
            Exit Function
        End If
        ' Compares write.tmp with read.tmp over bytes 0 to size−1.
        ErrThis = DC_Verify(lTargetFileSize / BufferUA_DataLen, "write.tmp", "read.tmp", 0, lTargetFileSize - 1, 1)

        tempStr = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        If ErrThis = 0 Then
            tempStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
        Else
            tempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
        End If
        If ErrThis <> 0 Then AutoResult = 1 'go to errorcode terminal

        ' A log entry is added only when the download and verify both succeed.
        If AutoResult = 0 Then
            Add_LogFile()
        End If
        RTB.Refresh() ' bring up to date before executing anything
        Application.DoEvents()
        Run2_DC6688FL96U_P2 = lCurPos
        Exit Function
L0:
        AutoResult = 103
    End Function
    ''' <summary>
    ''' Sends programming command item to the board, trying up to three times (cnt 3, 2, 1), with
    ''' start, stop and failure lines logged to debug.txt. Machine_status.txt is rewritten with
    ''' "Start" and then "Complete" on success. File names carry B_Description as a prefix, unlike
    ''' P2. Failure on the last try sets AutoResult to 2 for a command failure or 3 for an open
    ''' failure. A runtime error goes to L0.
    ''' </summary>
    Public Function Run2_DC6688FL96U_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim DllResult As Integer
        Dim tempStr As String
        Dim ProgQua, UsbPort As Integer, cnt, TmpCnt As Integer
        Dim Timeout As Integer
        ' Counts how many times the L0 handler may jump back to L1 and rebuild the command files.
        ' Starting at 2 allows one such jump.
        Dim CNTMACRO As Integer = 2

        On Error GoTo L0

        tempStr = vbCrLf + vbCrLf + "2) Programming IC" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

' Re-entry point for the handler. The command files are rebuilt from ProjectProfileTarget for this
' item every time.
L1:
        CommandCalBufferB_w(item, ProjectProfileTarget)
        SaveFile("command.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferLock)
        CommandCalBufferB_r(item, ProjectProfileTarget)
        SaveFile("command2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferLock)

        ' Fixed timeout passed to hardware_settings_usb_02 here. CopyA computes its timeout from
        ' the frequency instead.
        Timeout = 116
        SaveTextB("Machine_status.txt", "Start" & vbCrLf, False)

        ' TmpCnt chooses the last argument of the next command call: 0 normally, 1 after the
        ' previous try returned 772.
        TmpCnt = 0
        For cnt = 3 To 1 Step -1
            SaveTextB("debug.txt", "Open:" & CStr(cnt) & "DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
            ' OpenDevice5 returns 0 when the device is open. Any other value goes to the
            ' open-failure branch.
            UsbPort = OpenDevice5(B_Description, B_Serial, OW_SL_Version)
            If UsbPort = 0 Then
                SaveTextB("debug.txt", "Auto Start: DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)

                If TmpCnt = 0 Then
                    DllResult = hardware_settings_usb_02(item, "", Timeout, 0, B_Description + "write.tmp", B_Description + "read.tmp", 0) '  myTimeout BufferDataSize
                Else
                    DllResult = hardware_settings_usb_02(item, "", Timeout, 0, B_Description + "write.tmp", B_Description + "read.tmp", 1) '  myTimeout BufferDataSize
                End If
                SaveTextB("debug.txt", "Auto Stop: DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)


                ' Success closes with CloseDevice3, records "Complete" and leaves the loop without
                ' the 1-second pause.
                If DllResult = 0 Then
                    CloseDevice3()
                    SaveTextB("Machine_status.txt", "Complete" & vbCrLf, False)
                    tempStr = "Done !!" + vbCrLf + vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
                    tempStr = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
                    RTB.Refresh() ' bring up to date before executing anything
                    Exit For
                Else
                    ' Only result 772 switches the next try to final argument 1. Any other failure
                    ' switches it back to 0.
                    If DllResult = 772 Then
                        TmpCnt = 1
                    Else
                        TmpCnt = 0
                    End If

                    ' Each failed command closes and resets the device. Only the last try also
                    ' reloads the driver and sets AutoResult=2.
                    CloseDevice3()
                    ResetXilinx(20, 1300)
                    SaveTextB("debug.txt", "CMD_01 Fail: " & CStr(DllResult) & vbCrLf, File_M_Append)
                    If cnt = 1 Then
                        Reload_Driver(4573, 769)
                        tempStr = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                        RTB.Refresh()
                        AutoResult = 2
                        Exit Function 'go to errorcode terminal 
                    End If
                End If
            Else
                ' An open failure closes and reloads the driver every time, then waits 300 ms.
                ' Only the last try shows the error, gated by Err_ShowEn, and sets AutoResult=3.
                CloseDevice3()
                Reload_Driver(4573, 769)
                SaveTextB("debug.txt", "CloseDevice3:" & CStr(cnt) & "DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)

                SaveTextB("debug.txt", "CMD_02 Fail: " & CStr(UsbPort) & vbCrLf, File_M_Append)
                Threading.Thread.Sleep(300)
                If cnt = 1 Then
                    ' Err_ShowEn comes from Run2, so pop-ups appear only during Run2's final outer
                    ' attempt.
                    ShowErrA(UsbPort, ProjectProfileTarget.eMSG_ISPBoard, Err_ShowEn)
                    tempStr = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function 'go to errorcode terminal 
                End If
            End If
            '--------------------------------------------------------
            Threading.Thread.Sleep(1000)
        Next cnt
        RTB.SelectionStart = lCurPos
        RTB.Refresh() ' bring up to date before executing anything
        Application.DoEvents()

        ' Returned only on the path that leaves the loop. Failure exits set AutoResult and return
        ' without assigning this value.
        Run2_DC6688FL96U_P3 = lCurPos
        Exit Function
        '------------------------------------------------------------------
L0:
        ' Error handler: closes the device, reloads the driver, logs the error, waits 500 ms and
        ' decrements CNTMACRO. From 2 it drops to 1, which is above 0, so control goes back to L1.
        ' AutoResult=103 is set once the counter reaches 0.
        CloseDevice3()
        Reload_Driver(4573, 769)

        SaveTextB("debug.txt", "Unexpected Error: DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
        Threading.Thread.Sleep(500)
        CNTMACRO = CNTMACRO - 1
        If CNTMACRO > 0 Then GoTo L1

        AutoResult = 103
    End Function
    ''' <summary>
    ''' Same three-try sequence as Run2_DC6688FL96U_P3. The difference is that the command files
    ''' come from CommandCalBufferLock_w/_r into BufferLock rather than the target profile's
    ''' eBufferLock. The last open failure also reports against MSG_ISPBoard rather than the
    ''' profile's board name.
    ''' </summary>
    Public Function Run2_DC6688FL96U_P3_CopyB(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim DllResult As Integer
        Dim tempStr As String
        Dim ProgQua, UsbPort As Integer, cnt, TmpCnt As Integer
        Dim Timeout As Integer
        Dim CNTMACRO As Integer = 2

        On Error GoTo L0

        tempStr = vbCrLf + vbCrLf + "2) Programming IC" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

' Handler re-entry point. The command files are rebuilt from BufferLock on each pass.
L1:
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Timeout = 116
        SaveTextB("Machine_status.txt", "Start" & vbCrLf, False)

        TmpCnt = 0
        For cnt = 3 To 1 Step -1
            SaveTextB("debug.txt", "Open:" & CStr(cnt) & "DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
            ' Open, command and close calls are the same as in P3, so the 772 handling and driver
            ' reloads behave identically.
            UsbPort = OpenDevice5(B_Description, B_Serial, OW_SL_Version)
            If UsbPort = 0 Then
                SaveTextB("debug.txt", "Auto Start: DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)

                If TmpCnt = 0 Then
                    DllResult = hardware_settings_usb_02(item, "", Timeout, 0, B_Description + "write.tmp", B_Description + "read.tmp", 0) '  myTimeout BufferDataSize
                Else
                    DllResult = hardware_settings_usb_02(item, "", Timeout, 0, B_Description + "write.tmp", B_Description + "read.tmp", 1) '  myTimeout BufferDataSize
                End If
                SaveTextB("debug.txt", "Auto Stop: DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)


                If DllResult = 0 Then
                    CloseDevice3()
                    SaveTextB("Machine_status.txt", "Complete" & vbCrLf, False)
                    tempStr = "Done !!" + vbCrLf + vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
                    tempStr = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
                    RTB.Refresh() ' bring up to date before executing anything
                    Exit For
                Else
                    If DllResult = 772 Then
                        TmpCnt = 1
                    Else
                        TmpCnt = 0
                    End If

                    CloseDevice3()
                    ResetXilinx(20, 1300)
                    SaveTextB("debug.txt", "CMD_01 Fail: " & CStr(DllResult) & vbCrLf, File_M_Append)
                    If cnt = 1 Then
                        Reload_Driver(4573, 769)
                        tempStr = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                        RTB.Refresh()
                        AutoResult = 2
                        Exit Function 'go to errorcode terminal 
                    End If
                End If
            Else
                CloseDevice3()
                Reload_Driver(4573, 769)
                SaveTextB("debug.txt", "CloseDevice3:" & CStr(cnt) & "DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)

                SaveTextB("debug.txt", "CMD_02 Fail: " & CStr(UsbPort) & vbCrLf, File_M_Append)
                Threading.Thread.Sleep(300)
                If cnt = 1 Then
                    ' Uses the MSG_ISPBoard board name, not ProjectProfileTarget.eMSG_ISPBoard.
                    ShowErrA(UsbPort, MSG_ISPBoard, Err_ShowEn)
                    tempStr = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function 'go to errorcode terminal 
                End If
            End If
            '--------------------------------------------------------
            Threading.Thread.Sleep(1000)
        Next cnt
        RTB.SelectionStart = lCurPos
        RTB.Refresh() ' bring up to date before executing anything
        Application.DoEvents()

        Run2_DC6688FL96U_P3_CopyB = lCurPos
        Exit Function
        '------------------------------------------------------------------
L0:
        ' Same single retry through CNTMACRO as in P3, ending with AutoResult=103.
        CloseDevice3()
        Reload_Driver(4573, 769)

        SaveTextB("debug.txt", "Unexpected Error: DATE=" + Chr(34) & System.DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
        Threading.Thread.Sleep(500)
        CNTMACRO = CNTMACRO - 1
        If CNTMACRO > 0 Then GoTo L1

        AutoResult = 103
    End Function
    ''' <summary>
    ''' Single-attempt version: it opens with OpenDevice and closes with CloseDevice, with no driver
    ''' reload or retry. The timeout comes from CalTimeout_DC6688FL96U. AutoResult is 3 when the
    ''' open fails, 2 when the command fails and 103 on a runtime error.
    ''' </summary>
    Public Function Run2_DC6688FL96U_P3_CopyA(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long

        On Error GoTo L0

        Dim tempStr As String
        Dim DllResult As Integer
        tempStr = vbCrLf + vbCrLf + "2) Programming IC" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        RTB.ScrollToCaret() : Application.DoEvents()

        ' Builds both command files from BufferLock, saving each straight after it is built
        ' because they share that buffer.
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        Dim Timeout As Integer
        ' Uses the SelectWhichFrequency value visible to the module. At 12 this gives 145, as
        ' traced at CalTimeout_DC6688FL96U.
        Timeout = CalTimeout_DC6688FL96U(SelectWhichFrequency)


        Dim UsbPort As Integer
        UsbPort = OpenDevice(B_Description, B_Serial, OW_SL_Version)
        If UsbPort = 0 Then
            DllResult = hardware_settings_usb_02(item, "", Timeout, 0, B_Description + "write.tmp", B_Description + "read.tmp", 0) '  myTimeout BufferDataSize
            ' On a command failure it resets before closing, unlike P2, which closes on its
            ' transfer error without a reset.
            If DllResult <> 0 Then
                ResetXilinx(20, 1300)
                CloseDevice()
                tempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function 'go to errorcode terminal 
            End If
            tempStr = "Done !!" + vbCrLf + vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
            tempStr = "Result checks LED on board."
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
            RTB.Refresh() ' bring up to date before executing anything
        Else
            ' The open-failure pop-up is always shown here, whatever Err_ShowEn is set to.
            ShowErrA(UsbPort, MSG_ISPBoard, True)
            tempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function 'go to errorcode terminal 
        End If
        CloseDevice()

        RTB.SelectionStart = lCurPos
        RTB.Refresh() ' bring up to date before executing anything
        Application.DoEvents()

        Run2_DC6688FL96U_P3_CopyA = lCurPos
        Exit Function
        '------------------------------------------------------------------
L0:
        AutoResult = 103
    End Function
    ''' <summary>
    ''' Reads 128 bytes from the board with Read_AT29LV_Anybyte and, on success, takes ProgUserID
    ''' from byte 31. That is the offset where P1 stores ProgUserID, so the value read back is
    ''' written into the next image. The caret position is returned unchanged in meaning for Run2 to
    ''' continue.
    ''' </summary>
    Private Function Run2_DC6688FL96U_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim BufferA(1) As Byte
        Read_AT29LV_Anybyte(lCurPos, RTB, BufferA, 128, ProjectProfileTarget)

        If AutoResult = 0 Then
            ' On a read failure ProgUserID keeps its previous value and Run2 skips building the
            ' buffer.
            ProgUserID = BufferA(31)
        End If
        Run2_DC6688FL96U_P4 = lCurPos
    End Function
    ''' <summary>
    ''' Direct USB flow. First it reads the trim, either from the adapter EEPROM when TrimEMT is set
    ''' or from the IC's product info. Then it erases and writes, reads back and verifies program
    ''' and data regions, and optionally locks the IC and checks the lock byte. Finally it writes
    ''' customer info and checks that bytes 8..15 of the product info match the model, version,
    ''' checksum and trim texts. Each step first selects its command with Hw_SettingsB, so the order
    ''' of those calls matters.
    ''' </summary>
    Public Sub Run3_DC6688FL96U(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)
        '========================================================================================================
        '   Read Product Profile and Program
        '========================================================================================================
        Dim tempStr As String
        Dim result1, result2, result3 As Integer
        Dim DllResult As Integer
        Dim BufferA(1) As Byte
        Dim lTargetFileSize As Long, lread As Long
        ' Space-filled 128-character buffer that OpenDevice_EDP2 fills with the EEPROM trim text.
        Dim trim_str As String = New String(" ", 128)
        Dim Trim_value1 As String = ""
        tempStr = "" : RTB.Text = tempStr : Dim lCurPos As Long = 0
        '============================================================================
        Dim Loc_Lock As Byte = &HFF
        '============================================================================
        tempStr = "Read Product Info. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()

        If TrimEMT = True Then
            '=========================================================================================================================
            ' Trim Digital Trim
            '=========================================================================================================================
            DllResult = OpenDevice_EDP2(B_Description, B_Serial, 94, trim_str)

            ' Parses the EEPROM text into Trim_value1 and sets AutoResult. The quotes are stripped
            ' before the value is stored as the trim text.
            Read_FTDI_EEPROM_TRIM(DllResult, trim_str, Trim_value1, lCurPos, RTB, AutoResult, True, ProjectProfileTarget)
            ProjectProfileTarget.eMVC.eTrim_Txt = Trim_value1.Trim(Chr(34)) ' Digital Trim value

            If AutoResult <> 0 Then Exit Sub
            '-----------------------------------------------------------------
            CloseDevice()
            Threading.Thread.Sleep(10)
        Else
            '=========================================================================================================================
            '   LoadFile Hw_SettingsB
            '=========================================================================================================================
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ' Read Product information
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
            lTargetFileSize = FileLen("read.tmp")
            BufferA = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lTargetFileSize, "read.tmp", "")
            lread = lTargetFileSize
            ' The byte just past the read data is a status byte that must be 0, as in P2.
            If BufferA(lread) <> 0 Then
                tempStr = "Failed !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                AutoResult = 1
                Exit Sub
            End If
            '-----------------------------------------------------------------
            tempStr = "Done !!" & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
            '=========================================================================================================================

            If TrimOE_Enable = False Then
                ' Unless TrimOE_Enable is set, the trim comes from bytes 15 and 14 and is stored
                ' as four hex digits. For example, FacTrim=0x1A3 gives Hex(0x101A3)="101A3", so
                ' the text is "01A3".
                FacTrim = GetTrimValue(BufferA(15), BufferA(14))
                ProjectProfileTarget.eMVC.eTrim_Txt = Microsoft.VisualBasic.Right((Hex(FacTrim + &H10000)), 4)
            End If
        End If
        '=========================================================================================================================
        tempStr = "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()
        ' Read here but overwritten before it is used. The verify ranges come from the profile
        ' sizes instead.
        lTargetFileSize = FileLen("write.tmp")
        '=========================================================================================================================
        '   Erase and Write Whole Flash Area of IC
        '=========================================================================================================================
        Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub
        '=========================================================================================================================
        '   Read Program Data Back
        '=========================================================================================================================
        Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, BufferA, Hw1)
        If AutoResult <> 0 Then Exit Sub
        CalculateCheckSumByDevice(2, BufferA, ProjectProfileTarget)

        ' result2 covers the program region, from 0 to CalBufferSize(progSize,2)−1. result1 covers
        ' the data region that follows, up to the last program and data buffer indexes. They are
        ' passed to the display routine as program and data status.
        result2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
        result1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
        DisplayResult_DC6688FL96U(RTB, lCurPos, result2, result1, ProjectProfileTarget)
        ' Verify Result Function
        If CKB.CheckState = CheckState.Checked Then
            tempStr = vbCrLf + vbCrLf + "Locking," + vbCrLf + "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()
            Loc_Lock = 0 ' Load Lock Value
            '	Lock Command Settings
            Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            WriteLock1(RTB, lCurPos, ProjectProfileTarget, 94, Hw1, Loc_Lock)
            If AutoResult <> 0 Then Exit Sub
            '-----------------------------------------------------------------
            ' Read Lock State
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
            If AutoResult <> 0 Then Exit Sub
            '==============================================================================================
            lTargetFileSize = FileLen("read.tmp") : BufferA = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lTargetFileSize, "read.tmp", "")
            lread = lTargetFileSize
            ' A bad status byte fails the step with no message shown.
            If BufferA(lread) <> 0 Then AutoResult = 1 : Exit Sub
            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            Loc_Lock = BufferA(4)
            ' The checkbox is always checked inside this branch, so a read-back lock byte of 0
            ' alone decides "Done".
            If CKB.CheckState = CheckState.Checked And Loc_Lock = 0 Then
                tempStr = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
            Else
                tempStr = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red) : AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos : RTB.Refresh()
        End If
        '=========================================================================================================
        '   Verifying Customer Information
        '=========================================================================================================
        tempStr = vbCrLf + vbCrLf + "Verifying Customer Info" + vbCrLf + ". . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()
        ' Command 6 writes customer info through WriteMVC2, then command 3 reads it back for the
        ' comparison below.
        Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        WriteMVC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)

        If AutoResult <> 0 Then Exit Sub
        '-----------------------------------------------------------------
        ' Read Customer's Info
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub
        '===============================================================================
        lTargetFileSize = FileLen("read.tmp") : BufferA = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lTargetFileSize, "read.tmp", "")
        lread = lTargetFileSize
        If BufferA(lread) <> 0 Then AutoResult = 1 : Exit Sub
        ' -----------------------------------------------------------------
        '   Verify Product Information
        ' -----------------------------------------------------------------
        If BufferA(8) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And BufferA(9) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And _
        BufferA(10) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And BufferA(11) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And _
        BufferA(12) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And BufferA(13) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And _
        BufferA(14) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) And BufferA(15) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) Then
            result3 = 0 ' OK Settings
        Else
            result3 = 1 ' Failed Settings
        End If
        ' Verify Result Function
        If result3 = 0 Then
            tempStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
        Else
            tempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos : RTB.Refresh()

    End Sub
    ''' <summary>
    ''' Writes the verify results and checksums to RTB. Program status is always shown. The
    ''' data-flash line appears only when the selected flash size is below 95 (FL96 parts), 63.5
    ''' (FL64) or 48 (FL48). Any failing status sets AutoResult=1. A passing status leaves
    ''' AutoResult as it was.
    ''' </summary>
    Public Sub DisplayResult_DC6688FL96U(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal ProgramStatus As Integer, ByVal DataStatus As Integer, ByRef Profile As ProjectProfile)
        Dim tempStr As String
        tempStr = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        If ProgramStatus = 0 Then
            tempStr = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
        Else
            tempStr = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red) : AutoResult = 1
        End If
        Select Case Profile.eSelectWhichPartNo2
            Case "DC6688FL96TH4", "DC6688FL96TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 95 Then
                    tempStr = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
                    If DataStatus = 0 Then
                        tempStr = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
                    Else
                        tempStr = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red) : AutoResult = 1
                    End If
                End If
            Case "DC6688FL64TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 63.5 Then
                    tempStr = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
                    If DataStatus = 0 Then
                        tempStr = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
                    Else
                        tempStr = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red) : AutoResult = 1
                    End If
                End If
            Case "DC6688FL48TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 48 Then
                    tempStr = vbCrLf + vbCrLf + "Verifying Data Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
                    If DataStatus = 0 Then
                        tempStr = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
                    Else
                        tempStr = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red) : AutoResult = 1
                    End If
                End If
        End Select
        '-----------------------------------------------------------------
        tempStr = vbCrLf + vbCrLf + "Check Sum for Program Flash Memory: 0x" + Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(2) + &H10000)), 4)
        ' The data checksum eCheckSum(4) is added only for flash sizes below each part's
        ' threshold.
        Select Case Profile.eSelectWhichPartNo2
            Case "DC6688FL96TH4", "DC6688FL96TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 95 Then tempStr = tempStr + vbCrLf + vbCrLf + "Check Sum for Data Flash Memory: 0x" + Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(4) + &H10000)), 4)
            Case "DC6688FL64TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 63 Then tempStr = tempStr + vbCrLf + vbCrLf + "Check Sum for Data Flash Memory: 0x" + Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(4) + &H10000)), 4)
            Case "DC6688FL48TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 48 Then tempStr = tempStr + vbCrLf + vbCrLf + "Check Sum for Data Flash Memory: 0x" + Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(4) + &H10000)), 4)
        End Select
        lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        RTB.SelectionStart = lCurPos : RTB.Refresh()
    End Sub
    ''' <summary>
    ''' EDP counterpart of P1. It writes the trim-related header bytes into the controller image at
    ''' offset 14848 plus the offset P1 uses: 14856=8 quick start, 14854/14855=6/7 trim, 14878=30,
    ''' 14932=84, 14934=86. 14848 is also the start of the 512-byte range that Run6 clears. Errors
    ''' set AutoResult to 1 for voltage or 27 for a runtime error or trim-load failure.
    ''' </summary>
    Public Function Run4_DC6688FL96U_P1(ByVal VOLT_TB As TextBox, ByVal TMPCO_TB As TextBox, ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
        On Error GoTo L1
        Dim SelectWhichFamily As String = ProfileTarget.eSelectWhichFamily
        Dim SelectWhichDevice As String = ProfileTarget.eSelectWhichDevice
        Dim SelectWhichPartNo2 As String = ProfileTarget.eSelectWhichPartNo2
        Dim SelectWhichFrequency As Single = ProfileTarget.eSelectWhichFrequency

        ' Stores the checked voltage into ProfileTarget, but the bytes below go into
        ' ProfileController's buffer.
        If CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage) = 1 Then Run4_DC6688FL96U_P1 = False : AutoResult = 1 : Exit Function
        '  Build Controller Buffer
        ProfileController.eFile.eBufferWholeBodyTx(14856) = &H22  ' 'Quick Start
        '===========================================================================
        ProfileController.eFile.eBufferWholeBodyTx(14854) = 4
        ProfileController.eFile.eBufferWholeBodyTx(14855) = 27
        ' Trim_Method=True puts 0xFF in both trim bytes, the same rule P1 applies at offsets 6 and
        ' 7.
        If Trim_Method = True Then
            ProfileController.eFile.eBufferWholeBodyTx(14854) = &HFF
            ProfileController.eFile.eBufferWholeBodyTx(14855) = &HFF
        Else
            ProfileController.eFile.eBufferWholeBodyTx(14878) = 85 'Trim Reserved
            '========================================================================================================
            '   Program Trim Code
            '========================================================================================================
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_R2_32.hex", ProfileController, 12800, "") <> 0 Then GoTo L1
            If TMPCO_TB.Text <> Nothing Then ProfileController.eFile.eBufferWholeBodyTx(14854) = Hex2Bin(TMPCO_TB.Text)
            ProfileController.eFile.eBufferWholeBodyTx(13184) = ProfileController.eFile.eBufferWholeBodyTx(14854)
        End If
        ProfileController.eFile.eBufferWholeBodyTx(14932) = &HD5
        ProfileController.eFile.eBufferWholeBodyTx(14934) = 20
        Run4_DC6688FL96U_P1 = True
        Exit Function
        '-----------------------------------------------------------
L1:     AutoResult = 27
        Run4_DC6688FL96U_P1 = False
    End Function
    ''' <summary>
    ''' Reads the controller status with command 27 and returns the data in BufferA. AutoResult is 3
    ''' when the device won't open, 2 when the command fails and 1 when the status byte after the
    ''' data is nonzero.
    ''' </summary>
    Public Sub GetControllerStatus(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef BufferA() As Byte)
        Dim ErrThis, DllResult As Integer
        Dim tempStr As String
        Dim lread As Long, lTargetFileSize As Long
        Dim BufferB(4) As Byte
        ' The read command is built first because its bytes 5..7 hold the expected reply length.
        CommandCalBufferB_r(27, ProjectProfileController)
        SaveFile("command2.tmp", ProgramDirectoryPath, ProjectProfileController.eFile.eBufferLock)
        ' Bytes 5, 6 and 7 are a big-endian 24-bit length, copied in reverse into a little-endian
        ' Int32 with a zero top byte. For example, bytes 00 01 00 give BufferB={00,01,00,00},
        ' which is 256.
        BufferB(3) = 0
        BufferB(2) = ProjectProfileController.eFile.eBufferLock(5)
        BufferB(1) = ProjectProfileController.eFile.eBufferLock(6)
        BufferB(0) = ProjectProfileController.eFile.eBufferLock(7)
        lTargetFileSize = BitConverter.ToInt32(BufferB, 0)
        ' read.tmp is created beforehand as a zero-filled file of exactly that length, which the
        ' command then fills.
        ReDim BufferB(lTargetFileSize - 1)
        SaveFile("read.tmp", ProgramDirectoryPath, BufferB)
        DllResult = OpenDevice_EDP(B_Description, B_Serial, 94)
        If DllResult = 0 Then
            ErrThis = hardware_settings_usb3_01(27, ProjectProfileController.eMSG_ISPBoard, 0, 3, "write.tmp", "read.tmp")
            If ErrThis <> 0 Then
                CloseDevice()
                tempStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'go to errorcode terminal 
                Exit Sub
            End If
        Else
            ShowErrA(DllResult, ProjectProfileController.eMSG_ISPBoard, True)
            tempStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'go to errorcode terminal 
            Exit Sub
        End If
        CloseDevice()
        BufferA = ReadBinaryToBuffer(ProjectProfileController.eFile.eFillNotUsedByteProgram, lTargetFileSize, "read.tmp", "")
        lread = lTargetFileSize
        ' Same status-byte check as the other read-backs. On failure BufferA still holds the read
        ' data.
        If BufferA(lread) <> 0 Then AutoResult = 1
    End Sub
    ''' <summary>
    ''' Rebuilds all three profiles, prepares the EDP controller image and applies
    ''' Run4_DC6688FL96U_P1 to it. It then stores a checksum over the program region and saves
    ''' write4.tmp. Next it erases and writes the slave with command 33 from write5.tmp, reads back
    ''' with command 34 into read5.tmp, and verifies bytes 0..97279.
    ''' </summary>
    Private Sub Run6_DC6688FL96U(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                              ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        '========================================================================================================
        '   Macro Commander
        '========================================================================================================
        Dim result2 As Integer
        Dim tempStr As String
        Dim BufferA(4) As Byte
        '=======================================================================================================================================
        tempStr = "" : RTB.Text = tempStr
        Dim lCurPos As Long = 0
        Dim BufferB() As Byte = New Byte(1) {} : Dim ID As Byte = &HFF
        '=======================================================================
        'P1: Reload Command, Build Buffer
        '=======================================================================
        Initial_Target_Profile()
        Initial_Controller_Profile()
        Initial_Slave_Profile()
        Prepare_EDP_ControllerImage()
        ' Clears the 512 bytes starting at 14336+512=14848, the block whose offsets Run4_P1 fills.
        ClrSLInfoB(ProjectProfileController.eFile.eBufferWholeBodyTx, 14336 + 512, 512, 255)

        If Run4_DC6688FL96U_P1(TB, TMPCO_TB, ProjectProfileTarget, ProjectProfileController) = True Then
            ProjectProfileController.eMVC.eCheckSum(5) = 0
            ' The checksum accumulates in eCheckSum(5) from 0 over the program region, and is then
            ' stored as four hex digits in eCheckSum_Txt.
            CalculateCheckSum(ProjectProfileController.eMVC.eCheckSum(5), ProjectProfileController.eFile.eBufferWholeBodyTx, 0, CalBufferSize(ProjectProfileController.eFlashSize.eProgSize, 2))
            ProjectProfileController.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right(Hex(ProjectProfileController.eMVC.eCheckSum(5) + &H10000), 4)
            SaveFile("write4.tmp", ProgramDirectoryPath, ProjectProfileController.eFile.eBufferWholeBodyTx)
        Else : AutoResult = 1 : Exit Sub
        End If
        '=======================================================================================================================================
        tempStr = vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()

        Hw_SettingsB(33, ProjectProfileSlave.eMSG_ISPBoard, 0, 2, "write5.tmp", "read5.tmp")
        EraseWrite_IC1(RTB, lCurPos, ProjectProfileSlave, 94, Hw1)
        Hw_SettingsB(34, ProjectProfileSlave.eMSG_ISPBoard, 0, 2, "write5.tmp", "read5.tmp")
        ReadIC_Image1(RTB, lCurPos, ProjectProfileSlave, 77, BufferB, Hw1)
        ' 97280 bytes is 95 × 1024, the same size P1 uses for FL96 parts.
        result2 = DC_Verify(6080, "write5.tmp", "read5.tmp", 0, 97279, 1)

        tempStr = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black)
        '-----------------------------------------------------------------
        If result2 = 0 Then
            tempStr = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue)
        Else
            tempStr = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red) : AutoResult = 1
        End If

        RTB.SelectionStart = lCurPos : RTB.Refresh()


    End Sub
    ''' <summary>
    ''' EDP flow. The steps are: update the controller firmware, set board voltage and channel, and
    ''' power the IC. Then it trims on board (when Trim_Method is False), erases, writes and
    ''' verifies, and powers again. It optionally locks, writes customer info and reads product
    ''' info. Every failure checked here jumps to L0, which powers everything off and deselects the
    ''' channel. The exception is AutoResult=3 from the firmware update, which returns without that
    ''' cleanup.
    ''' </summary>
    Private Sub Run4_DC6688FL96U(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                             ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        '========================================================================================================
        '   Macro Commander
        '========================================================================================================
        Dim result1, result2 As Integer
        Dim tempStr As String
        Dim BufferA(4) As Byte
        '=======================================================================================================================================
        tempStr = "" : RTB.Text = tempStr
        Dim lCurPos As Long = 0
        Dim BufferB() As Byte = New Byte(1) {} : Dim ID As Byte = &HFF
        '=========================================================================================================================================
        Initial_Target_Profile()
        Initial_Controller_Profile()
        '-------------------------------------------------------------------------------------------------------------------------------------------
        '=======================================================================
        'P1: Reload Command, Build Buffer
        '=======================================================================
        UI_SettingsA(TB, TMPCO_TB)
        ' Uses the profiles set up by the two Initial_* calls and UI_SettingsA just above.
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' Only code 3 leaves without the L0 power-off.
        If AutoResult = 3 Then  '2018.01.22
            Exit Sub
        End If

        ' Any other nonzero code skips the empty branch and drops through to L0.
        If AutoResult <> 0 Then

        Else
            SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
            If AutoResult <> 0 Then GoTo L0

            SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
            If AutoResult <> 0 Then GoTo L0
            '-------------------------------------------------------------------------------------------------------------------------------------------
            PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
            If AutoResult <> 0 Then GoTo L0
            ' The trim and temperature-coefficient bytes are reset to 0xFF and converted before
            ' either trim path runs, so the factory path keeps them at 0xFF.
            ProjectProfileTarget.eTrimIC.eTrimmedValue = &HFF
            ProjectProfileTarget.eTrimIC.eTempCoef = &HFF
            CustomInfo_.TrimByte2Int32(ProjectProfileTarget)
            If Trim_Method = False Then
                '================================================================================================
                PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)         'Power on target IC
                If AutoResult <> 0 Then GoTo L0
                '================================================================================================
                InsertvbCrLf(RTB, lCurPos)
                tempStr = "+++++++++++++++++++++++" + vbCrLf + "On-board Trim(On-site). . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()
                ' DoTrimmingTargetIC fills BufferB. Byte 0 must be 0xAA, and bytes 1 and 2 are
                ' then the trimmed value and temperature coefficient.
                DoTrimmingTargetIC(RTB, lCurPos, 650, BufferB)
                If AutoResult <> 0 Then GoTo L0
                If BufferB(0) <> &HAA Then
                    tempStr = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Red) : RTB.Refresh()
                    ' A missing 0xAA marker gives AutoResult=70.
                    AutoResult = 70 : GoTo L0
                End If
                '===========================================================================================================
                ProjectProfileTarget.eTrimIC.eTrimmedValue = BufferB(1) ' Read Dig Trim Value
                ProjectProfileTarget.eTrimIC.eTempCoef = BufferB(2)
                CustomInfo_.TrimByte2Int32(ProjectProfileTarget)
                tempStr = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Blue) : RTB.Refresh()
            Else
                InsertvbCrLf(RTB, lCurPos)
                tempStr = "+++++++++++++++++++++++" + vbCrLf + "Keep IC Trim Value(Factory)" : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()
            End If
            InsertvbCrLf(RTB, lCurPos)
            '-------------------------------------------------------------------------------------------------------------------------------------------

            tempStr = "+++++++++++++++++++++++" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()
            ' ------------------------------------------------------------------------------------------------
            Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 4, "write.tmp", "")
            ' Command 21 sends write.tmp to the IC, and command 25 reads it back for the checksum
            ' and the two region verifies, the same split as in Run3.
            EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)
            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, 77, BufferB, Hw1)
            CalculateCheckSumByDevice(2, BufferB, ProjectProfileTarget)
            result2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
            result1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
            ' A verify failure only sets AutoResult here. The next PowerOffOnIC check is what
            ' jumps to L0.
            DisplayResult_DC6688FL96U(RTB, lCurPos, result2, result1, ProjectProfileTarget)
            ' ------------------------------------------------------------------------------------------------
            PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
            If AutoResult <> 0 Then GoTo L0

            '-------------------------------------------------------------------------------------------------------------------------------------------
            If PLK_CKB.CheckState = CheckState.Checked Then
                ' Command 24 applies the lock. When the box is clear, eLock records 0x33, the
                ' unlocked value P1 uses.
                Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                SetLock(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)
                If AutoResult <> 0 Then GoTo L0

                '=======================================================================================================================================
            Else
                ProjectProfileTarget.eMVC.eLock = &H33
            End If
            '=======================================================================================================================================
            tempStr = vbCrLf + vbCrLf + "Verifying Customer Info. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, tempStr, Color.Black) : RTB.Refresh()
            ' Customer info is written from write4.tmp with command 26, then read back with
            ' command 23.
            Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
            WriteMVC1(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)
            If AutoResult <> 0 Then GoTo L0

            Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, 64, 85, Hw1, 1)
            If AutoResult <> 0 Then GoTo L0
        End If
' Reached on success and on every GoTo L0. It powers the IC off and selects channel 0.
L0:     PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)          ' PowerOff NTC Heating and all of IC
        SelectProgChannel(RTB, lCurPos, 0)

    End Sub
    ''' <summary>
    ''' Builds the same header as the ICP flow and saves it as write2.tmp with the quantity fields
    ''' disabled. It then asks the user where to save it as a .bin file. On cancel the temp file is
    ''' deleted. Reload or build failures leave the method before the error handler is installed, so
    ''' only the file operations report through the "Output File Fail!" message.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Public Sub OutFile_DC6688FL96U(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                               ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog, ByVal TMPCO_TB As TextBox)
        Dim lCurPos As Long = 0
        If ReloadFile2_DC6688FL96U(ProjectProfileTarget) <> 0 Then Exit Sub ' Reload File

        '---------before programming IC-------------------------------------------------
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6688FL96U_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = False Then Exit Sub
        ' Overwrites the quantity fields from P1 with the disabled pattern (97=0x80, counts and
        ' checksum 0xFF) before saving.
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        '----------------------------------------------------------------------------------------
        On Error GoTo OutputFail
        '-----------------------------------------------------------------------------------------------------
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1" ' default file name
        ' A cancelled dialog blanks FileName, which sends control to the deletion branch.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            Dim sDir As String = My.Application.Info.DirectoryPath
            ' Rename raises if a file with that name already exists in the application directory.
            ' The handler then shows a message, leaving write2.tmp in place.
            Rename(sDir & "\write2.tmp", sDir & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            ' Copies the renamed file into the directory of the chosen path, then deletes the copy
            ' left in the application directory.
            FileManage.FileCopy_Renamed(sDir & "\" & System.IO.Path.GetFileName(Save_DB.FileName), FileManage.GetFilepath(Save_DB.FileName))
            FileManage.DeleteFile(sDir & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            FileManage.DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        '----------------------------------------------------------------------------------
        Exit Sub
OutputFail:
        DisplayErrMessage(ShowMsgMode, "Output File Fail! " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub
    ''' <summary>
    ''' Turns the model and version into four hex digits and derives the checksum text from the
    ''' selected flash size. Below the full size it sums the program and data checksums plus
    ''' 0x1FE00. At 95 or 63.5 it uses the program checksum plus 0x1FE00. At 95.5 or 64 it uses the
    ''' program checksum alone. FL48 never adds 0x1FE00. A size matching no branch leaves
    ''' eCheckSum_Txt unchanged.
    ''' </summary>
    Private Sub UPdateCustomerInfo_DC6688FL96U(ByRef Profile As ProjectProfile)
        Profile.eMVC.eModel_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCustModel + &H10000)), 4)
        Profile.eMVC.eVersion_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCustVersion + &H10000)), 4)
        '===============================================================================
        '   Summation Check Sum Calculation 
        '===============================================================================
        Select Case Profile.eSelectWhichPartNo2
            Case "DC6688FL96TH4", "DC6688FL96TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 95 Then
                    ' Example: eCheckSum(1)=0x1234 and eCheckSum(3)=0x0100 sum to 0x31134 with
                    ' both constants, and the rightmost four digits give "1134".
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H1FE00 + &H10000)), 4)
                ElseIf CSng(Profile.eFlashSize.eSelectFlashSize) = 95 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + &H1FE00 + &H10000)), 4)
                ElseIf CSng(Profile.eFlashSize.eSelectFlashSize) = 95.5 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + &H10000)), 4)
                End If

            Case "DC6688FL64TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 63.5 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H1FE00 + &H10000)), 4)
                ElseIf CSng(Profile.eFlashSize.eSelectFlashSize) = 63.5 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + &H1FE00 + &H10000)), 4)
                ElseIf CSng(Profile.eFlashSize.eSelectFlashSize) = 64 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + &H10000)), 4)
                End If

            Case "DC6688FL48TT/TH"
                If CSng(Profile.eFlashSize.eSelectFlashSize) < 48 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H10000)), 4)
                Else
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCheckSum(1) + &H10000)), 4)
                End If
        End Select
        ' With TrimOE_Enable set, the trim text comes from eFacTrim instead of the IC read in
        ' Run3.
        If TrimOE_Enable = True Then Profile.eMVC.eTrim_Txt = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eFacTrim + &H10000)), 4)


    End Sub
    ''' <summary>
    ''' Writes the 32-character LCD text at StrAddr+48..79. It is pre-filled with spaces and holds
    ''' the part name from 48, model (64..67), ':' at 68, version (69..72), ':' at 73, the checksum
    ''' from 74 and a trim flag at 79. The flag is "F" for factory trim or "O" for on-site trim.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        '=======================================================================================================
        '   Load Memory Board/Family/PartNo/ICPart/Model/Version/Checksum and Trim
        '=======================================================================================================
        Dim tempStr As String
        Dim i As Integer
        Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
        For i = 48 To 79
            BufferA(StrAddr + i) = &H20
        Next i ' 'Initial Flash Memory Name Space to 0x20
        i = StrAddr + 48
        Select Case SelectWhichPartNo2
            Case "DC6688FL96TH4"
                tempStr = "DC6688FL96TH4"
                StringToCharArray(tempStr, i, BufferA)
            Case "DC6688FL96TT/TH"
                tempStr = "DC6688FL96TT/TH"
                StringToCharArray(tempStr, i, BufferA)
            Case "DC6688FL64TT/TH"
                tempStr = "DC6688FL64TT/TH"
                StringToCharArray(tempStr, i, BufferA)
            Case "DC6688FL48TT/TH"
                ' FL48 writes the shorter name "DC6688FL48TT".
                tempStr = "DC6688FL48TT"
                StringToCharArray(tempStr, i, BufferA)
        End Select

        PutProjectID_to_LCD(BufferA)

        ' Example: eCustModel=0x12 gives "0012" at offsets 64..67.
        tempStr = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCustModel + &H10000)), 4)
        i = StrAddr + 64
        StringToCharArray(tempStr, i, BufferA)
        BufferA(StrAddr + 68) = Asc(":")

        tempStr = Microsoft.VisualBasic.Right((Hex(Profile.eMVC.eCustVersion + &H10000)), 4)
        i = StrAddr + 69
        StringToCharArray(tempStr, i, BufferA)
        BufferA(StrAddr + 73) = Asc(":")

        '===============================================================================
        '   Update Checksum
        '===============================================================================
        i = StrAddr + 74
        Select Case SelectWhichPartNo2
            Case "DC6688FL96TH4"
                ' The FL96 parts pass 95 and FL64 passes 63.5 to the _A helper. FL48 uses the _B
                ' helper with 48, matching the size thresholds in DisplayResult.
                Update_CS_to_BufferWholeBodyTx_A(95, Profile, BufferA, i)

            Case "DC6688FL96TT/TH"
                Update_CS_to_BufferWholeBodyTx_A(95, Profile, BufferA, i)

            Case "DC6688FL64TT/TH"
                Update_CS_to_BufferWholeBodyTx_A(63.5, Profile, BufferA, i)

            Case "DC6688FL48TT/TH"
                Update_CS_to_BufferWholeBodyTx_B(48, Profile, BufferA, i)
        End Select

        ' Update Trim Value
        i = StrAddr + 79
        If Trim_Method = True Then
            tempStr = "F"
            StringToCharArray(tempStr, i, BufferA)
        Else
            tempStr = "O"
            StringToCharArray(tempStr, i, BufferA)
        End If
    End Sub

    ''' <summary>
    ''' Check-ID fields: when the box is checked, byte 99=0 and bytes 100..103 hold four bytes
    ''' parsed from the hex text. For example, "A1B2C3D4" gives A1, B2, C3, D4. Characters 1–2, 3–4
    ''' and 5–6 are read, plus the last two. When unchecked, all five bytes are 0xFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox, ByRef BufferA() As Byte)
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferA(99) = 0
            BufferA(100) = Hex2Bin(Microsoft.VisualBasic.Left(StrA, 2))
            BufferA(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferA(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferA(103) = Hex2Bin(Microsoft.VisualBasic.Right(StrA, 2))
        Else
            BufferA(99) = &HFF
            BufferA(100) = &HFF
            BufferA(101) = &HFF
            BufferA(102) = &HFF
            BufferA(103) = &HFF
        End If
    End Sub
    ''' <summary>
    ''' Quantity fields in the 128-byte block at 0x80. When the box is checked, byte 97=0, the count
    ''' goes in bytes 132..135 and a 16-bit sum goes in 254/255. In either case the block 128..255
    ''' is then mirrored to 256..383.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte)
        Dim i, tempi As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(97) = 0
            ' Adding 100000000 gives a nine-digit string "1dddddddd". Hex2Bin then reads each
            ' digit pair as hex, so 1234 becomes "100001234" and bytes 132..135 = 0x00, 0x00,
            ' 0x12, 0x34.
            BufferA(132) = Hex2Bin(Mid((CInt(StrA) + 100000000), 2, 2))
            BufferA(133) = Hex2Bin(Mid((CInt(StrA) + 100000000), 4, 2))
            BufferA(134) = Hex2Bin(Mid((CInt(StrA) + 100000000), 6, 2))
            BufferA(135) = Hex2Bin(Mid((CInt(StrA) + 100000000), 8, 2))


            ' Sums bytes 0x80..0xFD (126 bytes) starting from 0, adds 10, and stores the low 16
            ' bits with the high byte at 254 and the low byte at 255.
            For i = &H80 To &HFD
                tempi = tempi + (CInt(BufferA(i)))
            Next i
            tempi = tempi + 10 ' original Reload IC fun , Plus 1
            Dim temp As String = Microsoft.VisualBasic.Right((Hex(tempi + &H10000)), 4)
            BufferA(254) = Hex2Bin(Microsoft.VisualBasic.Left(temp, 2))
            BufferA(255) = Hex2Bin(Microsoft.VisualBasic.Right(temp, 2))

            ' The mirror copy runs after the sum, so both copies carry the same checksum.
            For i = &H80 To &HFF
                BufferA(i + 128) = BufferA(i)
            Next i
        Else
            BufferA(97) = &HFF
            BufferA(132) = &HFF
            BufferA(133) = &HFF
            BufferA(134) = &HFF
            BufferA(135) = &HFF
            BufferA(254) = &HFF
            BufferA(255) = &HFF


            For i = &H80 To &HFF
                BufferA(i + 128) = BufferA(i)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Disabled-quantity pattern for file output: byte 97=0x80 (not 0xFF as in LoadProgQty), the
    ''' count and checksum bytes are 0xFF, and block 128..255 is mirrored to 256..383.
    ''' </summary>
    Private Sub LoadProgQty2(ByRef BufferA() As Byte)
        Dim i As Long
        BufferA(97) = &H80
        BufferA(132) = &HFF
        BufferA(133) = &HFF
        BufferA(134) = &HFF
        BufferA(135) = &HFF
        BufferA(254) = &HFF
        BufferA(255) = &HFF

        For i = &H80 To &HFF
            BufferA(i + 128) = BufferA(i)

        Next i
    End Sub
    ''' <summary>
    ''' Offset-based form of LoadProgQty. The count sits at StrAddrB+132..135 and the sum runs over
    ''' StrAddrB+0..0xFD (254 bytes) plus 10, stored at StrAddrB+254/255. The 256 bytes from
    ''' StrAddrB are then copied to StrAddrC. The checked case writes its flag at StrAddrA+97, and
    ''' the unchecked case writes 0xFF at StrAddrB+97.
    ''' </summary>
    Private Sub LoadProgQty3(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte, ByVal StrAddrA As Integer, ByVal StrAddrB As Integer, ByVal StrAddrC As Integer)
        Dim i, tempi As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(StrAddrA + 97) = 0
            BufferA(StrAddrB + 132) = Hex2Bin(Mid((CInt(StrA) + 100000000), 2, 2))
            BufferA(StrAddrB + 132 + 1) = Hex2Bin(Mid((CInt(StrA) + 100000000), 4, 2))
            BufferA(StrAddrB + 132 + 2) = Hex2Bin(Mid((CInt(StrA) + 100000000), 6, 2))
            BufferA(StrAddrB + 132 + 3) = Hex2Bin(Mid((CInt(StrA) + 100000000), 8, 2))

            For i = 0 To &HFD
                tempi = tempi + (CInt(BufferA(StrAddrB + i)))
            Next i
            tempi = tempi + 10 ' original Reload IC fun , Plus 1
            Dim temp As String = Microsoft.VisualBasic.Right((Hex(tempi + &H10000)), 4)
            BufferA(StrAddrB + 254) = Hex2Bin(Microsoft.VisualBasic.Left(temp, 2))
            BufferA(StrAddrB + 254 + 1) = Hex2Bin(Microsoft.VisualBasic.Right(temp, 2))

            For i = 0 To 255
                BufferA(StrAddrC + i) = BufferA(StrAddrB + i)
            Next i
        Else
            BufferA(StrAddrB + 97) = &HFF
            BufferA(StrAddrB + 132) = &HFF
            BufferA(StrAddrB + 132 + 1) = &HFF
            BufferA(StrAddrB + 132 + 2) = &HFF
            BufferA(StrAddrB + 132 + 3) = &HFF
            BufferA(StrAddrB + 254) = &HFF
            BufferA(StrAddrB + 254 + 1) = &HFF

            For i = 0 To 255
                BufferA(StrAddrC + i) = BufferA(StrAddrB + i)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Timeout in tenths of a second: 0.34 + 10.73×(12/frequency) + 3.5, times 10 and truncated.
    ''' Frequency 12 gives 14.57, so 145. Frequency 24 gives 9.205, so 92.
    ''' </summary>
    Private Function CalTimeout_DC6688FL96U(ByVal SelectWhichFrequency As Single) As Integer
        Dim TmpTime As Single
        TmpTime = 0.34 + 10.73 * (12 / SelectWhichFrequency) + 3.5 ' 3.5 sec wait for initialise Xilinx
        '-------------------------------------------------------------------------------------------
        CalTimeout_DC6688FL96U = CInt(Int(TmpTime * 10))
    End Function
    ''' <summary>
    ''' Reloads each selected file and returns 0, or a code for the first failure. Program file: 1
    ''' for a check failure, 2 for a load failure. Data file: 3 and 4. Custom file: 5. An empty file
    ''' name skips its section. Each loaded section refreshes the customer info text of
    ''' ProjectProfileTarget, which the load subprocedures also write directly.
    ''' </summary>
    Public Function ReloadFile2_DC6688FL96U(ByRef Profile As ProjectProfile) As Integer
        Dim SelectWhichFamily As String = Profile.eSelectWhichFamily
        Dim SelectWhichDevice As String = Profile.eSelectWhichDevice
        Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            ' The program file is checked against the program size, fill byte and
            ' Launch_Wizard.NowCheckSum(1) before it is loaded.
            If LoadCusInfo.CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo)
                Return 1
            End If
            If Select_File_1.LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                Select_File_1.LoadFileProgramSubProcedure3(ProjectProfileTarget)
            Else
                Return 2
            End If

            UPdateCustomerInfo_DC6688FL96U(ProjectProfileTarget)
        End If
        If Profile.eFile.eSelectedFileNameData <> "" Then
            ' The data file is checked the same way against the data size, its own fill byte and
            ' NowCheckSum(3).
            If LoadCusInfo.CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo)
                Return 3
            End If
            If Select_File_2.LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
                Select_File_2.LoadFileDataSubProcedure3(ProjectProfileTarget)
            Else
                Return 4
            End If

            UPdateCustomerInfo_DC6688FL96U(ProjectProfileTarget)
        End If

        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            ' Only a return of 1 counts as failure for the custom file. The expected size comes
            ' from CustomFileSize for the selected family, device and part.
            If LoadFileCustomSubProcedure(ProjectProfileTarget, CustomFileSize(SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo)
                Return 5
            End If
            UPdateCustomerInfo_DC6688FL96U(ProjectProfileTarget)
        End If
        Return 0
    End Function
End Module
