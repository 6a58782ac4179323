' Drives the erase, program, verify and lock sequence for one family of target chips across
' several programmer boards, and builds the header image and command files those boards consume.
' RunT_DC6288FT32 first reloads the selected program, data and custom files. It then picks a flow
' from the profile's board string: Run2 rebuilds write.tmp and programs over USB with retries,
' Run3 and Run4 work step by step with per-stage hardware modes, and one branch hands off to
' Public4.Run8. All flows share module-level state, above all ProjectProfileTarget, its byte
' buffer eBufferWholeBodyTx and the AutoResult code, which each step sets on failure and the next
' step tests. The work files write.tmp, read.tmp, command.tmp and command2.tmp in the program
' folder carry data between the buffer builders and the hardware calls, so a builder must run
' before any hardware step that reads its file.
Imports System.Threading.Thread
Imports System.IO.Path
Imports RensaFen.Public1
Imports RensaFen.Public2
Imports RensaFen.Public3
Imports RensaFen.Public4
Imports RensaFen.Chip_Board
Imports RensaFen.FileManage
Imports RensaFen.DLL
Imports RensaFen.LoadCusInfo
Imports RensaFen.OscDiv
Imports RensaFen.CustomInfo_
Imports RensaFen.Select_File_1
Imports RensaFen.Select_File_2
Imports RensaFen.Launch_Wizard


