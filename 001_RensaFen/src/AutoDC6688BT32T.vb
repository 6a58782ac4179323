' Drives automatic programming of DC6688BT32 chips through the programmer boards named in
' ProjectProfileTarget.eMSG_ISPBoard, and builds the image files those boards consume.
' RunT_DC6688BT32T reloads the project files, then hands the run to Run2 for SLP boards, Run3 or
' Run4 for EDP and test boards, or Run8 when CFU_en is set. Run2 builds an SL information header
' in the whole-body transmit buffer and saves it as write.tmp before the board is programmed
' through DLL calls. Run3 and Run4 step the chip through erase/write, read-back verify, an
' optional lock and the customer info write. The steps share module-level state, above all
' AutoResult, which is set nonzero on failure and checked by callers after each call, plus work
' files such as write.tmp, read.tmp, command.tmp and command2.tmp.
Imports System.Threading

Module AutoDC6688BT32T
    ''' <summary>
    ''' Compared with the results of OpenDevice, OpenDevice5 and OpenDevice_EDP2; in the Run2
    ''' programming steps any other result is handled as a connection failure with AutoResult 3.
    ''' </summary>
    Private Const FT_OK As Integer = EC_OK ' OpenDevice opened the board

#Region "  F1: RunT_DC6688BT32T() "
    ''' <summary>
    ''' Entry point for one automatic run: clears AutoResult, reloads the project files, picks a
    ''' programming routine from the board name string and returns whatever AutoResult that routine
    ''' leaves. A reload failure returns ReloadFile2's own code (1 to 5) at once. A board name that
    ''' matches none of the branches runs nothing and returns 0.
    ''' </summary>
    Function RunT_DC6688BT32T(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox,
                                           QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox,
                                           ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox) As Integer

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(0) Initialize setting
        AutoResult = 0

        Dim Ret_Value As Integer
        ' Each selected program, data and custom file is read again into ProjectProfileTarget, and
        ' its customer info text is refreshed, before any board is touched.
        Ret_Value = ReloadFile2_DC6688BT32T(ProjectProfileTarget)
        If Ret_Value <> 0 Then Return Ret_Value

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(1) Write Function
        'START PROGRAM!!!
        'By labledID
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' Only this board reads a USB sub ID. GetUSBsubID reports through AutoResult, and a
            ' nonzero result skips all programming and is returned unchanged.
            GetUSBsubID(AutoResult)
            If AutoResult = 0 Then
                ' The sub ID picks the path: BD_ID(6)(3) leads to the Run8/Run4 choice and
                ' BD_ID(8)(3) to Run3. Any other ID runs nothing and leaves AutoResult at 0.
                If USBSubID_Txt = Chip_Board.BD_ID(6)(3) Then
                    ' With CFU_en set, UI_SettingsA takes the voltage and temperature-coefficient
                    ' text and Run8 runs with OnePageConfig_UI. Otherwise Run4 does the power,
                    ' trim, program and lock sequence, and calls UI_SettingsA itself.
                    If CFU_en = True Then
                        UI_SettingsA(VOLT_TB, TMPCO_TB)
                        Run8(Auto_RTB, OnePageConfig_UI)
                    Else
                        Run4_DC6688BT32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                    End If
                ElseIf USBSubID_Txt = Chip_Board.BD_ID(8)(3) Then
                    Run3_DC6688BT32T(Auto_RTB, PLK_CKB)
                End If
            End If

        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            ' These two boards make the same CFU_en choice as the EDP board above, with no sub ID
            ' check.
            If CFU_en = True Then
                UI_SettingsA(VOLT_TB, TMPCO_TB)
                Run8(Auto_RTB, OnePageConfig_UI)
            Else
                Run4_DC6688BT32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
            End If

        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or
            ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

            ' All five SLP revisions share Run2. It builds write.tmp and, unless GenTmp is True,
            ' programs it through the DLL with retries.
            Run2_DC6688BT32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)

        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(2) Terminate setting
        Return AutoResult
    End Function
#End Region

