''' <summary>
''' Programs one family of flash microcontrollers through several programmer boards. The work is
''' chosen by the board name in the shared target profile. Each run first reloads the selected
''' program, data and custom files and refreshes the customer-info text. It then builds a byte image
''' in the target profile's transmit buffer and sends it as write.tmp, reading results back into
''' read.tmp. The result goes back through the shared AutoResult code, where 0 means success, and
''' progress is written into a RichTextBox through InsertTextInRTB.
''' </summary>
Module AutoDC6688FL32T
    ''' <summary>
    ''' Entry point for one automatic run. It returns the reload error code (1 to 5) if the files
    ''' cannot be reloaded. Otherwise it returns AutoResult after dispatching on the board name. A
    ''' board name matching none of the branches runs nothing and returns the 0 set at the start.
    ''' </summary>
    Public Function RunT_DC6688FL32T(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, _
                                 ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        Public1.AutoResult = 0
        ' Files are reloaded before every run, so edits made on disk since selection reach the
        ' image and the customer-info checksum text.
        Dim ReloadFileEn As Integer = ReloadFile2_DC6688FL32T(ProjectProfileTarget)
        If ReloadFileEn = 0 Then
            If (ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0") Then
                ' For this board the USB sub-ID decides the path. The ID is read first and only
                ' compared when the read left AutoResult at 0.
                Public2.GetUSBsubID(AutoResult)
                If AutoResult = 0 Then
                    ' A sub-ID equal to the stored board entry selects the controller-based flow
                    ' (Run8 or Run4). Any other sub-ID falls back to the direct flow in Run3.
                    If (USBSubID_Txt = BD_ID(6)(3)) Then
                        ' When CFU_en is set, the UI settings are applied and Run8 handles the job
                        ' with the one-page configuration. Otherwise Run4 drives the full trim,
                        ' program and verify sequence.
                        If CFU_en Then
                            UI_SettingsA(VOLT_TB, TMPCO_TB)
                            Run8(Auto_RTB, OnePageConfig_UI)
                        Else
                            Run4_DC6688FL32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                        End If
                    Else
                        Run3_DC6688FL32T(Auto_RTB, PLK_CKB)
                    End If
                End If
            ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0") Then   '20140624
                If CFU_en Then
                    UI_SettingsA(VOLT_TB, TMPCO_TB)
                    Run8(Auto_RTB, OnePageConfig_UI)
                Else
                    Run4_DC6688FL32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                End If
            ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then
                Run2_DC6688FL32T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
            End If
            ' AutoResult holds whatever the chosen flow last stored.
            Return AutoResult
        Else
            Return ReloadFileEn
        End If
    End Function
    '======================================================================
    Sub Run2_DC6688FL32T(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, _
                        ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        ' Builds and sends the image in up to three attempts. Err_ShowEn stays False for the first
        ' two attempts so that error dialogs appear only on the last one. When GenTmp is set, it
        ' only builds write.tmp with a user ID of &HFF and talks to no device.
        AutolCurPos = 0
        Err_ShowEn = True
        If GenTmp = False Then
            Err_ShowEn = False
            Dim I As Integer = 3
            Do
                ' The attempt index passed is 3 - I, so 0, 1 and 2 on the three passes.
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - I)
                ' Reads the user ID back from the device into ProgUserID before the image is
                ' rebuilt, so Run2_DC6688FL32T_P1 writes the device's own ID at byte 31.
                AutolCurPos = Run2_DC6688FL32T_P4(AutolCurPos, RTB)
                If AutoResult = 0 Then
                    ' The first 1024 bytes of the image are reset before Run2_DC6688FL32T_P1 fills
                    ' in the settings, so no field from an earlier attempt or run survives.
                    ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
                    If (Run2_DC6688FL32T_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = True) Then
                        SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
                        ' A zero from OwTmpF leaves the whole sub at once, skipping any remaining
                        ' retries.
                        If OwTmpF() = 0 Then Exit Sub
                        AutolCurPos = Run2_DC6688FL32T_P2(AutolCurPos, RTB, ProjectProfileTarget)
                        ' The IC itself is programmed only after the image download succeeded and
                        ' only when the caller asked for it through ProgIC.
                        If (AutoResult = 0) And ProgIC Then
                            AutolCurPos = Run2_DC6688FL32T_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If
                I = I - 1
                If I = 1 Then
                    Err_ShowEn = True
                End If
                If I Then Threading.Thread.Sleep(3000)
            Loop Until (I = 0) Or (AutoResult = 0)
        Else
            ' ProgUserID is not read from a device in this branch, so &HFF is used for byte 31.
            ProgUserID = &HFF
            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
            If (Run2_DC6688FL32T_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = True) Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
            End If
        End If
    End Sub
    '=======================================================================
    Private Function Run2_DC6688FL32T_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, _
                                         ByVal TMPCO_TB As TextBox, ByRef Profile As ProjectProfile) As Boolean
        ' Fills the settings block of the target image from the UI controls and the profile, and
        ' loads the trim program. Any runtime error, such as a non-numeric device count, jumps to
        ' the handler and gives AutoResult 27 with False. A rejected voltage gives AutoResult 1
        ' with False, and nothing in the buffer is changed.
        On Error GoTo Error_10000
        Dim sFilePath2 As String
        Dim I, ProgDevice As Int64
        Dim SelectWhichFamilyA As String = Profile.eSelectWhichFamily
        Dim SelectWhichDeviceA As String = Profile.eSelectWhichDevice
        Dim SelectWhichPartNoA As String = Profile.eSelectWhichPartNo2
        Dim SelectWhichFrequencyA As Single = Profile.eSelectWhichFrequency
        If CheckVoltageTextBox(VOLT_TB, Profile.eVoltage) = 1 Then
            AutoResult = 1
            Return False
        End If
        ' Byte 40 holds &H33 unless the lock checkbox is ticked, in which case it is 0. Run4 uses
        ' the same &H33 value for eLock when no lock is wanted.
        Profile.eFile.eBufferWholeBodyTx(40) = &H33
        If PLK_CKB.CheckState = CheckState.Checked Then Profile.eFile.eBufferWholeBodyTx(40) = &H0
        Profile.eFile.eBufferWholeBodyTx(8) = &H1D
        ProgDevice = CLng(DEV_CBB.SelectedItem)
        ' The device count decides bytes 16 to 25. The first ProgDevice bytes become 0 and the
        ' rest become &HFF. For example, 3 gives zeros at 16 to 18 and &HFF at 19 to 25. The
        ' second loop carries on from where the first one stopped.
        For I = 0 To ProgDevice - 1
            Profile.eFile.eBufferWholeBodyTx(16 + I) = &H0
        Next I
        For I = I To 9
            Profile.eFile.eBufferWholeBodyTx(16 + I) = &HFF
        Next I
        LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)
        StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)
        Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)
        ' The oscillator value is stored big-endian in two bytes. Adding &H10000 forces a
        ' five-digit hex string. For example, &H1234 becomes "11234", so byte 88 gets "12" and
        ' byte 89 gets "34". This works for values below &H10000.
        I = osc_frequency(SelectWhichFrequencyA, SelectWhichFamilyA, SelectWhichDeviceA, SelectWhichPartNoA)
        Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(I) + &H10000), 2, 2))
        Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Microsoft.VisualBasic.Right(Hex(Int(I) + &H10000), 2))
        ' The quantity and check-ID fields are filled only for these two account names. For any
        ' other account those bytes keep whatever the clearing step left.
        If (frm_login.Account = "develop") Or (frm_login.Account = "mfgadmin") Then
            LoadProgQty(CType(QTY_TB.Text, String), QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If
        If (frm_login.Account = "develop") Or (frm_login.Account = "mfgadmin") Then
            LoadCheckID(CType(MSK_TB.Text, String), ID_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If
        ' The user ID read by Run2_DC6688FL32T_P4 (or &HFF in GenTmp mode) goes into byte 31, so
        ' it is preserved across reprogramming.
        Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID
        If BUZ_CKB.Checked Then
            Profile.eFile.eBufferWholeBodyTx(85) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(85) = &H55
        End If
        ' Bytes 6 and 7 get their defaults first. The trim branches below may then overwrite them.
        Profile.eFile.eBufferWholeBodyTx(6) = &H4           '20150512
        Profile.eFile.eBufferWholeBodyTx(7) = &H1B          '20150512
        ' With Trim_Method set, the TC part number only marks bytes 6 and 7 as &HFF and loads no
        ' trim program. The other parts flag byte 30 and load the transfer trim program at offset
        ' 16 * 512 = 8192.
        If Trim_Method = True Then
            If SelectWhichPartNoA = "DC6688FL32TC" Then
                Profile.eFile.eBufferWholeBodyTx(6) = &HFF   'Program Trim
                Profile.eFile.eBufferWholeBodyTx(7) = &HFF   'Program Trim
            Else
                Profile.eFile.eBufferWholeBodyTx(30) = &H55 'Program Trim
                sFilePath2 = ProgramDirectoryPath & "\trim_transfer_R1_0b1.hex"
                If LoadTrimProgramToWholeBodyTx(sFilePath2, Profile, 16 * 512, "") <> 0 Then
                    GoTo Error_10000
                End If
            End If
        Else
            ' The on-site trim path loads a different trim program at the same offset 8192. It
            ' also takes byte 6 from the temperature-coefficient text box when that box is not
            ' empty.
            Profile.eFile.eBufferWholeBodyTx(30) = &H55 'Program Trim
            sFilePath2 = ProgramDirectoryPath & "\trim_prog_R2_32.hex"
            If LoadTrimProgramToWholeBodyTx(sFilePath2, Profile, 16 * 512, "") <> 0 Then
                GoTo Error_10000
            End If
            If TMPCO_TB.Text <> Nothing Then Profile.eFile.eBufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
            ' Copies byte 6 into offset 8576, which is 8192 + 384 and so lies inside the trim
            ' program just loaded. The trim program therefore carries the same coefficient byte.
            Profile.eFile.eBufferWholeBodyTx(8576) = Profile.eFile.eBufferWholeBodyTx(6)
        End If
        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)
        Profile.eFile.eBufferWholeBodyTx(84) = &HD5
        Profile.eFile.eBufferWholeBodyTx(86) = &H14
        ' Signature and project ID are written last, after all settings fields, through helpers
        ' that take the same buffer at offset 0.
        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)
        Return True
Error_10000:
        AutoResult = 27
        Return False
    End Function
    ''' <summary>
    ''' Sends write.tmp to the programmer board and checks it. A failed device open sets AutoResult
    ''' 3, a failed transfer 2, a bad status byte or verify mismatch 1, and a runtime error 28. Only
    ''' a fully verified send is logged through Add_LogFile. It returns the updated text position.
    ''' </summary>
    Private Function Run2_DC6688FL32T_P2(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Int64
        On Error GoTo Error_10000
        ' This download must succeed before the image is sent. Any nonzero AutoResult from it ends
        ' the function at once.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then Exit Function
        Dim sMsg As String
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)", Color.Black)
        Dim Buffer() As Byte
        RTB.Refresh()
        Application.DoEvents()
        ' Write and read command buffers are built in eBufferLock and saved as command.tmp and
        ' command2.tmp before the device is opened.
        CommandCalBufferB_w(1, Profile)
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        CommandCalBufferB_r(1, Profile)
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
        Dim ii, Status As Integer
        ' The length of write.tmp is taken before the transfer. It is used later both as the read
        ' length and as the verify range.
        Dim I As Int64 = FileLen("write.tmp")
        Status = OpenDevice(B_Description, B_Serial, 2)
        If Status = 0 Then
            ' Mode 7 sends write.tmp and leaves the board's answer in read.tmp.
            ii = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
            If ii <> 0 Then
                CloseDevice()
                sMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
        Else
            ShowErrA(Status, Profile.eMSG_ISPBoard, Err_ShowEn)
            sMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        ' The board is given 1.3 seconds and then reset before the device is closed and read.tmp
        ' is examined.
        Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()
        ' read.tmp is read with the same length as write.tmp. The element at index I, just past
        ' the data, must be 0 or the transfer counts as failed.
        Buffer = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, I, "read.tmp", "")
        Dim I1 As Int64 = I
        If Buffer(I1) <> 0 Then
            AutoResult = 1
            Exit Function
        End If
        '========================= Verify Data Address
        Status = DC_Verify(I / 16, "write.tmp", "read.tmp", 0, I - 1, 1)
        sMsg = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
        If Status = 0 Then
            sMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
        Else
            sMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
        End If
        ' A verify failure sets AutoResult 1 after the red message has been shown.
        If Status Then AutoResult = 1 : Exit Function
        If AutoResult = 0 Then Add_LogFile()
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
Error_10000:
        AutoResult = 28
    End Function
    ''' <summary>
    ''' Programs the target IC through the board, with up to three attempts. A transfer return of
    ''' 772 makes the next attempt pass 1 instead of 0 as the last argument. After each failure the
    ''' device is closed and the driver reloaded as shown. The third failure sets AutoResult 2 for a
    ''' transfer failure or 3 for an open failure.
    ''' </summary>
    Function Run2_DC6688FL32T_P3(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByVal item As Int16) As Int64
        On Error GoTo Error_10000
        Dim sMsg As String
        Dim ZIndex, I As Integer
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .", Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        ' The timeout scales with the selected frequency through CalTimeout_DC6688FL32T.
        Dim Timeout As Integer = CalTimeout_DC6688FL32T(SelectWhichFrequency)
        Dim KK, TryMax As Integer
        Dim IsESD As Integer = 0
        TryMax = 3
        For KK = TryMax To 1 Step -1
            I = OpenDevice5(B_Description, B_Serial, 11)
            If I = 0 Then
                If IsESD = 0 Then
                    ZIndex = hardware_settings_usb_02(item, "", Timeout, 0, "write.tmp", "read.tmp", 0)
                Else
                    ZIndex = hardware_settings_usb_02(item, "", Timeout, 0, "write.tmp", "read.tmp", 1)
                End If
                ' Success closes the device and leaves the loop. The text tells the operator to
                ' read the outcome from the board LED.
                If ZIndex = 0 Then
                    CloseDevice3()
                    sMsg = "Done !!" + vbCrLf + vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
                    sMsg = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
                    RTB.Refresh()
                    Exit For
                End If
                If ZIndex = 772 Then
                    IsESD = 1
                Else
                    IsESD = 0
                End If
                CloseDevice3()
                Threading.Thread.Sleep(1300)
                ' Only the last attempt (KK = 1) reports the failure and stops. Earlier attempts
                ' fall through to the 1-second wait and retry.
                If KK = 1 Then
                    Reload_Driver(4573, 769)
                    sMsg = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Function
                End If
            Else
                CloseDevice3()
                Reload_Driver(4573, 769)
                Threading.Thread.Sleep(300)
                If KK = 1 Then
                    ShowErrA(I, MSG_ISPBoard, Err_ShowEn)
                    sMsg = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If
            Threading.Thread.Sleep(1000)
        Next KK
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
Error_10000:
        AutoResult = 29
    End Function
    ''' <summary>
    ''' Single-attempt form of Run2_DC6688FL32T_P3. It uses OpenDevice and CloseDevice, resets the
    ''' board after a failed transfer, and has no driver reload and no retry. It uses the same
    ''' result codes: 2 for a failed transfer, 3 for a failed open and 29 for a runtime error.
    ''' </summary>
    Function Run2_DC6688FL32T_P3_CopyA(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByVal item As Int16) As Int64
        On Error GoTo Error_10000
        Dim sMsg As String
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .", Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)
        Dim Timeout As Integer = CalTimeout_DC6688FL32T(SelectWhichFrequency)
        Dim IIA, ZIndex As Integer
        ZIndex = OpenDevice(B_Description, B_Serial, 11)
        If ZIndex = 0 Then
            IIA = hardware_settings_usb_02(item, "", Timeout, 0, "write.tmp", "read.tmp", 0)
            If IIA Then
                ResetXilinx(20, 1300)
                CloseDevice()
                sMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            End If
            sMsg = "Done !!" + vbCrLf + vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
            sMsg = "Result checks LED on board."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
            RTB.Refresh()
        Else
            ShowErrA(ZIndex, MSG_ISPBoard, Err_ShowEn)
            sMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        CloseDevice()
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
Error_10000:
        AutoResult = 29
    End Function
    ''' <summary>
    ''' Reads a short block from the device and, on success, keeps byte 31 as ProgUserID, the same
    ''' index where Run2_DC6688FL32T_P1 writes the user ID. On failure ProgUserID is left unchanged.
    ''' </summary>
    Private Function Run2_DC6688FL32T_P4(ByRef lCurPos As Int64, ByRef RTB As RichTextBox) As Int64
        Dim Buffer(1) As Byte
        Read_AT29LV_128byte(lCurPos, RTB, Buffer)
        If AutoResult = 0 Then
            ProgUserID = Buffer(31)
        End If
        Return lCurPos
    End Function
    '=======================================================================
    Sub Run3_DC6688FL32T(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)
        ' Direct flow used when the board's sub-ID does not match. It reads product info and the
        ' trim value, erases, writes and reads the IC back, and verifies program and data areas.
        ' It optionally locks the IC, then writes and checks the customer info. Each stage returns
        ' as soon as AutoResult becomes nonzero, except the verify results, which only mark
        ' AutoResult 1 and let the later stages run.
        Dim EStatus, Status, StatusA As Integer
        Dim sMsg As String
        Dim ReadBuffer(1), Hw2 As Byte
        Dim I, I1 As Int64
        Dim FidN As New String(" ", 64 * 2)
        Dim Info As String = ""
        sMsg = ""
        RTB.Text = sMsg
        Dim lCurPos As Int64 = 0
        Hw2 = &HFF
        sMsg = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
        RTB.Refresh()
        ' With TrimEMT set, the trim text comes from the board's EEPROM reader, with double quotes
        ' trimmed from the result. Otherwise it is read from product info below.
        If TrimEMT Then
            EStatus = OpenDevice_EDP2(B_Description, B_Serial, 94, FidN)
            Read_FTDI_EEPROM_TRIM(EStatus, FidN, Info, lCurPos, RTB, AutoResult, True, ProjectProfileTarget)
            ProjectProfileTarget.eMVC.eTrim_Txt = Info.Trim(Chr(34))
            If AutoResult Then Exit Sub
            CloseDevice()
            Threading.Thread.Sleep(10)
        Else
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
            '========================= Verify Data Address
            I = FileLen("read.tmp")
            ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, I, "read.tmp", "")
            I1 = I
            ' The byte just past the data read back is a status flag. Any nonzero value fails this
            ' step with AutoResult 1.
            If (ReadBuffer(I1) <> 0) Then
                sMsg = "Failed !!" + vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                AutoResult = 1
                Exit Sub
            Else
                sMsg = "Done !!" + vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
                ' When TrimOE_Enable is off, the factory trim is built from bytes 15 and 14 of the
                ' product info. It is kept as four hex digits, so the customer-info check further
                ' down compares against the IC's own value.
                If TrimOE_Enable = False Then
                    FacTrim = GetTrimValue(ReadBuffer(15), ReadBuffer(14))
                    ProjectProfileTarget.eMVC.eTrim_Txt = Microsoft.VisualBasic.Right(Hex(FacTrim + &H10000), 4)
                End If
            End If
        End If
        sMsg = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
        RTB.Refresh()
        I = FileLen("write.tmp")
        Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)
        If AutoResult Then Exit Sub
        Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, ReadBuffer, Hw1)
        If AutoResult Then Exit Sub
        '============================================
        CalculateCheckSumByDevice(2, ReadBuffer, ProjectProfileTarget)
        '=======================================================================
        '========================= Verify Flash
        Status = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
        StatusA = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
        DisplayResult_DC6688FL32T(RTB, lCurPos, Status, StatusA, ProjectProfileTarget)
        If CKB.CheckState = CheckState.Checked Then
            sMsg = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
            RTB.Refresh()
            Dim LockV As Byte = 0
            Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ' LockV starts at 0. After locking, product info is read again and byte 4 must read 0
            ' for the lock to count as done.
            WriteLock1(RTB, lCurPos, ProjectProfileTarget, 94, Hw1, LockV)
            If AutoResult Then Exit Sub
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
            If AutoResult Then Exit Sub
            I = FileLen("read.tmp")
            ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, I, "read.tmp", "")
            I1 = I
            If (ReadBuffer(I1) <> 0) Then
                AutoResult = 1
                Exit Sub
            End If
            LockV = ReadBuffer(4)
            If (CKB.CheckState = CheckState.Checked) And (LockV = &H0) Then
                sMsg = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
            Else
                sMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If
        sMsg = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
        RTB.Refresh()
        Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        ' Writes the customer info and then reads product info back to compare it.
        WriteMVC2(RTB, lCurPos, ProjectProfileTarget, 94, Hw1)  '20150722
        If AutoResult Then Exit Sub
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult Then Exit Sub
        I = FileLen("read.tmp")
        ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, I, "read.tmp", "")
        I1 = I
        If (ReadBuffer(I1) <> 0) Then
            AutoResult = 1
            Exit Sub
        Else
            ' Bytes 8 to 15 must equal the model, version, checksum and trim texts as
            ' little-endian pairs. For example, a model text of "1A2B" must read back as byte 8 =
            ' &H2B and byte 9 = &H1A.
            If (ReadBuffer(8) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eModel_Txt, 2))) And (ReadBuffer(9) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eModel_Txt, 2))) And (ReadBuffer(10) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2))) And (ReadBuffer(11) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2))) And (ReadBuffer(12) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2))) And (ReadBuffer(13) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2))) And (ReadBuffer(14) = Hex2Bin(Microsoft.VisualBasic.Right(ProjectProfileTarget.eMVC.eTrim_Txt, 2))) And (ReadBuffer(15) = Hex2Bin(Microsoft.VisualBasic.Left(ProjectProfileTarget.eMVC.eTrim_Txt, 2))) Then
                Status = 0
            Else
                Status = 1
            End If
            If Status = 0 Then
                sMsg = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
            Else
                sMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Reports the program verify result, then the data verify result and the data checksum only
    ''' where a data area exists. For the three 32T part numbers that means a flash size below 31;
    ''' for the two 16T part numbers, a size below 16. Other part numbers get neither line. A failed
    ''' program verify sets AutoResult 1. Checksums are shown as four hex digits, so 63 appears as
    ''' 0x003F.
    ''' </summary>
    Sub DisplayResult_DC6688FL32T(ByRef RTB As RichTextBox, ByRef lCurPos As Int64, ByVal ProgramStatus As Integer, ByVal DataStatus As Integer, ByRef Profile As ProjectProfile)
        Dim sMsg As String
        Dim SelectWhichPartNoA As String = Profile.eSelectWhichPartNo2
        sMsg = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
        If ProgramStatus = 0 Then
            sMsg = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
        Else
            sMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
            AutoResult = 1
        End If
        If (SelectWhichPartNoA <> "DC6688FL32TH") And (SelectWhichPartNoA <> "DC6688FL32TT") And (SelectWhichPartNoA <> "DC6688FL32TC") Then
            If (SelectWhichPartNoA = "DC6688FL16TT") Or (SelectWhichPartNoA = "DC6688FL16TK/TV") Then
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 16 Then
                    Display_Data_Flash_Result(DataStatus, sMsg, lCurPos, RTB)
                End If
            End If
        Else
            If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                Display_Data_Flash_Result(DataStatus, sMsg, lCurPos, RTB)
            End If
        End If
        sMsg = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: " & "0x" & Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(2) + &H10000), 4)
        If (SelectWhichPartNoA <> "DC6688FL32TH") And (SelectWhichPartNoA <> "DC6688FL32TT") And (SelectWhichPartNoA <> "DC6688FL32TC") Then
            If (SelectWhichPartNoA = "DC6688FL16TT") Or (SelectWhichPartNoA = "DC6688FL16TK/TV") Then
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 16 Then
                    sMsg = sMsg & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(4) + &H10000), 4)
                End If
            End If
        Else
            If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                sMsg = sMsg & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(4) + &H10000), 4)
            End If
        End If
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Counterpart of Run2_DC6688FL32T_P1 for the controller image. The same flags sit 14848 bytes
    ''' further on: 14854 and 14855 match bytes 6 and 7, 14856 matches 8, 14878 matches 30, and
    ''' 14932 and 14934 match 84 and 86. The trim program is loaded at 50 * 256 = 12800, so 13184 is
    ''' 12800 + 384, the same in-program offset used by the 8576 copy.
    ''' </summary>
    Function Run4_DC6688FL32T_P1(ByVal VOLT_TB As TextBox, ByVal TMPCO_TB As TextBox, ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
        On Error GoTo Error_10000
        Dim SelectWhichFamilyA As String = ProfileTarget.eSelectWhichFamily
        Dim SelectWhichDeviceA As String = ProfileTarget.eSelectWhichDevice
        Dim SelectWhichPartNoA As String = ProfileTarget.eSelectWhichPartNo2
        Dim SelectWhichFrequencyA As Single = ProfileTarget.eSelectWhichFrequency
        If CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage) = 1 Then
            AutoResult = 1
            Return False
        End If
        ProfileController.eFile.eBufferWholeBodyTx(14856) = &H1D     'Special Flag For MCU Code
        ProfileController.eFile.eBufferWholeBodyTx(14854) = &H4      'Special Flag For Run Trim Code
        ProfileController.eFile.eBufferWholeBodyTx(14855) = &H1B     'Special Flag For Run Trim Code
        If Trim_Method = True Then
            If SelectWhichPartNoA = "DC6688FL32TC" Then
                ProfileController.eFile.eBufferWholeBodyTx(14854) = &HFF
                ProfileController.eFile.eBufferWholeBodyTx(14855) = &HFF
            Else
                ProfileController.eFile.eBufferWholeBodyTx(14878) = &H55 'Program Trim
                Dim sFilePath2 As String = ProgramDirectoryPath & "\trim_transfer_R1_0b1.hex"
                If LoadTrimProgramToWholeBodyTx(sFilePath2, ProfileController, 50 * 256, "") <> 0 Then
                    GoTo Error_10000
                End If
            End If
        Else
            ProfileController.eFile.eBufferWholeBodyTx(14878) = &H55 'Program Trim
            Dim sFilePath2 As String = ProgramDirectoryPath & "\trim_prog_R2_32.hex"
            If LoadTrimProgramToWholeBodyTx(sFilePath2, ProfileController, 50 * 256, "") <> 0 Then
                GoTo Error_10000
            End If
            If TMPCO_TB.Text <> Nothing Then ProfileController.eFile.eBufferWholeBodyTx(14854) = Hex2Bin(TMPCO_TB.Text)
            ProfileController.eFile.eBufferWholeBodyTx(13184) = ProfileController.eFile.eBufferWholeBodyTx(14854)
        End If
        ProfileController.eFile.eBufferWholeBodyTx(14932) = &HD5
        ProfileController.eFile.eBufferWholeBodyTx(14934) = &H14
        Return True