Module AutoDC6288FT32

    ''' <summary>
    ''' Returns the non-zero ReloadFile2 code (1 to 5) before any hardware is touched. Otherwise it
    ''' returns the AutoResult left by whichever flow ran. A board string that matches no branch
    ''' runs nothing and returns 0.
    ''' </summary>
    Function RunT_DC6288FT32(ByRef Auto_RTB As RichTextBox, _
                             ByVal VOLT_TB As TextBox, _
                             ByVal PLK_CKB As CheckBox, _
                             ByVal DEV_CBB As ComboBox, _
                             ByVal QTY_TB As TextBox, _
                             ByVal MSK_TB As TextBox, _
                             ByVal ID_CKB As CheckBox, _
                             ByVal QTY_CKB As CheckBox, _
                             ByVal BUZ_CKB As CheckBox, _
                             ByVal ProgIC As Boolean, _
                             ByVal item As Short, _
                             ByRef TSPB As ToolStripProgressBar, _
                             ByRef TSL As ToolStripStatusLabel, _
                             ByVal TMPCO_TB As TextBox) As Integer
        Dim i As Integer

        ' Cleared first because the flows shown here only set AutoResult on failure and never
        ' reset it, so a stale value would stop the first step.
        AutoResult = 0
        i = ReloadFile2_DC6288FT32(ProjectProfileTarget)
        If i Then Return i

        ' For the first board string, the sub-ID read must succeed first; if it fails, no flow
        ' runs and GetUSBsubID's code is what gets returned.
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            GetUSBsubID(AutoResult)
            If AutoResult = 0 Then
                ' A sub-ID equal to BD_ID entry (6)(3) leads to Run4, or to Run8 when CFU_en is
                ' set. Any other sub-ID falls back to Run3, which takes the length of write.tmp
                ' and never builds that file itself.
                If USBSubID_Txt = Chip_Board.BD_ID(6)(3) Then
                    If CFU_en Then
                        UI_SettingsA(VOLT_TB, TMPCO_TB)
                        Public4.Run8(Auto_RTB, OnePageConfig_UI)
                    Else
                        Run4_DC6288FT32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                    End If
                Else
                    Run3_DC6288FT32(Auto_RTB, PLK_CKB)
                End If
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or _
               ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            ' These two boards skip the sub-ID check and go straight to the same CFU_en choice
            ' between Run8 and Run4.
            If CFU_en Then
                UI_SettingsA(VOLT_TB, TMPCO_TB)
                Public4.Run8(Auto_RTB, OnePageConfig_UI)
            Else
                Run4_DC6288FT32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or _
               ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
               ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
               ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
               ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            ' The five remaining board strings all use Run2, the only flow here that rebuilds
            ' write.tmp from the form before programming.
            Run2_DC6288FT32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return AutoResult
    End Function

    ''' <summary>
    ''' Clears the first 1024 bytes of eBufferWholeBodyTx to 0xFF through ClrSLInfoB, fills them
    ''' with Run2_DC6288FT32_P1, saves them as write.tmp and programs them. When GenTmp is non-zero
    ''' it only writes the file and does no hardware access.
    ''' </summary>
    Sub Run2_DC6288FT32(ByRef RTB As RichTextBox, _
                        ByVal TB As TextBox, _
                        ByVal PLK_CKB As CheckBox, _
                        ByVal CBB As ComboBox, _
                        ByVal QTY_TB As TextBox, _
                        ByVal MSK_TB As TextBox, _
                        ByVal ID_CKB As CheckBox, _
                        ByVal QTY_CKB As CheckBox, _
                        ByVal BUZ_CKB As CheckBox, _
                        ByVal ProgIC As Boolean, _
                        ByVal item As Short, _
                        ByRef TSPB As ToolStripProgressBar, _
                        ByRef TSL As ToolStripStatusLabel, _
                        ByVal TMPCO_TB As TextBox)
        Dim i, j As Integer

        ' AutolCurPos is the shared cursor into the RichTextBox; every step takes it and returns
        ' the position after its own output.
        AutolCurPos = 0
        Err_ShowEn = True

        ' Hardware mode gives up to three attempts. j counts 3, 2, 1, and 3 - j hands
        ' Display_Retry the attempt index 0, 1, 2. Err_ShowEn stays False until j reaches 1, so
        ' only the third attempt can raise error pop-ups.
        If Not CBool(GenTmp) Then
            Err_ShowEn = False

            j = 3
            Do
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - j)
                ' P4 reads the chip's info block first, and its byte 31 becomes ProgUserID, which
                ' P1 writes back into buffer byte 31. Reading before building is what carries that
                ' value over.
                AutolCurPos = Run2_DC6288FT32_P4(AutolCurPos, RTB)
                If AutoResult = 0 Then
                    ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)

                    If Run2_DC6288FT32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) Then
                        SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
                        ' A False from OwTmpF ends the whole sub at once, skipping any remaining
                        ' retries and the programming stages.
                        If OwTmpF() = False Then Exit Sub
                        AutolCurPos = Run2_DC6288FT32_P2(AutolCurPos, RTB, ProjectProfileTarget)
                        ' The chip-programming stage runs only when ProgIC is set and the image
                        ' stage left AutoResult at 0.
                        If AutoResult = 0 And ProgIC Then
                            AutolCurPos = Run2_DC6288FT32_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If

                j = j - 1
                ' After the second pass j becomes 1, so pop-ups are enabled just before the final
                ' attempt. The trace is pass 1 (j to 2), pass 2 (j to 1, errors shown), pass 3 (j
                ' to 0, loop ends).
                If j = 1 Then
                    Err_ShowEn = True
                End If
                ' The 3-second pause runs only when another pass may follow. The loop exits early
                ' as soon as an attempt leaves AutoResult at 0.
                If j Then
                    [Sleep](3000)
                End If
            Loop While j And AutoResult <> 0
        Else
            ' File-only mode reads no chip, so ProgUserID is forced to 0xFF, and P1 then stores
            ' that value in byte 31.
            ProgUserID = &HFF
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
            If Run2_DC6288FT32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the header fields of Profile.eFile.eBufferWholeBodyTx from the form controls and the
    ''' profile. It returns False with AutoResult 1 when the voltage text is rejected. It returns
    ''' False with AutoResult 27 on any runtime error or when the trim program fails to load.
    ''' </summary>
    Private _
    Function Run2_DC6288FT32_P1(ByVal VOLT_TB As TextBox, _
                                ByVal PLK_CKB As CheckBox, _
                                ByVal DEV_CBB As ComboBox, _
                                ByVal QTY_TB As TextBox, _
                                ByVal MSK_TB As TextBox, _
                                ByVal ID_CKB As CheckBox, _
                                ByVal QTY_CKB As CheckBox, _
                                ByVal BUZ_CKB As CheckBox, _
                                ByVal TMPCO_TB As TextBox, _
                                ByRef Profile As ProjectProfile) As Boolean
        On Error GoTo L1
        Dim SelectWhichFamilyA As String
        Dim SelectWhichDeviceA As String
        Dim SelectWhichPartNoA As String
        Dim SelectWhichFrequencyA As Single

        Dim i, j As Long

        SelectWhichFamilyA = Profile.eSelectWhichFamily
        SelectWhichDeviceA = Profile.eSelectWhichDevice
        SelectWhichPartNoA = Profile.eSelectWhichPartNo2
        SelectWhichFrequencyA = Profile.eSelectWhichFrequency
        If CheckVoltageTextBox(VOLT_TB, Profile.eVoltage) = 1 Then
            Run2_DC6288FT32_P1 = False
            AutoResult = 1
            Exit Function
        End If
        ' Byte 40 is 0x33 when the lock box is unchecked and 0x00 when it is checked. Run4 stores
        ' the same 0x33 in eMVC.eLock when it does not lock.
        Profile.eFile.eBufferWholeBodyTx(40) = &H33
        If PLK_CKB.CheckState = CheckState.Checked Then
            Profile.eFile.eBufferWholeBodyTx(40) = &H0
        End If
        Profile.eFile.eBufferWholeBodyTx(8) = &H25

        ' The selected item j splits bytes 16 to 25: the first j become 0x00 and the rest 0xFF.
        ' For j = 3, bytes 16 to 18 are 0x00 and bytes 19 to 25 are 0xFF; j is expected to lie
        ' between 0 and 10.
        j = DEV_CBB.SelectedItem
        For i = 0 To j - 1
            Profile.eFile.eBufferWholeBodyTx(16 + i) = &H0
        Next

        For i = j To 9
            Profile.eFile.eBufferWholeBodyTx(16 + i) = &HFF
        Next

        LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)

        StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)

        Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)

        i = OscDiv.osc_frequency(SelectWhichFrequencyA, SelectWhichFamilyA, SelectWhichDeviceA, SelectWhichPartNoA)

        ' Splits the frequency value into two bytes through a 5-digit hex string. For i = 0x1234,
        ' Hex(i + 65536) is "11234", so byte 88 gets "12" and byte 89 gets "34". Adding 65536
        ' keeps leading zeros for values from 0 to 65535.
        Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(i) + 65536), 2, 2))
        Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(i) + 65536), 2))

        ' Quantity and check-ID fields are written only for the two listed accounts. For any other
        ' account, bytes 97, 99 to 103 and 132 to 135 keep the 0xFF left by ClrSLInfoB.
        If frm_login.Account = "develop" Or _
           frm_login.Account = "labuser" Then
            LoadProgQty(QTY_TB.Text, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If

        If frm_login.Account = "develop" Or _
           frm_login.Account = "labuser" Then
            LoadCheckID(MSK_TB.Text, ID_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If

        Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID

        ' Byte 85 is 0xFF with the buzzer box checked and 0x55 without it.
        If BUZ_CKB.Checked Then
            Profile.eFile.eBufferWholeBodyTx(85) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(85) = &H55
        End If

        ' Bytes 6 and 7 default to 4 and 0x1B. Trim_Method replaces both with 0xFF. Otherwise byte
        ' 30 is set to 0x55 and the trim program is loaded into the buffer at offset 0x2000.
        Profile.eFile.eBufferWholeBodyTx(6) = 4
        Profile.eFile.eBufferWholeBodyTx(7) = &H1B
        If Trim_Method Then
            Profile.eFile.eBufferWholeBodyTx(6) = &HFF
            Profile.eFile.eBufferWholeBodyTx(7) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(30) = &H55
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_ft_r1_0.hex", Profile, &H2000, "") Then GoTo L1
            If TMPCO_TB.Text <> "" Then
                ' A non-empty TMPCO text overrides byte 6. Byte 6 is then copied to 8576 (0x2180,
                ' which is 0x180 past the trim program base 0x2000), so the copy must stay after
                ' the override.
                Profile.eFile.eBufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
            End If
            Profile.eFile.eBufferWholeBodyTx(8576) = Profile.eFile.eBufferWholeBodyTx(6)
        End If
        Data_Program_Size(0, &H7C00, Profile.eFile.eBufferWholeBodyTx, 0)
        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)

        ' Bytes 84 and 86 get the fixed values 0xD5 and 0x14; Run4_DC6288FT32_P1 writes the same
        ' pair at 14932 and 14934.
        Profile.eFile.eBufferWholeBodyTx(84) = &HD5
        Profile.eFile.eBufferWholeBodyTx(86) = &H14
        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)

        Return True
' Reached both through On Error and through the GoTo taken when the trim-program load reports
' failure.
L1:
        AutoResult = 27
        Return False
    End Function

    ''' <summary>
    ''' Fetches the setting files through DN_mcs_A, writes the two command files, sends write.tmp
    ''' with hardware mode 7, reads back read.tmp and compares the two files. AutoResult becomes 2
    ''' when the hardware call fails, 3 when the device will not open, 1 on a read-back or compare
    ''' failure and 28 on a runtime error. On those exits the function returns 0 rather than the
    ''' cursor.
    ''' </summary>
    Private _
    Function Run2_DC6288FT32_P2(ByRef lCurPos As Long, _
                                ByRef RTB As RichTextBox, _
                                ByRef Profile As ProjectProfile) As Long
        On Error GoTo L0
        Dim i, j, k As Integer
        Dim Msg As String
        Dim BufferA() As Byte
        Dim FileLen1, FileLen2 As Long
        Dim SizeOfTxFlash As Long

        DN_mcs_A("v00001120", "SettingFile\0x00001120\SL_0x00001120-ID.tmp", "SettingFile\0x00001120\SL_0x00001120-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult Then Return Nothing

        '執行編程、寫入、驗證
        Msg = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Black)
        RTB.Refresh()
        Application.DoEvents()
        ' The write and read command forms are computed in turn into the same eBufferLock, so each
        ' one must be saved before the next overwrites it. command.tmp holds the write form and
        ' command2.tmp the read form.
        CommandCalBufferB_w(1, Profile)
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        ' The length of write.tmp is taken before the transfer and sets both the read-back size
        ' and the compare range.
        FileLen2 = FileLen("write.tmp")
        j = OpenDevice(B_Description, B_Serial, 2)
        If j = 0 Then
            k = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            ' On a hardware error the device is closed before the failure is reported, so it is
            ' not left open for the next Run2 attempt.
            If k Then
                CloseDevice()
                Msg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(j, Profile.eMSG_ISPBoard, Err_ShowEn)
            Msg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        ' The 1.3-second wait and the reset call run only after a successful transfer, and both
        ' come before the device is closed.
        [Sleep](1300)
        ResetXilinx(20, 1300)
        CloseDevice()
        BufferA = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, FileLen2, "read.tmp", "")
        SizeOfTxFlash = FileLen2
        ' ReadBinaryToBuffer's result is checked at index FileLen2, one past the file data; a
        ' non-zero byte there counts as a read failure.
        If BufferA(SizeOfTxFlash) Then
            AutoResult = 1
            Exit Function
        End If

        ' Compares bytes 0 to FileLen2 - 1 of write.tmp and read.tmp, with FileLen2 / 16 as the
        ' first argument. A non-zero result marks a mismatch and sets AutoResult 1 below.
        i = DC_Verify(FileLen2 / 16, "write.tmp", "read.tmp", 0, FileLen2 - 1, 1)

        Msg = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Black)
        If i = 0 Then
            Msg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Blue)
        Else
            Msg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Red)
        End If

        If i Then
            AutoResult = 1
            Exit Function
        End If

        If AutoResult = 0 Then
            ' The log entry is added only when transfer, read-back and compare all passed.
            Add_LogFile()
        End If

        RTB.Refresh()
        Application.DoEvents()
        Run2_DC6288FT32_P2 = lCurPos

        Exit Function