#Region "  F2: Run2_DC6688BT32T() proj direction"
    ''' <summary>
    ''' GenTmp picks the mode. "False" reads the board, builds write.tmp and programs it with
    ''' retries. "True" only builds write.tmp.
    ''' </summary>
    Sub Run2_DC6688BT32T(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox,
                                           QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox,
                                           ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox)

        ' AutolCurPos is the module-level insertion point in the RichTextBox. It is reset so this
        ' run's log starts at 0, and each step returns the advanced position, which is stored back
        ' here.
        AutolCurPos = 0
        Err_ShowEn = True


        If GenTmp = False Then
            Err_ShowEn = False
            ' There are at most three attempts, and the loop stops as soon as an attempt leaves
            ' AutoResult at 0. Example: fail, fail, pass calls Display_Retry with 0, 1 and 2 and
            ' pauses 3 s twice.
            Dim retry As Integer = 3
            Do
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, (3 - retry))
                ' P4 reads the board's stored user ID into ProgUserID first, because P1 writes
                ' that value into byte &H1F of the header. A failed read leaves AutoResult
                ' nonzero, which skips the rest of this attempt.
                AutolCurPos = Run2_DC6688BT32T_P4(AutolCurPos, RTB)

                If AutoResult = 0 Then
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    '(1) Clear SL Information Buffer Memory
                    ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    '(2) Store Customer Parameter Table To SL Information Buffer Memory
                    If Run2_DC6688BT32T_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) Then
                        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        '(3) Save code to file and load it to buffer memory
                        SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

                        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        '(4) Check firmware if the same as window firmware folder
                        If OwTmpF() = False Then Exit Sub

                        ' P2 is reached only when P1 built the header. A False from P1 leaves
                        ' AutoResult at 1 or 27, so the loop tries again. A False from OwTmpF ends
                        ' the whole Sub at once, without further attempts.
                        AutolCurPos = Run2_DC6688BT32T_P2(AutolCurPos, RTB, ProjectProfileTarget)
                        ' The chip itself is programmed through P3 only when the image step
                        ' succeeded and ProgIC is True. With ProgIC False, an attempt ends once
                        ' the image is written and verified.
                        If AutoResult = 0 And ProgIC = True Then
                            AutolCurPos = Run2_DC6688BT32T_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If

                retry = retry - 1
                If retry = 1 Then Err_ShowEn = True
                ' There is no pause after the last attempt, so a final failure returns at once.
                If retry <> 0 Then Thread.Sleep(3000)

            Loop While retry <> 0 And AutoResult <> 0

        Else
            ' GenTmp "True" only builds write.tmp and never touches the board, so the user ID
            ' that P4 would read is replaced by &HFF.
            ProgUserID = &HFF

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '(1) Clear SL Information Buffer Memory
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '(2) Store Customer Parameter Table To SL Information Buffer Memory
            If Run2_DC6688BT32T_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = False Then Exit Sub
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '(3) Save code to file and load it to buffer memory
            SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        End If

    End Sub

    ''' <summary>
    ''' Fills the whole-body transmit buffer with the SL information header the SLP boards read:
    ''' voltage, clock, device range, LCD text, oscillator value, quantity and ID fields, user ID,
    ''' buzzer, sub version, trim program, pin location, signature and project ID. Both callers here
    ''' call ClrSLInfoB over bytes 0 to 1023 first, so bytes this function skips keep what that call
    ''' left. Returns True on success. Bad voltage text sets AutoResult 1, and a runtime error or
    ''' trim program load failure sets AutoResult 27.
    ''' </summary>
    Private Function Run2_DC6688BT32T_P1(VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox,
                                         QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, TMPCO_TB As TextBox, ByRef Profile As ProjectProfile) As Boolean

        On Error GoTo L1
        Dim i As Long
        Dim OffPos As Long
        Dim DevSize As Long
        Dim Fa As String
        Dim De As String
        Dim Pa As String
        Dim Fr As Single
        ' Family, device, part number and frequency are copied once, and only osc_frequency below
        ' uses them.
        With Profile
            Fa = .eSelectWhichFamily
            De = .eSelectWhichDevice
            Pa = .eSelectWhichPartNo2
            Fr = .eSelectWhichFrequency
        End With


        ' Genearte programming voltage and store voltage
        If CheckVoltageTextBox(VOLT_TB, Profile.eVoltage) = 1 Then AutoResult = 1 : Return False

        ' Ready to store information


        ' Clock PLL On Board
        Profile.eFile.eBufferWholeBodyTx(&H28) = (&H33) 'Initial value
        If PLK_CKB.CheckState = CheckState.Checked Then
            Profile.eFile.eBufferWholeBodyTx(&H28) = &H0 'PLK--> BITS(7-2)(ICP2-ICP0)=(000)
            ' On Board PLL reference clock for DA series
        End If

        Profile.eFile.eBufferWholeBodyTx(&H8) = &H1D


        ' The selected item of the device combo box is taken as a count of device slots. Example:
        ' 4 writes 0 to &H10–&H13. The second loop then starts from i = 4, the value the first
        ' loop left, and writes &HFF to &H14–&H19.
        DevSize = DEV_CBB.SelectedItem

        For i = 0 To DevSize - 1
            Profile.eFile.eBufferWholeBodyTx(&H10 + i) = 0
        Next
        ' Because this loop resumes from the first loop's exit value, the ten bytes &H10–&H19 are
        ' each written once whenever DevSize is between 0 and 10. With 0 the first loop does not
        ' run, i stays 0, and all ten bytes become &HFF.
        For i = i To 9
            Profile.eFile.eBufferWholeBodyTx(&H10 + i) = &HFF 'SL Information Default Value
        Next

        LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)

        '9.Lock programming device range
        '10.IC mark customer information ,ocx string parameter
        '11.Clock selection
        CustomInfo_.StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)

        ' Runs after the customer info store, so its writes to bytes 48–79 replace anything
        ' earlier code left in that range. The 0 is the StrAddr base for those offsets.
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)

        '12.Programming Voltage selection
        Profile.eFile.eBufferWholeBodyTx(&H50) = LoadProgramVoltage(Profile.eVoltage)
        ' added for DA  2013/02/22
        '13.Oscillation Set-Value 2 byte
        OffPos = osc_frequency(Fr, Fa, De, Pa)


        '15.Trimming ProgIC code End--> (Update customer information)

        Profile.eFile.eBufferWholeBodyTx(&H58) = Hex2Bin(Mid(Hex(Int(OffPos) + 65536), 2, 2))
        ' OffPos is split through four hex digits of OffPos + 65536. For OffPos = &H1234, Hex
        ' gives "11234", so &H58 gets "12" (high byte, via Mid 2,2) and &H59 gets "34" (low byte).
        ' The split is exact for OffPos from 0 to 65535.
        Profile.eFile.eBufferWholeBodyTx(&H59) = Hex2Bin(Right(Hex(Int(OffPos) + 65536), 2))
        'Variable Programming QTY , quantity mask ,programer ID
        If frm_login.Account = "develop" Or frm_login.Account = "produser" Then
            ' The quantity and ID-check fields are written only for the "develop" and "produser"
            ' accounts. For any other account, &H61, &H63–&H67 and the block &H80–&H17F keep what
            ' earlier steps left.
            LoadProgQty(QTY_TB.Text, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If

        'Enable Quantity function in Wizard Editor
        If frm_login.Account = "develop" Or frm_login.Account = "produser" Then
            LoadCheckID(MSK_TB.Text, ID_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If

        ' ProgUserID comes from P4's read of byte 31 when Run2 programs a board, or is &HFF when
        ' Run2 only builds the file.
        Profile.eFile.eBufferWholeBodyTx(&H1F) = ProgUserID

        '16.Buzzer  Enable/Disable
        If BUZ_CKB.Checked = True Then
            Profile.eFile.eBufferWholeBodyTx(&H55) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(&H55) = &H55
        End If


        'JTAGEN =1  for the pin4/pin5 set Dataflash Read func.

        '21.SL sub version
        Profile.eFile.eBufferWholeBodyTx(&H6) = &H4
        Profile.eFile.eBufferWholeBodyTx(&H7) = &H1B


        ' Both trim branches set byte &H1E to &H55 and load a trim program at offset 8192
        ' (&H2000). They differ in the hex file and in the temperature-coefficient handling of the
        ' second branch.
        If Trim_Method Then
            Profile.eFile.eBufferWholeBodyTx(&H1E) = &H55
            'load trim program code
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_transfer_R1_0b1.hex", Profile, 8192, "") <> 0 Then GoTo L1
        Else
            Profile.eFile.eBufferWholeBodyTx(&H1E) = &H55
            'load trim program code
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_R2_32.hex", Profile, 8192, "") <> 0 Then GoTo L1
            ' Visual Basic compares an empty string as equal to Nothing, so empty TMPCO text keeps
            ' the &H4 set at byte 6 above. Any other text goes through Hex2Bin and replaces it.
            If TMPCO_TB.Text <> Nothing Then Profile.eFile.eBufferWholeBodyTx(&H6) = Hex2Bin(TMPCO_TB.Text)
            ' Byte 6 is copied to &H2180 after the trim program is loaded at &H2000, so the copy
            ' survives even if the loaded image reaches &H2180. The Trim_Method branch makes no
            ' such copy.
            Profile.eFile.eBufferWholeBodyTx(&H2180) = Profile.eFile.eBufferWholeBodyTx(&H6)

        End If

        '22.PROGPIN
        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)


        Profile.eFile.eBufferWholeBodyTx(&H54) = &HD5
        Profile.eFile.eBufferWholeBodyTx(&H56) = &H14

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(20) Insert IC signature code 
        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(21) Insert project ID to buffer memory
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)

        Return True

