''' <summary>
''' Drives DC6688F2SEN programming for one target. It reloads the program and custom files, fills
''' the settings buffer, and then takes one of two paths depending on the ISP board name: on an
''' SLP-type board it downloads the buffer and image to the board, and on an FT2232D or EDP board it
''' programs the IC directly. It can also export the settings buffer as a .bin file. Every step
''' reports through the shared AutoResult code, where 0 means success and any other value stops
''' later steps. Progress text is inserted at a running cursor position in the RichTextBox. Steps
''' hand data to each other through write.tmp, read.tmp and command.tmp.
''' </summary>
Module AutoDC6688F2SEN

    ''' <summary>
    ''' Returns the final AutoResult, or the nonzero reload code when the program or custom file
    ''' cannot be reloaded. A board name that matches neither list runs nothing and returns 0.
    ''' </summary>
    Public Function RunT_DC6688F2SEN(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16) As Integer
        Dim ret As Integer

        ' AutoResult is reset first because every later step only sets it on failure and callers
        ' test it for nonzero.
        AutoResult = 0
        ' Reload codes: 1 means the program file check failed, 2 means the program load failed,
        ' and 3 means the custom file failed. In every one of these cases no hardware is touched.
        ret = ReloadFile2_DC6688F2SEN(ProjectProfileTarget)
        If ret <> 0 Then
            Return ret
        End If

        ' Board names are compared as exact strings, so a new revision needs its name added to one
        ' of these lists.
        If ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            ' When CFU_en is set, the one-page configuration run replaces the step-by-step Run4
            ' sequence.
            If (CFU_en = True) Then
                UI_SettingsB(VOLT_TB)
                Run8(Auto_RTB, OnePageConfig_UI)
            Else
                Run4_DC6688F2SEN(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688F2SEN(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        RunT_DC6688F2SEN = AutoResult
    End Function
    ''' <summary>
    ''' Builds write.tmp and, unless GenTmp is set, sends it and the image to the board and
    ''' optionally programs the IC. AutolCurPos carries the text cursor from step to step.
    ''' </summary>
    Sub Run2_DC6688F2SEN(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16)

        AutolCurPos = 0
        Err_ShowEn = True

        ' GenTmp True only produces write.tmp without touching the board, so the user ID byte is
        ' forced to 0xFF instead of being read back.
        If GenTmp = False Then
            ' Reads the board's 128-byte info first so the existing user ID can be written back
            ' unchanged at offset 31 by the buffer builder.
            AutolCurPos = Run2_DC6688F2SEN_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then
                Exit Sub
            End If

            ' The buffer is cleared before filling so that bytes P1 does not set keep the clear
            ' value rather than data from an earlier run.
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2SEN_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
                ' OwTmpF must succeed before the download, since the download reads write.tmp.
                If OwTmpF() = False Then Exit Sub
                AutolCurPos = Run2_DC6688F2SEN_P2(AutolCurPos, RTB, ProjectProfileTarget)
                ' IC programming runs only when the image download left AutoResult at 0 and the
                ' caller asked for it.
                If (AutoResult = 0) And ProgIC = True Then
                    AutolCurPos = Run2_DC6688F2SEN_P3(AutolCurPos, RTB, item)
                End If
            End If
        Else
            ProgUserID = &HFF

            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2SEN_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the settings buffer of Profile from the UI controls and returns True. It returns False
    ''' with AutoResult 1 when the voltage text is rejected, and with AutoResult 27 on any runtime
    ''' error caught by On Error.
    ''' </summary>
    Private Function Run2_DC6688F2SEN_P1(VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ByRef Profile As ProjectProfile) As Boolean
        Dim ValueA As Long
        Dim ValueB As Long
        Dim bytSelectedDev As Long


        On Error GoTo L0

        Dim bufA(3) As Byte
        Dim OscFrequency As Long

        Dim Family As String
        Dim Device As String
        Dim PartNo As String
        Dim Freq As Single

        Family = Profile.eSelectWhichFamily
        Device = Profile.eSelectWhichDevice
        PartNo = Profile.eSelectWhichPartNo2
        Freq = Profile.eSelectWhichFrequency

        ' CheckVoltageTextBox returns 1 for a rejected value, and it also stores the voltage into
        ' Profile.eVoltage, which is used at offset 80.
        ValueA = CheckVoltageTextBox(VOLT_TB, Profile.eVoltage)
        If ValueA = 1 Then
            Run2_DC6688F2SEN_P1 = False
            AutoResult = 1
            Exit Function
        Else
            'Write Memory Parameter
            Profile.eFile.eBufferWholeBodyTx(40) = &H33
            If PLK_CKB.CheckState = CheckState.Checked Then
                Profile.eFile.eBufferWholeBodyTx(40) = Profile.eFile.eBufferWholeBodyTx(40) And &H3
            End If

            Profile.eFile.eBufferWholeBodyTx(8) = &HE
            ' The selected number sets how many of the ten bytes at offsets 16 to 25 become 0x00.
            ' For example, 3 gives 0x00 at 16 to 18 and 0xFF at 19 to 25.
            bytSelectedDev = DEV_CBB.SelectedItem
            ValueB = 0
            While ValueB < bytSelectedDev
                Profile.eFile.eBufferWholeBodyTx(16 + ValueB) = &H0
                ValueB = ValueB + 1
            End While
            While ValueB < 10
                Profile.eFile.eBufferWholeBodyTx(16 + ValueB) = &HFF
                ValueB = ValueB + 1
            End While
            'Clock Select
            LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)
            'Customer Info
            StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
            LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)
            'Program Votage
            Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)
            'Config Byte
            OscFrequency = osc_frequency(Freq, Family, Device, PartNo)
            Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(OscFrequency) + 65536), 2, 2))
            Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Microsoft.VisualBasic.Right(Hex(Int(OscFrequency) + 65536), 2))
            'Program Count
            If (frm_login.Account = "develop") Or (frm_login.Account = "engineer01") Or (frm_login.Account = "factory02") Then
                LoadProgQty(QTY_TB.Text, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
            End If
            If (frm_login.Account = "develop") Or (frm_login.Account = "engineer01") Then
                LoadCheckID(MSK_TB.Text, ID_CKB, Profile.eFile.eBufferWholeBodyTx)
            End If
            'User ID
            Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID
            'Buzzer
            If BUZ_CKB.Checked = True Then
                Profile.eFile.eBufferWholeBodyTx(85) = &HFF
            Else
                Profile.eFile.eBufferWholeBodyTx(85) = &H55
            End If
            'LED Location
            PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)

            ' Offsets 84 and 86 are written after the pin-location step, so these values win if
            ' that step also writes them.
            Profile.eFile.eBufferWholeBodyTx(84) = &HD5
            Profile.eFile.eBufferWholeBodyTx(86) = &H14

            PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
            PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)
            Return True
        End If