L0:
        AutoResult = 28
    End Function

    ''' <summary>
    ''' Programs the chip with command mode item and tries up to three times. AutoResult becomes 2
    ''' after the third hardware failure, 3 after the third failure to open the device and 29 on a
    ''' runtime error. The cursor is returned only on success.
    ''' </summary>
    Function Run2_DC6288FT32_P3(ByRef lCurPos As Long, _
                                ByRef RTB As RichTextBox, _
                                ByVal item As Short) As Long
        Dim Msg As String
        Dim j As Integer
        Dim CalTimeout As Integer
        Dim k, ErrorCount As Integer
        Dim HwResult As Integer
        Dim SerialNumber As String = ""
        On Error GoTo L0

        Msg = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        ' The timeout is computed from the module-level SelectWhichFrequency and passed to every
        ' hardware attempt below.
        CalTimeout = CalTimeout_DC6288FT32(SelectWhichFrequency)

        ' For item 13, custom info is first loaded into write.tmp. A failure there returns 0
        ' before any device is opened.
        If item = 13 Then
            SerialNumber = "write.tmp"
            LoadCustomInfo2(lCurPos, RTB, SerialNumber)
            If AutoResult Then
                Return Nothing
            End If
        End If

        ErrorCount = 0
        For j = 3 To 1 Step -1
            k = OpenDevice5(B_Description, B_Serial, 11)
            If k = 0 Then
                ' The last argument is 1 only on an attempt that follows a 0x304 result. Any other
                ' failure code resets ErrorCount, so the next attempt passes 0 again.
                If ErrorCount = 0 Then
                    HwResult = hardware_settings_usb_02(item, "", CalTimeout, 0, "write.tmp", "read.tmp", 0)
                Else
                    HwResult = hardware_settings_usb_02(item, "", CalTimeout, 0, "write.tmp", "read.tmp", 1)
                End If

                If HwResult Then
                    If HwResult = &H304 Then
                        ErrorCount = 1
                    Else
                        ErrorCount = 0
                    End If
                    CloseDevice3()
                    [Sleep](1300)
                    ' Only the final attempt (j = 1) reports failure; earlier attempts just close
                    ' the device, wait and try again.
                    If j = 1 Then
                        Msg = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Red)
                        RTB.Refresh()
                        AutoResult = 2
                        Exit Function
                    End If
                Else
                    CloseDevice3()
                    Msg = "Done !!" & vbCrLf & vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Blue)
                    Msg = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Black)

                    RTB.Refresh()
                    ' On success the loop is left at once, which skips the 1-second pause.
                    Exit For
                End If
            Else
                ' An open failure also closes the device and waits before retrying, and ShowErrA
                ' is called only on the last attempt.
                CloseDevice3()
                [Sleep](1300)
                If j = 1 Then
                    ShowErrA(k, ProjectProfileTarget.eMSG_ISPBoard, Err_ShowEn)
                    Msg = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Msg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If
            ' After a failure the wait between attempts is 1.3 s plus this 1 s, 2.3 s in all.
            [Sleep](1000)
        Next

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Run2_DC6288FT32_P3 = lCurPos

        Exit Function
L0:
        AutoResult = 29
    End Function

    ''' <summary>
    ''' Reads the chip info block through Read_AT29LV_128byte and takes byte 31 as ProgUserID only
    ''' when AutoResult is still 0. It returns the cursor as that read left it.
    ''' </summary>
    Private _
    Function Run2_DC6288FT32_P4(ByRef lCurPos As Long, _
                                ByRef RTB As RichTextBox) As Long
        Dim BufferA(1) As Byte

        Read_AT29LV_128byte(lCurPos, RTB, BufferA)
        If AutoResult = 0 Then ProgUserID = BufferA(31)
        Return lCurPos
    End Function

    ''' <summary>
    ''' Runs the stage-by-stage flow for boards whose sub-ID did not match: read product info,
    ''' erase, program and verify write.tmp, lock if asked, then write and check customer info. Each
    ''' stage first selects its mode with Hw_SettingsB (3 info read, 1 erase and write, 5 image
    ''' read, 4 lock, 6 customer info), and AutoResult is tested after the hardware calls.
    ''' </summary>
    Sub Run3_DC6288FT32(ByRef RTB As RichTextBox, _
                        ByVal CKB As CheckBox)
        Dim ErrorCount1, ErrorCount2, ErrorCount3 As Integer
        Dim Msgbox1 As String
        Dim UsrC As Byte
        Dim BufferA(1) As Byte
        Dim FileLen1, FileLen2 As Long
        Dim j As Integer = 0
        Dim SerialNumber As String = New String(Chr(32), 128)
        Dim SizeOfTxFlash As Long
        Dim Cmd_Str As String = ""

        Msgbox1 = ""
        RTB.Text = Msgbox1

        Dim lCurPos As Long = 0

        UsrC = &HFF
        Msgbox1 = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        RTB.Refresh()

        ' With TrimEMT the first info read is skipped and the trim text is fixed to FFFF.
        ' Otherwise the trim value comes from info bytes 15 and 14 unless TrimOE_Enable is set; in
        ' that case eTrim_Txt keeps its earlier value.
        If TrimEMT Then
            ProjectProfileTarget.eMVC.eTrim_Txt = "FFFF"
        Else
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5E, Hw1)
            FileLen2 = FileLen("read.tmp")
            BufferA = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FileLen2, "read.tmp", "")
            SizeOfTxFlash = FileLen2
            ' A non-zero byte one past the read data means the info read failed, so the sub stops
            ' before erasing.
            If BufferA(SizeOfTxFlash) Then
                Msgbox1 = "Failed !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Red)
                AutoResult = 1
                Exit Sub
            Else
                Msgbox1 = "Done !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Blue)

                If Not TrimOE_Enable Then
                    FacTrim = GetTrimValue(BufferA(15), BufferA(14))
                    ' Right(Hex(x + 65536), 4) gives four hex digits with leading zeros: 0x3A
                    ' becomes "1003A" and then "003A".
                    ProjectProfileTarget.eMVC.eTrim_Txt = Right(Hex(FacTrim + 65536), 4)
                End If
            End If
        End If

        Msgbox1 = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        RTB.Refresh()
        FileLen2 = FileLen("write.tmp")

        Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)

        If AutoResult Then Exit Sub

        Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, BufferA, Hw1)

        If AutoResult Then Exit Sub

        CalculateCheckSumByDevice(2, BufferA, ProjectProfileTarget)
        ' Two compare ranges are checked. The program range runs from 0 to
        ' CalBufferSize(eProgSize, 2) - 1, and the data range from that offset to
        ' eLastBufferProgramIndex + eLastBufferDataIndex - 1. DisplayResult then sets AutoResult 1
        ' on a program mismatch.
        ErrorCount1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
        ErrorCount2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
        DisplayResult_DC6288FT32(RTB, lCurPos, ErrorCount1, ErrorCount2, ProjectProfileTarget)

        If CKB.CheckState = CheckState.Checked Then
            Msgbox1 = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
            RTB.Refresh()

            ' UsrC is cleared and passed to WriteLock1, then re-read from info byte 4. The lock
            ' counts as done only when that byte reads back 0.
            UsrC = 0
            Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            WriteLock1(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1, UsrC)

            If AutoResult Then Exit Sub
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5E, Hw1)

            If AutoResult Then Exit Sub

            FileLen2 = FileLen("read.tmp")
            BufferA = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FileLen2, "read.tmp", "")
            SizeOfTxFlash = FileLen2
            If BufferA(SizeOfTxFlash) Then
                AutoResult = 1
                Exit Sub
            End If
            UsrC = BufferA(4)
            If CKB.CheckState = CheckState.Checked And UsrC = 0 Then
                Msgbox1 = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Blue)
            Else
                Msgbox1 = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        Msgbox1 = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        RTB.Refresh()

        Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        WriteMVC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)
        If AutoResult Then Exit Sub
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, &H5E, Hw1)

        If AutoResult Then Exit Sub

        'VerifyMVC1
        FileLen2 = FileLen("read.tmp")
        BufferA = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FileLen2, "read.tmp", "")
        SizeOfTxFlash = FileLen2
        If BufferA(SizeOfTxFlash) Then
            AutoResult = 1
            Exit Sub
        End If
        ' The read-back info stores each 4-digit hex text as two bytes, low byte first. For
        ' eModel_Txt "1A2B", byte 8 must equal Hex2Bin("2B") and byte 9 must equal Hex2Bin("1A").
        ' Bytes 10 to 15 check version, checksum and trim the same way.
        If BufferA(8) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And BufferA(9) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And BufferA(10) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And BufferA(11) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And BufferA(12) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And BufferA(13) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And BufferA(14) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) And BufferA(15) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) Then
            ErrorCount3 = 0
        Else
            ErrorCount3 = 1
        End If
        If ErrorCount3 = 0 Then
            Msgbox1 = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Blue)
        Else
            Msgbox1 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Red)
            AutoResult = 1
        End If


        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    ''' <summary>
    ''' Appends the program-verify result and the checksums to the RichTextBox, setting AutoResult 1
    ''' on a program mismatch. The data-flash result and checksum appear only when the parsed flash
    ''' size is below the part's limit (31, 16 or 8); other part strings get neither. Single.Parse
    ''' throws when eSelectFlashSize is not numeric text.
    ''' </summary>
    Sub DisplayResult_DC6288FT32(ByRef RTB As RichTextBox, _
                                 ByRef lCurPos As Long, _
                                 ByVal ProgramStatus As Integer, _
                                 ByVal DataStatus As Integer, _
                                 ByRef Profile As ProjectProfile)
        Dim Msgbox1 As String

        Msgbox1 = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        If ProgramStatus = 0 Then
            Msgbox1 = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Blue)
        Else
            Msgbox1 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Red)
            AutoResult = 1
        End If

        Select Case Profile.eSelectWhichPartNo2
            Case "DC6288FT32"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                    Display_Data_Flash_Result(DataStatus, Msgbox1, lCurPos, RTB)
                End If

            Case "DC6288FT16"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 16 Then
                    Display_Data_Flash_Result(DataStatus, Msgbox1, lCurPos, RTB)
                End If

            Case "DC6288FT8"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 8 Then
                    Display_Data_Flash_Result(DataStatus, Msgbox1, lCurPos, RTB)
                End If
        End Select
        ' eCheckSum(2) is shown as the program checksum and eCheckSum(4) as the data checksum,
        ' each as four hex digits through the same +65536 padding.
        Msgbox1 = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(2) + 65536), 4)

        Select Case Profile.eSelectWhichPartNo2
            Case "DC6288FT32"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                    Msgbox1 = Msgbox1 & vbCrLf & vbCrLf _
                              & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4) + _
                                                                                  65536), 4)
                End If

            Case "DC6288FT16"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 16 Then
                    Msgbox1 = Msgbox1 & vbCrLf & vbCrLf _
                              & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4) + _
                                                                                  65536), 4)
                End If

            Case "DC6288FT8"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 8 Then
                    Msgbox1 = Msgbox1 & vbCrLf & vbCrLf _
                              & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4) + _
                                                                                  65536), 4)
                End If
        End Select

        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    ''' <summary>
    ''' Writes the trim and fixed bytes that Run2_DC6288FT32_P1 uses into the controller buffer,
    ''' shifted by 0x3A00 (14848). Offsets 14854, 14855 and 14856 match bytes 6, 7 and 8; 14878
    ''' matches byte 30; 14932 and 14934 match bytes 84 and 86. The trim program loads at 0x3200,
    ''' and its copy of 14854 goes to 13184 (0x3380, 0x180 past that base). It returns False with
    ''' AutoResult 1 or 27 on failure.
    ''' </summary>
    Function Run4_DC6288FT32_P1(ByVal VOLT_TB As TextBox, ByVal TMPCO_TB As TextBox, _
                                ByRef ProfileTarget As ProjectProfile, _
                                ByRef ProfileController As ProjectProfile) As Boolean
        On Error GoTo L1
        Dim SelectWhichFamilyA As String
        Dim SelectWhichDeviceA As String
        Dim SelectWhichPartNoA As String
        Dim SelectWhichFrequencyA As Single
        Dim i As Long

        SelectWhichFamilyA = ProfileTarget.eSelectWhichFamily
        SelectWhichDeviceA = ProfileTarget.eSelectWhichDevice
        SelectWhichPartNoA = ProfileTarget.eSelectWhichPartNo2
        SelectWhichFrequencyA = ProfileTarget.eSelectWhichFrequency

        If CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage) = 1 Then
            Run4_DC6288FT32_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ProfileController.eFile.eBufferWholeBodyTx(14856) = &H25
        ProfileController.eFile.eBufferWholeBodyTx(14854) = 4
        ProfileController.eFile.eBufferWholeBodyTx(14855) = &H1B

        If Trim_Method Then
            ProfileController.eFile.eBufferWholeBodyTx(14854) = &HFF
            ProfileController.eFile.eBufferWholeBodyTx(14855) = &HFF
        Else
            ProfileController.eFile.eBufferWholeBodyTx(14878) = &H55
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_ft_r1_0.hex", ProfileController, &H3200, "") Then GoTo L1
            If TMPCO_TB.Text <> "" Then
                ProfileController.eFile.eBufferWholeBodyTx(14854) = Hex2Bin(TMPCO_TB.Text)
            End If
            ProfileController.eFile.eBufferWholeBodyTx(13184) = ProfileController.eFile.eBufferWholeBodyTx(14854)

        End If

        ProfileController.eFile.eBufferWholeBodyTx(14932) = &HD5
        ProfileController.eFile.eBufferWholeBodyTx(14934) = &H14
        Return True