L1:
        ' Every runtime error in this function lands here through On Error GoTo L1, as does a
        ' failed trim program load, so 27 covers both.
        AutoResult = 27
        Return False
    End Function

    ''' <summary>
    ''' Sends the write.tmp image to the board and checks it by reading it back into read.tmp.
    ''' DN_mcs_A runs first, then the command files are rebuilt, the device is opened,
    ''' hardware_settings_usb_02 item 7 does the transfer, and DC_Verify compares the two files.
    ''' Returns the new text position on success. Each failure path leaves a nonzero AutoResult
    ''' (from DN_mcs_A, or 1, 2, 3 or 28) and returns 0, which Run2 stores as its text position.
    ''' </summary>
    Private Function Run2_DC6688BT32T_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
        On Error GoTo L0

        ' The ID and program setting files under SettingFile\0x00001120 are passed to DN_mcs_A
        ' together with B_Description and B_Serial. The same two values are then used to open the
        ' device below.
        DN_mcs_A("v00001120", "SettingFile\0x00001120\SL_0x00001120-ID.tmp", "SettingFile\0x00001120\SL_0x00001120-program.tmp",
                 AutoResult, lCurPos, RTB, B_Description, B_Serial)

        If AutoResult <> 0 Then Exit Function


        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(8) Programming Device

        Dim sTemp As String
        Dim lngProgSize As Long
        Dim hw_set_flag = 0
        Dim temp_usb_result As Integer
        Dim Temp_Byte_Array2() As Byte
        sTemp = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.Refresh()
        ' DoEvents lets the form repaint the progress text before the blocking DLL calls that
        ' follow.
        Application.DoEvents()

        'Updata Command File
        CommandCalBufferB_w(1, Profile)
        ' Both builders work on eBufferLock. Each SaveFile must follow its own builder:
        ' command.tmp holds the CommandCalBufferB_w result and command2.tmp the
        ' CommandCalBufferB_r result.
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        '2-Programming

        lngProgSize = FileLen("write.tmp")

        ' lngProgSize was just taken from write.tmp, and it sets both the read-back check index
        ' and the verify range below. The open passes B_Description and B_Serial with mode 2.
        temp_usb_result = DLL.OpenDevice(B_Description, B_Serial, 2)
        If temp_usb_result = FT_OK Then

            ' Item 7 is given write.tmp and read.tmp as its files. A nonzero return closes the
            ' device, prints the failure and ends with AutoResult 2.
            hw_set_flag = CInt(DLL.hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0))
            If hw_set_flag <> 0 Then 'Failed!
                DLL.CloseDevice()
                sTemp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
                RTB.Refresh()

                AutoResult = 2 'Write => Failed
                Return 0
            End If

        Else
            'Programmer Conncet Fail!!
            ShowErrA(temp_usb_result, Profile.eMSG_ISPBoard, Err_ShowEn)
            sTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
            RTB.Refresh()

            AutoResult = 3 '"Programmer Conncet Fail!!"
            Return 0

        End If

        ' After a good transfer the code waits 1.3 s, calls ResetXilinx(20, 1300) and closes the
        ' device. read.tmp is read only after that.
        Thread.Sleep(1300)
        DLL.ResetXilinx(20, 1300)
        DLL.CloseDevice()

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(9) Read Back to Verrify by whole body
        Temp_Byte_Array2 = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, lngProgSize, "read.tmp", "")

        ' The element at index lngProgSize, one past the image, is checked. A nonzero value is the
        ' Code Size Fail case and ends with AutoResult 1.
        If Temp_Byte_Array2(lngProgSize) <> 0 Then 'Code Size Fail
            AutoResult = 1
            Return 0
        End If

        Dim verify_error_code As Integer
        ' Compares bytes 0 to lngProgSize − 1 of write.tmp and read.tmp, with lngProgSize / 16 as
        ' the first argument; a 16384-byte image passes 1024. A nonzero result is a verify
        ' failure.
        verify_error_code = DC_Verify(lngProgSize / 16, "write.tmp", "read.tmp", 0&, lngProgSize - 1&, 1)

        sTemp = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        If verify_error_code = 0 Then
            sTemp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)
        Else
            sTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
        End If

        If verify_error_code <> 0 Then
            AutoResult = 1
            Return 0
        End If
        ' A log entry is added only for an image that passed verification.
        If AutoResult = 0 Then Add_LogFile()

        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos
L0:
        AutoResult = 28 ' Refer to CurrentTextBody
        Return 0
    End Function

    ''' <summary>
    ''' Programs the chip through the board for the given item, after rebuilding command.tmp and
    ''' command2.tmp from BufferLock and taking the timeout from CalTimeout_DC6688BT32T. Up to three
    ''' attempts are made. Success prints Done and leaves the loop. Only the third failure sets
    ''' AutoResult: 2 for a failed transfer, 3 for a device that would not open. Failure paths
    ''' return 0, as does a runtime error, which sets AutoResult 29.
    ''' </summary>
    Function Run2_DC6688BT32T_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, item As Short) As Long
        On Error GoTo L0

        Dim sTemp As String
        Dim TimeOut As Integer
        Dim temp_usb_result As Integer
        Dim hw_set_flag = 0
        Dim f As String = ""

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(12) Programming Device by LCS


        sTemp = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()


        'Updata Command File
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' TimeOut Setting
        TimeOut = CalTimeout_DC6688BT32T(SelectWhichFrequency)

        ' File
        If item = 13 Then
            ' Only item 13 sends a file: write.tmp, after LoadCustomInfo2 has run and succeeded.
            ' Every other item passes an empty file name to the DLL.
            f = "write.tmp"
            LoadCustomInfo2(lCurPos, RTB, f)
            If AutoResult <> 0 Then Exit Function
        End If

        '2-Programming

        Dim retries As Integer = 3
        ' hsfr_retries is 1 only on the attempt right after a transfer returned 772. That attempt
        ' passes 1 as the last argument of hardware_settings_usb_02, and every other attempt
        ' passes 0.
        Dim hsfr_retries As Integer = 0
        Do
            ' Each attempt opens the device afresh with OpenDevice5. Each of the three outcome
            ' branches closes it with CloseDevice3.
            temp_usb_result = DLL.OpenDevice5(B_Description, B_Serial, 11)

            If (temp_usb_result = FT_OK) Then

                If (hsfr_retries = 0) Then
                    hw_set_flag = CInt(DLL.hardware_settings_usb_02(item, "", TimeOut, 0, f, "read.tmp", 0))
                Else
                    hw_set_flag = CInt(DLL.hardware_settings_usb_02(item, "", TimeOut, 0, f, "read.tmp", 1))
                End If

                If hw_set_flag = 0 Then
                    'Success  !!
                    DLL.CloseDevice3()

                    sTemp = "Done !!" & vbCrLf & vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)

                    sTemp = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)

                    RTB.Refresh()
                    Exit Do
                End If

                'Failed !!
                If hw_set_flag = 772 Then
                    hsfr_retries = 1
                Else
                    hsfr_retries = 0
                End If

                DLL.CloseDevice3()

                Thread.Sleep(1300)
                ' retries counts down from 3, so retries = 1 marks the third attempt. Earlier
                ' transfer failures wait 1.3 s here plus 1 s at the loop end, then try again.
                If retries = 1 Then
                    DLL.Reload_Driver(4573, 769)
                    sTemp = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
                    RTB.Refresh()

                    'Write => Failed
                    AutoResult = 2
                    Exit Function
                End If
            Else
                'Attention  !!
                DLL.CloseDevice3()
                ' A failed open reloads the driver on every attempt, not just the last, and then
                ' waits 0.3 s before the shared 1 s pause.
                DLL.Reload_Driver(4573, 769)
                Thread.Sleep(300)
                If retries = 1 Then
                    ShowErrA(temp_usb_result, MSG_ISPBoard, Err_ShowEn)
                    sTemp = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3 '"=1 mark '2-UART program error,please check connect!!"
                    Exit Function '--"Programmer Conncet Fail!!"
                End If
            End If

            Thread.Sleep(1000)
            retries = retries - 1
        Loop While retries > 0

        ' Only a successful attempt reaches this point, because the third failure leaves the
        ' function from inside the loop.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos
L0:
        AutoResult = 29
        Return 0
    End Function
    ''' <summary>
    ''' Single-attempt form of P3. It opens with OpenDevice, always passes write.tmp, and on a
    ''' failed transfer calls ResetXilinx before closing. AutoResult is 2 for a failed transfer, 3
    ''' for a failed open and 29 for a runtime error. Success closes the device at the end and
    ''' returns the text position.
    ''' </summary>
    Function Run2_DC6688BT32T_P3_CopyA(ByRef lCurPos As Long, ByRef RTB As RichTextBox, item As Short) As Long
        On Error GoTo L0
        Dim sTemp As String
        Dim TimeOut As Integer
        Dim temp_usb_result As Integer
        Dim hw_set_flag = 0

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '(12) Programming Device by LCS


        sTemp = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()


        'Updata Command File
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' TimeOut Setting
        TimeOut = CalTimeout_DC6688BT32T(SelectWhichFrequency)

        '2-Programming
        temp_usb_result = DLL.OpenDevice(B_Description, B_Serial, 11)
        If temp_usb_result = FT_OK Then
            hw_set_flag = CInt(DLL.hardware_settings_usb_02(item, "", TimeOut, 0, "write.tmp", "read.tmp", 0))
            If hw_set_flag <> 0 Then 'Failed !!
                DLL.ResetXilinx(20, 1300)
                DLL.CloseDevice()

                sTemp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
                RTB.Refresh()

                AutoResult = 2 'Write => Failed
                Return 0
            Else
                'Success  !!
                sTemp = "Done !!" & vbCrLf & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)

                sTemp = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)

                RTB.Refresh()
            End If
        Else
            ShowErrA(temp_usb_result, MSG_ISPBoard, Err_ShowEn)
            sTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 3 '"=1 mark '2-UART program error,please check connect!!"
            Return 0
        End If

        DLL.CloseDevice()
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
L0:
        AutoResult = 29
        Return 0

    End Function
    ''' <summary>
    ''' Reads from the board through Read_AT29LV_128byte into the array it passes, and keeps byte 31
    ''' of it as ProgUserID. If that call leaves AutoResult nonzero, ProgUserID is not changed and
    ''' the position is returned as it came back.
    ''' </summary>
    Private Function Run2_DC6688BT32T_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim Temp_Byte_Array2(1) As Byte
        Read_AT29LV_128byte(lCurPos, RTB, Temp_Byte_Array2)
        If AutoResult <> 0 Then Return lCurPos
        ProgUserID = Temp_Byte_Array2(31)

        Return lCurPos
    End Function
#End Region

#Region "  F3: Run3_DC6688BT32T() "
    ''' <summary>
    ''' Runs the chip sequence for the EDP board whose sub ID matches BD_ID(8)(3). It reads product
    ''' info (or, with TrimEMT, the trim text through OpenDevice_EDP2), erases and programs, reads
    ''' back and verifies the program and data ranges, optionally locks and confirms, then writes
    ''' and checks the customer info bytes. Each board operation is preceded by a Hw_SettingsB mode:
    ''' 3 before info reads, 1 before erase/write, 5 before the image read, 4 before locking and 6
    ''' before the customer info write. CKB decides whether the lock step runs.
    ''' </summary>
    Sub Run3_DC6688BT32T(ByRef RTB As RichTextBox, CKB As CheckBox)

        Dim temp_usb_result As Integer
        Dim hw_set_flag As Integer
        Dim Temp_Byte_Array2(1) As Byte
        Dim lngProgSize As Long
        Dim lCurPos As Long
        Dim sTemp As String
        ' A 128-character buffer of spaces, passed to OpenDevice_EDP2 and then to
        ' Read_FTDI_EEPROM_TRIM.
        Dim sBuffer As String = New String(" ", 128)

        Dim f As String = ""

        sTemp = ""
        RTB.Text = sTemp
        lCurPos = 0
        Dim MagicByte As Byte = &HFF


        sTemp = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.Refresh()

        ' Read Trim Value from FTDI EEPROM only for Production.
        If TrimEMT = True Then
            temp_usb_result = DLL.OpenDevice_EDP2(B_Description, B_Serial, 94, sBuffer)

            Read_FTDI_EEPROM_TRIM(temp_usb_result, sBuffer, f, lCurPos, RTB, AutoResult, True)
            ' The trim text arrives in f, and any double quotes at either end are stripped before
            ' it becomes eTrim_Txt.
            ProjectProfileTarget.eMVC.eTrim_Txt = f.Trim(ControlChars.Quote)
            ' The device is closed only if it opened. AutoResult is checked after the close, so a
            ' read failure still closes the device.
            If temp_usb_result = FT_OK Then DLL.CloseDevice()
            If AutoResult <> 0 Then Exit Sub

            Thread.Sleep(10)
        Else
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
            lngProgSize = FileLen("read.tmp")

            Temp_Byte_Array2 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lngProgSize, "read.tmp", "")
            ' Same one-past-the-end check as in P2: a nonzero element at lngProgSize fails the
            ' info read with AutoResult 1.
            If Temp_Byte_Array2(lngProgSize) <> 0 Then 'Code Size Fail
                sTemp = "Failed !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
                AutoResult = 1
                Exit Sub
            Else
                sTemp = "Done !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)

                ' With TrimOE_Enable False, the factory trim is rebuilt from bytes 15 and 14 of
                ' read.tmp and kept as four hex digits; FacTrim &H3A gives "1003A" and then
                ' "003A". With it True, eTrim_Txt keeps the value UPdateCustomerInfo_DC6688BT32T
                ' set from eFacTrim.
                If TrimOE_Enable = False Then
                    FacTrim = GetTrimValue(Temp_Byte_Array2(15), Temp_Byte_Array2(14))
                    ProjectProfileTarget.eMVC.eTrim_Txt = Right(Hex(FacTrim + 65536), 4)
                End If
            End If
        End If

        sTemp = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.Refresh()

        lngProgSize = FileLen("write.tmp")

        Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)

        If AutoResult <> 0 Then Exit Sub

        '2-Read Back to Verrify by whole body
        Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, Temp_Byte_Array2, Hw1)
        If AutoResult <> 0 Then Exit Sub
        CalculateCheckSumByDevice(2, Temp_Byte_Array2, ProjectProfileTarget)

        Dim ProgramStatus, DataStatus As Integer

        ' Two verify ranges are used. The program part runs from 0 to CalBufferSize(eProgSize, 2)
        ' − 1. The data part runs from that size to eLastBufferProgramIndex + eLastBufferDataIndex
        ' − 1. Both pass the combined program and data size as the first argument.
        ProgramStatus = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)

        DataStatus = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + _
                ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)

        ' DisplayResult sets AutoResult to 1 when program verify fails, and Run3 still goes on to
        ' the lock and customer info steps.
        DisplayResult_DC6688BT32T(RTB, lCurPos, ProgramStatus, DataStatus, ProjectProfileTarget)

        ' DO Not implement Program Verify When disable "Lock Field after Programming"

        If CKB.CheckState = CheckState.Checked Then
            sTemp = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
            RTB.Refresh()
            Dim ProtectFuse2 As Byte = 0
            Dim ProtectFuse2Status = New Byte
            ' 1-Lock code
            Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            WriteLock1(RTB, lCurPos, ProjectProfileTarget, 94, Hw1, ProtectFuse2)
            If AutoResult <> 0 Then Exit Sub

            'Read Back Code Information
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
            If AutoResult <> 0 Then Exit Sub
            lngProgSize = FileLen("read.tmp")

            Temp_Byte_Array2 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lngProgSize, "read.tmp", "")
            '2-Read Back to Verrify by whole body
            If Temp_Byte_Array2(lngProgSize) <> 0 Then 'Code Size Fail
                AutoResult = 1
                Exit Sub
            End If

            ' Byte 4 of the re-read product info must be 0 for the lock to be reported as done.
            ' Any other value sets AutoResult 1 and continues.
            ProtectFuse2Status = Temp_Byte_Array2(4)

            If CKB.CheckState = CheckState.Checked And ProtectFuse2Status = 0 Then
                sTemp = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)
            Else
                sTemp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        ' 2-Program IC Customer Information
        sTemp = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.Refresh()
        Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        WriteMVC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)
        ' This check also ends the Sub when an earlier step, such as a failed verify or lock
        ' check, already left AutoResult at 1, whatever WriteMVC2 did.
        If AutoResult <> 0 Then Exit Sub

        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub

        lngProgSize = FileLen("read.tmp")
        Temp_Byte_Array2 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, lngProgSize, "read.tmp", "")
        '2-Read Back to Verrify by whole body
        If Temp_Byte_Array2(lngProgSize) <> 0 Then 'Code Size Fail
            AutoResult = 1
            Exit Sub
        End If
        ' Bytes 8–15 of the re-read info must hold model, version, checksum and trim, two bytes
        ' each, low byte first. For eModel_Txt "12AB", byte 8 must be &HAB and byte 9 &H12.
        ' hw_set_flag only carries the match result here.
        If CByte(Temp_Byte_Array2(8)) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And _
            CByte(Temp_Byte_Array2(9)) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And _
            CByte(Temp_Byte_Array2(10)) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And _
            CByte(Temp_Byte_Array2(11)) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And _
            CByte(Temp_Byte_Array2(12)) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And _
            CByte(Temp_Byte_Array2(13)) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And _
            CByte(Temp_Byte_Array2(14)) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) And _
            CByte(Temp_Byte_Array2(15)) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) Then
            hw_set_flag = 0 'Customer Info matches
        Else
            hw_set_flag = 1 'Customer Info mismatch
        End If

        If hw_set_flag = 0 Then
            sTemp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)
        Else
            sTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    ''' <summary>
    ''' Prints the program verify result, the data verify result for DC6688BT32UL with a flash size
    ''' below 31, and the checksums from eMVC.eCheckSum(2) and (4) as four hex digits. Only a failed
    ''' program verify sets AutoResult 1 here; the data result is passed to
    ''' Display_Data_Flash_Result to show.
    ''' </summary>
    Sub DisplayResult_DC6688BT32T(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ProgramStatus As Integer, DataStatus As Integer, ByRef Profile As ProjectProfile)
        Dim sTemp As String

        sTemp = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)


        If ProgramStatus = 0 Then
            sTemp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)
        Else
            sTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
            AutoResult = 1
        End If

        '+100723************Added for bigger flash size data  verify
        'JTAGEN,T03,B4,B3,B2,B1
        'Based on 28 pin big flash size
        Select Case Profile.eSelectWhichPartNo2
            Case "DC6688BT32UL"
                ' eSelectFlashSize is text, and Single.Parse throws on text that is not a number.
                ' "30" takes this branch, while "31" and "31.5" skip it and show no data flash
                ' result or data checksum.
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                    Display_Data_Flash_Result(DataStatus, sTemp, lCurPos, RTB)
                End If
        End Select


        sTemp = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(2) + 65536), 4)
        Select Case Profile.eSelectWhichPartNo2
            Case "DC6688BT32UL"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                    sTemp = sTemp & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4) + 65536), 4)
                End If
        End Select

        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

#End Region

#Region "  F4: Run4_DC6688BT32T() "
    ''' <summary>
    ''' Writes the controller's copy of the header fields into ProfileController's buffer at
    ''' &amp;H3A00 plus the offsets P1 uses in the target header (&amp;H06, &amp;H07, &amp;H08,
    ''' &amp;H1E, &amp;H54, &amp;H56). It loads the trim program at 12800 (&amp;H3200). As in P1,
    ''' byte &amp;H3A06 may be replaced by the TMPCO text and is copied to &amp;H3380, which sits
    ''' &amp;H180 above the trim program base just as &amp;H2180 does above &amp;H2000. The voltage
    ''' is stored in ProfileTarget. A bad voltage gives AutoResult 1; a load failure or runtime
    ''' error gives 27.
    ''' </summary>
    Function Run4_DC6688BT32T_P1(VOLT_TB As TextBox, TMPCO_TB As TextBox, ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
        On Error GoTo L1
        Dim Fa As String
        Dim De As String
        Dim Pa As String
        Dim Fr As Single
        With ProfileTarget
            Fa = .eSelectWhichFamily
            De = .eSelectWhichDevice
            Pa = .eSelectWhichPartNo2
            Fr = .eSelectWhichFrequency
        End With

        ' Generate programming voltage and store voltage

        If CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage) = 1 Then AutoResult = 1 : Return False

        'disable symbol
        ProfileController.eFile.eBufferWholeBodyTx(&H3A08) = &H1D '14856


        ProfileController.eFile.eBufferWholeBodyTx(&H3A06) = &H4
        ProfileController.eFile.eBufferWholeBodyTx(&H3A07) = &H1B
        If Trim_Method Then
            ProfileController.eFile.eBufferWholeBodyTx(&H3A1E) = &H55
            'load trim program code
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_transfer_R1_0b1.hex", ProfileController, 12800, "") <> 0 Then GoTo L1
        Else
            ProfileController.eFile.eBufferWholeBodyTx(&H3A1E) = &H55
            'load trim program code
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_R2_32.hex", ProfileController, 12800, "") <> 0 Then GoTo L1

            If TMPCO_TB.Text <> Nothing Then ProfileController.eFile.eBufferWholeBodyTx(&H3A06) = Hex2Bin(TMPCO_TB.Text)


            ProfileController.eFile.eBufferWholeBodyTx(&H3380) = ProfileController.eFile.eBufferWholeBodyTx(&H3A06)

        End If

        ProfileController.eFile.eBufferWholeBodyTx(&H3A54) = &HD5
        ProfileController.eFile.eBufferWholeBodyTx(&H3A56) = &H14

        Return True

L1:
        AutoResult = 27 'Refer to CurrentTextBody
        Return False

    End Function

    ''' <summary>
    ''' Runs the on-board sequence for the EDP and test boards: controller firmware update, voltage
    ''' and port setup, power on, on-board trimming, erase/program/verify, optional lock, then the
    ''' customer info write and read-back. Failures that are checked jump to L0, which powers the
    ''' target off and deselects the port. In this routine PLK_CKB chooses locking.
    ''' </summary>
    Private Sub Run4_DC6688BT32T(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox,
                                          QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox,
                                          ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, TMPCO_TB As TextBox)
        Dim ProgramStatus, DataStatus As Integer
        Dim sTemp As String
        Dim lCurPos As Long
        Dim Temp_Byte_Array2() As Byte
        Dim trimParam(4) As Byte
        Dim MagicByte As Byte
        sTemp = ""
        RTB.Text = sTemp
        lCurPos = 0
        ReDim Temp_Byte_Array2(1)

        MagicByte = &HFF

        Initial_Target_Profile()
        Initial_Controller_Profile()

        UI_SettingsA(TB, TMPCO_TB)
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' A cancelled firmware update (AutoResult 3) returns without reaching L0, so nothing is
        ' powered down or deselected. Any other nonzero result goes through the cleanup.
        If AutoResult = 3 Then Exit Sub ' Updating the firmware Cancelled
        If AutoResult <> 0 Then GoTo L0 ' updating the firmware Failed

        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
        If AutoResult <> 0 Then GoTo L0 ' Set Programming Voltage

        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If AutoResult <> 0 Then GoTo L0	'Select Programming Port

        PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
        If AutoResult <> 0 Then GoTo L0	'=== Disable Power and IOs

        'Setting the default trim value before reading out
        ProjectProfileTarget.eTrimIC.eTrimmedValue = &HFF
        ' Both trim values start at &HFF, so a failed trim leaves &HFF in the profile rather than
        ' a value from an earlier run. TrimByte2Int32 then recomputes the integer form from them.
        ProjectProfileTarget.eTrimIC.eTempCoef = &HFF


        'translate trim_hex to trim_int value
        CustomInfo_.TrimByte2Int32(ProjectProfileTarget)


        PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController) '20-->TimeOut
        If AutoResult <> 0 Then GoTo L0 'Power ON Target IC


        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        InsertvbCrLf(RTB, lCurPos)
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '6-Do Trimming 
        If Trim_Method Then
            sTemp = "+++++++++++++++++++++++" & vbCrLf & "Keep IC Trim Value(Factory)"

        Else
            sTemp = "+++++++++++++++++++++++" & vbCrLf & "On-board Trim(On-site). . ."

        End If

        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.Refresh()

        'Do trimming  ,slave busy polling
        'Set (&HFF,&HFF,&HFF) is high impendence value
        DoTrimmingTargetIC(RTB, lCurPos, 650, Temp_Byte_Array2)

        ' A good trim reply has &HAA in byte 0, the trimmed value in byte 1 and the temperature
        ' coefficient in byte 2. Any other first byte fails with AutoResult 70.
        If AutoResult <> 0 Then GoTo L0
        'pass--> 0xBE + X(0x00-0xFF), + temp_coef(0x00-0x0F)
        ' Programming Mode :  send se command to controller board ,slave gets trimming value and check ATE sum! 
        If Temp_Byte_Array2(0) <> &HAA Then
            'fail
            sTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 70
            GoTo L0

        Else
            ProjectProfileTarget.eTrimIC.eTrimmedValue = Temp_Byte_Array2(1)
            ProjectProfileTarget.eTrimIC.eTempCoef = Temp_Byte_Array2(2)

            CustomInfo_.TrimByte2Int32(ProjectProfileTarget)
            sTemp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Blue)

            RTB.Refresh()
        End If


        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        InsertvbCrLf(RTB, lCurPos)
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '7-Program Code Flash

        sTemp = "+++++++++++++++++++++++" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.Refresh()

        ' Mode 21 precedes the erase/write, with write.tmp as the only file. Mode 25 precedes the
        ' image read, which fills Temp_Byte_Array2 for CalculateCheckSumByDevice.
        Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 4, "write.tmp", "")
        EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)

        Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, 77, Temp_Byte_Array2, Hw1)
        CalculateCheckSumByDevice(2, Temp_Byte_Array2, ProjectProfileTarget)


        ' Uses the same program and data verify ranges as Run3.
        ProgramStatus = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)

        DataStatus = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + _
                ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
        DisplayResult_DC6688BT32T(RTB, lCurPos, ProgramStatus, DataStatus, ProjectProfileTarget)

        PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
        If AutoResult <> 0 Then GoTo L0

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '8-Lock code(optional)

        If PLK_CKB.CheckState = CheckState.Checked Then
            ' An unchecked box leaves the chip unlocked and records eMVC.eLock as &H33.
            Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            SetLock(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)
            If AutoResult <> 0 Then GoTo L0

        Else
            ProjectProfileTarget.eMVC.eLock = &H33 'disable lock
        End If
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '9-Program IC Customer Information

        sTemp = vbCrLf & vbCrLf & "Verifying Customer Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sTemp, Color.Black)
        RTB.Refresh()

        'Update Customer Information
        Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
        ' Mode 26 writes the customer info from write4.tmp. Mode 23 then reads it back at &H40
        ' through GetProductInfo1.
        WriteMVC1(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)
        If AutoResult <> 0 Then GoTo L0
        'Read Back Code Information
        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, &H40, 85, Hw1, 1)


