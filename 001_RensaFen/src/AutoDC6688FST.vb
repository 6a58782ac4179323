''' <summary>
''' Drives automatic programming of a target chip through several programmer-board types. All of
''' them share the global ProjectProfileTarget, AutoResult and the working files write.tmp and
''' read.tmp. RunT_DC6688FST reloads the user's program, data and custom files, then picks a path
''' from the board string. Run2_DC6688FST builds a header image with Run2_DC6688FST_P1, saves it and
''' sends it through P2 and optionally P3 with retries; Run3_DC6688FST_Opt1 and Run4_DC6688FST step
''' through erase, program, verify, lock and customer-info checks on the other boards. Each step
''' writes progress into a RichTextBox at a running caret position and reports failure as a nonzero
''' AutoResult, which later steps test before going on; OutFile_DC6688FST reuses the image builder
''' to save a .bin file instead of programming.
''' </summary>
Module AutoDC6688FST

    ''' <summary>
    ''' Returns 0 on success, the ReloadFile2_DC6688FST code (5 to 9) when a source file cannot be
    ''' reloaded, or otherwise the AutoResult the chosen path leaves. A board string matching none
    ''' of the branches runs nothing and returns 0, because AutoResult is reset first.
    ''' </summary>
    Public Function RunT_DC6688FST(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        'Auto Program Entry Point
        Dim ErrVal As Integer

        AutoResult = 0

        ErrVal = ReloadFile2_DC6688FST(ProjectProfileTarget)

        If ErrVal Then
            Return ErrVal
        End If

        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' GetUSBsubID reports through AutoResult, and the board's sub-ID is compared only when
            ' that is 0. A match takes the same firmware-update or Run4 path as the two boards in
            ' the Else branch; any other sub-ID falls back to Run3_DC6688FST_Opt1.
            GetUSBsubID(AutoResult)

            If AutoResult = 0 Then
                If USBSubID_Txt = Chip_Board.BD_ID(6)(3) Then
                    ' With CFU_en set, the UI values are applied and Run8 runs with the one-page
                    ' configuration; otherwise Run4_DC6688FST does the full trim, program, lock
                    ' and customer-info sequence.
                    If CFU_en = True Then
                        UI_SettingsA(VOLT_TB, TMPCO_TB)
                        Run8(Auto_RTB, OnePageConfig_UI)
                    Else
                        Run4_DC6688FST(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                    End If
                Else
                    Run3_DC6688FST_Opt1(Auto_RTB, PLK_CKB, DLK_CKB)
                End If
            End If
        Else
            If (ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0") Then

                If CFU_en = True Then
                    UI_SettingsA(VOLT_TB, TMPCO_TB)
                    Run8(Auto_RTB, OnePageConfig_UI)
                Else
                    Run4_DC6688FST(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
                End If
            ElseIf (ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0") Or (ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0") Then

                ' These five board strings use the file-based image flow of Run2_DC6688FST rather
                ' than the controller-driven flow.
                Run2_DC6688FST(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)

            End If
        End If

        Return AutoResult
    End Function
    ''' <summary>
    ''' Builds the image into eBufferWholeBodyTx and writes write.tmp. When GenTmp is false it then
    ''' programs the image; when true it only saves it. The programming branch tries up to three
    ''' times, 3 seconds apart, and stops early once an attempt leaves AutoResult at 0.
    ''' </summary>
    Public Sub Run2_DC6688FST(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        Dim i As Integer

        ' The caret position restarts at 0 for each run, so progress text is placed from the top
        ' of the box.
        AutolCurPos = 0

        ' Error pop-ups stay on in the save-only branch; the retry branch turns them off and turns
        ' them back on only for the last attempt.
        Err_ShowEn = True
        If CBool(GenTmp) = False Then
            Err_ShowEn = False

            ' i counts the attempts left: 3, 2, 1. Display_Retry receives 3 - i, so the attempt
            ' index shown is 0, then 1, then 2.
            i = 3
            Do
                ' Cleared at the start of each attempt so a failure code from the previous attempt
                ' does not block this one.
                AutoResult = 0
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - i)

                ' Reads the board's stored block first so ProgUserID holds its byte 31. P1 later
                ' writes that value back into byte 31 of the new image, so the ID carries over
                ' when the board is reprogrammed.
                AutolCurPos = Run2_DC6688FST_P4(AutolCurPos, RTB)

                If AutoResult = 0 Then
                    ' Called on every attempt before P1, so each retry rebuilds the header from
                    ' the same starting state and not over the previous attempt's bytes.
                    ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)

                    If Run2_DC6688FST_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) Then
                        SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

                        ' When OwTmpF returns False the sub leaves at once, with no programming
                        ' and no retry; AutoResult keeps whatever value it had.
                        If OwTmpF() = False Then
                            Exit Sub
                        End If

                        Run2_DC6688FST_P2(AutolCurPos, RTB, ProjectProfileTarget)

                        ' The IC step P3 runs only when the board step P2 succeeded and the caller
                        ' asked for IC programming through ProgIC.
                        If AutoResult = 0 And ProgIC Then
                            Run2_DC6688FST_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If

                i = i - 1

                ' Once i drops to 1 the next pass is the final one, so errors are shown to the
                ' user only then.
                If i = 1 Then
                    Err_ShowEn = True
                End If

                ' No wait follows the last attempt.
                If i <> 0 Then
                    System.Threading.Thread.Sleep(3000)
                End If
            Loop While i And (AutoResult <> 0)

        Else
            ' Save-only branch: no board block is read, so the user ID written into byte 31 is
            ' 255.
            ProgUserID = 255

            ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)

            If Run2_DC6688FST_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) Then
                SaveFile("write.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the image header in Profile.eFile.eBufferWholeBodyTx from the UI controls and the
    ''' profile: lock byte 40, device byte 8 and mask bytes 16-25, clock, customer and LCD text,
    ''' voltage byte 80, oscillator bytes 88-89, quantity, user ID 31 and buzzer 85, plus a trim
    ''' program for three part numbers. Returns True once built. It returns False with AutoResult 1
    ''' for a bad voltage, or 27 when a runtime error or a failed trim-file load reaches L3. Errors
    ''' raised in helpers that have no handler of their own also land on L3.
    ''' </summary>
    Private Function Run2_DC6688FST_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal TMPCO_TB As TextBox, ByRef Profile As ProjectProfile) As Boolean
        On Error GoTo L3
        Dim ErrVal As Integer

        Dim SelectWhichFamily_P1 As String
        Dim TargetIC_P1 As String
        Dim SelectWhichPartNo_P1 As String
        Dim SelectWhichFrequency_P1 As Single

        Dim Res As Long
        Dim ProgQty, ProgQty_D As Long

        SelectWhichFamily_P1 = Profile.eSelectWhichFamily
        TargetIC_P1 = Profile.eSelectWhichDevice
        SelectWhichPartNo_P1 = Profile.eSelectWhichPartNo2
        SelectWhichFrequency_P1 = Profile.eSelectWhichFrequency

        ErrVal = CheckVoltageTextBox(VOLT_TB, Profile.eVoltage)
        If ErrVal = 1 Then
            Run2_DC6688FST_P1 = False

            AutoResult = 1
            Exit Function
        End If

        '====LOCK + CLOCK====
        Profile.eFile.eBufferWholeBodyTx(40) = &H33

        ' Byte 40 starts at &H33. PLK keeps only the low bits (&H03), DLK keeps only the high bits
        ' (&H30), and both checked give 0.
        If PLK_CKB.CheckState = CheckState.Checked Then
            Profile.eFile.eBufferWholeBodyTx(40) = Profile.eFile.eBufferWholeBodyTx(40) And &H3
        End If

        If DLK_CKB.CheckState = CheckState.Checked Then
            Profile.eFile.eBufferWholeBodyTx(40) = Profile.eFile.eBufferWholeBodyTx(40) And &H30
        End If

        '======DEVICE======
        Profile.eFile.eBufferWholeBodyTx(8) = &H1F

        ' SelectedItem is converted to a device count. Bytes 16 to 25 form a ten-slot mask: the
        ' first ProgQty slots get &H00 and the rest &HFF. For example, 4 gives bytes 16-19 = 0 and
        ' bytes 20-25 = &HFF. The mask layout assumes a count of 0 to 10.
        ProgQty = DEV_CBB.SelectedItem  'Load device

        For ProgQty_D = 0 To ProgQty - 1
            Profile.eFile.eBufferWholeBodyTx(16 + ProgQty_D) = &H0
        Next
        For ProgQty_D = ProgQty To 9
            Profile.eFile.eBufferWholeBodyTx(16 + ProgQty_D) = &HFF
        Next

        LoadClockSelectionToWholwBodyTx(Profile.eFile.eBufferWholeBodyTx)

        '======USER======
        StoreCustomerInfoB_SL_V2_0(Profile, Profile, 0)
        LoadLCDisplayToWholwBodyTx(Profile, Profile.eFile.eBufferWholeBodyTx, 0)

        ' Byte 80 takes the code that LoadProgramVoltage derives from eVoltage, which
        ' CheckVoltageTextBox filled earlier in this function.
        Profile.eFile.eBufferWholeBodyTx(80) = LoadProgramVoltage(Profile.eVoltage)

        ' The result of osc_frequency is split into two bytes, high in 88 and low in 89. For
        ' values 0 to 65535, adding 65536 forces a five-digit hex string, so Mid(…,2,2) is the
        ' high pair and Right(…,2) the low pair. For example, Res = 4660 gives Hex "11234", so the
        ' pairs "12" and "34" go to 88 and 89.
        Res = osc_frequency(SelectWhichFrequency_P1, SelectWhichFamily_P1, TargetIC_P1, SelectWhichPartNo_P1)
        Profile.eFile.eBufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(Res) + 65536), 2, 2))
        Profile.eFile.eBufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(Res) + 65536), 2))

        Profile.eFile.eBufferWholeBodyTx(96) = &H0
        ' Byte 96 is always cleared, but the quantity fields are written only for the three listed
        ' accounts. For other accounts, byte 97 and bytes 128-383 keep what was there before.
        If frm_login.Account = "develop" Or frm_login.Account = "user_alpha" Or frm_login.Account = "user_beta" Then
            Dim QtyText As String = QTY_TB.Text
            LoadProgQty(QtyText, QTY_CKB, Profile.eFile.eBufferWholeBodyTx)
        End If

        '======BUZ======
        Profile.eFile.eBufferWholeBodyTx(31) = ProgUserID
        ' Byte 85 holds the buzzer flag: &HFF when checked, &H55 when not.
        If BUZ_CKB.Checked = True Then
            Profile.eFile.eBufferWholeBodyTx(85) = &HFF
        Else
            Profile.eFile.eBufferWholeBodyTx(85) = &H55
        End If

        '======TRIM======
        If SelectWhichPartNo_P1 = "DC6688F30ST/STT/STE" Or SelectWhichPartNo_P1 = "DC6688F16ST/STT" Or SelectWhichPartNo_P1 = "DC6688F16ETK/TV" Then
            ' For these three parts, bytes 6 and 7 get the defaults &H04 and &H1B; Run4_DC6688FST
            ' uses the same pair, 4 and 27, as its factory trim values.
            Profile.eFile.eBufferWholeBodyTx(6) = &H4
            Profile.eFile.eBufferWholeBodyTx(7) = &H1B

            ' With Trim_Method set nothing more is written. Otherwise byte 30 is marked &H55 and
            ' the trim program is loaded at offset &H2000, where a True return from the loader
            ' counts as failure.
            If Trim_Method Then
            Else
                Profile.eFile.eBufferWholeBodyTx(30) = &H55

                If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\" & "trim_prog_R2_32.hex", Profile, &H2000, "") Then
                    GoTo L3
                End If

                ' A non-empty temperature-coefficient text overrides the default in byte 6.
                If TMPCO_TB.Text <> vbNullString Then
                    Profile.eFile.eBufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
                End If


                ' &H2180 lies &H180 bytes into the trim program loaded at &H2000. The copy there
                ' always matches header byte 6, whether that holds the default &H04 or the typed
                ' value.
                Profile.eFile.eBufferWholeBodyTx(&H2180) = Profile.eFile.eBufferWholeBodyTx(6)
            End If
        End If

        '------------------------------------------------
        PROG_PinLocation(Profile.eFile.eBufferWholeBodyTx, 0)

        ' Fixed header bytes 84 and 86; Run4_DC6688FST_P1 writes the same two values at &H3A54 and
        ' &H3A56.
        Profile.eFile.eBufferWholeBodyTx(84) = &HD5
        Profile.eFile.eBufferWholeBodyTx(86) = &H14

        PutSignature(Profile.eFile.eBufferWholeBodyTx, 0)
        PutProjectID(Profile.eFile.eBufferWholeBodyTx, 0)

        Run2_DC6688FST_P1 = True
        Exit Function


L3:
        ' Shared exit for runtime errors and a failed trim-file load.
        AutoResult = 27
        Run2_DC6688FST_P1 = False

    End Function

    ''' <summary>
    ''' Sends write.tmp to the programmer board and verifies it. The steps are: optional setup
    ''' through DN_mcs_A, command checksums, opening the device, the transfer that produces
    ''' read.tmp, a reset and close, then a file compare. AutoResult codes: 2 transfer failed, 3
    ''' device not opened, 5 read-back flag set, 1 mismatch, 28 runtime error. lCurPos is ByRef, so
    ''' the caller's caret moves even on early exits.
    ''' </summary>
    Private Function Run2_DC6688FST_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile) As Long
        On Error GoTo L2
        Dim ErrVal As Integer
        Dim ErrLineNo As Integer

        Dim SelectWhichPartNo As String

        Dim DisplayStr As String
        Dim WriteBuffer() As Byte

        Dim WriteLeng, WriteLeng_D As Long

        SelectWhichPartNo = Profile.eSelectWhichPartNo2

        '===================== Vpp on and Program =====================
        Select Case SelectWhichPartNo
            ' All four listed parts run the same setup with the same setting files; any other part
            ' skips the setup and goes straight to programming.
            Case "DC6688F4STY"
                DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID" & ".tmp", "SettingFile\0x00001050\SL_0x00001050-program" & ".tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
            Case "DC6688F30ST/STT/STE", "DC6688F16ST/STT", "DC6688F16ETK/TV"
                DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID" & ".tmp", "SettingFile\0x00001050\SL_0x00001050-program" & ".tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        End Select

        ' DN_mcs_A reports through AutoResult, so a failed setup stops here before the board is
        ' opened.
        If AutoResult Then
            Exit Function
        End If
        '===================== Vpp on and Program =====================


        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-1: Erase, Program
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        DisplayStr = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' The write-side and read-side checksum steps both act on eBufferLock, so each result is
        ' saved straight after its own step, to command.tmp and then command2.tmp.
        CommandCalBufferB_w(1, Profile) 'calculate checksum
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock) 'Save file for Debug
        CommandCalBufferB_r(1, Profile) 'calculate checksum
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock) 'Save file for Debug

        ' The image file's length sizes both the read-back buffer and the verify range below.
        WriteLeng = FileLen("write.tmp")

        ' An open code of 0 means the device is ready; any other value is passed to ShowErrA
        ' together with the profile's board name.
        ErrVal = OpenDevice(B_Description, B_Serial, &H2)

        If ErrVal = 0 Then
            ' A nonzero result from the transfer counts as failure, and the device is closed
            ' before returning.
            ErrLineNo = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)

            If ErrLineNo Then
                DisplayStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)
                RTB.Refresh()

                CloseDevice()

                AutoResult = 2
                Exit Function
            End If

        Else
            Call ShowErrA(ErrVal, Profile.eMSG_ISPBoard, Err_ShowEn)

            DisplayStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)

            RTB.Refresh()

            AutoResult = 3
            Exit Function
        End If

        ' Waits 1.3 s, resets the board, then closes it. The verify below works only from the two
        ' files, so the device is not needed after this.
        System.Threading.Thread.Sleep(1300)

        ResetXilinx(20, 1300)

        CloseDevice()

        '################# Verify #######################

        WriteBuffer = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, WriteLeng, "read.tmp", "")

        ' ReadBinaryToBuffer puts a status flag at index WriteLeng, just past the data bytes; a
        ' nonzero flag ends the step with code 5.
        WriteLeng_D = WriteLeng

        If WriteBuffer(WriteLeng_D) Then
            'ReadBinaryToBuffer. Integer checksum is incorrect.
            AutoResult = 5
            Exit Function
        End If

        ' Compares the two files from offset 0 to WriteLeng - 1. The first argument is WriteLeng /
        ' 16, so a 256-byte file passes 16.
        ErrLineNo = DC_Verify(WriteLeng / 16, "write.tmp", "read.tmp", 0, WriteLeng - 1, 1)

        DisplayStr = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)

        If ErrLineNo = 0 Then
            DisplayStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)
        Else
            DisplayStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)
        End If

        If ErrLineNo Then
            AutoResult = 1
            Exit Function
        End If


        ' The log entry is added only when every check above passed.
        If AutoResult = 0 Then
            Call Add_LogFile()
        End If

        RTB.Refresh()
        Application.DoEvents()

        Run2_DC6688FST_P2 = lCurPos
        Exit Function