L0:
        AutoResult = 27
        Run2_DC6688F2SEN_P1 = False
    End Function
    ''' <summary>
    ''' Downloads the board firmware and then the settings image. It reads the image back into
    ''' read.tmp and verifies it against write.tmp. On success it returns the new cursor. Every
    ''' failure path leaves the return value at 0, so the caller's cursor restarts at 0.
    ''' </summary>
    Private Function Run2_DC6688F2SEN_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
        Dim ProgramStatus As Integer
        Dim Ret As Integer
        Dim TMPSTR As String = ""
        Dim Flen As Long
        Dim BufA() As Byte
        Dim BufTail As Long

        RTB.Text = TMPSTR

        ' The firmware download sets AutoResult itself, and a nonzero result skips everything
        ' below.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then
            GoTo L0
        End If

        '*************************************************************************b) Image File*************************************************************************
        TMPSTR = vbNewLine + vbNewLine + "b) Image File" + vbNewLine
        TMPSTR = TMPSTR + "Erasing," + vbNewLine
        TMPSTR = TMPSTR + "Programming," + vbNewLine
        TMPSTR = TMPSTR + "Verifying. . .(25seconds)"

        lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' Builds the write and read command buffers and saves them as command.tmp and command2.tmp
        ' before the device is opened.
        CommandCalBufferB_w(1, Profile)

        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        ' The length of write.tmp is taken before the transfer, and the read-back and verify sizes
        ' below are based on it.
        Flen = FileLen("write.tmp")
        Ret = DLL.OpenDevice(B_Description, B_Serial, 2) '2:ETC
        ' Error codes: 2 means the transfer failed after the device opened, and then the device is
        ' closed first. 3 means the device could not be opened, and then an error box is shown.
        If Ret = 0 Then
            ProgramStatus = DLL.hardware_settings_usb_02(&H7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If ProgramStatus <> 0 Then
                TMPSTR = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                DLL.CloseDevice()
                GoTo L0
            End If
        Else
            ShowErrA(Ret, Profile.eMSG_ISPBoard, True)
            TMPSTR = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            GoTo L0
        End If

        ' The wait, reset and close must follow a successful transfer in this order, before
        ' read.tmp is read back.
        Threading.Thread.Sleep(1300)
        DLL.ResetXilinx(20, 1300)
        DLL.CloseDevice()

        '************************************0xFF Checking Start************************************
        BufA = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, Flen, "read.tmp", "")
        BufTail = Flen
        If BufA(BufTail) <> 0 Then
            AutoResult = 1
        Else
            '************************************0xFF Checking Stop************************************
            '************************************P. Verifying. . .************************************
            ProgramStatus = DC_Verify(Flen / 16, "write.tmp", "read.tmp", 0, (Flen / 16) - 1, 1)
            TMPSTR = vbNewLine + vbNewLine + "Verifying Image File. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Black)
            If ProgramStatus = 0 Then
                TMPSTR = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Blue)
            Else
                TMPSTR = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Red)
            End If
            '************************************P. Verifying. . .************************************

            If ProgramStatus <> 0 Then
                AutoResult = 1
            Else
                ' The log entry is added only when the whole download and verify succeeded.
                If AutoResult = 0 Then
                    Add_LogFile()
                End If

                RTB.Refresh()
                Application.DoEvents()

                Run2_DC6688F2SEN_P2 = lCurPos
            End If
        End If
L0:
    End Function
    ''' <summary>
    ''' Programs the target IC from the board. It uses the selected item and a timeout derived from
    ''' the frequency, and it returns the cursor on success or 0 on failure. The pass or fail of the
    ''' IC itself is shown by the board LED, not returned here.
    ''' </summary>
    Private Function Run2_DC6688F2SEN_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, item As Int16) As Long
        Dim ProgramStatus As Integer
        Dim TMPSTR As String

        '*************************************************************************c) Programming IC*************************************************************************
        TMPSTR = vbNewLine + vbNewLine + "2) Programming IC" + vbNewLine
        TMPSTR = TMPSTR + "Erasing," + vbNewLine
        TMPSTR = TMPSTR + "Programming," + vbNewLine
        TMPSTR = TMPSTR + "Verifying. . ."

        lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        ' The lock command buffer for the selected item is saved to command.tmp before the device
        ' is opened.
        CommandCalBufferLock(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Dim timeout As Integer
        Dim Ret As Integer

        ' For example, 4 gives a timeout of 45 and 12 gives 40. See CalTimeout_DC6688F2SEN.
        timeout = CalTimeout_DC6688F2SEN(SelectWhichFrequency)
        Ret = DLL.OpenDevice(B_Description, B_Serial, 11)
        ' Same error codes as the image step: 2 means programming failed, after a reset and close,
        ' and 3 means the device could not be opened.
        If Ret = 0 Then
            ProgramStatus = DLL.hardware_settings_usb_DC6688F2SCN(item, MSG_ISPBoard, timeout, 0, "write.tmp", "read.tmp")
            If ProgramStatus <> 0 Then
                DLL.ResetXilinx(20, 1300)
                TMPSTR = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                DLL.CloseDevice()
                GoTo L0
            Else
                TMPSTR = "Done !!" + vbNewLine + vbNewLine
                lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Blue)
                TMPSTR = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Black)
                RTB.Refresh()
            End If
        Else
            ShowErrA(Ret, MSG_ISPBoard, True)
            TMPSTR = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            GoTo L0
        End If

        DLL.CloseDevice()
        '*************************************************************************c) Programming IC*************************************************************************
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Run2_DC6688F2SEN_P3 = lCurPos
L0:
    End Function
    ''' <summary>
    ''' Reads the board's 128-byte info block and keeps byte 31 as the user ID, but only if the read
    ''' left AutoResult at 0. Otherwise ProgUserID keeps its previous value.
    ''' </summary>
    Private Function Run2_DC6688F2SEN_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim Bufa(1) As Byte

        Read_AT29LV_128byte(lCurPos, RTB, Bufa)

        If AutoResult = 0 Then
            ProgUserID = Bufa(31)
        End If

        Run2_DC6688F2SEN_P4 = lCurPos
    End Function
    ''' <summary>
    ''' Appends the verify result and the program checksum to the log. A failed verify sets
    ''' AutoResult to 1.
    ''' </summary>
    Public Sub DisplayResult_DC6688F2SEN(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ProgramStatus As Integer, ByRef Profile As ProjectProfile)
        Dim TMPSTR As String

        TMPSTR = vbNewLine + vbNewLine + "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Black)
        If ProgramStatus = 0 Then
            TMPSTR = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Blue)
        Else
            TMPSTR = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Red)
            AutoResult = 1
        End If
        ' No 65536 is added before Hex here, so a checksum below 0x1000 prints with fewer than
        ' four digits. For example, 0x1A prints as "0x1A".
        TMPSTR = vbNewLine + vbNewLine + "Check Sum for Program Flash Memory: 0x" + Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(2)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, TMPSTR, Color.Black)

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Maps the target frequency to a write divider: 4 gives 170, and 12 or any other value gives
    ''' 85.
    ''' </summary>
    Private Function FTDI_DIV_DC6688F2SEN_Wr(Freq As UInteger) As UInteger
        Select Case Freq
            Case 4
                FTDI_DIV_DC6688F2SEN_Wr = 170
            Case 12
                FTDI_DIV_DC6688F2SEN_Wr = 85
            Case Else
                FTDI_DIV_DC6688F2SEN_Wr = 85
        End Select

    End Function
    ''' <summary>
    ''' Maps the target frequency to a read divider: 4 gives 168, and 12 or any other value gives
    ''' 103.
    ''' </summary>
    Public Function FTDI_DIV_DC6688F2SEN_Rd(Freq As UInteger) As UInteger
        Select Case Freq
            Case 4
                FTDI_DIV_DC6688F2SEN_Rd = 168
            Case 12
                FTDI_DIV_DC6688F2SEN_Rd = 103
            Case Else
                FTDI_DIV_DC6688F2SEN_Rd = 103
        End Select
    End Function

    ''' <summary>
    ''' Checks the voltage text and writes only the controller profile's parameter bytes: offset
    ''' 14856 and the security bytes at 84 and 86. It uses the same result codes as
    ''' Run2_DC6688F2SEN_P1: AutoResult 1 for bad voltage and 27 for a runtime error.
    ''' </summary>
    Public Function Run4_DC6688F2SEN_P1(VOLT_TB As TextBox, ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
        Dim ValueA As Long
        Dim ValueB As Long
        Dim bytSelectedDev As Long

        On Error GoTo L0

        Dim bufA(3) As Byte
        Dim OscFrequency As Long

        Dim Family As String
        Dim Device As String
        Dim PartNo As String
        Dim Freq As Single

        Family = ProfileTarget.eSelectWhichFamily
        Device = ProfileTarget.eSelectWhichDevice
        PartNo = ProfileTarget.eSelectWhichPartNo2
        Freq = ProfileTarget.eSelectWhichFrequency

        ValueA = CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage)
        If ValueA = 1 Then
            Run4_DC6688F2SEN_P1 = False
            AutoResult = 1
            Exit Function
        Else
            'Write Memory Parameter
            ProfileController.eFile.eBufferWholeBodyTx(14856) = &HE
            'Program Security Info.
            ProfileController.eFile.eBufferWholeBodyTx(84) = &HD5
            ProfileController.eFile.eBufferWholeBodyTx(86) = &H1A
            Return True
        End If
L0:
        AutoResult = 27
        Run4_DC6688F2SEN_P1 = False
    End Function
    ''' <summary>
    ''' Step-by-step programming through the FT2232D or EDP board. The steps are: update the
    ''' controller firmware, set the voltage and channel, and power-cycle the IC. Then it erases and
    ''' writes, reads back and verifies, optionally sets the lock, writes the customer info, and
    ''' reads the product info. Each step uses its own Hw_SettingsB code before the matching IC
    ''' call.
    ''' </summary>
    Private Sub Run4_DC6688F2SEN(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Int16)
        Dim ProgramStatus As Integer
        Dim Bufa(4) As Byte
        Dim TMPSTR As String
        Dim bLock As Byte
        Dim bLock11 As Byte
        Dim CVtmpA() As Byte
        Dim SelectWhichPortTmp As UInt16

        '***********************************INI***********************************
        TMPSTR = ""
        RTB.Text = TMPSTR

        Dim CurPos As Long = 0
        ReDim CVtmpA(1)
        ' With protect checked, 0xFF And 0x0F makes the lock value 0x0F.
        bLock11 = &HFF

        Initial_Target_Profile()
        Initial_Controller_Profile()

        '-Wr-
        UI_SettingsB(TB)
        UpdateControllerFirmware(RTB, CurPos, OnePageConfig_UI)

        'Powe Off
        If AutoResult = 3 Then
            Exit Sub
        End If

        If AutoResult <> 0 Then
            GoTo L3
        End If

        SetBoard_Vadj(RTB, CurPos, ProjectProfileTarget.eVoltage)
        If AutoResult <> 0 Then
            GoTo L3
        End If

        SelectProgChannel(RTB, CurPos, ProjectProfileTarget.ePort)
        If AutoResult <> 0 Then
            GoTo L3
        End If

        PowerOffOnIC(RTB, CurPos, 1, 3, ProjectProfileController)
        If AutoResult <> 0 Then
            GoTo L3
        End If


        '3) EP     : Load the setting when erasing or programing
        '4) RA     : Load the setting when reading
        InsertvbCrLf(RTB, CurPos)

        TMPSTR = "+++++++++++++++++++++++" + vbNewLine
        TMPSTR = TMPSTR + "Erasing," + vbNewLine
        TMPSTR = TMPSTR + "Programming," + vbNewLine
        TMPSTR = TMPSTR + "Verifying. . ."
        CurPos = InsertTextInRTB(RTB, CurPos, TMPSTR, Color.Black)
        RTB.Refresh()
        'Wr****************************************************************************************************************************************
        Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 3, "write.tmp", "")
        ' The divider argument follows the target frequency. For example, 4 gives 170 when writing
        ' and 168 when reading.
        EraseWrite_IC1(RTB, CurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SEN_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1)
        'Wr****************************************************************************************************************************************
        'Rd****************************************************************************************************************************************
        Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        ReadIC_Image1(RTB, CurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SEN_Rd(ProjectProfileTarget.eSelectWhichFrequency), CVtmpA, Hw1)
        ' Checksum slot 2 is computed from the read-back data, and DisplayResult_DC6688F2SEN
        ' prints the same slot.
        CalculateCheckSumByDevice(2, CVtmpA, ProjectProfileTarget)
        'Rd****************************************************************************************************************************************

        ProgramStatus = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize, "write.tmp", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex - 1, 1)
        DisplayResult_DC6688F2SEN(RTB, CurPos, ProgramStatus, ProjectProfileTarget)

        'Wr****************************************************************************************************************************************
        PowerOffOnIC(RTB, CurPos, 20, 3, ProjectProfileController)
        If AutoResult <> 0 Then
            GoTo L3
        End If

        ' The recorded lock value starts as 0x03. With protect checked, And 0xF0 clears it to
        ' 0x00.
        ProjectProfileTarget.eMVC.elock = &H3
        If PLK_CKB.CheckState = CheckState.Checked Then
            bLock = bLock11
            If PLK_CKB.CheckState = CheckState.Checked Then
                bLock = bLock And &HF
                ProjectProfileTarget.eMVC.elock = ProjectProfileTarget.eMVC.elock And &HF0
            End If

            Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            SetLock2(RTB, CurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SEN_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1, bLock)

            If AutoResult <> 0 Then
                GoTo L3
            End If
        End If

        'Wr****************************************************************************************************************************************
        'Wr****************************************************************************************************************************************
        '************************************P. Verifying. . .************************************
        TMPSTR = vbNewLine + vbNewLine + "Verifying Customer Info. . ."
        CurPos = InsertTextInRTB(RTB, CurPos, TMPSTR, Color.Black)
        RTB.Refresh()

        ' The customer info step uses write4.tmp instead of write.tmp as its write source.
        Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
        WriteMVC1(RTB, CurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SEN_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1)
        If AutoResult <> 0 Then
            GoTo L3
        End If

        'Wr****************************************************************************************************************************************
        'Res***************************************************************************************************************************************
        '************************************P. Reading Security Info. . .************************************
        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
        GetProductInfo1(RTB, CurPos, ProjectProfileTarget, 64, FTDI_DIV_DC6688F2SEN_Rd(ProjectProfileTarget.eSelectWhichFrequency), Hw1, 0)
        If AutoResult <> 0 Then
            GoTo L3
        End If
        'Res***************************************************************************************************************************************



        '********************************P. Power On. . .********************************