Error_10000:
        AutoResult = 27
        Return False
    End Function
    Private Sub Run4_DC6688FL32T(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, _
                                 ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        ' Controller-based flow. It updates controller firmware, sets voltage and channel,
        ' power-cycles the IC, trims it unless the TC part keeps its factory trim, and then
        ' erases, programs and verifies. It then locks or marks unlocked, writes customer info and
        ' reads product info back. Every exit except an AutoResult of 3 from the firmware update
        ' passes through the final label, which powers the IC off and selects channel 0.
        Dim sMsg As String
        Dim Buffer(4) As Byte
        Dim SelectWhichPartNoA As String = ProjectProfileTarget.eSelectWhichPartNo2
        sMsg = ""
        RTB.Text = sMsg
        Dim lCurPos As Int64 = 0
        Dim SingleBuffer(1) As Byte
        Dim HIDn As Byte = &HFF
        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsA(TB, TMPCO_TB)
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        ' AutoResult 3 returns before any channel or power change, so no cleanup is needed. Any
        ' other nonzero value skips the block and still runs the cleanup.
        If AutoResult = 3 Then Exit Sub
        If AutoResult = 0 Then
            SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
            If AutoResult Then GoTo Error_100000
            SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
            If AutoResult Then GoTo Error_100000
            PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)
            If AutoResult Then GoTo Error_100000
            ' The trim fields are set to 255 and converted before the first trim attempt. A
            ' skipped trim therefore leaves these values in place.
            ProjectProfileTarget.eTrimIC.eTrimmedValue = 255
            ProjectProfileTarget.eTrimIC.eTempCoef = 255
            TrimByte2Int32(ProjectProfileTarget)
            PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)
            If AutoResult Then GoTo Error_100000
            InsertvbCrLf(RTB, lCurPos)
            If Trim_Method = False Then
                sMsg = "+++++++++++++++++++++++" & vbCrLf & "On-board Trim(On-site). . ."
            Else
                sMsg = "+++++++++++++++++++++++" & vbCrLf & "Keep IC Trim Value(Factory)"
            End If
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
            RTB.Refresh()
            If Trim_Method = True Then
                ' The TC part under Trim_Method reports done and jumps straight to programming,
                ' keeping the IC's own trim.
                If SelectWhichPartNoA = "DC6688FL32TC" Then
                    sMsg = "Done !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
                    RTB.Refresh()
                    GoTo Error_200000
                End If
            End If
            DoTrimmingTargetIC(RTB, lCurPos, 650, SingleBuffer)
            If AutoResult Then GoTo Error_100000
            ' The trim result must start with &HAA. Bytes 1 and 2 then carry the trimmed value and
            ' temperature coefficient. Any other first byte fails with AutoResult 70.
            If SingleBuffer(0) <> &HAA Then
                sMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 70
                GoTo Error_100000
            Else
                ProjectProfileTarget.eTrimIC.eTrimmedValue = SingleBuffer(1)
                ProjectProfileTarget.eTrimIC.eTempCoef = SingleBuffer(2)
                TrimByte2Int32(ProjectProfileTarget)
                sMsg = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
                RTB.Refresh()
            End If