' A runtime error anywhere in this function ends with code 28 and adds no text to the box.
L2:
        AutoResult = 28

    End Function

    ''' <summary>
    ''' Programs the IC itself through OpenDevice5 and hardware_settings_usb_02, with item as the
    ''' operation. The device gets up to three tries, with a pause after each. A transfer error of
    ''' &amp;H304 makes the next try pass 1 instead of 0 as the last argument. After the third
    ''' failure AutoResult is 2 for a transfer failure or 3 for an open failure.
    ''' </summary>
    Function Run2_DC6688FST_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim i As Integer
        Dim ErrLineNo As Integer

        Dim DisplayStr As String

        Dim EMT_Retry_V As Integer

        ' Starts at 2 so L1 can resume at L0 once: the first runtime error leaves 1 and retries,
        ' and the second leaves 0 and gives up.
        EMT_Retry_V = 2

        On Error GoTo L1

        DisplayStr = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

' Restart point for L1: the command buffers are rebuilt, ErrLoop goes back to 0 and the three-try
' loop starts again from i = 3.
L0:
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock) 'Save file for Debug

        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock) 'Save file for Debug

        '+++++++++++++ Erase Program Verify+++++++++++++++++++++
        Dim Comm_mode As Integer = 55

        ' Comm_mode 55 is passed to every transfer in the loop below.
        Call SaveTextB("Machine_status.txt", "Start" & vbCrLf, False)

        Dim ErrLoop As Integer = 0
        ' i counts down 3, 2, 1. Only a failure with i = 1 ends the function; earlier failures
        ' fall through to the 1-second pause and the next try.
        For i = 3 To 1 Step -1
            Call SaveTextB("debug.txt", "Open:" & i & "DATE=""" & Date.Now & """" & vbCrLf, File_M_Append)

            ErrLineNo = OpenDevice5(B_Description, B_Serial, 11)

            If ErrLineNo = 0 Then
                Call SaveTextB("debug.txt", "Auto Start: DATE=""" & Date.Now & """" & vbCrLf, File_M_Append)

                If ErrLoop = 0 Then
                    ErrLineNo = hardware_settings_usb_02(item, "", Comm_mode, 0, "write.tmp", "read.tmp", 0)
                Else
                    ErrLineNo = hardware_settings_usb_02(item, "", Comm_mode, 0, "write.tmp", "read.tmp", 1)
                End If

                Call SaveTextB("debug.txt", "Auto Stop: DATE=""" & Date.Now & """" & vbCrLf, File_M_Append)

                If ErrLineNo = 0 Then
                    CloseDevice3()

                    Call SaveTextB("Machine_status.txt", "Complete" & vbCrLf, False)

                    DisplayStr = "Done !!" & vbCrLf & vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)

                    DisplayStr = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)

                    RTB.Refresh()
                    Exit For
                Else
                    ' &H304 from the transfer sets ErrLoop, which changes the last argument of the
                    ' next transfer to 1; any other code resets it to 0.
                    If ErrLineNo = &H304 Then
                        ErrLoop = 1
                    Else
                        ErrLoop = 0
                    End If

                    CloseDevice3()
                    System.Threading.Thread.Sleep(1300)

                    Call SaveTextB("debug.txt", "CMD_01 Fail: " & CStr(ErrLineNo) & vbCrLf, File_M_Append)

                    ' The last try failed: the driver is reloaded and the function ends with
                    ' AutoResult 2.
                    If i = 1 Then
                        Reload_Driver(&H11DD, &H301)

                        DisplayStr = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)

                        RTB.Refresh()

                        AutoResult = 2
                        Exit Function
                    End If
                End If
            Else
                ' Open failed: the device is closed and the driver reloaded on every failing try,
                ' not only the last, before waiting and trying again.
                Call CloseDevice3()

                Reload_Driver(&H11DD, &H301)
                Call SaveTextB("debug.txt", "CloseDevice3:" & i & "DATE=""" & Date.Now & """" & vbCrLf, File_M_Append)

                Call SaveTextB("debug.txt", "CMD_02 Fail: " & CStr(ErrLineNo) & vbCrLf, File_M_Append)

                System.Threading.Thread.Sleep(300)

                If i = 1 Then
                    ' Only the last failed open reports an error, and only if Err_ShowEn allows
                    ' it.
                    Call ShowErrA(ErrLineNo, MSG_ISPBoard, Err_ShowEn)

                    DisplayStr = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)

                    RTB.Refresh()

                    AutoResult = 3
                    Exit Function
                End If
            End If

            System.Threading.Thread.Sleep(1000)
        Next i

        ' Reached after the successful Exit For; the caret is placed after the inserted text.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Run2_DC6688FST_P3 = lCurPos
        Exit Function

L1:
        CloseDevice3()

        Reload_Driver(&H11DD, &H301)
        Call SaveTextB("debug.txt", "Unexpected Error: DATE=""" & Date.Now & """" & vbCrLf, File_M_Append)

        System.Threading.Thread.Sleep(500)
        EMT_Retry_V = EMT_Retry_V - 1

        ' Resume L0 clears the pending error and re-enters the sequence. When no retry is left,
        ' the error is dropped and code 29 is set.
        If EMT_Retry_V > 0 Then
            Resume L0
        End If

        AutoResult = 29

    End Function

    ''' <summary>
    ''' Reads the board's stored block into MyBuf and, if that succeeded, keeps byte 31 as
    ''' ProgUserID for P1 to write back. MyBuf is declared with two elements, so the reader must
    ''' return at least 32 bytes for index 31 to exist.
    ''' </summary>
    Private Function Run2_DC6688FST_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim MyBuf(1) As Byte

        Read_AT29LV_128byte(lCurPos, RTB, MyBuf)

        If AutoResult = 0 Then
            ProgUserID = MyBuf(31)
        End If

        Run2_DC6688FST_P4 = lCurPos
    End Function

    ''' <summary>
    ''' Programs through the board's command set in this order: read product info to get the trim,
    ''' erase and write, read back and verify, optionally lock and check, then write and check
    ''' customer info. Each hardware step is configured by Hw_SettingsB with an operation number and
    ''' then run, and most steps end the sub at the first nonzero AutoResult.
    ''' </summary>
    Sub Run3_DC6688FST_Opt1(ByRef RTB As RichTextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox)
        Dim ErrVal As Integer
        Dim ErrLineNo As Integer

        Dim DisplayStr As String

        Dim WriteLeng As Long
        Dim LockStatus, OldLock, NewLock As Byte
        Dim UserID As Byte

        Dim ReadBuffer(1) As Byte

        Dim WriteLeng_D As Long

        ' A 128-space buffer that OpenDevice_EDP2 fills with product text; the trim text then
        ' comes from ProductInfoStrB with its double quotes stripped.
        Dim ProductInfoStrA As String = Space(128)
        Dim ProductInfoStrB As String = ""

        DisplayStr = ""
        RTB.Text = DisplayStr
        Dim lCurPos As Long = 0
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-1: Read Product Info.
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        LockStatus = &HFF

        DisplayStr = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)

        RTB.Refresh()

        ' With TrimEMT set, the trim text comes from the product string read at open time.
        ' Otherwise product info is read from the target, and the factory trim is rebuilt from its
        ' bytes 14 and 15.
        If TrimEMT Then
            ErrLineNo = OpenDevice_EDP2(B_Description, B_Serial, &H5E, ProductInfoStrA)

            Read_FTDI_EEPROM_TRIM(ErrLineNo, ProductInfoStrA, ProductInfoStrB, lCurPos, RTB, AutoResult, True, ProjectProfileTarget)

            ProjectProfileTarget.eMVC.eTrim_Txt = ProductInfoStrB.Trim(Chr(34))

            If AutoResult <> 0 Then
                CloseDevice()
                Exit Sub
            End If

            ' The device is closed on both outcomes of the trim read.
            CloseDevice()

            System.Threading.Thread.Sleep(10)

        Else

            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")    'GetProductInfo
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, &H48, &H5E, Hw1)

            WriteLeng = FileLen("read.tmp")
            ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, WriteLeng, "read.tmp", "")

            WriteLeng_D = WriteLeng
            ' Index WriteLeng holds the read-back status flag; a nonzero value fails this step
            ' with code 1.
            If ReadBuffer(WriteLeng_D) Then
                DisplayStr = "Failed !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)
                AutoResult = 1

                Exit Sub
            Else
                DisplayStr = "Done !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)
            End If
            ' Unless TrimOE_Enable is set, the trim is rebuilt from read-back bytes 15 and 14 and
            ' stored as four hex digits; a value of 300 becomes "012C".
            If Not TrimOE_Enable Then                  'temp
                FacTrim = GetTrimValue(ReadBuffer(15), ReadBuffer(14))
                ProjectProfileTarget.eMVC.eTrim_Txt = Right(Hex(FacTrim + 65536), 4)
            End If
        End If
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-2: Erase, Program, Verify
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        DisplayStr = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
        RTB.Refresh()


        ' The length is read again, now from the image file, because the earlier value came from
        ' read.tmp.
        WriteLeng = FileLen("write.tmp")

        Hw_SettingsB(1, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")    'EraseWrite
        EraseWrite_IC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)

        If AutoResult Then
            Exit Sub
        End If

        Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")    'ReadIC
        ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25, ReadBuffer, Hw1) 'Read_On_Board

        If AutoResult Then
            Exit Sub
        End If

        ' The checksum step works on the freshly read image before DisplayResult_DC6688FST prints
        ' eCheckSum(2) and eCheckSum(4).
        CalculateCheckSumByDevice(2, ReadBuffer, ProjectProfileTarget)

        ' Two ranges of the files are compared. Offset 64 through eLastBufferProgramIndex + 63
        ' becomes the program status, and offsets 0 to 63 the data status. For example,
        ' eLastBufferProgramIndex = 1023 gives a first range of 64 to 1087.
        ErrVal = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 64, ProjectProfileTarget.eFile.eLastBufferProgramIndex + 64 - 1, 1)
        ErrLineNo = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, 63, 1)


        ' Verify failures set AutoResult 1 without stopping here. The next step, either the lock
        ' write or the customer-info write, still runs once, and the AutoResult check after it
        ' ends the sub.
        Call DisplayResult_DC6688FST(RTB, lCurPos, ErrVal, ErrLineNo, ProjectProfileTarget)

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-3: Programming Lock
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            DisplayStr = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
            RTB.Refresh()

            ' NewLock starts from &HFF. PLK keeps the low nibble (&H0F), DLK keeps the high nibble
            ' (&HF0), and both give 0.
            NewLock = LockStatus

            If PLK_CKB.CheckState = CheckState.Checked Then
                NewLock = NewLock And &HF
            End If

            If DLK_CKB.CheckState = CheckState.Checked Then
                NewLock = NewLock And &HF0
            End If

            Hw_SettingsB(4, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")   'ProgramLock
            WriteLock1(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1, NewLock)

            If AutoResult Then
                Exit Sub
            End If

            ' Product info is read again so the lock result can be checked from byte 4.
            Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")    'GetProductInfo
            GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, &H48, &H5E, Hw1)

            If AutoResult Then
                Exit Sub
            End If

            WriteLeng = FileLen("read.tmp")
            ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, WriteLeng, "read.tmp", "")

            WriteLeng_D = WriteLeng
            If ReadBuffer(WriteLeng_D) Then
                AutoResult = 1                          'temp
                Exit Sub
            End If

            OldLock = ReadBuffer(4) And 15
            ' "\" here is integer division, so only the high nibble is kept: &H18 gives 1, while
            ' &H08 gives 0.
            UserID = ReadBuffer(4) \ 16

            ' Passing needs every checked lock to read back as zero. Example: with only PLK checked
            ' and byte 4 = &HF0, OldLock is 0 and the step is reported as done.
            If (PLK_CKB.CheckState <> CheckState.Checked Or OldLock = 0) And (DLK_CKB.CheckState <> CheckState.Checked Or UserID = 0) Then
                DisplayStr = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)
            Else
                DisplayStr = "Failed !!"

                lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)

                AutoResult = 1                          'temp
            End If

            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-5: Programming MVC
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        DisplayStr = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
        RTB.Refresh()

        ' Writes the customer info, then reads product info back for the comparison below.
        Hw_SettingsB(6, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")    'ProgramMVC
        WriteMVC2(RTB, lCurPos, ProjectProfileTarget, &H5E, Hw1)

        If AutoResult Then
            Exit Sub
        End If

        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")    'GetProductInfo
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, &H48, &H5E, Hw1)

        If AutoResult Then
            Exit Sub
        End If

        WriteLeng = FileLen("read.tmp")
        ReadBuffer = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, WriteLeng, "read.tmp", "")

        WriteLeng_D = WriteLeng
        If ReadBuffer(WriteLeng_D) Then
            AutoResult = 1                          'temp
            Exit Sub
        End If

        ' Each 16-bit value is stored low byte first: byte 8 must equal the last two hex digits of
        ' the model text, and byte 9 the first two. For model "1234" this means byte 8 = &H34 and
        ' byte 9 = &H12. Version, checksum and trim follow the same rule at 10-11, 12-13 and
        ' 14-15.
        If ReadBuffer(8) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And ReadBuffer(9) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eModel_Txt, 2)) And
            ReadBuffer(10) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And ReadBuffer(11) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eVersion_Txt, 2)) And
            ReadBuffer(12) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And ReadBuffer(13) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eCheckSum_Txt, 2)) And
            ReadBuffer(14) = Hex2Bin(Right(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) And ReadBuffer(15) = Hex2Bin(Left(ProjectProfileTarget.eMVC.eTrim_Txt, 2)) Then
            ErrLineNo = 0
        Else
            ErrLineNo = 1
        End If

        If ErrLineNo = 0 Then
            DisplayStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)
        Else
            DisplayStr = "Failed !!"

            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)

            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    ''' <summary>
    ''' Prints pass or fail for the two verify results and sets AutoResult 1 for either failure,
    ''' never clearing it. It then prints eCheckSum(2) and eCheckSum(4). lCurPos is ByRef, so the
    ''' caller keeps writing after this text.
    ''' </summary>
    Sub DisplayResult_DC6688FST(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal ProgramStatus As Integer, ByVal DataStatus As Integer, ByRef Profile As ProjectProfile)
        Dim DisplayStr As String = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)

        If ProgramStatus = 0 Then
            DisplayStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)
        Else
            DisplayStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)

            AutoResult = 1
        End If

        DisplayStr = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)

        If DataStatus = 0 Then
            DisplayStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)
        Else
            DisplayStr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)

            AutoResult = 1
        End If


        ' Right(Hex(x),4) keeps the low four hex digits without padding, so a checksum of 18
        ' prints as 0x12, not 0x0012.
        DisplayStr = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex(Profile.eMVC.eCheckSum(4)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    ''' <summary>
    ''' Mirrors the trim part of Run2_DC6688FST_P1 but writes into the controller profile's buffer.
    ''' The header fields land &amp;H3A00 higher (6 at &amp;H3A06, 8 at &amp;H3A08, 30 at
    ''' &amp;H3A1E, 84 at &amp;H3A54), and the trim program loads at &amp;H3200 instead of
    ''' &amp;H2000. Returns False with AutoResult 1 for a bad voltage, or 27 on any error.
    ''' </summary>
    Public Function Run4_DC6688FST_P1(ByVal VOLT_TB As TextBox, ByVal TMPCO_TB As TextBox, ByRef ProfileTarget As ProjectProfile, ByRef ProfileController As ProjectProfile) As Boolean
        On Error GoTo L3
        Dim SelectWhichFamily_P1 As String
        Dim TargetIC_P1 As String
        Dim SelectWhichPartNo_P1 As String
        Dim SelectWhichFrequency_P1 As Single

        Dim ErrVal As Integer

        SelectWhichFamily_P1 = ProfileTarget.eSelectWhichFamily
        TargetIC_P1 = ProfileTarget.eSelectWhichDevice
        SelectWhichPartNo_P1 = ProfileTarget.eSelectWhichPartNo2
        SelectWhichFrequency_P1 = ProfileTarget.eSelectWhichFrequency

        ErrVal = CheckVoltageTextBox(VOLT_TB, ProfileTarget.eVoltage)
        If ErrVal = 1 Then
            Run4_DC6688FST_P1 = False

            AutoResult = 1
            Exit Function
        End If

        '======DEVICE======
        ProfileController.eFile.eBufferWholeBodyTx(&H3A08) = &H1F

        If SelectWhichPartNo_P1 = "DC6688F30ST/STT/STE" Or SelectWhichPartNo_P1 = "DC6688F16ST/STT" Or SelectWhichPartNo_P1 = "DC6688F16ETK/TV" Then
            ProfileController.eFile.eBufferWholeBodyTx(&H3A06) = &H4
            ProfileController.eFile.eBufferWholeBodyTx(&H3A07) = &H1B

            If Trim_Method Then
            Else
                ProfileController.eFile.eBufferWholeBodyTx(&H3A1E) = &H55

                If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\" & "trim_prog_R2_32.hex", ProfileController, &H3200, "") Then
                    GoTo L3
                End If

                If TMPCO_TB.Text <> vbNullString Then
                    ProfileController.eFile.eBufferWholeBodyTx(&H3A06) = Hex2Bin(TMPCO_TB.Text)
                End If


                ' &H3380 lies &H180 into the trim program loaded at &H3200, the same offset that
                ' &H2180 has from &H2000 in Run2_DC6688FST_P1.
                ProfileController.eFile.eBufferWholeBodyTx(&H3380) = ProfileController.eFile.eBufferWholeBodyTx(&H3A06)
            End If
        End If

        '------------------------------------------------

        ProfileController.eFile.eBufferWholeBodyTx(&H3A54) = &HD5
        ProfileController.eFile.eBufferWholeBodyTx(&H3A56) = &H14

        Run4_DC6688FST_P1 = True
        Exit Function


L3:
        AutoResult = 27
        Run4_DC6688FST_P1 = False

    End Function

    ''' <summary>
    ''' Drives the controller board through these steps: refresh profiles and UI settings, update
    ''' the controller firmware, set voltage and channel, and power-cycle the IC. It then trims
    ''' on-site or keeps factory values, does erase, program and verify, optionally locks, and
    ''' writes and confirms customer info. Most steps jump to L1 on a nonzero AutoResult, which
    ''' powers the IC off and deselects the channel; only AutoResult 3 from the firmware update
    ''' skips that cleanup.
    ''' </summary>
    Private Sub Run4_DC6688FST(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        Dim ProgramStatus, DataStatus As Integer

        Dim DisplayStr As String

        Dim LockStatus, NewLock As Byte

        Dim ReadBuffer() As Byte

        DisplayStr = ""
        RTB.Text = DisplayStr
        Dim lCurPos As Long = 0

        ' ReadBuffer starts with two elements, but DoTrimmingTargetIC must hand back at least
        ' three, since bytes 0 to 2 are read below.
        ReDim ReadBuffer(1)

        LockStatus = &HFF

        '===============================================================
        Initial_Target_Profile()
        Initial_Controller_Profile()

        UI_SettingsA(TB, TMPCO_TB)

        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)

        If AutoResult = 3 Then
            Exit Sub
        End If

        If AutoResult Then
            GoTo L1
        End If

        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
        If AutoResult Then GoTo L1

        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If AutoResult Then GoTo L1

        PowerOffOnIC(RTB, lCurPos, 1, 7, ProjectProfileController)   'Set Vcc off and prog pin off
        If AutoResult Then GoTo L1

        '---------Trimming----------------
        ProjectProfileTarget.eTrimIC.eTrimmedValue = &HFF
        ' Both trim bytes default to &HFF and are converted by TrimByte2Int32 before either branch
        ' sets its own values.
        ProjectProfileTarget.eTrimIC.eTempCoef = &HFF

        TrimByte2Int32(ProjectProfileTarget)

        ' On-site trim powers the IC with the program pin off, trims with 650 passed to
        ' DoTrimmingTargetIC, and accepts only a reply whose first byte is &HAA. Bytes 1 and 2 of
        ' that reply become the trimmed value and the temperature coefficient. Any other first
        ' byte fails with AutoResult &H46 (70).
        If Trim_Method = False Then
            PowerOffOnIC(RTB, lCurPos, 20, 7, ProjectProfileController)   'Set Vcc on and prog pin off
            If AutoResult Then GoTo L1

            InsertvbCrLf(RTB, lCurPos)

            DisplayStr = "+++++++++++++++++++++++" & vbCrLf & "On-board Trim(On-site). . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)

            RTB.Refresh()

            DoTrimmingTargetIC(RTB, lCurPos, 650, ReadBuffer)

            If AutoResult Then GoTo L1

            If ReadBuffer(0) <> &HAA Then
                DisplayStr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Red)
                RTB.Refresh()

                AutoResult = &H46
                GoTo L1
            End If

            ProjectProfileTarget.eTrimIC.eTrimmedValue = ReadBuffer(1)
            ProjectProfileTarget.eTrimIC.eTempCoef = ReadBuffer(2)

            TrimByte2Int32(ProjectProfileTarget)

            DisplayStr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Blue)

            RTB.Refresh()

        Else
            ' Factory trim uses the fixed values 27 (&H1B) and 4, the same pair Run2_DC6688FST_P1
            ' writes into header bytes 7 and 6.
            ProjectProfileTarget.eTrimIC.eTrimmedValue = 27
            ProjectProfileTarget.eTrimIC.eTempCoef = 4

            TrimByte2Int32(ProjectProfileTarget)

            InsertvbCrLf(RTB, lCurPos)

            DisplayStr = "+++++++++++++++++++++++" & vbCrLf & "Keep IC Trim Value(Factory)"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
            RTB.Refresh()
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-2: Erase, Program, Verify
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        InsertvbCrLf(RTB, lCurPos)

        DisplayStr = "+++++++++++++++++++++++" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
        RTB.Refresh()

        Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 4, "write.tmp", "")     'EraseWrite
        EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)

        Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp") 'ReadIC
        ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, &H4D, ReadBuffer, Hw1)            '2015/07/10
        CalculateCheckSumByDevice(2, ReadBuffer, ProjectProfileTarget)

        ProgramStatus = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 64, ProjectProfileTarget.eFile.eLastBufferProgramIndex + 64 - 1, 1)
        DataStatus = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, 63, 1)

        ' A verify failure leaves AutoResult 1, so the check after the next power step sends the
        ' flow to L1 before any locking.
        DisplayResult_DC6688FST(RTB, lCurPos, ProgramStatus, DataStatus, ProjectProfileTarget)

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-3: Programming Lock
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)   'Set Vcc on and prog pin on. Force to Program Mode
        If AutoResult Then GoTo L1

        ' eLock and NewLock move in opposite nibbles: PLK gives eLock &H30 and NewLock &H0F, DLK
        ' gives &H03 and &HF0, and both give 0 for each.
        ProjectProfileTarget.eMVC.eLock = &H33        'Initial Lock
        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            NewLock = LockStatus

            If PLK_CKB.CheckState = CheckState.Checked Then
                NewLock = NewLock And &HF
                ProjectProfileTarget.eMVC.eLock = ProjectProfileTarget.eMVC.eLock And &HF0
            End If

            If DLK_CKB.CheckState = CheckState.Checked Then
                NewLock = NewLock And &HF0
                ProjectProfileTarget.eMVC.eLock = ProjectProfileTarget.eMVC.eLock And &HF
            End If


            Hw_SettingsB(24, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")   'ProgramLock
            SetLock2(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1, NewLock)

            If AutoResult Then GoTo L1
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Part-4: Programming MVC
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        DisplayStr = vbCrLf & vbCrLf & "Verifying Customer Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DisplayStr, Color.Black)
        RTB.Refresh()

        ' Customer info is sent from write4.tmp, while the other steps use write.tmp.
        Hw_SettingsB(26, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write4.tmp", "read.tmp")    'ProgramMVC
        WriteMVC1(RTB, lCurPos, ProjectProfileTarget, &H55, Hw1)

        If AutoResult Then GoTo L1

        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")     'GetProductInfo
        GetProductInfo1(RTB, lCurPos, ProjectProfileTarget, &H40, &H55, Hw1, 1)         '2015/07/10

        If AutoResult Then GoTo L1

' Reached on every path except the early AutoResult 3 exit: Vcc and the program pin go off, then
' channel 0 is selected.
L1:
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)   'Set Vcc off and prog pin off
        SelectProgChannel(RTB, lCurPos, 0)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds the same header image as Run2_DC6688FST_P1 without touching the board and saves it as
    ''' a .bin file at a path the user chooses. A reload or build failure leaves without a message
    ''' from this sub; P1 failures are still recorded in AutoResult.
    ''' </summary>
    Public Sub OutFile_DC6688FST(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog, ByVal TMPCO_TB As TextBox)
        Dim FileLeng As New Long
        Dim BaseFilePath As String

        FileLeng = 0

        If ReloadFile2_DC6688FST(ProjectProfileTarget) Then
            Exit Sub
        End If
        ClrSLInfoB(ProjectProfileTarget.eFile.eBufferWholeBodyTx, 0, 1024, 255)

        If Not Run2_DC6688FST_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB, ProjectProfileTarget) Then
            Exit Sub
        End If
        ' Overrides the quantity area: byte 97 becomes &H80, bytes 132-135, 254 and 255 become
        ' &HFF, and bytes 128-255 are then copied to 256-383.
        LoadProgQty2(ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        SaveFile("write2.tmp", ProgramDirectoryPath, ProjectProfileTarget.eFile.eBufferWholeBodyTx)

        ' Only the dialog and the file moves are covered by this handler; any error there jumps to
        ' L0, which just exits.
        On Error GoTo L0

        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        If Save_DB.ShowDialog() = DialogResult.OK AndAlso Save_DB.FileName <> "" Then

            ' write2.tmp is renamed in the program directory to the chosen file name, copied to
            ' the chosen folder, and then that renamed copy is deleted. The folder part of the
            ' dialog's path is used only in the copy, through GetFilepath.
            BaseFilePath = My.Application.Info.DirectoryPath

            Rename(BaseFilePath & "\write2.tmp", BaseFilePath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(BaseFilePath & "\" & System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(BaseFilePath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            ' On cancel or an empty name, the temporary image is removed.
            DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
        End If

L0:
        Exit Sub

    End Sub

    ''' <summary>
    ''' Adding 65536 first formats each value as exactly four hex digits: model 18 gives Hex(65554)
    ''' = "10012", and Right(…,4) gives "0012". The trim text is refreshed only when TrimOE_Enable
    ''' is set; otherwise the value from Run3_DC6688FST_Opt1's read is kept.
    ''' </summary>
    Private Sub UPdateCustomerInfo_DC6688FST(ByRef Profile As ProjectProfile)
        Profile.eMVC.eModel_Txt = Right(Hex(Profile.eMVC.eCustModel + 65536), 4)
        Profile.eMVC.eVersion_Txt = Right(Hex(Profile.eMVC.eCustVersion + 65536), 4)
        Profile.eMVC.eCheckSum_Txt = Right(Hex(Profile.eMVC.eCheckSum(1) + 65536), 4)
        If TrimOE_Enable Then                                                            'temp
            Profile.eMVC.eTrim_Txt = Right(Hex(Profile.eMVC.eFacTrim + 65536), 4)
        End If
    End Sub

    ''' <summary>
    ''' Writes the LCD text into bytes StrAddr+48 to StrAddr+79, which are first filled with spaces.
    ''' The part name starts at 48, the model at 64-67, ':' at 68, the version at 69-72, ':' at 73
    ''' and the program checksum at 74-77. Byte 79 is 'F' when Trim_Method is set and 'O' otherwise.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx(ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        Dim SelectWhichPartNo_P1 As String

        Dim i As Integer
        Dim lCurPos As Integer

        SelectWhichPartNo_P1 = Profile.eSelectWhichPartNo2

        For i = &H30 To &H4F
            BufferA(StrAddr + i) = &H20
        Next

        lCurPos = StrAddr + 48

        Select Case SelectWhichPartNo_P1
            Case "DC6688F4STY"
                StringToCharArray("DC6688F4STY", lCurPos, BufferA)
            Case "DC6688F16ETK/TV"
                StringToCharArray("DC6688F16ETK/TV", lCurPos, BufferA)
            Case "DC6688F16ST/STT"
                StringToCharArray("DC6688F16ST/STT", lCurPos, BufferA)
            ' The longest name written is 15 characters, so every name ends before the model field
            ' at offset 64.
            Case "DC6688F30ST/STT/STE"
                StringToCharArray("DC6688F30ST", lCurPos, BufferA)
        End Select

        PutProjectID_to_LCD(BufferA)

        ' Adding 65536 gives four zero-padded hex digits; model 4660 writes "1234".
        StringToCharArray(Right(Hex(Profile.eMVC.eCustModel + 65536), 4), StrAddr + 64, BufferA)
        BufferA(StrAddr + 68) = &H3A

        StringToCharArray(Right(Hex(Profile.eMVC.eCustVersion + 65536), 4), StrAddr + 69, BufferA)
        BufferA(StrAddr + 73) = &H3A
        lCurPos = StrAddr + 74
        StringToCharArray(Right(Hex(Profile.eMVC.eCheckSum(1) + 65536), 4), lCurPos, BufferA)

        lCurPos = StrAddr + 79
        If Trim_Method Then
            StringToCharArray("F", lCurPos, BufferA)
        Else
            StringToCharArray("O", lCurPos, BufferA)
        End If

    End Sub

    ''' <summary>
    ''' With QTY_CKB checked, stores the quantity in bytes 132-135 and a 16-bit sum in bytes
    ''' 254-255. Unchecked, it sets those bytes and byte 97 to &amp;HFF. Either way, bytes 128-255
    ''' are then copied to 256-383, so the block is duplicated.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByRef BufferA() As Byte)
        Dim i As Long
        Dim TTL As Long

        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferA(97) = &H0 '97,98,99,100			                        '2016/05/05 Add Option Storing Qty
            ' Adding 100000000 turns the count into nine decimal digits starting with 1, and the
            ' four pairs after that go to bytes 132-135. For example, 1234 gives "100001234",
            ' which yields "00", "00", "12" and "34". The text must be numeric and 0 to 99999999;
            ' a failing CInt raises an error that reaches the caller's L3.
            BufferA(132) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))   'Byte 132                      '2016/05/05 Add Option Storing Qty
            BufferA(133) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))   'Byte 133                      '2016/05/05 Add Option Storing Qty
            BufferA(134) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))   'Byte 134                      '2016/05/05 Add Option Storing Qty
            BufferA(135) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))   'Byte 135                      '2016/05/05 Add Option Storing Qty
            TTL = 0

            ' The sum covers bytes 128-253 plus 10, and only its low 16 bits survive the
            ' four-digit hex. Byte 254 gets the high pair and byte 255 the low pair. A total of
            ' 70000 gives Hex(135536) = "21170", then "1170", so the pairs are "11" and "70".
            For i = 128 To 253
                TTL = TTL + BufferA(i)
            Next

            TTL = TTL + 10
            Dim Tempstr As String
            Tempstr = Right(Hex(TTL + 65536), 4)              'Byte 254 ,255
            BufferA(254) = Hex2Bin(Left(Tempstr, 2))      'Byte 254
            BufferA(255) = Hex2Bin(Right(Tempstr, 2))     'Byte 255

            For i = 128 To 255
                BufferA(i + 128) = BufferA(i)
            Next
        Else
            BufferA(97) = &HFF '97,98,99,100			                        '2016/05/05 Add Option Storing Qty
            BufferA(132) = &HFF   'Byte 132                      '2016/05/05 Add Option Storing Qty
            BufferA(133) = &HFF   'Byte 133                      '2016/05/05 Add Option Storing Qty
            BufferA(134) = &HFF   'Byte 134                      '2016/05/05 Add Option Storing Qty
            BufferA(135) = &HFF   'Byte 135                      '2016/05/05 Add Option Storing Qty

            BufferA(254) = &HFF      'Byte 254
            BufferA(255) = &HFF     'Byte 255

            For i = 128 To 255
                BufferA(i + 128) = BufferA(i)
            Next

        End If

    End Sub


    Private Sub LoadProgQty2(ByRef BufferA() As Byte)
        Dim i As Long

        BufferA(97) = &H80 '97,98,99,100			                        '2016/05/05 Add Option Storing Qty
        BufferA(132) = &HFF   'Byte 132                      '2016/05/05 Add Option Storing Qty
        BufferA(133) = &HFF   'Byte 133                      '2016/05/05 Add Option Storing Qty
        BufferA(134) = &HFF   'Byte 134                      '2016/05/05 Add Option Storing Qty
        BufferA(135) = &HFF   'Byte 135                      '2016/05/05 Add Option Storing Qty

        BufferA(254) = &HFF      'Byte 254
        BufferA(255) = &HFF     'Byte 255

        For i = 128 To 255
            BufferA(i + 128) = BufferA(i)
        Next

    End Sub


    Private Function CalTimeout_DC6688FST(ByVal SelectWhichFrequency As Single) As Integer
        Dim Timeout As Single
        ' Timeout in tenths: (0.34 + 3.715 × 12 / f + 3.5) × 10, truncated, where f must be
        ' nonzero. f = 12 gives 7.555, so 75; f = 24 gives 5.6975, so 56.
        Timeout = 0.34 + 3.715 * (12 / SelectWhichFrequency) + 3.5
        Return Int(Timeout * 10)
    End Function

    ''' <summary>
    ''' Reloads the program, data and custom files named in Profile, in that order, and skips any
    ''' whose name is empty. Returns 0 when all succeed, or else the code of the first failure: 5
    ''' program check, 6 program load, 7 data check, 8 data load, 9 custom load. After each
    ''' successful load the customer-info texts are refreshed. The check calls also receive
    ''' Launch_Wizard.NowCheckSum(1) for the program and NowCheckSum(3) for the data.
    ''' </summary>
    Public Function ReloadFile2_DC6688FST(ByRef Profile As ProjectProfile) As Integer
        Dim SelectWhichFamily_P1 As String
        Dim TargetIC_P1 As String
        Dim SelectWhichPartNo_P1 As String

        SelectWhichFamily_P1 = Profile.eSelectWhichFamily
        TargetIC_P1 = Profile.eSelectWhichDevice
        SelectWhichPartNo_P1 = Profile.eSelectWhichPartNo2

        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            '=== Program file ===
            If LoadCusInfo.CheckFile4(Profile.eFile.eSelectedFileNameProgram, "Program", Profile.eFlashSize.eProgSize, Profile.eFile.eFillNotUsedByteProgram, Launch_Wizard.NowCheckSum(1)) Then
                ' The error message is shown through DisplayErrMessage before the code is
                ' returned, so callers such as RunT_DC6688FST only pass the code on.
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(Profile.eFile.eSelectedFileNameProgram, "Program") = 0 Then
                    Select_File_1.LoadFileProgramSubProcedure3(ProjectProfileTarget)
                Else
                    Return 6
                End If
                UPdateCustomerInfo_DC6688FST(ProjectProfileTarget)
            End If

        End If

        If Profile.eFile.eSelectedFileNameData <> "" Then
            '=== Data file ===
            If LoadCusInfo.CheckFile6(Profile.eFile.eSelectedFileNameData, "Data", Profile.eFlashSize.eDataSize, Profile.eFile.eFillNotUsedByteData, Launch_Wizard.NowCheckSum(3)) Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 7
            Else
                If Select_File_2.LoadFileDataSubProcedure2(Profile.eFile.eSelectedFileNameData, "Data") = 0 Then
                    Select_File_2.LoadFileDataSubProcedure3(ProjectProfileTarget)
                Else
                    Return 8
                End If
                UPdateCustomerInfo_DC6688FST(ProjectProfileTarget)
            End If
        End If

        If Profile.eFile.eSelectedFileNameCustom <> "" Then
            '=== Custom file ===
            If LoadFileCustomSubProcedure(ProjectProfileTarget, CustomFileSize(SelectWhichFamily_P1, TargetIC_P1, SelectWhichPartNo_P1)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 9
            Else
                UPdateCustomerInfo_DC6688FST(ProjectProfileTarget)
            End If
        End If

        Return 0

    End Function


End Module