L3:
        ' Cleanup always returns to channel 0 and runs the power sequence with mode 7, whether the
        ' run passed or failed.
        SelectProgChannel(RTB, CurPos, 0)
        PowerOffOnIC(RTB, CurPos, 0, 7, ProjectProfileController)
    End Sub

    ''' <summary>
    ''' Builds the settings buffer as in Run2_DC6688F2SEN and marks the program-count block as
    ''' unset. It saves the result as write2.tmp and lets the user copy it under a chosen .bin name.
    ''' Reload or build failures exit before the dialog opens.
    ''' </summary>
    Public Sub OutFile_DC6688F2SEN(VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, Save_DB As SaveFileDialog)
        Const Ofs = 0
        Dim StrA As String
        Dim Answer As DialogResult

        Dim ValueH As Long
        ValueH = 0

        ' Runtime errors before On Error below are not routed to the error message at L0.
        If ReloadFile2_DC6688F2SEN(ProjectProfileTarget) <> 0 Then Exit Sub

        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6688F2SEN_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) = False Then Exit Sub

        ' LoadProgQty2 overwrites whatever the account-dependent count step wrote, so exported
        ' files always carry the unset count pattern.
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)


        On Error GoTo L0
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        Answer = Save_DB.ShowDialog()

        ' The temporary file is renamed to the chosen name inside the application directory,
        ' copied to the chosen folder, and then removed. If the dialog is cancelled, write2.tmp is
        ' deleted instead.
        If Answer = DialogResult.OK And Save_DB.FileName <> "" Then
            StrA = My.Application.Info.DirectoryPath
            Rename(StrA + "\write2.tmp", StrA + "\" + System.IO.Path.GetFileName(Save_DB.FileName))

            FileCopy_Renamed(StrA + "\" + System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(StrA + "\" + System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
        End If
        Exit Sub
L0:
        DisplayErrMessage(ShowMsgMode, "Output File Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Formats model, version and checksum slot 1 as four hex digits each. Adding 65536 keeps
    ''' leading zeros, so 0x12 becomes "0012".
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6688F2SEN(ByRef Profile As ProjectProfile)
        Profile.eMVC.eModel_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        Profile.eMVC.eVersion_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
        Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + 65536), 4)
    End Sub
    ''' <summary>
    ''' Writes the display text block: spaces at offsets 48 to 79, the project name from 48, the
    ''' model at 64, ':' at 68, the version at 69, ':' at 73, and the checksum at 74, each shifted
    ''' by StrAddr. The space fill uses fixed offsets, so it only covers the text area when StrAddr
    ''' is 0, which is what this module passes.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, StrAddr As Integer)
        Dim i As Integer

        For i = 48 To 79
            BufferA(i) = &H20
        Next

        i = StrAddr + 48
        StringToCharArray("DC6688F2SEN", i, BufferA)
        PutProjectID_to_LCD(BufferA)

        Dim StrA As String
        StrA = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        i = StrAddr + 64
        StringToCharArray(StrA, i, BufferA)
        BufferA(StrAddr + 68) = &H3A

        StrA = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
        i = StrAddr + 69
        StringToCharArray(StrA, i, BufferA)
        BufferA(StrAddr + 73) = &H3A

        StrA = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + 65536), 4)
        i = StrAddr + 74
        StringToCharArray(StrA, i, BufferA)
    End Sub
    ''' <summary>
    ''' When ID checking is on, byte 99 is set to 0 and the 8-character mask text is split into the
    ''' four bytes at 100 to 103. For example, "12345678" gives 12, 34, 56, 78. When ID checking is
    ''' off, bytes 99 to 103 are all 0xFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ID_CKB As CheckBox, ByRef BufferA() As Byte)
        'Message ID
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
    ''' Stores the program count with byte 97 as the enable flag. It then adds a checksum at 0xFE
    ''' and 0xFF over the block from 0x80, and mirrors the whole 0x80 to 0xFF block at 0x100 to
    ''' 0x17F.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, QTY_CKB As CheckBox, ByRef BufferA() As Byte)
        Dim i As Long
        Dim CheckSum As Long
        Dim StrB As String

        'Program Count
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(97) = &H0

            ' Adding 100000000 turns the count into a nine-digit text with fixed digit positions.
            ' For example, 1234 gives "100001234", and the pairs 00, 00, 12, 34 go to offsets 132
            ' to 135. Counts above 99999999 shift the digits and do not fit this layout.
            BufferA(132) = Hex2Bin(Mid((CInt(StrA) + 100000000), 2, 2))
            BufferA(133) = Hex2Bin(Mid((CInt(StrA) + 100000000), 4, 2))
            BufferA(134) = Hex2Bin(Mid((CInt(StrA) + 100000000), 6, 2))
            BufferA(135) = Hex2Bin(Mid((CInt(StrA) + 100000000), 8, 2))

            'check sum
            For i = &H80 To &HFD
                CheckSum = CheckSum + BufferA(i)
            Next
            CheckSum = CheckSum + 10
            StrB = Microsoft.VisualBasic.Right(Hex(CheckSum + 65536), 4)
            BufferA(&HFE) = Hex2Bin(Microsoft.VisualBasic.Left(StrB, 2))
            BufferA(&HFF) = Hex2Bin(Microsoft.VisualBasic.Right(StrB, 2))

            For i = &H80 To &HFF
                BufferA(i + &H80) = BufferA(i)
            Next
        Else
            BufferA(97) = &HFF

            BufferA(132) = &HFF
            BufferA(133) = &HFF
            BufferA(134) = &HFF
            BufferA(135) = &HFF

            'check sum
            BufferA(&HFE) = &HFF
            BufferA(&HFF) = &HFF

            For i = &H80 To &HFF
                BufferA(i + &H80) = BufferA(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the unset count pattern used for exported files: flag 0x80 at byte 97 and 0xFF in the
    ''' count and checksum bytes. It mirrors the block to 0x100 like LoadProgQty, but computes no
    ''' checksum.
    ''' </summary>
    Private Sub LoadProgQty2(ByRef BufferA() As Byte)
        Dim i As Long
        Dim CheckSum As Long
        Dim StrB As String

        'Program Count
        BufferA(97) = &H80

        BufferA(132) = &HFF
        BufferA(133) = &HFF
        BufferA(134) = &HFF
        BufferA(135) = &HFF

        BufferA(&HFE) = &HFF
        BufferA(&HFF) = &HFF

        For i = &H80 To &HFF
            BufferA(i + &H80) = BufferA(i)
        Next
    End Sub

    ''' <summary>
    ''' The timeout is Int(10 × (0.35 + 0.727 × 4 / frequency + 3.5)). For example, 4 gives 4.577
    ''' and so 45, and 12 gives about 4.092 and so 40. Int truncates rather than rounds.
    ''' </summary>
    Private Function CalTimeout_DC6688F2SEN(SelectWhichFrequency As Single) As Integer
        Const TimeOffset = 0.35
        Const TimeScale = 0.727

        Dim a As Single
        a = 0.35 + (TimeScale * (4 / SelectWhichFrequency)) + 3.5
        CalTimeout_DC6688F2SEN = Int(a * 10)
    End Function

    ''' <summary>
    ''' Reloads the selected program file and then the custom file, skipping each one whose name is
    ''' empty. It returns 0 when both succeed and 1, 2 or 3 for the first failure, with an error box
    ''' shown for codes 1 and 3. After each successful reload, the customer info text of
    ''' ProjectProfileTarget is refreshed.
    ''' </summary>
    Public Function ReloadFile2_DC6688F2SEN(ByRef Profile As ProjectProfile) As Integer

        Dim Family As String
        Dim Device As String
        Dim PartNo As String

        Family = Profile.eSelectWhichFamily
        Device = Profile.eSelectWhichDevice
        PartNo = Profile.eSelectWhichPartNo2

        '*************************Program File***************************
        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            ' The file check runs before loading, and the checksum it produces goes to
            ' NowCheckSum(1).
            If CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            Else
                If LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                    LoadFileProgramSubProcedure3(ProjectProfileTarget)
                Else
                    Return 2
                End If
            End If

            UPdateCustomerInfo_DC6688F2SEN(ProjectProfileTarget)
        End If

        '************************End Program File************************
        '*************************Custom File****************************
        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            ' The custom loader is given the value 6, and only its return value 1 is treated as a
            ' failure.
            If LoadFileCustomSubProcedure(Profile.eFile.eSelectedFileNameCustom, 6) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            End If
            UPdateCustomerInfo_DC6688F2SEN(ProjectProfileTarget)
        End If
        '************************End Custom File*************************
        Return 0
    End Function

End Module
