' Builds a device image for one target family, then either sends it through a programmer board or
' saves it to a user-chosen binary file. The entry point reloads the selected program and custom
' files into the shared ProjectProfileTarget, then picks a path by board name: one board set runs
' a staged controller sequence (Run4 or Run8), another builds a byte buffer, saves it as write.tmp
' and sends it over USB (Run2 and its P1 to P4 steps). Steps report through the shared AutoResult
' code rather than return values, so callers check it after each call. Temporary files in the
' program directory carry data between the steps.
Imports System.IO

Module AutoDC6688F2SCN
#Region "DC6688F2SCN"
    ''' <summary>
    ''' A nonzero reload code (1 to 3) is returned straight away; otherwise AutoResult is returned,
    ''' reset to 0 here, so a board string matching neither list returns 0 with nothing done.
    ''' </summary>
    Public Function RunT_DC6688F2SCN(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer
        Dim tmpA1 As Integer
        AutoResult = 0
        tmpA1 = ReloadFile2_DC6688F2SCN(ProjectProfileTarget)
        If tmpA1 <> 0 Then
            Return tmpA1
        End If
        ' The first two board strings use the controller path; CFU_en chooses between the one-page
        ' Run8 flow and the staged Run4 sequence.
        If ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            If CFU_en = True Then
                UI_SettingsB(VOLT_TB)
                Run8(Auto_RTB, OnePageConfig_UI)
            Else
                Run4_DC6688F2SCN(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
            End If
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            ' All the listed SLP and USB board revisions share the buffer-and-download path.
            Run2_DC6688F2SCN(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If
        Return AutoResult
    End Function

    ''' <summary>
    ''' With GenTmp false, the run reads the board's stored user ID, builds the image, downloads it
    ''' and, only if ProgIC is set and the download succeeded, programs the IC. With GenTmp true,
    ''' only write.tmp is produced, with the user ID forced to 255.
    ''' </summary>
    Public Sub Run2_DC6688F2SCN(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short)
        AutolCurPos = 0
        Err_ShowEn = True


        If Not CBool(GenTmp) Then
            ' P4 must come before P1, because P1 copies ProgUserID, which P4 refreshes, into byte
            ' 31 of the image.
            AutolCurPos = Run2_DC6688F2SCN_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then Exit Sub
            ' ClrSLInfoB gets the range 0 to 1024 and the value 255 before the build; P1 writes
            ' only selected offsets, so every other byte keeps what this call leaves.
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2SCN_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
                ' A False result from OwTmpF ends the run before the download without changing
                ' AutoResult.
                If OwTmpF() = False Then Exit Sub
                AutolCurPos = Run2_DC6688F2SCN_P2(AutolCurPos, RTB, ProjectProfileTarget)
                If AutoResult = 0 And ProgIC = True Then
                    AutolCurPos = Run2_DC6688F2SCN_P3(AutolCurPos, RTB, item)
                End If
            End If
        Else
            ProgUserID = 255
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2SCN_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills fixed offsets of the whole-body buffer from the UI controls and the profile. It
    ''' returns False with AutoResult 1 when the voltage entry is rejected, or False with AutoResult
    ''' 27 on any runtime error while filling.
    ''' </summary>
    Private Function Run2_DC6688F2SCN_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByRef Profile As ProjectProfile) As Boolean
        On Error GoTo ErrorHandler1
        Dim i As Long
        Dim byteCB As Long
        Dim DevActivePoint As Long
        Dim sFam As String
        Dim sDev As String
        Dim sPartNo2 As String
        Dim sFreq As Single

        sFam = Profile.eSelectWhichFamily
        sDev = Profile.eSelectWhichDevice
        sPartNo2 = Profile.eSelectWhichPartNo2
        sFreq = Profile.eSelectWhichFrequency

        If CheckVoltageTextBox(VOLT_TB, Profile.eVoltage) = 1 Then
            Run2_DC6688F2SCN_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ' Byte 40 starts as &H33; a checked PLK box keeps only the low two bits, giving &H03.
        Profile.eFile.eBufferWholeBodyTx(40) = &H33

        If PLK_CKB.CheckState = CheckState.Checked Then
            Profile.eFile.eBufferWholeBodyTx(40) = Profile.eFile.eBufferWholeBodyTx(40) And &H3
        End If

        Profile.eFile.eBufferWholeBodyTx(8) = &HE
        ' Zeroes DevActivePoint bytes from offset 16, then fills with FF up to offset 25, with the
        ' second loop starting from i as the first loop left it. With 3 selected, offsets 16 to 18
        ' become 0, i ends at 3, and 19 to 25 become FF. With 0, the first loop is skipped and all
        ' ten become FF.
        DevActivePoint = DEV_CBB.SelectedItem
        For i = 0 To DevActivePoint - 1
            Profile.eFile.eBufferWholeBodyTx(16 + i) = 0
        Next

        For byteCB = i To 9
            Profile.eFile.eBufferWholeBodyTx(16 + byteCB) = &HFF
        Next

        LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)
        CustomInfo_.StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)
        Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)

        ' The divider is split into two big-endian bytes via a five-digit hex string: &H1234 plus
        ' &H10000 gives "11234", so byte 88 gets &H12 and byte 89 gets &H34. The split holds for
        ' values 0 to &HFFFF.
        byteCB = OscDiv.osc_frequency(sFreq, sFam, sDev, sPartNo2)
        Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(byteCB) + &H10000), 2, 2))
        Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(byteCB) + &H10000), 2))

        Dim StrA As String
        ' Quantity fields are written only for the three listed accounts, and the check ID only
        ' for two of them; for other accounts those offsets keep their cleared values.
        If frm_login.Account = "develop" Or frm_login.Account = "operator01" Or frm_login.Account = "operator02" Then
            StrA = QTY_TB.Text
            LoadProgQty(StrA, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If
        If frm_login.Account = "develop" Or frm_login.Account = "operator01" Then
            StrA = MSK_TB.Text
            LoadCheckID(StrA, ID_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If

        ' Byte 31 carries the user ID read by P4, or 255 when only the file is generated. Byte 85
        ' is &HFF when the buzzer box is checked, else &H55.
        Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID
        If BUZ_CKB.Checked = True Then
            Profile.eFile.eBufferWholeBodyTx(85) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(85) = &H55
        End If
        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)
        Profile.eFile.eBufferWholeBodyTx(84) = &HD5
        Profile.eFile.eBufferWholeBodyTx(86) = &H1A

        ' Signature and project ID are placed after all other fields are set.
        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)

        Return True
