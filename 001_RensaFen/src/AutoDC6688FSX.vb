' Drives a programming run for one device family across several ISP board types, and builds the
' settings image that goes with the program and data files. RunT_DC6688FSX first reloads the
' selected program, data and custom files into ProjectProfileTarget. It then picks a flow by board
' name: a controller flow (Run4 or Run8), an older USB flow (Run3), or a flow that writes a
' settings image to the board and then programs the IC (Run2). Run2_DC6688FSX_P1 and its loaders
' assemble that image byte by byte in eBufferWholeBodyTx, and it is saved as write.tmp. Steps
' report through the shared AutoResult code, where 0 is success, and append progress text to a
' RichTextBox at a position carried in lCurPos.
Imports System.Threading

Module AutoDC6688FSX
    ''' <summary>
    ''' Entry point for a programming run; returns the reload error code (1 to 5) before any
    ''' hardware is touched, otherwise the AutoResult left by the chosen flow. A board name that
    ''' matches none of the branches runs nothing and returns 0.
    ''' </summary>
    Function RunT_DC6688FSX(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                            ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox,
                            ByVal ProgIC As Boolean, ByVal item As Short) As Integer
        ' AutoResult must start at 0 because every later step only adds failures to it and the
        ' sub-flows test it to decide whether to continue.
        AutoResult = 0
        Dim ret As Integer
        ret = ReloadFile2_DC6688FSX(ProjectProfileTarget)
        If ret <> 0 Then
            Return ret
        End If
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' GetUSBsubID writes its status into AutoResult by reference; a nonzero status skips
            ' both flows and is returned as is.
            GetUSBsubID(AutoResult)
            If AutoResult = 0 Then
                ' On this board the USB sub-ID decides the flow: a match with the stored board ID
                ' goes to the controller flows, any other ID falls back to the older Run3
                ' sequence.
                If USBSubID_Txt = Chip_Board.BD_ID(6)(3) Then
                    ' CFU_en chooses the one-page configuration flow (Run8) over the step-by-step
                    ' Run4 sequence.
                    If CFU_en Then
                        UI_SettingsB(VOLT_TB)
                        Run8(Auto_RTB, OnePageConfig_UI)
                    Else
                        Run4_DC6688FSX(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
                    End If
                Else
                    Run3_DC6688FSX(Auto_RTB, PLK_CKB, DLK_CKB)
                End If
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            If CFU_en Then
                UI_SettingsB(VOLT_TB)
                Run8(Auto_RTB, OnePageConfig_UI)
            Else
                Run4_DC6688FSX(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                                Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                                Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688FSX(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If
        Return AutoResult
    End Function
    ''' <summary>
    ''' Builds the settings image and, unless GenTmp is set, sends it to the board through P2 and
    ''' optionally programs the IC through P3. P4 must run before P1 because P1 copies ProgUserID,
    ''' read from the device, into byte 0x1F of the image.
    ''' </summary>
    Sub Run2_DC6688FSX(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                          ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox,
                          ByVal ProgIC As Boolean, ByVal item As Short)
        ' AutolCurPos is shared text position state; it is reset so the RichTextBox output for
        ' this run starts at the top.
        AutolCurPos = 0
        Err_ShowEn = True
        ' GenTmp False is a full hardware run; GenTmp True only produces write.tmp and touches no
        ' device.
        If GenTmp = False Then
            AutolCurPos = Run2_DC6688FSX_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then
                Exit Sub
            End If
            ' ClrSLInfoB is given the first 1024 bytes of the transmit buffer and 0xFF, so bytes
            ' that P1 does not set keep that fill value.
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
            If Run2_DC6688FSX_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
                ' OwTmpF is another gate after write.tmp is saved; a False result ends the run
                ' before any USB transfer.
                If OwTmpF() = False Then
                    Exit Sub
                End If
                AutolCurPos = Run2_DC6688FSX_P2(AutolCurPos, RTB, ProjectProfileTarget)
                ' The IC itself is programmed only when the image transfer succeeded and the
                ' caller asked for it through ProgIC.
                If AutoResult = 0 And ProgIC = True Then
                    AutolCurPos = Run2_DC6688FSX_P3(AutolCurPos, RTB, item)
                End If
            End If
        Else
            ' With no device read in this branch, the user ID byte is forced to 0xFF before P1
            ' copies it into the image.
            ProgUserID = &HFF
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
            If Run2_DC6688FSX_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the settings image from the UI controls and the profile; returns False and sets
    ''' AutoResult to 1 on a bad voltage, or to 27 on any runtime error through the On Error
    ''' handler.
    ''' </summary>
    Private Function Run2_DC6688FSX_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                                      ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByRef Profile As ProjectProfile) As Boolean
        On Error GoTo L0
        Dim SelectWhichFamily As String = Profile.eSelectWhichFamily
        Dim SelectWhichDevice As String = Profile.eSelectWhichDevice
        Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
        Dim SelectWhichFrequency As Single = Profile.eSelectWhichFrequency
        If CheckVoltageTextBox(VOLT_TB, Profile.eVoltage) = 1 Then
            Run2_DC6688FSX_P1 = False
            AutoResult = 1
            Exit Function
        End If
        ' Byte 0x28 starts at 0x33 and each lock box clears one nibble pair: program lock alone
        ' gives 0x33 And 0x03 = 0x03, data lock alone gives 0x33 And 0x30 = 0x30, and both give
        ' 0x03 And 0x30 = 0x00.
        Profile.eFile.eBufferWholeBodyTx(&H28) = &H33
        If PLK_CKB.CheckState = CheckState.Checked Then
            Profile.eFile.eBufferWholeBodyTx(&H28) = (Profile.eFile.eBufferWholeBodyTx(&H28) And &H3)
        End If
        If DLK_CKB.CheckState = CheckState.Checked Then
            Profile.eFile.eBufferWholeBodyTx(&H28) = (Profile.eFile.eBufferWholeBodyTx(&H28) And &H30)
        End If
        Profile.eFile.eBufferWholeBodyTx(&H8) = &HC
        ' The selected combo item is read as a count SPT; bytes 0x10 onwards get SPT entries of
        ' 0x00 and the rest up to 0x19 get 0xFF, so SPT = 3 gives 0x10-0x12 = 0x00 and 0x13-0x19 =
        ' 0xFF.
        Dim SPT As Long = DEV_CBB.SelectedItem
        Dim i As Long
        For i = 0 To SPT - 1
            Profile.eFile.eBufferWholeBodyTx(&H10 + i) = &H0
        Next
        For i = SPT To 10 - 1
            Profile.eFile.eBufferWholeBodyTx(&H10 + i) = &HFF
        Next
        LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)
        StoreCustomerInfoB_SL_V2_0(Profile, Profile, &H0) 'store before LCDisplay
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)
        Profile.eFile.eBufferWholeBodyTx(&H50) = LoadProgramVoltage(Profile.eVoltage)
        ' The oscillator value is split into two bytes through a five-digit hex string: i = 0x1234
        ' gives 70196 = "11234", so 0x58 receives "12" and 0x59 receives "34". This holds while i
        ' stays below 65536.
        i = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        Profile.eFile.eBufferWholeBodyTx(&H58) = Hex2Bin(Mid(Hex(Int(i) + 65536), 2, 2))
        Profile.eFile.eBufferWholeBodyTx(&H59) = Hex2Bin(Right(Hex(Int(i) + 65536), 2))
        ' The quantity and check-ID fields are filled only for certain login accounts; for other
        ' accounts those bytes keep the 0xFF fill from ClrSLInfoB.
        If frm_login.Account = "develop" Or frm_login.Account = "tester01" Or frm_login.Account = "tester02" Then
            LoadProgQty(QTY_TB.Text, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If
        If frm_login.Account = "develop" Or frm_login.Account = "tester01" Then
            LoadCheckID(MSK_TB.Text, ID_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If
        Profile.eFile.eBufferWholeBodyTx(&H1F) = ProgUserID
        ' Byte 0x55 holds 0xFF when the buzzer box is checked and 0x55 otherwise.
        If BUZ_CKB.Checked = True Then
            Profile.eFile.eBufferWholeBodyTx(&H55) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(&H55) = &H55
        End If
        ' The remaining fixed fields, pin location, signature and project ID, are written last.
        ' Any runtime error up to here jumps to L0.
        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, &H0)
        Profile.eFile.eBufferWholeBodyTx(&H54) = 213
        Profile.eFile.eBufferWholeBodyTx(&H56) = 20
        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)

        Return True
L0:
        AutoResult = 27
        Return False
    End Function
    ''' <summary>
    ''' Sends write.tmp to the board over USB and reads it back as read.tmp, then compares the two
    ''' files. The position is returned only on full success; every early exit returns 0, and
    ''' callers store that 0 into AutolCurPos.
    ''' </summary>
    Private Function Run2_DC6688FSX_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
        Dim status As Integer
        Dim ret As Integer
        Dim temp As String = ""
        RTB.Text = temp
        ' DN_mcs_A runs first with two setting files; its failure, reported through AutoResult,
        ' stops the transfer before the device is opened.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then
            Exit Function
        End If
        temp = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
        RTB.Refresh()
        Application.DoEvents()
        CommandCalBufferB_w(1, Profile)
        ' The lock buffer is built twice, once for writing and once for reading, and saved as
        ' command.tmp and command2.tmp for the USB routine to pick up.
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        ' The length is taken before the transfer; it later sizes both the read-back buffer and
        ' the verify range.
        Dim FL As Long = FileLen("write.tmp")
        status = OpenDevice(B_Description, B_Serial, &H2)
        ' A failure inside the open device sets AutoResult 2 and closes the device. A failure to
        ' open at all sets AutoResult 3, shows the board error, and has nothing to close.
        If status = 0 Then
            ret = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If ret Then
                temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Function
            End If
        Else
            ShowErrA(status, Profile.eMSG_ISPBoard, Err_ShowEn)
            temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        ' The fixed wait and reset before CloseDevice give the board time after the transfer; the
        ' 1300 ms also appears as the reset argument.
        Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()
        Dim ReadBuf() As Byte
        ReadBuf = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, FL, "read.tmp", "")
        ' The byte at index FL, one past the file data, is read as a status flag from
        ' ReadBinaryToBuffer; a nonzero value counts as a read failure.
        If ReadBuf(FL) <> 0 Then
            AutoResult = 1
        Else
            ' DC_Verify is given the length in 16-byte rows: a 1024-byte file gives 64 rows,
            ' compared from row 0 to row 63.
            Dim VP As Integer = DC_Verify(FL / 16, "write.tmp", "read.tmp", 0, (FL / 16) - 1, 1)
            temp = vbCrLf & vbCrLf & "Verifying Image File. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
            If VP = 0 Then
                temp = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Blue)
            Else
                temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
            End If
            If VP <> 0 Then
                AutoResult = 1
            Else
                ' The log entry is written only when the verify passed and no earlier step set
                ' AutoResult.
                If AutoResult = 0 Then
                    Add_LogFile()
                End If
                RTB.Refresh()
                Application.DoEvents()
                Run2_DC6688FSX_P2 = lCurPos
            End If
        End If
    End Function
    ''' <summary>
    ''' Programs the target IC through the board using the lock command for item and a timeout
    ''' derived from the global clock frequency; failures set AutoResult 2 (device error, after a
    ''' reset) or 3 (open error).
    ''' </summary>
    Private Function Run2_DC6688FSX_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim VP As Integer
        Dim temp As String = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()
        ' command.tmp is overwritten here with the IC lock command, replacing the one P2 saved.
        CommandCalBufferLock(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim TimeOut As Integer
        TimeOut = CalTimeout_DC6688FSX(SelectWhichFrequency)
        Dim status As Integer = OpenDevice(B_Description, B_Serial, &HB)
        If status = 0 Then
            VP = hardware_settings_usb_DC6688FSX(item, MSG_ISPBoard, TimeOut, 0, "write.tmp", "read.tmp")
            ' Only a zero status counts as success. The result itself is shown on the board LEDs,
            ' so the text only reports that the transfer finished.
            If VP Then
                ResetXilinx(20, 1300)
                CloseDevice()
                temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            Else
                temp = "Done !!" & vbCrLf & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Blue)
                temp = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
                RTB.Refresh()
            End If
        Else
            'show error code if available
            ShowErrA(status, MSG_ISPBoard, True)
            temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        CloseDevice()
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Run2_DC6688FSX_P3 = lCurPos
    End Function
    ''' <summary>
    ''' Reads the device's 128-byte info block and keeps byte 31 as the user ID for the image.
    ''' ReadSID starts with two elements, so the index 31 read relies on the ByRef call replacing
    ''' the array; on failure ProgUserID keeps its earlier value.
    ''' </summary>
    Private Function Run2_DC6688FSX_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim ReadSID(1) As Byte
        Read_AT29LV_128byte(lCurPos, RTB, ReadSID)
        If AutoResult = 0 Then
            ProgUserID = ReadSID(31)
        End If
        Run2_DC6688FSX_P4 = lCurPos
    End Function
    ''' <summary>
    ''' Older USB board sequence: erase and write, read back and verify, optional lock with
    ''' read-back, then write and check customer info. It works from write.tmp already in the
    ''' working folder, and each hardware step is preceded by the Hw_SettingsB mode it needs.
    ''' </summary>
    Sub Run3_DC6688FSX(ByRef RTB As RichTextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox)
        Dim VP1, VP2 As Integer
        Dim temp As String = ""
        RTB.Text = temp
        Dim lCurPos As Long = 0 'Record position of RichTextBox (we can add text in rich text box by InsertTextInRTB())
        Dim FL As Long 'Record length of Binary file
        Dim FillDat As Byte = &HFF 'Record Filling Byte
        Dim UB As Byte
        Dim ReadSID(1) As Byte

        temp = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
        RTB.Refresh()
        FL = FileLen("write.tmp")  'Get Binary-file's length

        Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") '1: CHECK VCC

        EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") '5:READ MVC

        ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, ReadSID, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If
        CalculateCheckSumByDevice(2, ReadSID, ProjectProfileTarget)
        ' VP1 compares from offset 0x40 to the end of the program buffer and VP2 compares the
        ' first 0x40 bytes. DisplayResult_DC6688FSX reports VP1 as program flash and VP2 as data
        ' flash.
        VP1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", &H40, ProjectProfileTarget.eFile.eLastBufferProgramIndex + &H40 - 1, 1)
        VP2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", &H0, &H40 - 1, 1)
        DisplayResult_DC6688FSX(RTB, lCurPos, VP1, VP2, ProjectProfileTarget)


        'Verifying Lock
        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            temp = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
            RTB.Refresh()

            ' UB starts at 0xFF and each checked lock box keeps one nibble: program lock gives
            ' 0x0F, data lock gives 0xF0, and both give 0x00.
            UB = FillDat

            If PLK_CKB.CheckState = CheckState.Checked Then
                UB = (UB And &HF)
            End If

            If DLK_CKB.CheckState = CheckState.Checked Then
                UB = (UB And &HF0)
            End If

            Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") '4:Set LOCK

            WriteLock1(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1, UB)
            If AutoResult <> 0 Then
                Exit Sub
            End If

            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") '3:READ mode2

            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, &H48, &H5E, Hw1)
            If AutoResult <> 0 Then
                Exit Sub
            End If

            FL = FileLen("read.tmp")
            ReadSID = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FL, "read.tmp", "")
            ' Same status convention as the image read: the byte after the file data must be 0.
            If ReadSID(FL) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            ' The low nibble of byte 4 is checked for PLK_CKB and the high nibble (PLock) for
            ' DLK_CKB, and a nibble of 0 counts as locked. With both boxes checked, both nibbles
            ' must be 0 to report Done.
            UB = (ReadSID(4) And &HF)
            ' Integer division by 0x10 takes the high nibble, so a read byte of 0x30 gives UB = 0
            ' and PLock = 3.
            Dim PLock As Byte = ReadSID(4) \ &H10

            If (PLK_CKB.CheckState <> CheckState.Checked Or UB = 0) And (DLK_CKB.CheckState <> CheckState.Checked Or PLock = 0) Then
                temp = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Blue)
            Else
                temp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
                AutoResult = 1
            End If

            'show new text
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If


        'VerifyingCustomerInfo
        temp = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
        RTB.Refresh()

        Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") '6:WriteMVC

        WriteMVC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") '3:READ mode2

        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, &H48, &H5E, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If
        FL = FileLen("read.tmp")
        ReadSID = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FL, "read.tmp", "")
        If ReadSID(FL) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        Dim VP As Integer
        ' Each 4-hex-digit customer field is stored low byte first: eModel_Txt "12AB" must read
        ' back as byte 0x08 = 0xAB and byte 0x09 = 0x12. Version and checksum follow at 0x0A-0x0B
        ' and 0x0C-0x0D.
        If (CLng(ReadSID(&H8))) = (Hex2Bin(Right(ProjectProfileTarget.eMVC.eModel_Txt, 2))) And (CLng(ReadSID(&H9))) = (Hex2Bin(Left(ProjectProfileTarget.eMVC.eModel_Txt, 2))) _
                And (CLng(ReadSID(&HA))) = (Hex2Bin(Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2))) And (CLng(ReadSID(&HB))) = (Hex2Bin(Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2))) _
                And (CLng(ReadSID(&HC))) = (Hex2Bin(Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2))) And (CLng(ReadSID(&HD))) = (Hex2Bin(Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2))) Then VP = 0 Else VP = 1
        If VP = 0 Then
            temp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Blue)
        Else
            temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
            AutoResult = 1
        End If

        'show new text
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Reports the two verify results and the program and data checksums. A nonzero status prints
    ''' Failed and sets AutoResult 1, but the report still continues so both results are shown.
    ''' </summary>
    Sub DisplayResult_DC6688FSX(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal ProgramStatus As Integer, ByVal DataStatus As Integer, ByRef Profile As ProjectProfile)
        Dim temp As String

        temp = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)

        If ProgramStatus = 0 Then
            temp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Blue)
        Else
            temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
            AutoResult = 1
        End If

        temp = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)

        If DataStatus = 0 Then
            temp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Blue)
        Else
            temp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Red)
            AutoResult = 1
        End If

        ' Right(Hex(...), 4) does not pad, so a checksum of 0x1F prints as 0x1F rather than
        ' 0x001F; larger values keep only their last four hex digits.
        temp = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub


    ''' <summary>
    ''' Maps the clock frequency to a write divider byte. Only 4 has its own value; 12 and every
    ''' other frequency share the default. The Single frequency is converted to UInteger by rounding
    ''' before the match.
    ''' </summary>
    Private Function FTDI_DIV_DC6688FSX_Wr(ByVal Freq As UInteger) As UInteger
        Select Case Freq
            Case 4
                FTDI_DIV_DC6688FSX_Wr = &HAA
            Case 12
                FTDI_DIV_DC6688FSX_Wr = &H55
            Case Else
                FTDI_DIV_DC6688FSX_Wr = &H55
        End Select
    End Function

    ''' <summary>
    ''' Read-side counterpart of the write divider with the same case layout: 4 has its own value,
    ''' and everything else uses the value for 12.
    ''' </summary>
    Public Function FTDI_DIV_DC6688FSX_Rd(ByVal Freq As UInteger) As UInteger
        Select Case Freq
            Case 4
                FTDI_DIV_DC6688FSX_Rd = &HA8
            Case 12
                FTDI_DIV_DC6688FSX_Rd = &H67
            Case Else
                FTDI_DIV_DC6688FSX_Rd = &H67
        End Select
    End Function
    ''' <summary>
    ''' Checks the voltage and then stamps three controller fields at 0x3A08, 0x3A54 and 0x3A56;
    ''' these carry the same values that P1 writes at 0x08, 0x54 and 0x56 of the target image,
    ''' shifted by 0x3A00.
    ''' </summary>
    Function Run4_DC6688FSX_P1(ByVal VOLT_TB As TextBox, ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
        On Error GoTo L0
        Dim SelectWhichFamily As String = ProfileTarget.eSelectWhichFamily
        Dim SelectWhichDevice As String = ProfileTarget.eSelectWhichDevice
        Dim SelectWhichPartNo2 As String = ProfileTarget.eSelectWhichPartNo2
        Dim SelectWhichFrequency As Single = ProfileTarget.eSelectWhichFrequency
        If CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage) = 1 Then
            Run4_DC6688FSX_P1 = False
            AutoResult = 1
            Exit Function
        End If
        ProfileController.eFile.eBufferWholeBodyTx(&H3A08) = &HC
        ProfileController.eFile.eBufferWholeBodyTx(&H3A54) = 213
        ProfileController.eFile.eBufferWholeBodyTx(&H3A56) = 20
        Return True
L0:
        AutoResult = 27
        Return False
    End Function
    ''' <summary>
    ''' Controller-board sequence: firmware update, supply voltage, channel select, power-up, erase
    ''' and write, read-back verify, optional lock, then customer info. Apart from the AutoResult =
    ''' 3 exit after the firmware update, every path ends at L0, so the IC is powered off and the
    ''' channel reset to 0 on success as well.
    ''' </summary>
    Private Sub Run4_DC6688FSX(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                      ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short)
        Dim VP1, VP2 As Integer
        Dim temp As String = ""
        RTB.Text = temp
        Dim lCurPos As Long = 0 'Record position of RichTextBox (we can add text in rich text box by InsertTextInRTB())
        Dim FL As Long 'Record length of Binary file
        Dim FillDat As Byte = &HFF 'Record Filling Byte
        Dim UB As Byte
        Dim ReadSID(1) As Byte
        Dim ConfigFuse(4) As Byte

        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsB(TB)

        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' AutoResult 3 leaves at once without the L0 cleanup, because no channel has been selected
        ' or powered yet.
        If AutoResult = 3 Then
            Exit Sub
        Else
            If AutoResult <> 0 Then
                GoTo L0
            End If
        End If

        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
        If AutoResult <> 0 Then
            GoTo L0
        End If

        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If AutoResult <> 0 Then
            GoTo L0
        End If

        PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
        If AutoResult <> 0 Then
            GoTo L0
        End If

        InsertvbCrLf(RTB, lCurPos)
        temp = "+++++++++++++++++++++++" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
        RTB.Refresh()

        Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 3, "write.tmp", "")
        ' The write and read steps take divider bytes picked by the target's clock frequency
        ' through the two FTDI_DIV functions.
        EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688FSX_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1)

        Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688FSX_Rd(ProjectProfileTarget.eSelectWhichFrequency), ReadSID, Hw1)
        CalculateCheckSumByDevice(2, ReadSID, ProjectProfileTarget)
        VP1 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", &H40, ProjectProfileTarget.eFile.eLastBufferProgramIndex + &H40 - 1, 1)
        VP2 = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", &H0, &H40 - 1, 1)
        DisplayResult_DC6688FSX(RTB, lCurPos, VP1, VP2, ProjectProfileTarget)
        ' The IC is power-cycled after verification with different arguments than the first
        ' power-up; its failure skips locking and customer info.
        PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
        If AutoResult <> 0 Then
            GoTo L0
        End If

        ' eLock starts at 0x33 and keeps the opposite nibble from UB: program lock gives UB = 0x0F
        ' and eLock = 0x30, data lock gives UB = 0xF0 and eLock = 0x03, and both give 0x00 for
        ' each.
        ProjectProfileTarget.eMVC.eLock = &H33

        'VerifyingLock
        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            UB = FillDat
            If PLK_CKB.CheckState = CheckState.Checked Then
                UB = (UB And &HF)
                ProjectProfileTarget.eMVC.eLock = (ProjectProfileTarget.eMVC.eLock And &HF0)
            End If

            If DLK_CKB.CheckState = CheckState.Checked Then
                UB = (UB And &HF0)
                ProjectProfileTarget.eMVC.eLock = (ProjectProfileTarget.eMVC.eLock And &HF)
            End If

            Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            SetLock2(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688FSX_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1, UB)
            If AutoResult <> 0 Then
                GoTo L0
            End If
        End If

        'VerifyingCustomerInfo

        temp = vbCrLf & vbCrLf & "Verifying Customer Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, temp, Color.Black)
        RTB.Refresh()
        ' Customer info is written from write4.tmp rather than write.tmp, then read back through
        ' GetProductInfo1.
        Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
        WriteMVC1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688FSX_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1)
        If AutoResult <> 0 Then
            GoTo L0
        End If

        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, &H40, FTDI_DIV_DC6688FSX_Rd(ProjectProfileTarget.eSelectWhichFrequency), Hw1, &H0)
        If AutoResult <> 0 Then
            GoTo L0
        End If
' Cleanup reached by fall-through on success and by GoTo on failure: power off, then channel 0.
L0:
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)

    End Sub
    ''' <summary>
    ''' Builds the settings image with quantity programming disabled and lets the user save it as a
    ''' .bin file. Nothing is written when the reload or P1 fails.
    ''' </summary>
    Sub OutFile_DC6688FSX(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox,
                          ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim DirectoryPath As String = My.Application.Info.DirectoryPath
        Dim GenProgQty As Long = 0
        If ReloadFile2_DC6688FSX(ProjectProfileTarget) <> 0 Then Exit Sub
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
        ' P1 runs before the On Error handler is set, so its own handler covers errors here and L0
        ' does not.
        If Run2_DC6688FSX_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = False Then Exit Sub

        ' LoadProgQty2 overrides whatever quantity fields P1 wrote, so the saved file never
        ' carries a quantity from the UI.
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' A cancelled dialog blanks the file name, which sends the flow to the branch that only
        ' deletes the temp file.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            ' write2.tmp is saved under ProgramDirectoryPath but renamed under the application
            ' directory, so both paths must point to the same folder. The file is renamed there,
            ' copied to the chosen folder, and the local copy deleted.
            Rename(DirectoryPath & "\write2.tmp", DirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(DirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(DirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
L0:
        ' Any error during the dialog, rename or copy shows a message and removes write2.tmp; the
        ' renamed copy is not removed here.
        DisplayErrMessage(ShowMsgMode, "Output File Save Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
        DeleteFile(DirectoryPath & "\write2.tmp")
    End Sub

    ''' <summary>
    ''' Refreshes the customer text fields as four hex digits with leading zeros: adding 0x10000
    ''' before Hex and keeping the last four digits turns 0x12 into "0012".
    ''' </summary>
    Private Sub UPdateCustomerInfo_DC6688FSX(ByRef Profile As ProjectProfile)
        Profile.eMVC.eModel_Txt = Right(Hex(Profile.eMVC.eCustModel + &H10000), 4)
        Profile.eMVC.eVersion_Txt = Right(Hex(Profile.eMVC.eCustVersion + &H10000), 4)
        Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)
    End Sub

    ''' <summary>
    ''' Fills the 32 display bytes from 0x30 to 0x4F with ASCII spaces, then writes the device label
    ''' at StrAddr + 0x30 and three 4-digit fields separated by colons (0x3A). The layout is model
    ''' at +0x40, version at +0x45 and checksum at +0x4A. The blanking loop ignores StrAddr, so the
    ''' layout only lines up when StrAddr is 0, as every shown caller passes.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, Optional ByVal StrAddr As Integer = 0)
        Dim i As Integer
        For i = &H30 To (&H4F)
            BufferA(i) = &H20
        Next
        i = StrAddr + &H30
        Dim S_TMP As String = "DC6688F62SX"
        StringToCharArray(S_TMP, i, BufferA)

        ' PutProjectID_to_LCD runs between the label and the model field, so the model, version
        ' and checksum written after it take those positions.
        PutProjectID_to_LCD(BufferA)
        S_TMP = Right(Hex(Profile.eMVC.eCustModel + &H10000), 4)
        i = StrAddr + &H40
        StringToCharArray(S_TMP, i, BufferA)

        BufferA(StrAddr + &H44) = &H3A
        S_TMP = Right(Hex(Profile.eMVC.eCustVersion + &H10000), 4)
        i = StrAddr + &H45
        StringToCharArray(S_TMP, i, BufferA)

        BufferA(StrAddr + &H49) = &H3A
        S_TMP = Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)
        i = StrAddr + &H4A
        StringToCharArray(S_TMP, i, BufferA)
    End Sub

    ''' <summary>
    ''' Stores the check ID from an eight-character hex string: "1A2B3C4D" gives bytes 0x64-0x67 =
    ''' 1A, 2B, 3C, 4D, with 0x63 = 0x00 as the enable marker. When unchecked, all five bytes are
    ''' 0xFF. A shorter string makes the Mid and Right pairs overlap.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox, ByRef BufferA() As Byte)
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferA(&H63) = &H0
            BufferA(&H64) = Hex2Bin(Left(StrA, 2))
            BufferA(&H65) = Hex2Bin(Mid(StrA, 3, 2))
            BufferA(&H66) = Hex2Bin(Mid(StrA, 5, 2))
            BufferA(&H67) = Hex2Bin(Right(StrA, 2))
        Else
            BufferA(&H63) = &HFF
            BufferA(&H64) = &HFF
            BufferA(&H65) = &HFF
            BufferA(&H66) = &HFF
            BufferA(&H67) = &HFF
        End If
    End Sub
    ''' <summary>
    ''' Writes the quantity as four bytes of decimal digit pairs, a 16-bit checksum at 0xFE-0xFF,
    ''' and a copy of the 0x80-0xFF block at 0x100-0x17F. Byte 0x61 is 0x00 when enabled and 0xFF
    ''' when not; the copy is made in both branches.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte)
        Dim i, SUM As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(&H61) = &H0
            ' Adding 100000000 pads the number to nine digits so fixed Mid positions pick the
            ' pairs: "1234" becomes "100001234", giving "00", "00", "12", "34". Values of
            ' 900000000 or more grow to ten digits and shift the pairs.
            BufferA(&H84) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferA(&H85) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferA(&H86) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferA(&H87) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))

            ' The checksum is the byte sum of 0x80-0xFD plus 10, kept to its low 16 bits. A sum of
            ' 0x1F3A gives "11F3A", so 0xFE = 0x1F and 0xFF = 0x3A. The 126 bytes cannot exceed
            ' 126 x 255 + 10 = 32140.
            For i = &H80 To &HFD
                SUM = SUM + BufferA(i)
            Next
            SUM = SUM + 10
            Dim StrTemp As String = Right(Hex(SUM + &H10000), 4)
            BufferA(&HFE) = Hex2Bin(Left(StrTemp, 2))
            BufferA(&HFF) = Hex2Bin(Right(StrTemp, 2))

            For i = &H80 To &HFF
                BufferA(i + &H80) = BufferA(i)
            Next
        Else
            BufferA(&H61) = &HFF
            BufferA(&H84) = &HFF
            BufferA(&H85) = &HFF
            BufferA(&H86) = &HFF
            BufferA(&H87) = &HFF
            BufferA(&HFE) = &HFF
            BufferA(&HFF) = &HFF
            For i = &H80 To &HFF
                BufferA(i + &H80) = BufferA(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Marks the quantity block as unused for an output file: 0x61 = 0x80, the count and checksum
    ''' bytes are 0xFF, and the block is mirrored to 0x100-0x17F the same way LoadProgQty does.
    ''' </summary>
    Private Sub LoadProgQty2(ByRef BufferA() As Byte)
        BufferA(&H61) = &H80
        BufferA(&H84) = &HFF
        BufferA(&H85) = &HFF
        BufferA(&H86) = &HFF
        BufferA(&H87) = &HFF
        BufferA(&HFE) = &HFF
        BufferA(&HFF) = &HFF

        Dim i As Long
        For i = &H80 To &HFF
            BufferA(i + &H80) = BufferA(i)
        Next
    End Sub

    ''' <summary>
    ''' Timeout grows as the clock frequency falls, in tenths of the computed value: 12 gives 0.34 +
    ''' 7.6918 + 3.5 = 11.5318, so 115; 4 gives 0.34 + 23.0754 + 3.5 = 26.9154, so 269.
    ''' </summary>
    Private Function CalTimeout_DC6688FSX(ByVal SelectWhichFrequency As Single) As Integer
        Dim x As Single
        x = 0.34 + 7.6918 * (12 / SelectWhichFrequency) + 3.5
        Return Int(x * 10)
    End Function
    ''' <summary>
    ''' Reloads the program, data and custom files whose names are set, checking each against its
    ''' size and the stored checksum, and refreshes the customer text after each load. It returns 0
    ''' when all succeed or no names are set. Failure codes are 1 for the program check, 2 for the
    ''' program load, 3 for the data check, 4 for the data load and 5 for the custom load. The names
    ''' are read from Profile, but the loaded content goes into ProjectProfileTarget, so callers
    ''' pass that same profile.
    ''' </summary>
    Function ReloadFile2_DC6688FSX(ByRef Profile As ProjectProfile) As Integer
        Dim SelectWhichFamily As String = Profile.eSelectWhichFamily
        Dim SelectWhichDevice As String = Profile.eSelectWhichDevice
        Dim SelectWhichPartNo2 As String = Profile.eSelectWhichPartNo2
        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            If CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688FSX = 1
                Exit Function
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                    Select_File_1.LoadFileProgramSubProcedure3(ProjectProfileTarget)
                Else
                    ReloadFile2_DC6688FSX = 2
                    Exit Function
                End If
                UPdateCustomerInfo_DC6688FSX(ProjectProfileTarget)
            End If
        End If

        If Profile.eFile.eSelectedFileNameData <> "" Then
            If CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688FSX = 3
                Exit Function
            Else
                If Select_File_2.LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
                    Select_File_2.LoadFileDataSubProcedure3(ProjectProfileTarget)
                Else
                    ReloadFile2_DC6688FSX = 4
                    Exit Function
                End If
                UPdateCustomerInfo_DC6688FSX(ProjectProfileTarget)
            End If
        End If

        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            If LoadFileCustomSubProcedure(ProjectProfileTarget, &H6) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688FSX = 5
                Exit Function
            Else
                UPdateCustomerInfo_DC6688FSX(ProjectProfileTarget)
            End If
        End If
        ReloadFile2_DC6688FSX = 0
    End Function
End Module