' Success also falls through to L0, so every path after the firmware step ends with the target
' powered down and channel 0 selected.
L0:
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)


    End Sub

#End Region

#Region "  F5: OutFile_DC6688BT32T() "
    ''' <summary>
    ''' Builds the same SL header as Run2 without touching a board and saves it as a .bin file the
    ''' user picks. LoadProgQty2 sets the quantity block to its unset pattern, and the result goes
    ''' to write2.tmp. On OK the file is renamed in the application directory, copied to the chosen
    ''' folder and deleted locally. Reload or header errors end the Sub early, and errors after the
    ''' save jump to L0 and end it without a message.
    ''' </summary>
    Sub OutFile_DC6688BT32T(VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox,
                                          QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, Save_DB As SaveFileDialog, TMPCO_TB As TextBox)
        Dim lCurPos As Long
        lCurPos = 0
        If ReloadFile2_DC6688BT32T(ProjectProfileTarget) <> 0 Then Exit Sub

        'Updata 1024 bytes buffer memory user data as default value
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, &HFF)


        'Store Secured Code,Password,after IC binary code

        'Store sl command(voltage,clock,length of image)Program code,lock code signature ,
        If Run2_DC6688BT32T_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = False Then Exit Sub


        'Store variable parameter(,QTY,CK,QTY_CK,BUZZER to buffer memory "WholwBodyTx"
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        On Error GoTo L0
        With Save_DB
            .Filter = "Binary File (*.bin)|*.bin"
            .Title = "Output File As"
            .OverwritePrompt = False
            .RestoreDirectory = False
            .FileName = "Output1"
            ' A cancelled dialog or an empty FileName takes the delete branch.
            If .ShowDialog() = DialogResult.OK AndAlso .FileName <> "" Then
                ' Only the file name part of the dialog path is used for the rename. write2.tmp
                ' becomes, for example, Output1.bin beside the program, is copied to the folder
                ' GetFilepath returns, and the local file is then deleted.
                Rename(My.Application.Info.DirectoryPath & "\write2.tmp", My.Application.Info.DirectoryPath & "\" & System.IO.Path.GetFileName(.FileName))
                FileCopy_Renamed(My.Application.Info.DirectoryPath & "\" & System.IO.Path.GetFileName(.FileName), GetFilepath(.FileName))
                DeleteFile(My.Application.Info.DirectoryPath & "\" & System.IO.Path.GetFileName(.FileName))
            Else
                DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
            End If

        End With
L0:


    End Sub
#End Region

#Region "F.Others"
    ''' <summary>
    ''' Recomputes the four-hex-digit customer info texts from the eMVC numbers: model and version
    ''' always, the checksum only for DC6688BT32UL. Adding 65536 before Hex and keeping the right
    ''' four digits pads with zeros; eCustModel &amp;H2A gives "1002A" and then "002A". Flash sizes
    ''' other than below 31, 31 and 31.5, and other parts, leave eCheckSum_Txt as it was.
    ''' </summary>
    Sub UPdateCustomerInfo_DC6688BT32T(ByRef Profile As ProjectProfile)
        'Update the customer mark
        Profile.eMVC.eModel_Txt = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        Profile.eMVC.eVersion_Txt = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
        Select Case Profile.eSelectWhichPartNo2
            Case "DC6688BT32UL"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                    ' Below 31, the program and data checksums eCheckSum(1) and (3) are added to
                    ' &H1FE00 and the low 16 bits are kept. Checksums 1 and 2 give 3 + &H1FE00 +
                    ' 65536 = &H2FE03, so the text is "FE03". Size 31 drops the data checksum, and
                    ' 31.5 uses the program checksum alone.
                    Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(2 - 1) + Profile.eMVC.eCheckSum(4 - 1) + &H1FE00 + 65536), 4)
                ElseIf Single.Parse(Profile.eFlashSize.eSelectFlashSize) = 31 Then
                    Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(2 - 1) + &H1FE00 + 65536), 4)
                ElseIf Single.Parse(Profile.eFlashSize.eSelectFlashSize) = 31.5 Then
                    Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(2 - 1) + 65536), 4)
                End If
        End Select

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'visible factory option save As
        If TrimOE_Enable = True Then
            ' With TrimOE_Enable True the trim text comes from eFacTrim. Run3 reads it from the
            ' chip only when TrimOE_Enable is False.
            Profile.eMVC.eTrim_Txt = Right(Hex(Profile.eMVC.eFacTrim + 65536), 4)

        End If

    End Sub

    ''' <summary>
    ''' Lays out the LCD text in BufferA. Bytes 48–79 are filled with spaces, then the code writes
    ''' the part name at 48, the project ID through PutProjectID_to_LCD, the model in hex at 64–67,
    ''' ':' at 68, the version at 69–72, ':' at 73, the checksum from 74 and an option letter at 79.
    ''' These offsets are relative to StrAddr, except the space fill, which always covers 48–79. The
    ''' only caller here passes 0.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, StrAddr As Integer)
        Dim j As Integer
        Dim StrA As String
        Dim DevFamily As String

        DevFamily = Profile.eSelectWhichPartNo2

        For j = 48 To 79
            BufferA(j) = &H20
        Next

        'Product Family load to buffer memory
        j = StrAddr + 48
        Select Case DevFamily

            Case "DC6688BT32UL"
                ' Only DC6688BT32UL writes a part name, the 11 characters "DC6688BT32U", at 48–58
                ' when StrAddr is 0. Other parts leave spaces there.
                StrA = "DC6688BT32U"
                StringToCharArray(StrA, j, BufferA)
        End Select

        'LC Display Product Name
        PutProjectID_to_LCD(BufferA)

        'LC Display Customer Information
        StrA = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        StringToCharArray(StrA, StrAddr + 64, BufferA)

        'Insert a ':' on phyiscal character display location
        BufferA(StrAddr + 68) = Asc(":")

        'LC Display Version & CS
        StrA = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
        StringToCharArray(StrA, StrAddr + 69, BufferA)

        'Insert a ':' on phyiscal character display location
        BufferA(StrAddr + 73) = Asc(":")
        j = StrAddr + 74
        Select Case DevFamily

            Case "DC6688BT32UL"
                Update_CS_to_BufferWholeBodyTx_A(31, Profile, BufferA, j)

        End Select

        'LC Display Option
        j = StrAddr + 79
        ' The letter is "F" when Trim_Method is set and "O" otherwise, the same switch that picks
        ' Run4's factory or on-site trim message.
        If Trim_Method Then
            StrA = "F"
            StringToCharArray(StrA, j, BufferA)
        Else
            StrA = "O"
            StringToCharArray(StrA, j, BufferA)
        End If

    End Sub

    ''' <summary>
    ''' With the ID box checked, byte &amp;H63 becomes 0 and the mask text is split into four hex
    ''' pairs at &amp;H64–&amp;H67; "12345678" gives &amp;H12, &amp;H34, &amp;H56, &amp;H78. The
    ''' pairs come from positions 1, 3 and 5 and the last two characters, so eight characters give
    ''' four separate pairs. Unchecked, all five bytes are set to &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ID_CKB As CheckBox, ByRef BufferA() As Byte)
        ' Store user define programer ID on buffer he Mask
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferA(&H63) = &H0
            BufferA(&H64) = Hex2Bin((Left(StrA, 2)))
            BufferA(&H65) = Hex2Bin((Mid(StrA, 3, 2)))
            BufferA(&H66) = Hex2Bin((Mid(StrA, 5, 2)))
            BufferA(&H67) = Hex2Bin((Right(StrA, 2)))
        Else
            BufferA(&H63) = &HFF
            BufferA(&H64) = &HFF
            BufferA(&H65) = &HFF
            BufferA(&H66) = &HFF
            BufferA(&H67) = &HFF

        End If
    End Sub
    ''' <summary>
    ''' With QTY checked, byte &amp;H61 becomes 0 and the quantity goes into &amp;H84–&amp;H87 as
    ''' eight decimal digits, two per byte. Adding 100000000 to 1234 gives "100001234", so the pairs
    ''' "00", "00", "12", "34" each go through Hex2Bin. The block &amp;H80–&amp;HFD is then summed,
    ''' 10 is added, and the low 16 bits go to &amp;HFE (high) and &amp;HFF (low). Both branches
    ''' finish by mirroring &amp;H80–&amp;HFF to &amp;H100–&amp;H17F.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, QTY_CKB As CheckBox, ByRef BufferA() As Byte)
        Dim SumTemp As Long
        Dim i As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(&H61) = &H0
            BufferA(&H84) = Hex2Bin(Mid((CInt(StrA) + 100000000), 2, 2))
            BufferA(&H85) = Hex2Bin(Mid((CInt(StrA) + 100000000), 4, 2))
            BufferA(&H86) = Hex2Bin(Mid((CInt(StrA) + 100000000), 6, 2))
            BufferA(&H87) = Hex2Bin(Mid((CInt(StrA) + 100000000), 8, 2))

            For i = &H80 To &HFD
                SumTemp = SumTemp + CInt(BufferA(i))
            Next i
            ' SumTemp starts at 0, as a Long local. Example: if &H80–&HFD sum to &H1F4, SumTemp
            ' becomes &H1FE and SumA "01FE", so &HFE gets &H01 and &HFF gets &HFE.
            SumTemp = SumTemp + 10

            Dim SumA As String
            SumA = Right(Hex(SumTemp + 65536), 4)
            BufferA(&HFE) = Hex2Bin(Left(SumA, 2))
            BufferA(&HFF) = Hex2Bin(Right(SumA, 2))

            ' The mirror copies the finished 128-byte block with its checksum, so it must run
            ' after both checksum bytes are written.
            For i = &H80 To &HFF
                BufferA(i + &H80) = BufferA(i)
            Next i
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
            Next i

        End If
    End Sub
    ''' <summary>
    ''' Writes the unset quantity pattern for saved output files: &amp;H61 is &amp;H80 rather than
    ''' the 0 or &amp;HFF that LoadProgQty uses, the count and checksum bytes are &amp;HFF, and
    ''' &amp;H80–&amp;HFF is mirrored to &amp;H100–&amp;H17F. OutFile calls it after
    ''' Run2_DC6688BT32T_P1, so it replaces whatever LoadProgQty wrote there.
    ''' </summary>
    Private Sub LoadProgQty2(ByRef BufferA() As Byte)
        Dim i As Long

        BufferA(&H61) = &H80
        BufferA(&H84) = &HFF
        BufferA(&H85) = &HFF
        BufferA(&H86) = &HFF
        BufferA(&H87) = &HFF
        BufferA(&HFE) = &HFF
        BufferA(&HFF) = &HFF
        For i = &H80 To &HFF
            BufferA(i + &H80) = BufferA(i)
        Next i
    End Sub

    ''' <summary>
    ''' Computes 0.34 + 2 × (12 / frequency) + 3.5, multiplies by 10 and truncates; Int truncates as
    ''' expected for these positive values. A frequency of 12 gives 0.34 + 2 + 3.5 = 5.84, so 58. A
    ''' frequency of 4 gives 9.84, so 98.
    ''' </summary>
    Private Function CalTimeout_DC6688BT32T(ByVal SelectWhichFrequency As Single) As Integer
        '(1) Timeout[(0.34uS)+2x(Carrier signal width)+ (3.5uS)]
        '(30) Timeout[(0.34uS)+2x((12/FreQ)Carrier signal width)+ (3.5uS)]
        'From DC6688DT32T to Carrrier 12 samples
        '2012.12.30 DC6688BT32 to Carrrier 12 samples
        Dim T(0 To 0) As Single

        T(0) = 0.34 + 2 * (12 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6688BT32T = Int(T(0) * 10)
    End Function

    ''' <summary>
    ''' Reloads the selected program, data and custom files in that order, skipping any with an
    ''' empty name. It returns 1 or 3 when the program or data check fails, 2 or 4 when loading it
    ''' fails, 5 when the custom load fails, and 0 otherwise. Only the check and custom failures
    ''' show a message. Sizes and fill bytes come from Profile, while loaded content and the
    ''' customer info update go to ProjectProfileTarget; both callers here pass ProjectProfileTarget
    ''' itself.
    ''' </summary>
    Function ReloadFile2_DC6688BT32T(ByRef Profile As ProjectProfile) As Integer
        Dim Fa As String
        Dim De As String
        Dim Pa As String
        Fa = Profile.eSelectWhichFamily
        De = Profile.eSelectWhichDevice
        Pa = Profile.eSelectWhichPartNo2

        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            If CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1 'Program File Reload Fail
            Else 'Success Reload
                'Show Binary Code
                If Select_File_1.LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                    Select_File_1.LoadFileProgramSubProcedure3(ProjectProfileTarget)
                Else
                    Return 2
                End If
                ' The customer info text is recomputed after each successful load, so it follows
                ' the latest file loaded.
                UPdateCustomerInfo_DC6688BT32T(ProjectProfileTarget)

            End If
        End If
        If Profile.eFile.eSelectedFileNameData <> "" Then
            If CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3 'Data File Reload Fail
            Else 'Success Reload
                'Show Binary Code
                If Select_File_2.LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
                    Select_File_2.LoadFileDataSubProcedure3(ProjectProfileTarget)
                Else
                    Return 4
                End If

                UPdateCustomerInfo_DC6688BT32T(ProjectProfileTarget)

            End If
        End If

        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            ' Failure is signalled only by a result of exactly 1; any other result counts as
            ' success.
            If LoadFileCustomSubProcedure(ProjectProfileTarget, CustomFileSize(Fa, De, Pa)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            Else
                UPdateCustomerInfo_DC6688BT32T(ProjectProfileTarget)
            End If
        End If

        Return 0
    End Function
#End Region



End Module