' Reached only through On Error; the normal path returns True above.
ErrorHandler1:
        AutoResult = 27
        Return False
    End Function

    ''' <summary>
    ''' Calls DN_mcs_A with the two SettingFile files, sends write.tmp with first argument 7, reads
    ''' the board back into read.tmp and compares. Failure codes: 2 when the write command fails, 3
    ''' when the device cannot open, 1 when the read-back check or the comparison fails. Each
    ''' failure exits with no value, so the caller's position becomes 0; only success returns the
    ''' advanced position.
    ''' </summary>
    Private Function Run2_DC6688F2SCN_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
        Dim stmpA As String = ""
        Dim ErrNo As Integer
        Dim iFileLen As Long
        Dim bArray() As Byte

        RTB.Text = ""

        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then Exit Function

        stmpA = vbCrLf + vbCrLf + "b) Image File" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' Both command buffers are built in eBufferLock in turn, so each SaveFile has to follow
        ' its own Calc call before the buffer is rebuilt.
        CommandCalBufferB_w(1, Profile)
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        ' The length is taken before the transfer and drives both the read-back and the comparison
        ' below.
        iFileLen = FileLen("write.tmp")

        ErrNo = OpenDevice(B_Description, B_Serial, 2)
        If ErrNo = 0 Then
            ErrNo = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If ErrNo <> 0 Then
                CloseDevice()
                stmpA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(ErrNo, Profile.eMSG_ISPBoard, Err_ShowEn)

            stmpA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        ' The device stays open across the wait and the reset and is closed only afterwards.
        Threading.Thread.Sleep(1300)

        ResetXilinx(20, 1300)

        CloseDevice()

        'Check if it has been written to image size area 20150421
        bArray = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, iFileLen, "read.tmp", "")
        ' The byte at index iFileLen, just past the written length, must read back as 0; any other
        ' value sets AutoResult 1 before the comparison runs.
        If bArray(iFileLen) <> 0 Then
            AutoResult = 1                                                        'if write image file does not have enough fill not use byte
            Exit Function
        End If

        ' The comparison counts 16-byte blocks: a 1024-byte write.tmp gives 64 blocks, checked
        ' from block 0 to 63.
        ErrNo = DC_Verify(iFileLen / 16, "write.tmp", "read.tmp", 0, iFileLen / 16 - 1, 1)
        stmpA = vbCrLf + vbCrLf + "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)
        If ErrNo = 0 Then
            stmpA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Blue)
        Else
            stmpA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Red)
        End If


        If ErrNo <> 0 Then
            AutoResult = 1                                              'Verify fail ---> return lCurPos
        Else
            ' The log entry is added only when the comparison passed and every earlier step left
            ' AutoResult at 0.
            If AutoResult = 0 Then Add_LogFile()
            RTB.Refresh()
            Application.DoEvents()
            Return lCurPos
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Programs the IC from the board using command item, with up to three attempts in a counted
    ''' loop. After a status of 772, the next attempt passes 1 as the last argument instead of 0. An
    ''' open or command failure on the last attempt sets AutoResult 3 or 2. Success writes Complete
    ''' to Machine_status.txt and leaves AutoResult unchanged.
    ''' </summary>
    Public Function Run2_DC6688F2SCN_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim ErrNo As Integer
        Dim stmpA As String
        Dim CmdLineStatus As Integer
        Dim ResetXi As Integer
        Dim retry As Integer = 2

        ' A runtime error anywhere below jumps to label 109, which cleans up and may restart at
        ' Retry.
        On Error GoTo 109

        stmpA = vbCrLf + vbCrLf + "2) Programming IC" + vbCrLf + "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."


        lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)
        RTB.ScrollToCaret()

        Application.DoEvents()

' Both command files are rebuilt from BufferLock on every pass, including a restart from label
' 109, and kk and Wd_figure are set back to their initial values below.
Retry:

        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ResetXi = 40
        ' Machine_status.txt is overwritten with Start here and with Complete on success, so a
        ' file still reading Start marks a run that did not finish.
        SaveTextB("Machine_status.txt", "Start" + vbCrLf, False)

        Dim Wd_figure As Integer = 0
        Dim kk As Integer = 3
        Do

            SaveTextB("debug.txt", "Open:" & kk & "DATE=" & Chr(34) & Now & Chr(34) & vbCrLf, File_M_Append)
            ErrNo = OpenDevice5(B_Description, B_Serial, 11)


            If ErrNo = 0 Then
                SaveTextB("debug.txt", "Auto Start: DATE=" & Chr(34) & Now & Chr(34) & vbCrLf, File_M_Append)
                If Wd_figure = 0 Then
                    CmdLineStatus = hardware_settings_usb_02(item, "", ResetXi, 0, "write.tmp", "read.tmp", 0)
                Else
                    CmdLineStatus = hardware_settings_usb_02(item, "", ResetXi, 0, "write.tmp", "read.tmp", 1)
                End If


                SaveTextB("debug.txt", "Auto Stop: DATE=" & Chr(34) & Now & Chr(34) & vbCrLf, File_M_Append)

                ' A nonzero status falls through this empty branch to the retry handling below;
                ' zero closes the device and leaves the loop.
                If CmdLineStatus <> 0 Then

                Else
                    CloseDevice3()
                    SaveTextB("Machine_status.txt", "Complete" + vbCrLf, False)
                    stmpA = "Done !!" + vbCrLf + vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Blue)
                    stmpA = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)
                    RTB.Refresh()
                    Exit Do
                End If

                ' Only status 772 switches the next attempt to the alternate last argument; any
                ' other failure switches it back to 0.
                If (CmdLineStatus = 772) Then
                    Wd_figure = 1
                Else
                    Wd_figure = 0
                End If


                CloseDevice3()
                Threading.Thread.Sleep(1300)
                SaveTextB("debug.txt", "CMD_01 Fail: " & CmdLineStatus & vbCrLf, File_M_Append)
                ' kk counts down 3, 2, 1, so a failure at kk = 1 is the last: the driver is
                ' reloaded and the function exits with AutoResult 2.
                If kk = 1 Then
                    Reload_Driver(4573, &H301)
                    stmpA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Function
                End If
            Else
                ' On an open failure the driver is reloaded on every attempt, but the error is
                ' shown only when kk reaches 1.
                CloseDevice3()
                Reload_Driver(4573, &H301)
                SaveTextB("debug.txt", "CloseDevice3:" & kk & "DATE=" & Chr(34) & Now & Chr(34) & vbCrLf, File_M_Append)
                SaveTextB("debug.txt", "CMD_02 Fail: " & ErrNo & vbCrLf, File_M_Append)
                Threading.Thread.Sleep(300)

                If kk = 1 Then
                    ShowErrA(ErrNo, MSG_ISPBoard, Err_ShowEn)
                    stmpA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If

            ' Both failure paths wait 1000 ms before the next attempt; success leaves through Exit
            ' Do and skips this wait.
            Threading.Thread.Sleep(1000)
            kk = kk - 1
        Loop While kk > 0

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Return lCurPos

109:    CloseDevice3()
        Reload_Driver(4573, &H301)
        SaveTextB("debug.txt", "Unexpected Error: DATE=" & Chr(34) & Now & Chr(34) & vbCrLf, File_M_Append)
        Threading.Thread.Sleep(500)

        ' retry starts at 2, so the first trapped error returns to Retry once; when the count
        ' reaches 0 the function exits with AutoResult 29.
        retry = retry - 1
        If retry > 0 Then GoTo Retry
        AutoResult = 29
        Exit Function

    End Function

    ''' <summary>
    ''' Reads 128 bytes from the board and, only when AutoResult stays 0, takes byte 31 as
    ''' ProgUserID for P1 to write back. The buffer is declared with two elements, so the read
    ''' routine has to supply index 31.
    ''' </summary>
    Private Function Run2_DC6688F2SCN_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim MVCBuffer(1) As Byte

        Read_AT29LV_128byte(lCurPos, RTB, MVCBuffer)
        If AutoResult = 0 Then ProgUserID = MVCBuffer(31)

        Return lCurPos
    End Function

    ''' <summary>
    ''' Prints the verify outcome and the program checksum; a nonzero ProgramStatus sets AutoResult
    ''' 1 but the checksum line still prints. The checksum shows at most the last four hex digits of
    ''' eCheckSum(2), without zero padding when it has fewer.
    ''' </summary>
    Public Sub DisplayResult_DC6688F2SCN(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal ProgramStatus As Integer, ByRef Profile As ProjectProfile)
        Dim stmpA As String

        stmpA = vbCrLf + vbCrLf + "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)

        If ProgramStatus = 0 Then
            stmpA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Blue)
        Else
            stmpA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Red)
            AutoResult = 1
        End If

        stmpA = vbCrLf + vbCrLf + "Check Sum for Program Flash Memory: 0x" + Right(Hex(Profile.eMVC.eCheckSum(2)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    ''' <summary>
    ''' Maps the frequency to a write divider: 4 gives 170, 12 gives 85, and any other value is
    ''' treated like 12.
    ''' </summary>
    Private Function FTDI_DIV_DC6688F2SCN_Wr(ByVal Freq As UInt32) As UInt32
        Select Case Freq
            Case 4 : Return 170
            Case 12 : Return 85
            Case Else : Return 85
        End Select
    End Function

    ''' <summary>
    ''' Read counterpart: 4 gives 168, while 12 and every other value give 103.
    ''' </summary>
    Public Function FTDI_DIV_DC6688F2SCN_Rd(ByVal Freq As UInt32) As UInt32
        Select Case Freq
            Case 4 : Return 168
            Case 12 : Return 103
            Case Else : Return 103
        End Select
    End Function

    ''' <summary>
    ''' Checks the voltage entry against the target profile, then sets three fixed bytes in the
    ''' controller profile buffer. Returns False with AutoResult 1 for a rejected voltage, or with
    ''' AutoResult 27 on any runtime error.
    ''' </summary>
    Public Function Run4_DC6688F2SCN_P1(ByVal VOLT_TB As TextBox, ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
        On Error GoTo ErrorHandler1
        Dim sFam As String
        Dim sDev As String
        Dim sPartNo2 As String
        Dim sFreq As Single

        sFam = ProfileTarget.eSelectWhichFamily
        sDev = ProfileTarget.eSelectWhichDevice
        sPartNo2 = ProfileTarget.eSelectWhichPartNo2
        sFreq = ProfileTarget.eSelectWhichFrequency


        If CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage) = 1 Then
            Run4_DC6688F2SCN_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ProfileController.eFile.eBufferWholeBodyTx(14856) = &HE

        ProfileController.eFile.eBufferWholeBodyTx(84) = &HD5
        ProfileController.eFile.eBufferWholeBodyTx(86) = &H1A
        Run4_DC6688F2SCN_P1 = True
        Exit Function
ErrorHandler1:
        AutoResult = 27
        Run4_DC6688F2SCN_P1 = False
    End Function


    ''' <summary>
    ''' Runs the controller sequence: firmware update, voltage, channel, power on, erase and write,
    ''' read back, verify, optional lock, customer info, product info. AutoResult 3 from the
    ''' firmware update returns at once; any other nonzero result skips the sequence but still
    ''' reaches ErrHandler, which powers the IC off and selects channel 0.
    ''' </summary>
    Private Sub Run4_DC6688F2SCN(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short)
        Dim stmpA As String
        Dim idata As Integer

        Dim ControllerOffset As Byte
        Dim lock As Byte
        Dim bFD(4) As Byte
        Dim lCurPos As Long
        Dim CustomerBuf() As Byte

        stmpA = ""
        RTB.Text = stmpA
        lCurPos = 0

        ReDim CustomerBuf(1)
        ControllerOffset = &HFF


        ' Both profiles are reset and the voltage is taken from the UI before the firmware update
        ' uses OnePageConfig_UI.
        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsB(TB)

        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)

        If AutoResult = 3 Then
            Exit Sub
        End If
        If AutoResult = 0 Then
            SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
            If AutoResult <> 0 Then
                GoTo ErrHandler
            End If
            SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
            If AutoResult <> 0 Then
                GoTo ErrHandler
            End If

            PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
            If AutoResult <> 0 Then
                GoTo ErrHandler
            End If


            InsertvbCrLf(RTB, lCurPos)
            stmpA = "+++++++++++++++++++++++" & vbCrLf & "Erasing," + vbCrLf + "Programming," + vbCrLf + "Verifying. . ."

            lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)

            RTB.Refresh()

            ' Each operation below is preceded by its own Hw_SettingsB call with a different first
            ' argument (21, 25, 24, 26, 23); the pairs are kept together and in this order.
            Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 3, "write.tmp", "")
            EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SCN_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1)

            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SCN_Rd(ProjectProfileTarget.eSelectWhichFrequency), CustomerBuf, Hw1)

            'calculate CheckSum  by Device No.
            CalculateCheckSumByDevice(2, CustomerBuf, ProjectProfileTarget)

            ' The verify spans the program size over indices 0 to eLastBufferProgramIndex - 1; its
            ' result goes to DisplayResult, which sets AutoResult 1 on failure.
            idata = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize, "write.tmp", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex - 1, 1)

            DisplayResult_DC6688F2SCN(RTB, lCurPos, idata, ProjectProfileTarget)

            'Set lock
            PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
            If AutoResult <> 0 Then
                GoTo ErrHandler

            End If


            ' eLock starts at 3 and lock at ControllerOffset (&HFF). With PLK checked, lock
            ' becomes &HFF And &HF = &H0F, and eLock becomes 3 And &HF0 = 0, before SetLock2 runs.
            ProjectProfileTarget.eMVC.eLock = 3

            If PLK_CKB.CheckState = CheckState.Checked Then
                lock = ControllerOffset
                If PLK_CKB.CheckState = CheckState.Checked Then
                    lock = lock And &HF
                    ProjectProfileTarget.eMVC.eLock = ProjectProfileTarget.eMVC.eLock And &HF0
                End If
                Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                SetLock2(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SCN_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1, lock)
                If AutoResult <> 0 Then
                    GoTo ErrHandler
                End If
            End If


            stmpA = vbCrLf + vbCrLf + "Verifying Customer Info. . ."

            lCurPos = InsertTextInRTB(RTB, lCurPos, stmpA, Color.Black)
            RTB.Refresh()

            ' Customer info is written from write4.tmp, unlike the other steps, which use
            ' write.tmp.
            Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
            WriteMVC1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688F2SCN_Wr(ProjectProfileTarget.eSelectWhichFrequency), Hw1)

            If AutoResult <> 0 Then
                GoTo ErrHandler
            End If
            Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, 64, FTDI_DIV_DC6688F2SCN_Rd(ProjectProfileTarget.eSelectWhichFrequency), Hw1, 0)
            If AutoResult <> 0 Then
                GoTo ErrHandler
            End If
        End If

' Every path that gets past the firmware update ends here, including normal completion.
ErrHandler:
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)

    End Sub

    ''' <summary>
    ''' Builds the same image as P1, overrides the quantity fields with LoadProgQty2 and saves it as
    ''' write2.tmp. The file is renamed in the application directory to the chosen name, copied to
    ''' the chosen folder, and the renamed copy is then deleted; cancelling deletes write2.tmp
    ''' instead. Any error from the dialog setup onward shows Output File Fail.
    ''' </summary>
    Sub OutFile_DC6688F2SCN(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim j As Long


        j = 0

        If ReloadFile2_DC6688F2SCN(ProjectProfileTarget) <> 0 Then Exit Sub
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)

        ' A failed reload or build stops here, before the save step.
        If Not Run2_DC6688F2SCN_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProjectProfileTarget) Then Exit Sub
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        ' The rename below looks for write2.tmp under My.Application.Info.DirectoryPath, so
        ' ProgramDirectoryPath must name that same folder.
        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        On Error GoTo 115

        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' Cancel empties FileName, so the branch below deletes the temporary file instead of
        ' saving.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            Dim tmpB As String = My.Application.Info.DirectoryPath
            Rename(tmpB + "\write2.tmp", tmpB + "\" + Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(tmpB + "\" + Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(tmpB + "\" + Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
        End If
        Exit Sub
115:    DisplayErrMessage(ShowMsgMode, "Output File Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Formats model, version and the first checksum as four zero-padded hex digits: &amp;H2A plus
    ''' &amp;H10000 gives "1002A", and Right keeps "002A".
    ''' </summary>
    Private Sub UPdateCustomerInfo_DC6688F2SCN(ByRef Profile As ProjectProfile)

        Profile.eMVC.eModel_Txt = Right(Hex(Profile.eMVC.eCustModel + &H10000), 4)
        Profile.eMVC.eVersion_Txt = Right(Hex(Profile.eMVC.eCustVersion + &H10000), 4)

        Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)

    End Sub

    ''' <summary>
    ''' Bytes 48 to 79 all become spaces first, at fixed indices regardless of StrAddr. The name
    ''' goes at 48, then model at 64 to 67, a colon at 68, version at 69 to 72, a colon at 73 and
    ''' checksum at 74 to 77. These later writes follow PutProjectID_to_LCD, so they take precedence
    ''' over anything it placed in 64 to 77.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        Dim StrA As String
        Dim CB As Integer
        Dim j As Integer
        For j = 48 To 79
            BufferA(j) = Asc(" ")
        Next

        StrA = "DC6688F2SCN"
        CB = StrAddr + 48
        StringToCharArray(StrA, CB, BufferA)


        'displays the model no:XXXX, ver:XXXX, chk sum XXXX on the LC Display
        PutProjectID_to_LCD(BufferA)

        StrA = Right(Hex(Profile.eMVC.eCustModel + &H10000), 4)
        CB = StrAddr + 64
        StringToCharArray(StrA, CB, BufferA)
        BufferA(StrAddr + 68) = Asc(":")
        StrA = Right(Hex(Profile.eMVC.eCustVersion + &H10000), 4)
        CB = StrAddr + 69
        StringToCharArray(StrA, CB, BufferA)
        BufferA(StrAddr + 73) = Asc(":")
        StrA = Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)
        CB = StrAddr + 74
        StringToCharArray(StrA, CB, BufferA)
    End Sub

    ''' <summary>
    ''' When checked, byte 99 becomes 0 and an eight-character StrA is read as four hex pairs into
    ''' bytes 100 to 103: "1A2B3C4D" gives &amp;H1A, &amp;H2B, &amp;H3C, &amp;H4D. When unchecked,
    ''' all five bytes become &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox, ByRef BufferA() As Byte)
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
    ''' When checked, byte 97 becomes 0 and the quantity is stored as four two-digit decimal groups.
    ''' Adding 100000000 gives a nine-digit string, so 1500 becomes "100001500" and bytes 132 to 135
    ''' receive "00", "00", "15", "00" through Hex2Bin. This holds for 0 to 99,999,999.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte)
        Dim i As Long
        Dim tmp As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(97) = 0
            BufferA(132) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))
            BufferA(133) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))
            BufferA(134) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))
            BufferA(135) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))
            ' The checksum is the sum of bytes 128 to 253 plus &HA, kept to its low 16 bits, with
            ' the high byte stored at 254 and the low byte at 255; tmp starts at 0 as a fresh
            ' local.
            For i = 128 To 253
                tmp = tmp + CInt(BufferA(i))
            Next
            tmp = tmp + &HA
            Dim StrB As String = Right(Hex(tmp + &H10000), 4)
            BufferA(254) = Hex2Bin(Left(StrB, 2))
            BufferA(255) = Hex2Bin(Right(StrB, 2))

            ' Both branches then mirror bytes 128 to 255 into 256 to 383, so the buffer must hold
            ' at least 384 bytes.
            For i = 128 To 255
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

            For i = 128 To 255
                BufferA(i + 128) = BufferA(i)
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Used for file output: byte 97 becomes &amp;H80, the count and checksum bytes become
    ''' &amp;HFF, and the same 128-byte block is mirrored to 256 to 383.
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

        For i = 128 To 255
            BufferA(i + 128) = BufferA(i)
        Next i

    End Sub

    ''' <summary>
    ''' The value is scaled by 10 and truncated: at 4 it is 0.35 + 0.727 + 3.5 = 4.577, returned as
    ''' 45; at 12 it is about 4.092, returned as 40.
    ''' </summary>
    Private Function CalTimeout_DC6688F2SCN(ByVal SelectWhichFrequency As Single) As Integer
        Dim timeout As Single
        timeout = 0.35 + 0.727 * (4.0F / SelectWhichFrequency) + 3.5
        Return Int(timeout * 10)
    End Function

    ''' <summary>
    ''' Reloads the selected program file, then the custom file, skipping either when its name is
    ''' empty. Returns 1 when the program file check fails, 2 when loading it fails, 3 when the
    ''' custom file fails, else 0; messages are shown only for 1 and 3. The loaded data and customer
    ''' texts always go to ProjectProfileTarget, whatever profile is passed.
    ''' </summary>
    Public Function ReloadFile2_DC6688F2SCN(ByRef Profile As ProjectProfile) As Integer
        Dim sFam As String
        Dim sDev As String
        Dim sPartNo2 As String

        sFam = Profile.eSelectWhichFamily
        sDev = Profile.eSelectWhichDevice
        sPartNo2 = Profile.eSelectWhichPartNo2

        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            If LoadCusInfo.CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                    Select_File_1.LoadFileProgramSubProcedure3(ProjectProfileTarget)
                Else
                    Return 2
                End If
                UPdateCustomerInfo_DC6688F2SCN(ProjectProfileTarget)
            End If
        End If
        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            ' Only a return of exactly 1 counts as failure; any other value goes on to the
            ' customer info update.
            If LoadFileCustomSubProcedure(Profile.eFile.eSelectedFileNameCustom, 6) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            End If

            UPdateCustomerInfo_DC6688F2SCN(ProjectProfileTarget)
        End If

        Return 0
    End Function
#End Region

End Module