Error_200000:
            '====
            InsertvbCrLf(RTB, lCurPos)
            sMsg = "+++++++++++++++++++++++" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
            RTB.Refresh()
            Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 4, "write.tmp", "")
            EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)
            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, &H4D, SingleBuffer, Hw1)
            CalculateCheckSumByDevice(2, SingleBuffer, ProjectProfileTarget)
            Dim Status, StatusA As Integer
            Status = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2) - 1, 1)
            StatusA = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize, 2), ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 1)
            DisplayResult_DC6688FL32T(RTB, lCurPos, Status, StatusA, ProjectProfileTarget)
            ' The IC is power-cycled between programming and the lock and customer-info steps.
            PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
            If AutoResult Then GoTo Error_100000
            If PLK_CKB.CheckState = CheckState.Checked Then
                Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                SetLock(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)
                If AutoResult Then GoTo Error_100000
            Else
                ' Without locking, eLock gets &H33, the same unlocked value that
                ' Run2_DC6688FL32T_P1 puts at byte 40.
                ProjectProfileTarget.eMVC.eLock = &H33
            End If
            sMsg = vbCrLf & vbCrLf & "Verifying Customer Info. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
            RTB.Refresh()
            Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")
            WriteMVC1(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)      '20140217 WriteMVC3 -> WriteMVC1, 20150619 , 85 = EEPROM Addr
            If AutoResult Then GoTo Error_100000
            Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, 64, 85, Hw1, 1)
            If AutoResult Then GoTo Error_100000
        '========================
        End If