L1:
        AutoResult = 27
        Return Nothing
    End Function

    '執行編程＆量測
    Private _
    Sub Run4_DC6288FT32(ByRef RTB As RichTextBox, _
                        ByVal TB As TextBox, _
                        ByVal PLK_CKB As CheckBox, _
                        ByVal CBB As ComboBox, _
                        ByVal QTY_TB As TextBox, _
                        ByVal MSK_TB As TextBox, _
                        ByVal ID_CKB As CheckBox, _
                        ByVal QTY_CKB As CheckBox, _
                        ByVal BUZ_CKB As CheckBox, _
                        ByVal ProgIC As Boolean, _
                        ByVal item As Short, _
                        ByRef TSPB As ToolStripProgressBar, _
                        ByRef TSL As ToolStripStatusLabel, _
                        ByVal TMPCO_TB As TextBox)
        ' Updates controller firmware, sets voltage and channel, power-cycles the IC and trims on
        ' site, then erases, programs, reads back and verifies, optionally locks, and writes and
        ' re-reads customer info. Most failures jump to EndSub so the IC is powered off and
        ' channel 0 selected. AutoResult 3 from the firmware update returns without that cleanup.
        Dim ErrorCount1, ErrorCount2 As Integer
        Dim WriteValue4 As Byte             'LOCK BIT所要寫入的值
        Dim BufferA() As Byte
        Dim GPIO(4) As Byte
        Dim Msgbox1 As String
        Dim lCurPos As Long = 0

        Msgbox1 = ""
        RTB.Text = Msgbox1
        BufferA = New Byte(1) {}

        WriteValue4 = &HFF

        ' The profiles and UI settings are set before any hardware step because the steps below
        ' read ProjectProfileTarget.eVoltage and .ePort.
        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsA(TB, TMPCO_TB)
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        If AutoResult = 3 Then Exit Sub
        If AutoResult Then GoTo EndSub
        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
        If AutoResult Then GoTo EndSub
        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If AutoResult Then GoTo EndSub
        PowerOffOnIC(RTB, lCurPos, 1, 3, ProjectProfileController)
        If AutoResult Then GoTo EndSub
        PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
        If AutoResult Then GoTo EndSub
        InsertvbCrLf(RTB, lCurPos)

        Msgbox1 = "+++++++++++++++++++++++" & vbCrLf & "On-board Trim(On-site). . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        RTB.Refresh()

        '執行Trim
        DoTrimmingTargetIC(RTB, lCurPos, &H28A, BufferA)
        If AutoResult Then GoTo EndSub
        ' The trim reply must start with 0xAA; its bytes 1 and 2 then become eTrimmedValue and
        ' eTempCoef. Any other first byte sets AutoResult 70.
        If BufferA(0) <> &HAA Then
            Msgbox1 = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Red)
            RTB.Refresh()
            AutoResult = 70
            GoTo EndSub
        End If

        With ProjectProfileTarget
            .eTrimIC.eTrimmedValue = BufferA(1)
            .eTrimIC.eTempCoef = BufferA(2)
            TrimByte2Int32(ProjectProfileTarget)
        End With

        Msgbox1 = "Done !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Blue)
        RTB.Refresh()
        InsertvbCrLf(RTB, lCurPos)

        Msgbox1 = "+++++++++++++++++++++++" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        RTB.Refresh()

        ' This board family uses Hw_SettingsB modes 21, 25, 24, 26 and 23 for erase and write,
        ' image read, lock, customer info and info read. Customer info is sent from write4.tmp,
        ' not write.tmp.
        Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 4, "write.tmp", "")
        EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)

        Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, &H4D, BufferA, Hw1)

        ' The verify ranges and result display are the same as in Run3, both computed from
        ' ProjectProfileTarget's sizes and last indexes.
        CalculateCheckSumByDevice(2, BufferA, ProjectProfileTarget)
        ErrorCount1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
        ErrorCount2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
        DisplayResult_DC6288FT32(RTB, lCurPos, ErrorCount1, ErrorCount2, ProjectProfileTarget)

        PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
        If AutoResult Then GoTo EndSub

        If PLK_CKB.CheckState = CheckState.Checked Then
            Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            SetLock(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)
            If AutoResult Then GoTo EndSub
        Else
            ' Without locking, eLock is set to 0x33, the same unlocked value that
            ' Run2_DC6288FT32_P1 puts in byte 40.
            ProjectProfileTarget.eMVC.eLock = &H33
        End If

        Msgbox1 = vbCrLf & vbCrLf & "Verifying Customer Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgbox1, Color.Black)
        RTB.Refresh()
        Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
        WriteMVC1(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)
        If AutoResult Then GoTo EndSub

        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, &H40, &H55, Hw1, 1)
        If AutoResult Then
            GoTo EndSub
        End If


' Reached on every path except the early AutoResult 3 return. It always powers the IC off before
' switching back to channel 0.
EndSub:
        '關閉IC電源
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)

        '切換至Programming Channel
        SelectProgChannel(RTB, lCurPos, 0)
    End Sub

    ''' <summary>
    ''' Builds the same header as Run2 for an output file: reload files, clear the first 1024 bytes,
    ''' run P1, apply LoadProgQty2, save write2.tmp and offer a save dialog. A reload or P1 failure
    ''' exits before any file is written.
    ''' </summary>
    Sub OutFile_DC6288FT32(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, _
                           ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, _
                           ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog, ByVal TMPCO_TB As TextBox)
        Dim EnMark As Long = 0

        If ReloadFile2_DC6288FT32(ProjectProfileTarget) Then Exit Sub
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
        If Not Run2_DC6288FT32_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) Then Exit Sub
        ' Called after P1 so its fixed quantity fields replace whatever P1 wrote for the logged-in
        ' account.
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' Cancelling clears FileName, which sends control to the branch that deletes write2.tmp.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""

        ' Rename looks for write2.tmp in the application directory, so this works only while
        ' ProgramDirectoryPath names that folder. The file is renamed there, copied to the chosen
        ' folder, and the local copy deleted. Any error jumps to L0, which shows an error
        ' message.
        With My.Application.Info
            If Save_DB.FileName <> "" Then
                Rename(.DirectoryPath & "\write2.tmp", .DirectoryPath & "\" & GetFileName(Save_DB.FileName))
                FileCopy_Renamed(.DirectoryPath & "\" & GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
                DeleteFile(.DirectoryPath & "\" & GetFileName(Save_DB.FileName))
            Else
                DeleteFile(.DirectoryPath & "\" & "write2.tmp")
            End If
        End With
        Exit Sub
L0:
        DisplayErrMessage(ShowMsgMode, "Output File Save Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds the text forms of model, version and checksum. The checksum helper and its limit
    ''' (31, 16 or 8) follow the part string, and an unknown part string leaves eCheckSum_Txt
    ''' unchanged. eTrim_Txt is rebuilt from eFacTrim only when TrimOE_Enable is set.
    ''' </summary>
    Private _
    Sub UPdateCustomerInfo_DC6288FT32(ByRef Profile As ProjectProfile)
        Profile.eMVC.eModel_Txt = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        Profile.eMVC.eVersion_Txt = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)

        Select Case Profile.eSelectWhichPartNo2
            Case "DC6288FT32"
                Cal_CheckSum_A(Profile.eFlashSize.eSelectFlashSize, 31, Profile.eMVC.eCheckSum, Profile.eMVC.eCheckSum_Txt)
            Case "DC6288FT16"
                Cal_CheckSum_B(Profile.eFlashSize.eSelectFlashSize, 16, Profile.eMVC.eCheckSum, Profile.eMVC.eCheckSum_Txt)
            Case "DC6288FT8"
                Cal_CheckSum_B(Profile.eFlashSize.eSelectFlashSize, 8, Profile.eMVC.eCheckSum, Profile.eMVC.eCheckSum_Txt)
        End Select

        If TrimOE_Enable Then
            Profile.eMVC.eTrim_Txt = Right(Hex(Profile.eMVC.eFacTrim + 65536), 4)
        End If
    End Sub

    ''' <summary>
    ''' Writes 32 text bytes at 48 to 79 as two 16-byte spans. The part name starts at 48, then come
    ''' model at 64 to 67, a colon (0x3A) at 68, version at 69 to 72, a colon at 73, the checksum
    ''' from 74, and 'F' or 'O' at 79 depending on Trim_Method. The space fill uses fixed indexes
    ''' while the fields use StrAddr offsets, so they line up only with StrAddr 0, the value passed
    ''' here.
    ''' </summary>
    Private _
    Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, _
                                   ByRef BufferA() As Byte, _
                                   ByVal StrAddr As Integer)
        Dim i, j As Integer

        With Profile
            For j = 48 To 79
                BufferA(j) = &H20
            Next
            '顯示Project ID
            i = StrAddr + 48
            Select Case .eSelectWhichPartNo2
                Case "DC6288FT32"
                    StringToCharArray("DC6288FT32", i, BufferA)
                Case "DC6288FT16"
                    StringToCharArray("DC6288FT16", i, BufferA)
                Case "DC6288FT8"
                    StringToCharArray("DC6288FT8", i, BufferA)
            End Select
            PutProjectID_to_LCD(BufferA)

            '顯示Customer Info: Model
            StringToCharArray(Right(Hex(.eMVC.eCustModel + 65536), 4), StrAddr + 64, BufferA)
            BufferA(StrAddr + 68) = &H3A
            '顯示Customer Info: Version
            StringToCharArray(Right(Hex(.eMVC.eCustVersion + 65536), 4), StrAddr + 69, BufferA)
            BufferA(StrAddr + 73) = &H3A
            '顯示Customer Info: CheckSum
            i = StrAddr + 74
            Select Case .eSelectWhichPartNo2
                Case "DC6288FT32"
                    Update_CS_to_BufferWholeBodyTx_A(31, Profile, BufferA, i)
                Case "DC6288FT16"
                    Update_CS_to_BufferWholeBodyTx_B(16, Profile, BufferA, i)
                Case "DC6288FT8"
                    Update_CS_to_BufferWholeBodyTx_B(8, Profile, BufferA, i)
            End Select

            i = StrAddr + 79
            If Trim_Method Then
                StringToCharArray("F", i, BufferA)
            Else
                StringToCharArray("O", i, BufferA)
            End If
        End With
    End Sub

    ''' <summary>
    ''' When checked, byte 99 becomes 0 and the mask text is read as four 2-character pieces into
    ''' bytes 100 to 103, so "12345678" gives "12", "34", "56" and "78". When unchecked, all five
    ''' bytes are set to 0xFF.
    ''' </summary>
    Private _
    Sub LoadCheckID(ByRef StrA As String, _
                    ByVal ID_CKB As CheckBox, _
                    ByRef BufferA() As Byte)
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferA(99) = 0
            BufferA(100) = Hex2Bin(Left(StrA, 2))
            BufferA(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferA(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferA(103) = Hex2Bin(Right(StrA, 2))
        Else
            BufferA(99) = &HFF
            BufferA(100) = &HFF
            BufferA(101) = &HFF
            BufferA(102) = &HFF
            BufferA(103) = &HFF
        End If
    End Sub

    ''' <summary>
    ''' When enabled, byte 97 becomes 0 and the quantity becomes a 9-digit decimal string by adding
    ''' 100000000. For "1234" that is "100001234", so bytes 132 to 135 get the digit pairs "00",
    ''' "00", "12", "34" through Hex2Bin. CInt throws on non-numeric text.
    ''' </summary>
    Private _
    Sub LoadProgQty(ByRef StrA As String, _
                    ByVal QTY_CKB As CheckBox, _
                    ByRef BufferA() As Byte)
        Dim i As Long
        Dim j As Long
        Dim k As String

        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(97) = 0
            BufferA(132) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))
            BufferA(133) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))
            BufferA(134) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))
            BufferA(135) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))

            ' The checksum adds the 126 bytes 0x80 to 0xFD plus 10 and keeps four hex digits, high
            ' byte in 254 and low byte in 255. The largest possible sum, 126 × 255 + 10 = 32140,
            ' stays below 65536.
            For i = &H80 To &HFD
                j += BufferA(i)
            Next

            j += 10
            k = Right(Hex(j + 65536), 4)
            BufferA(254) = Hex2Bin(Left(k, 2))
            BufferA(255) = Hex2Bin(Right(k, 2))

            ' Both branches end by copying bytes 0x80 to 0xFF into 0x100 to 0x17F, so the second
            ' copy always matches the first after this call.
            For i = &H80 To &HFF
                BufferA(i + 128) = BufferA(i)
            Next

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
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets the output-file form of the quantity block: byte 97 is 0x80, the count and checksum
    ''' bytes are 0xFF, and the same 0x80 to 0xFF block is copied to 0x100 to 0x17F.
    ''' </summary>
    Private _
    Sub LoadProgQty2(ByRef BufferA() As Byte)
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
        Next
    End Sub

    ''' <summary>
    ''' Returns the timeout in tenths: (0.34 + 24 / f + 3.5) × 10, truncated. For f = 12 this is
    ''' 5.84, giving 58; for f = 24 it is 4.84, giving 48.
    ''' </summary>
    Private _
    Function CalTimeout_DC6288FT32(ByVal sSelectWhichFrequency As Single) As Integer
        Dim TimeOut_tmp As Single
        TimeOut_tmp = 0.34 + (12 / sSelectWhichFrequency * 2) + 3.5
        Return Int(TimeOut_tmp * 10)
    End Function

    ''' <summary>
    ''' Return codes are 0 for success, 1 for a program check, 2 for a program load, 3 for a data
    ''' check, 4 for a data load and 5 for a custom load. The first failure returns and skips later
    ''' files, and an empty file name skips its step. Checks read names and sizes from Profile, but
    ''' the loaders and the customer-info refresh act on ProjectProfileTarget, which every call here
    ''' passes as Profile.
    ''' </summary>
    Function ReloadFile2_DC6288FT32(ByRef Profile As ProjectProfile) As Integer
        Dim SelectWhichFamilyA As String
        Dim SelectWhichDeviceA As String
        Dim SelectWhichPartNoA As String
        SelectWhichFamilyA = Profile.eSelectWhichFamily
        SelectWhichDeviceA = Profile.eSelectWhichDevice
        SelectWhichPartNoA = Profile.eSelectWhichPartNo2

        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            If CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Public1.ProjectProfileTarget.eFile.eFillNotUsedByteProgram, NowCheckSum(1)) Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            End If
            If LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                LoadFileProgramSubProcedure3(ProjectProfileTarget)
            Else
                Return 2
            End If
            ' The customer-info text is refreshed after each successful load, so checksums reflect
            ' whichever files have been loaded so far.
            UPdateCustomerInfo_DC6288FT32(ProjectProfileTarget)
        End If

        If Profile.eFile.eSelectedFileNameData <> "" Then
            If CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, NowCheckSum(3)) Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            End If
            If LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
                LoadFileDataSubProcedure3(ProjectProfileTarget)
            Else
                Return 4
            End If
            UPdateCustomerInfo_DC6288FT32(ProjectProfileTarget)
        End If

        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            ' The expected custom-file size comes from the family, device and part strings, and
            ' only a return of exactly 1 counts as failure.
            If LoadFileCustomSubProcedure(ProjectProfileTarget, CustomFileSize(SelectWhichFamilyA, SelectWhichDeviceA, SelectWhichPartNoA)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            End If
            UPdateCustomerInfo_DC6288FT32(ProjectProfileTarget)
        End If
        Return 0
    End Function

End Module