Error_100000:
        ' Cleanup always powers the IC off and selects channel 0, whether the flow finished or
        ' jumped here early.
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)
    End Sub
    '=======================================================================
    Sub OutFile_DC6688FL32T(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, _
                            ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog, ByVal TMPCO_TB As TextBox)
        ' Builds the image as Run2 does, lets LoadProgQty2 overwrite the quantity fields, and
        ' saves write2.tmp. Only the file part of the chosen name is used: write2.tmp is renamed
        ' to it inside the application directory, copied to the chosen folder, and that copy
        ' deleted. Errors from the dialog onward end the sub with a message.
        Dim Target_Index As Long = 0
        ' The image is built from freshly reloaded files, so a reload error leaves without any
        ' dialog.
        If ReloadFile2_DC6688FL32T(ProjectProfileTarget) <> 0 Then Exit Sub
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6688FL32T_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) = False Then Exit Sub
        ' Replaces the quantity fields with the output-file defaults, byte 97 = &H80 and &HFF
        ' elsewhere, after Run2_DC6688FL32T_P1 has filled them from the UI.
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)
        On Error GoTo Error_10000
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False ' if true, store input whether overwrite or rename file with sequence number
        Save_DB.RestoreDirectory = False ' restore current directory
        Save_DB.FileName = "Output1"
        If Save_DB.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim sdirectory As String = My.Application.Info.DirectoryPath
            ' Rename fails if a file of the chosen name already exists in the application
            ' directory; the handler then shows a message and write2.tmp stays.
            Rename(sdirectory & "\write2.tmp", sdirectory & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(sdirectory & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(sdirectory & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            ' A cancelled dialog removes the temporary file so that no write2.tmp is left in the
            ' application folder.
            DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If
        Exit Sub
Error_10000:
        DisplayErrMessage(ShowMsgMode, "Output File Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub
    ''' <summary>
    ''' Rebuilds the model, version, checksum and trim texts as four uppercase hex digits. The
    ''' checksum depends on part number and flash size. For the 32T parts, &amp;H1FE00 is added
    ''' below size 31.5, which after keeping four digits means adding &amp;HFE00. For example, a
    ''' program checksum of &amp;H1234 at size 31 gives "1034". A flash size not covered by the
    ''' branches leaves the checksum text unchanged.
    ''' </summary>
    Private Sub UPdateCustomerInfo_DC6688FL32T(ByRef Profile As ProjectProfile)
        Profile.eMVC.eModel_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustModel + &H10000), 4)
        Profile.eMVC.eVersion_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustVersion + &H10000), 4)
        Select Case Profile.eSelectWhichPartNo2
            Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 31 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H1FE00 + &H10000), 4)
                ElseIf (Single.Parse(Profile.eFlashSize.eSelectFlashSize) = 31) Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + &H1FE00 + &H10000), 4)
                ElseIf (Single.Parse(Profile.eFlashSize.eSelectFlashSize) = 31.5) Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                If Single.Parse(Profile.eFlashSize.eSelectFlashSize) < 16 Then
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H10000), 4)
                Else
                    Profile.eMVC.eCheckSum_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)

                End If
        End Select
        ' With TrimOE_Enable the trim text comes from the stored factory trim. Otherwise it is
        ' left for the readers in Run3 to set.
        If TrimOE_Enable Then
            Profile.eMVC.eTrim_Txt = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eFacTrim + &H10000), 4)
        End If
    End Sub
    ''' <summary>
    ''' Fills the 32 LCD text bytes at StrAddr + 48 to StrAddr + 79. They are cleared to spaces
    ''' first, then the part name goes at 48, the model at 64, ':' at 68, the version at 69, ':' at
    ''' 73 and the checksum text from 74. At 79 goes 'F' when Trim_Method keeps the factory trim, or
    ''' 'O' otherwise. Fields are written in this order so that later ones overwrite earlier ones
    ''' where they overlap.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        'Load LCD Display to Image buffer
        Dim StrA As String
        Dim II As Integer
        Dim SelectWhichPartNoA As String = Profile.eSelectWhichPartNo2
        For II = 48 To 79
            BufferA(StrAddr + II) = &H20
        Next II
        II = StrAddr + 48
        Select Case SelectWhichPartNoA
            Case "DC6688FL32TH", "DC6688FL32TT"
                StrA = "DC6688FL32T"
                StringToCharArray(StrA, II, BufferA)
            Case "DC6688FL32TC"
                StrA = "DC6688FL32TC"
                StringToCharArray(StrA, II, BufferA)
            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                StrA = "DC6688FL16T"
                StringToCharArray(StrA, II, BufferA)
        End Select
        PutProjectID_to_LCD(BufferA)
        StrA = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustModel + &H10000), 4)
        StringToCharArray(StrA, StrAddr + 64, BufferA)
        BufferA(StrAddr + 68) = &H3A
        StrA = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCustVersion + &H10000), 4)
        StringToCharArray(StrA, StrAddr + 69, BufferA)
        BufferA(StrAddr + 73) = &H3A
        II = StrAddr + 74
        Select Case SelectWhichPartNoA
            Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                ' The checksum helper is given 31 for the 32T parts and 16 for the 16T parts, the
                ' same flash-size limits used elsewhere for the data area.
                Update_CS_to_BufferWholeBodyTx_A(31, Profile, BufferA, II)
            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                Update_CS_to_BufferWholeBodyTx_B(16, Profile, BufferA, II)
        End Select
        II = StrAddr + 79
        If Trim_Method = True Then
            StrA = "F"
            StringToCharArray(StrA, II, BufferA)
        Else
            StrA = "O"
            StringToCharArray(StrA, II, BufferA)
        End If

    End Sub
    ''' <summary>
    ''' Same LCD layout as the profile overload, but it reads module-level part number, model,
    ''' version, flash size and checksums. Model and version go to fixed indexes 64 and 69. The
    ''' checksum is computed inline with the same formula as UPdateCustomerInfo_DC6688FL32T, so the
    ''' layout matches the other overload when StrAddr is 0.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        'Load LCD Display to Image buffer
        Dim StrA As String
        Dim II As Integer
        Dim SelectWhichPartNoA As String = SelectWhichPartNo2
        For II = 48 To 79
            BufferA(StrAddr + II) = &H20
        Next II
        II = StrAddr + 48
        Select Case SelectWhichPartNoA
            Case "DC6688FL32TH", "DC6688FL32TT"
                StrA = "DC6688FL32T"
                StringToCharArray(StrA, II, BufferA)
            Case "DC6688FL32TC"
                StrA = "DC6688FL32TC"
                StringToCharArray(StrA, II, BufferA)
            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                StrA = "DC6688FL16T"
                StringToCharArray(StrA, II, BufferA)
        End Select
        PutProjectID_to_LCD(BufferA)
        StrA = Microsoft.VisualBasic.Right(Hex(CustModel + &H10000), 4)
        StringToCharArray(StrA, 64, BufferA)
        BufferA(68) = &H3A
        StrA = Microsoft.VisualBasic.Right(Hex(CustVersion + &H10000), 4)
        StringToCharArray(StrA, 69, BufferA)
        BufferA(73) = &H3A
        II = StrAddr + 74
        Select Case SelectWhichPartNoA
            Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                If Single.Parse(SelectFlashSize) < 31 Then
                    StrA = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                    StringToCharArray(StrA, II, BufferA)
                ElseIf (Single.Parse(SelectFlashSize) = 31) Then
                    StrA = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                    StringToCharArray(StrA, II, BufferA)
                ElseIf (Single.Parse(SelectFlashSize) = 31.5) Then
                    StrA = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + &H10000), 4)
                    StringToCharArray(StrA, II, BufferA)
                End If
            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                If Single.Parse(SelectFlashSize) < 16 Then
                    StrA = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + CheckSum(3) + &H10000), 4)
                    StringToCharArray(StrA, II, BufferA)
                Else
                    StrA = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + &H10000), 4)
                    StringToCharArray(StrA, II, BufferA)
                End If
        End Select
        II = StrAddr + 79
        If Trim_Method = True Then
            StrA = "F"
            StringToCharArray(StrA, II, BufferA)
        Else
            StrA = "O"
            StringToCharArray(StrA, II, BufferA)
        End If

    End Sub
    ''' <summary>
    ''' When ID checking is enabled, byte 99 = 0 and the eight-hex-digit mask fills bytes 100 to 103
    ''' in order, so "12345678" gives &amp;H12, &amp;H34, &amp;H56 and &amp;H78. When disabled,
    ''' bytes 99 to 103 are all &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox, ByRef BufferA() As Byte)
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferA(99) = &H0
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
    ''' Stores the program quantity in bytes 132 to 135 as decimal digit pairs. Adding 100000000
    ''' pads to nine digits and the leading 1 is skipped, so "1500" gives 00, 00, 15 and 00, each
    ''' pair read as hex. This fits counts up to 99999999. Bytes 128 to 253 are then summed, 10 is
    ''' added, and the low 16 bits are stored high byte first at 254 and 255. Finally the 128-byte
    ''' block is copied to 256 to 383.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte)
        Dim I As Int64
        Dim Total As Int64
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(97) = &H0
            BufferA(132) = Hex2Bin(Mid((CInt(StrA) + 100000000), 2, 2))
            BufferA(133) = Hex2Bin(Mid((CInt(StrA) + 100000000), 4, 2))
            BufferA(134) = Hex2Bin(Mid((CInt(StrA) + 100000000), 6, 2))
            BufferA(135) = Hex2Bin(Mid((CInt(StrA) + 100000000), 8, 2))
            Total = 0
            For I = 128 To 253
                Total = Total + BufferA(I)
            Next I
            Total = Total + 10
            Dim StrB As String = Microsoft.VisualBasic.Right(Hex(Total + &H10000), 4)
            BufferA(254) = Hex2Bin(Microsoft.VisualBasic.Left((StrB), 2))
            BufferA(255) = Hex2Bin(Microsoft.VisualBasic.Right((StrB), 2))    'Load Prog2 input
            For I = 128 To 255
                BufferA(I + 128) = BufferA(I)
            Next I
        Else
            BufferA(97) = &HFF
            BufferA(132) = &HFF
            BufferA(133) = &HFF
            BufferA(134) = &HFF
            BufferA(135) = &HFF
            BufferA(254) = &HFF
            BufferA(255) = &HFF    'Load Prog2 input
            For I = 128 To 255
                BufferA(I + 128) = BufferA(I)
            Next I
        End If
    End Sub
    ''' <summary>
    ''' Marks quantity as &amp;H80 at byte 97 and blanks the count and checksum to &amp;HFF. Then it
    ''' copies bytes 128 to 255 to 256 to 383, as LoadProgQty does.
    ''' </summary>
    Private Sub LoadProgQty2(ByRef BufferA() As Byte)
        Dim I As Int64
        BufferA(97) = &H80
        BufferA(132) = &HFF
        BufferA(133) = &HFF
        BufferA(134) = &HFF
        BufferA(135) = &HFF
        BufferA(254) = &HFF
        BufferA(255) = &HFF    'Load Prog2 input
        For I = 128 To 255
            BufferA(I + 128) = BufferA(I)
        Next I
    End Sub
    ''' <summary>
    ''' Offset form of LoadProgQty. The count goes at StrAddrB + 132, the sum covers StrAddrB + 0 to
    ''' StrAddrB + 253 rather than starting at 128, the checksum goes at StrAddrB + 254, and all 256
    ''' bytes are copied to StrAddrC.
    ''' </summary>
    Private Sub LoadProgQty3(ByRef StrA As String, ByVal QTY_CKB As CheckBox, ByRef BufferA() As Byte, ByVal StrAddrA As Integer, ByVal StrAddrB As Integer, ByVal StrAddrC As Integer)
        Dim I As Int64
        Dim Total As Int64
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(StrAddrA + 97) = &H0
            BufferA(StrAddrB + 132) = Hex2Bin(Mid((CInt(StrA) + 100000000), 2, 2))
            BufferA(StrAddrB + 132 + 1) = Hex2Bin(Mid((CInt(StrA) + 100000000), 4, 2))
            BufferA(StrAddrB + 132 + 2) = Hex2Bin(Mid((CInt(StrA) + 100000000), 6, 2))
            BufferA(StrAddrB + 132 + 3) = Hex2Bin(Mid((CInt(StrA) + 100000000), 8, 2))
            Total = 0
            For I = 0 To 253
                Total = Total + BufferA(StrAddrB + I)
            Next I
            Total = Total + 10
            Dim StrB As String = Microsoft.VisualBasic.Right(Hex(Total + &H10000), 4)
            BufferA(StrAddrB + 254) = Hex2Bin(Microsoft.VisualBasic.Left((StrB), 2))
            BufferA(StrAddrB + 254 + 1) = Hex2Bin(Microsoft.VisualBasic.Right((StrB), 2))    'Load Prog2 input
            For I = 0 To 255
                BufferA(StrAddrC + I) = BufferA(StrAddrB + I)
            Next I
        Else
            BufferA(StrAddrB + 97) = &HFF
            BufferA(StrAddrB + 132) = &HFF
            BufferA(StrAddrB + 132 + 1) = &HFF
            BufferA(StrAddrB + 132 + 2) = &HFF
            BufferA(StrAddrB + 132 + 3) = &HFF
            BufferA(StrAddrB + 254) = &HFF
            BufferA(StrAddrB + 254 + 1) = &HFF    'Load Prog2 input
            For I = 0 To 255
                BufferA(StrAddrC + I) = BufferA(StrAddrB + I)
            Next I
        End If
    End Sub

    ''' <summary>
    ''' The timeout is in tenths of the computed value, truncated. At frequency 12 it is 0.34 + 2 +
    ''' 3.5 = 5.84, returned as 58. Higher frequencies approach 38.
    ''' </summary>
    Private Function CalTimeout_DC6688FL32T(ByVal sSelectWhichFrequency As Single) As Integer
        Dim T As Single = 0.340 + (2 * (12 / sSelectWhichFrequency)) + 3.5
        Return Int(T * 10)
    End Function
    '=======================================================================
    Public Function ReloadFile2_DC6688FL32T(ByRef Profile As ProjectProfile) As Integer
        ' Reloads whichever of the program, data and custom files are selected, in that order, and
        ' refreshes the customer-info text after each. Return codes: 1 program check failed, 2
        ' program load failed, 3 data check failed, 4 data load failed, 5 custom load failed, 0
        ' success. The file checks compare against the wizard's stored checksums 1 and 3. An empty
        ' file name skips that file.
        Dim SelectWhichFamilyA As String = Profile.eSelectWhichFamily
        Dim SelectWhichDeviceA As String = Profile.eSelectWhichDevice
        Dim SelectWhichPartNoA As String = Profile.eSelectWhichPartNo2
        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            If CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                    Select_File_1.LoadFileProgramSubProcedure3(ProjectProfileTarget)
                Else
                    Return 2
                End If
            End If
            UPdateCustomerInfo_DC6688FL32T(ProjectProfileTarget)
        End If
        If Profile.eFile.eSelectedFileNameData <> "" Then
            If CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            Else
                If Select_File_2.LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
                    Select_File_2.LoadFileDataSubProcedure3(ProjectProfileTarget)
                Else
                    Return 4
                End If
            End If
            UPdateCustomerInfo_DC6688FL32T(ProjectProfileTarget)
        End If
        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            If LoadFileCustomSubProcedure(ProjectProfileTarget, CustomFileSize(SelectWhichFamilyA, SelectWhichDeviceA, SelectWhichPartNoA)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            End If
            UPdateCustomerInfo_DC6688FL32T(ProjectProfileTarget)
        End If
        Return 0
    End Function
    '=======================================================================
    Public Function RunT_DC6688FL32T_TEST(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, _
                                          ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, _
                                          ByVal ProgIC As Boolean, ByVal item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        ' Test entry point. It reloads files like RunT_DC6688FL32T but acts only when the
        ' module-level board name matches the single board checked here. For any other board it
        ' returns 0 without touching a device.
        AutoResult = 0
        Dim ReloadFileEn As Integer = ReloadFile2_DC6688FL32T(ProjectProfileTarget)
        If ReloadFileEn = 0 Then
            If (MSG_ISPBoard = "DC6688EDP-USB Rev2.0") Then Run3_DC6688FL32T_TEST(Auto_RTB, PLK_CKB)
            Return AutoResult
        Else
            Return ReloadFileEn
        End If
    End Function
    ''' <summary>
    ''' Test sequence. It saves a command buffer, opens the board and runs one erase-and-program
    ''' transfer of write.tmp with no read-back verify. A failed open sets AutoResult 3 and shows
    ''' the error, and a failed transfer sets 2.
    ''' </summary>
    Private Sub Run3_DC6688FL32T_TEST(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)
        Dim EStatus, Status As Integer
        Dim sMsg As String
        Dim Hw2 As Byte

        Dim I As Int64
        Dim FidN As New String(" ", 64 * 2)
        Dim Info As String = ""
        sMsg = ""
        RTB.Text = sMsg
        Dim lCurPos As Int64 = 0
        Hw2 = &HFF

        sMsg = "Erasing," & vbCrLf & "Programming. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Black)
        RTB.Refresh()

        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        I = FileLen("write.tmp")
        EStatus = OpenDevice_EDP(B_Description, B_Serial, 94)
        If EStatus = 0 Then
            Status = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Status Then
                CloseDevice()
                sMsg = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(EStatus, MSG_ISPBoard, True)
            sMsg = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        Threading.Thread.Sleep(10)
        sMsg = "Done !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, sMsg, Color.Blue)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub
End Module
