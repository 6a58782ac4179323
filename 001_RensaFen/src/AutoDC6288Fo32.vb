' Runs automatic programming of the DC6288FO32 part through an ISP board and also builds the same
' image as an output file. RunT_DC6288Fo32 first reloads the selected program, data and custom
' files, then picks a flow by the exact board name in MSG_ISPBoard: the EDP board goes to Run3,
' the listed SLP boards go to Run2. Run2 reads a 128-byte block (P4), fills BufferWholeBodyTx
' (P1), saves it as write.tmp, sends and verifies it on the board (P2) and can then program the IC
' (P3). Each step reports through the module-wide AutoResult, where 0 means success, and passes
' the text position of the RichTextBox along. Command blocks are built in the shared BufferLock
' and saved as command.tmp, and results are read back from read.tmp.
Imports System.Drawing.Color
Imports System.IO
Imports System.Threading


Module AutoDC6288Fo32
    ''' <summary>
    ''' Resets AutoResult before anything else, so a board name that matches neither branch returns
    ''' 0 with no hardware touched.
    ''' </summary>
    Function RunT_DC6288Fo32(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        AutoResult = 0


        '重新load check file , 防止有device 拿掉hex file
        Dim iError As Integer = ReloadFile2_DC6288Fo32()
        ' The reload codes 1 to 5 are returned as they are, and neither flow runs when any
        ' selected file fails to reload.
        If (iError <> 0) Then
            Return iError
        End If

        ' Plain string equality on the board name, so any other revision text falls through both
        ' branches.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6288Fo32(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6288Fo32(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If

        ' The result is whatever Run2 or Run3 left in AutoResult, for example 3 when the board
        ' would not open.
        Return AutoResult
    End Function
    ''' <summary>
    ''' When GenTmp is False it makes up to three full attempts that read, build, send and program.
    ''' When GenTmp is True it only builds write.tmp and never talks to the board.
    ''' </summary>
    Sub Run2_DC6288Fo32(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)

        ' AutolCurPos is module state, so text from every attempt is appended after the previous
        ' attempt's output.
        AutolCurPos = 0
        Err_ShowEn = True

        If GenTmp = False Then
            ' Assigning 0 to the Boolean flag makes it False, so ShowErrA stays quiet during the
            ' first attempts.
            Err_ShowEn = 0
            ' timeout counts the attempts left. 3 - timeout gives Display_Retry the attempt index
            ' 0, 1 or 2.
            Dim timeout As Integer = 3

            Do
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - timeout)
                ' Any failure in the 128-byte read leaves AutoResult nonzero, and the rest of this
                ' attempt is skipped.
                AutolCurPos = Run2_DC6288Fo32_P4(AutolCurPos, RTB)

                If AutoResult = 0 Then
                    ' ClrSLInfoB is given the range 0 to 1024 and the value 255 before each P1
                    ' call, so every attempt builds the image from the same starting bytes.
                    ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

                    ' A False result means P1 has already set AutoResult to 1 or 27. That value
                    ' decides whether the loop retries.
                    If Run2_DC6288Fo32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) = True Then

                        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

                        ' An OwTmpF failure leaves the Sub at once, with no retry and no
                        ' programming, and AutoResult is the 4 that OwTmpF set.
                        If OwTmpF() <> True Then
                            Exit Sub
                        End If

                        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        Run2_DC6288Fo32_P2(AutolCurPos, RTB)
                        ' The IC is programmed only when the image transfer and its verify
                        ' succeeded and the caller passed ProgIC = True.
                        If AutoResult = 0 And ProgIC = True Then
                            AutolCurPos = Run2_DC6288Fo32_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If

                ' Counts down after every attempt, whether it failed or not.
                timeout = timeout - 1

                ' With one attempt left, error dialogs are turned back on, so a driver error is
                ' shown only on the final try.
                If timeout = 1 Then
                    Err_ShowEn = True
                End If

                ' timeout is tested as an Integer, so any nonzero count means a 3-second pause. No
                ' pause follows the third attempt.
                If timeout Then
                    Thread.Sleep(3000)
                End If

            Loop Until timeout = 0 Or AutoResult = 0
        Else
            ' No board read happens in this branch, so the user ID that P1 writes to byte 31 is
            ' fixed at &HFF.
            ProgUserID = &HFF
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

            ' Only write.tmp is produced here. AutoResult is not reset in this branch.
            If Run2_DC6288Fo32_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills BufferWholeBodyTx with settings, customer info, LCD text, trim code and size fields.
    ''' It returns True only when every step is reached. It sets AutoResult to 1 for a bad voltage
    ''' and to 27 for a trim file load failure or any runtime error.
    ''' </summary>
    Private Function Run2_DC6288Fo32_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal TMPCO_TB As TextBox) As Boolean

        ' Every runtime error below, such as a failed conversion of a textbox or a combo item,
        ' ends at L1 with AutoResult 27.
        On Error GoTo L1
        Dim cntA As Long, cntB As Long, StrA As String

        ' Check Volatge Range 
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6288Fo32_P1 = False
            AutoResult = 1
            Exit Function
        End If
        '-------------
        BufferWholeBodyTx(40) = &H33
        '-------------
        If PLK_CKB.CheckState = CheckState.Checked Then
            ' Byte 40 holds &H33 unless the lock checkbox is checked, in which case it becomes
            ' &H0.
            BufferWholeBodyTx(40) = &H0

        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

        BufferWholeBodyTx(8) = &H1D
        ' The selected item is converted to a count. For example, 3 gives bytes &H10 to &H12 = 0
        ' and bytes &H13 to &H19 = &HFF, across ten device slots.
        cntB = DEV_CBB.SelectedItem
        For cntA = 0 To cntB - 1
            BufferWholeBodyTx(&H10 + cntA) = &H0
        Next
        For cntA = cntB To 9
            BufferWholeBodyTx(&H10 + cntA) = &HFF
        Next
        '-------------

        LoadClockSelectionToWholwBodyTx()
        ' The customer info and LCD text are written before the fixed fields below. A later write
        ' to the same byte index wins.
        StoreCustomerInfoB_SL_V2_0()
        LoadLCDisplayToWholwBodyTx()

        ' Byte 80 takes the encoded program voltage from LoadProgramVoltage.
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)
        ' The oscillator value is stored big-endian in bytes 88 and 89. Adding &H10000 forces five
        ' hex digits: 12000 (&H2EE0) gives "12EE0", so byte 88 = &H2E and byte 89 = &HE0. This
        ' holds while the value is below &H10000.
        Dim ativefreq As Long = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex$(Int(ativefreq) + &H10000), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex$(Int(ativefreq) + &H10000), 2))
        '-------------
        If frm_login.Account = "develop" Or frm_login.Account = "techuser" Then
            ' The programming quantity is read only for these two accounts. For other accounts,
            ' the quantity bytes keep their cleared values.
            StrA = QTY_TB.Text
            LoadProgQty(StrA, QTY_CKB)
        End If
        '-------------
        If frm_login.Account = "develop" Or frm_login.Account = "techuser" Then
            ' The same account gate applies to the check-ID fields, bytes 99 to 103.
            StrA = MSK_TB.Text
            LoadCheckID(StrA, ID_CKB)
        End If

        '-----------
        BufferWholeBodyTx(31) = ProgUserID     'V2_5
        ' Byte 85 is &HFF when the buzzer box is checked and &H55 otherwise.
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        '-----------

        BufferWholeBodyTx(6) = &H4
        ' Bytes 6 and 7 take defaults here. In the second trim branch, byte 6 can then be replaced
        ' by the TMPCO value.
        BufferWholeBodyTx(7) = &H1B

        '===================================================================================================
        If Trim_Method Then
            ' Both branches set byte 30 to &H55. They differ in which trim hex file is loaded and
            ' in whether TMPCO is applied.
            BufferWholeBodyTx(30) = &H55
            ' A nonzero load result jumps to L1, so P1 returns False with AutoResult 27, just as a
            ' runtime error does.
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_transfer_R1_0b1.hex") <> 0 Then
                GoTo L1
            End If
        Else
            BufferWholeBodyTx(30) = &H55
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_R2_32.hex") <> 0 Then
                GoTo L1
            End If

            ' Comparing a String with Nothing treats Nothing as an empty string, so an empty box
            ' keeps the default &H4.
            If TMPCO_TB.Text <> Nothing Then
                BufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
            End If
            ' Byte &H2180 mirrors byte 6, so the buffer must reach at least that index.
            BufferWholeBodyTx(&H2180) = BufferWholeBodyTx(6)


        End If
        '===================================================================================================

        Data_Program_Size(&H0, &H7C00)

        '2019.03.22 add to check PROG PIN location
        PROG_PinLocation()
        '===============================================================================================
        BufferWholeBodyTx(84) = &HD5
        ' Bytes 84 and 86 get fixed values. This is done after the trim file load, so those values
        ' win.
        BufferWholeBodyTx(86) = &H14
        '===============================================================================================
        PutSignature()
        ' The signature and project ID are written last, after all other fields are in place.
        PutProjectID()

        ' The return value is True only on this path. Both the trim load failure and runtime
        ' errors skip it.
        Run2_DC6288Fo32_P1 = True

        Exit Function
' This label is shared by the GoTo in the trim branches and by the On Error handler.
L1:
        ' 27 lets the caller tell an image-build failure apart from board failures (2, 3) and
        ' verify failures (1).
        AutoResult = 27
        Run2_DC6288Fo32_P1 = False

    End Function
    ''' <summary>
    ''' Result codes are 3 when the board does not open, 2 when the transfer fails, 1 on a bad read
    ''' status or a verify mismatch, and 28 on any runtime error. Every early exit returns 0, so
    ''' the caller keeps the position from the ByRef argument instead.
    ''' </summary>
    Private Function Run2_DC6288Fo32_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long


        ' A runtime error anywhere below sets 28 and returns 0. lCurPos keeps whatever position
        ' was reached.
        On Error GoTo L0
        Dim Res1 As Integer, iError As Integer
        Dim InBuff() As Byte, lLen As Long, lEndIndex As Long, StrA As String
        Dim DriverRes As Integer

        ' DN_mcs_A receives AutoResult and lCurPos and can update them. The image transfer starts
        ' only if it left AutoResult at 0.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)

        If AutoResult <> 0 Then Exit Function
        '=====================================================================
        StrA = vbCrLf & vbCrLf & "b) Image File" & vbCrLf _
        & "Erasing," & vbCrLf _
        & "Programming," & vbCrLf _
        & "Verifying. . .(25seconds)"
        ' The text is appended at lCurPos, and the returned value becomes the next insertion
        ' point.
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        ' Refresh and DoEvents let the text paint before the blocking transfer that follows.
        RTB.Refresh()
        Application.DoEvents()
        '=====================================================================
        CommandCalBufferLock_w(1)
        ' BufferLock is reused, so each SaveFile must directly follow its own builder call (write
        ' command, then read command, both for item 1).
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' The length of write.tmp sets both how much of read.tmp is loaded and the verify range.
        lLen = FileLen("write.tmp")

        '==================================================
        DriverRes = OpenDevice(B_Description, B_Serial, &H2)

        ' A DriverRes of 0 means the board opened. Any other value skips the transfer.
        If DriverRes = 0 Then
            ' Mode 7 sends write.tmp and collects the reply in read.tmp.
            iError = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)

            ' On a transfer error, the device that was opened is closed before returning with
            ' AutoResult 2.
            If iError <> 0 Then
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                RTB.Refresh()
                CloseDevice()
                AutoResult = 2
                '==================================================
                Exit Function
            End If
        Else
            ' The device never opened, so nothing is closed. ShowErrA is given Err_ShowEn, which
            ' is True only on Run2's last attempt.
            ShowErrA(DriverRes, MSG_ISPBoard, Err_ShowEn)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
            RTB.Refresh()
            AutoResult = 3
            '==================================================
            Exit Function
        End If

        ' The pause and ResetXilinx come after a successful transfer and before the device is
        ' closed.
        Thread.Sleep(1300) '2016/04/25

        ResetXilinx(20, 1300) '2016/04/25
        CloseDevice()

        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        InBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lLen, "read.tmp", "")
        ' The byte at index lLen, one past the last file byte, must be 0. Any other value marks a
        ' failed read and sets AutoResult 1.
        lEndIndex = lLen
        If InBuff(lEndIndex) <> 0 Then
            AutoResult = 1
            Exit Function
        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------




        Res1 = DC_Verify(lLen / 16, "write.tmp", "read.tmp", 0, lLen - 1, 1)

        ' The verify result from DC_Verify is reported after the heading, with Res1 = 0 meaning
        ' all compared bytes matched.
        StrA = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        If Res1 = 0 Then
            StrA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Blue)
        Else


            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
        End If

        ' Verify failure sets AutoResult 1, so Run2 retries the attempt while attempts remain.
        If Res1 <> 0 Then
            AutoResult = 1
            Exit Function
        End If

        '------------------------------------------------------------------------------------------
        If AutoResult = 0 Then
            ' A log entry is written only after a fully successful transfer and verify.
            Add_LogFile()
        End If

        RTB.Refresh()
        Application.DoEvents()

        ' The return value is set only on this path. Every earlier exit returns 0.
        Run2_DC6288Fo32_P2 = lCurPos

        Exit Function
L0:
        ' Runtime errors map to 28 and return 0, without adding a failure message to the text box.
        AutoResult = 28
    End Function
    ''' <summary>
    ''' Programs the IC with command item, making up to three open-and-transfer attempts. It returns
    ''' the new text position on success. AutoResult becomes 2 if the transfer still fails on the
    ''' last attempt, 3 if the board never opens, and 29 on a runtime error.
    ''' </summary>
    Function Run2_DC6288Fo32_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long

        On Error GoTo L0
        Dim DriverRes As Integer
        Dim iError As Integer, StrA As String


        StrA = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf _
                            & "Erasing," & vbCrLf _
                            & "Programming," & vbCrLf _
                            & "Verifying. . ."
        ' The heading is appended once, before the retry loop, so retries add no extra headings.
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        RTB.ScrollToCaret()
        Application.DoEvents()

        ' The write and read commands are built for the caller's item, and each is saved right
        ' after it is built because BufferLock is shared.
        CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Dim wTimeout As Integer
        Dim maxTimeout As Integer

        ' The timeout comes from the selected frequency; for 12 it is 58. A frequency of 0 fails
        ' in the conversion and ends at L0 with 29.
        wTimeout = CalTimeout_DC6288Fo32(SelectWhichFrequency)
        '=====================================================================

        Dim asf_flag As Integer = 0

        ' maxTimeout counts down from 3, and the value 1 marks the final attempt in both failure
        ' branches.
        For maxTimeout = 3 To 1 Step -1
            DriverRes = OpenDevice5(B_Description, B_Serial, &HB)
            If (DriverRes = 0) Then
                ' The last argument is 1 only when the previous attempt ended with error 772. Any
                ' other error resets it to 0.
                If (asf_flag = 0) Then
                    iError = hardware_settings_usb_02(item, "", wTimeout, 0, "write.tmp", "read.tmp", 0)
                Else
                    iError = hardware_settings_usb_02(item, "", wTimeout, 0, "write.tmp", "read.tmp", 1)
                End If
                ' On success the device is closed, "Done" is shown, and the loop ends without the
                ' pauses below.
                If (iError = 0) Then
                    CloseDevice3()
                    StrA = "Done !!" & vbCrLf & vbCrLf
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Blue)
                    StrA = "Result checks LED on board."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)
                    RTB.Refresh()
                    Exit For
                ElseIf (iError = 772) Then
                    asf_flag = 1
                Else
                    asf_flag = 0
                End If
                ' Each failed transfer closes the device and waits 1.3 s. With the 1 s wait at the
                ' loop end, attempts are 2.3 s apart.
                CloseDevice3()
                Thread.Sleep(1300)
                ' Only the third failed transfer reports "Failed" and sets 2. Earlier failures are
                ' silent.
                If maxTimeout = 1 Then
                    StrA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Function
                End If
            Else
                ' CloseDevice3 is called even though the open failed, and the same pause applies
                ' before the next try.
                CloseDevice3()
                Thread.Sleep(1300)
                If maxTimeout = 1 Then
                    ' On a failed open, ShowErrA is called only on the last attempt, and then with
                    ' Err_ShowEn.
                    ShowErrA(DriverRes, MSG_ISPBoard, Err_ShowEn)
                    StrA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If
            ' This extra second separates attempts. It never follows a success, because success
            ' leaves the loop first.
            Thread.Sleep(1000)
        Next
        '-------
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        '-------
        Run2_DC6288Fo32_P3 = lCurPos
        Exit Function
L0:
        ' A runtime error gives 29, which separates this step from P1's 27 and P2's 28.
        AutoResult = 29
    End Function
    Private Function Run2_DC6288Fo32_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim FourteenBuffer(1) As Byte
        ' Read_AT29LV_128byte receives the shared text position and the small buffer. Any failure
        ' shows up in AutoResult.
        Read_AT29LV_128byte(lCurPos, RTB, FourteenBuffer)

        If AutoResult = 0 Then
            ' The user ID comes from byte 31 of the read block, and only after a good read.
            ' Otherwise ProgUserID keeps its previous value.
            ProgUserID = FourteenBuffer(31)
        End If
        ' Run2 stores this value in AutolCurPos.
        Return lCurPos
    End Function
    ''' <summary>
    ''' The EDP board flow clears the text box and makes a single pass with no retries. It reads
    ''' product info for the trim value, programs with mode 1 and then mode 5, and verifies program
    ''' memory (plus data memory for the listed part). It can lock the part, and it always verifies
    ''' customer info. Each hardware step opens the device, sends one command, closes it and checks
    ''' read.tmp.
    ''' </summary>
    Sub Run3_DC6288Fo32(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)

        Dim StrA As String
        Dim Res1 As Integer, Res2 As Integer

        Dim ByteA As Byte
        Dim InBuff() As Byte, lLen As Long, lEndIndex As Long


        Dim StrZero As String = New String(" ", 128)

        Dim Error_Status As String = ""
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        StrA = ""

        StrA = ""
        ' The text box is emptied and lCurPos starts at 0, so only this run's output is shown.
        RTB.Text = StrA
        Dim lCurPos As Long = 0

        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        ByteA = &HFF
        StrA = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        RTB.Refresh()
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        If TrimEMT Then
            Trim_Txt = "FFFF"
        Else

            Dim DriverRes As Integer

            ' The product read opens the board with &H5E. Every open failure in this Sub shows
            ' ShowErrA at once, because Run3 has no quiet retries.
            DriverRes = OpenDevice_EDP(B_Description, B_Serial, &H5E)

            If DriverRes = 0 Then
                ' Command 3 reads back a status block, and the same command is used again after
                ' the lock and customer-info writes.
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

                Res2 = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                If Res2 <> 0 Then
                    StrA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                    RTB.Refresh()
                    CloseDevice()

                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(DriverRes, MSG_ISPBoard, True)

                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                RTB.Refresh()

                AutoResult = 3
                Exit Sub

            End If
            ' The device is closed before read.tmp is parsed. The 10 ms pause follows the close.
            CloseDevice()

            Thread.Sleep(10)

            ' lLen is the size of the returned file, and the status byte sits at index lLen.
            lLen = FileLen("read.tmp")
            '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

            InBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lLen, "read.tmp", "")
            lEndIndex = lLen

            ' A nonzero status byte stops the whole flow with AutoResult 1 before any programming
            ' is done.
            If InBuff(lEndIndex) <> 0 Then
                StrA = "Failed !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                AutoResult = 1
                Exit Sub
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

            StrA = "Done !!" & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Blue)
            ' Trim_Txt gets four hex digits built from bytes 15 and 14: FacTrim &H1A3 gives
            ' "101A3", which becomes "01A3". When TrimOE_Enable is set, the value from
            ' UPdateCustomerInfo is kept instead.
            If Not TrimOE_Enable Then
                FacTrim = GetTrimValue(InBuff(15), InBuff(14))
                Trim_Txt = Right$(Hex$(FacTrim + &H10000), 4)
            End If
        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        StrA = "Erasing," & vbCrLf _
        & "Programming," & vbCrLf _
        & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        RTB.Refresh()

        ' Command 1 starts programming. lLen is taken from write.tmp, so the read-back is sized to
        ' the image.
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        lLen = FileLen("write.tmp")
        '========================================================================================================================================================================================================

        Dim DriverRes_EDP As Integer
        DriverRes_EDP = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If (DriverRes_EDP = 0) Then
            ' Mode 1 runs on a device opened with &H5E. A failure closes the device and returns 2.
            Res2 = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If (Res2 <> 0) Then
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                RTB.Refresh()
                CloseDevice()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(DriverRes_EDP, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        '======
        CloseDevice()
        ' The second phase reopens the board with &H25 and runs mode 5. It runs only after the
        ' first phase succeeded and the device was closed.
        DriverRes_EDP = OpenDevice_EDP(B_Description, B_Serial, &H25)
        If (DriverRes_EDP = 0) Then
            Res2 = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If (Res2 <> 0) Then
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                RTB.Refresh()
                CloseDevice()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(DriverRes_EDP, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        '========
        '========================================================================================================================================================================================================
        Thread.Sleep(10)

        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

        InBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lLen, "read.tmp", "")
        lEndIndex = lLen

        ' The status byte after the image length must be 0, or the flow stops with AutoResult 1
        ' and no verify messages.
        If InBuff(lEndIndex) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        CalculateCheckSumByDevice(2, InBuff)
        ' Res1 compares the program area from 0 to CalBufferSize(ProgSize, 2) - 1. Res2 compares
        ' the rest, up to LastBufferProgramIndex + LastBufferDataIndex - 1.
        Res1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
        '------------
        Res2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)
        '------------
        StrA = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        ' A program verify failure sets AutoResult 1 but does not stop the flow. Checksums,
        ' locking and the customer-info check still run.
        If Res1 = 0 Then
            StrA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Blue)
        Else
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
            AutoResult = 1
        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------


        Select Case SelectWhichPartNo2
            Case "DC6288FO32(TC_12)"
                ' The data result is shown only for this part with a flash size below 31. Run3 has
                ' no On Error handler, so a SelectFlashSize that Single.Parse rejects throws out
                ' of this Sub.
                If Single.Parse(SelectFlashSize) < 31 Then
                    Call Display_Data_Flash_Result(Res2, StrA, lCurPos, RTB)
                End If
        End Select

        '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        StrA = vbCrLf & vbCrLf
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        StrA = StrA & "Check Sum for Program Flash Memory: 0x" & Right$(Hex$(CheckSum(2) + &H10000), 4)
        Select Case SelectWhichPartNo2
            Case "DC6288FO32(TC_12)"
                If Single.Parse(SelectFlashSize) < 31 Then
                    StrA = StrA & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right$(Hex$(CheckSum(4) + &H10000), 4)
                End If
        End Select
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        '-------
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

        If CKB.CheckState = CheckState.Checked Then
            StrA = vbCrLf & vbCrLf & "Locking," & vbCrLf _
                                & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

            RTB.Refresh()
            '==============================================================================================================================================================================================================
            DriverRes_EDP = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If DriverRes_EDP = 0 Then
                CommandCalBufferLock(4)
                If CKB.CheckState = CheckState.Checked Then
                    ' The lock command is built first, and then its byte 2 is set to 0 before it
                    ' is saved.
                    BufferLock(2) = 0
                End If
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Res2 = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                '-------
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' Res2 is overwritten by this read-back, so only the mode 3 transfer result is
                ' tested. The lock itself is judged from byte 4 below.
                Res2 = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                '-------

                If Res2 <> 0 Then
                    StrA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                    RTB.Refresh()
                    CloseDevice()

                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(DriverRes_EDP, MSG_ISPBoard, True)

                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                RTB.Refresh()

                AutoResult = 3
                Exit Sub

            End If
            CloseDevice()

            Thread.Sleep(10)

            ' The read-back is loaded at a fixed 1024 bytes, with the status byte at index 1024.
            InBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            lEndIndex = 1024
            If InBuff(lEndIndex) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            ByteA = InBuff(4)
            ' The box is always checked at this point, so the lock passes only when byte 4 of the
            ' read-back is 0.
            If CKB.CheckState = CheckState.Checked And ByteA = 0 Then
                StrA = "Done !!"

                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Blue)
            Else
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                AutoResult = 1
            End If
            '-------
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        StrA = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        RTB.Refresh()

        ' The customer-info check always runs, even after an earlier verify failure set AutoResult
        ' 1.
        DriverRes_EDP = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If DriverRes_EDP = 0 Then
            CommandCalBufferLock(6)
            ' The customer info is stored between building command 6 and saving command.tmp.
            StoreCustomerInfo2_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            Res2 = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            '-------
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' As in the lock step, only the mode 3 read-back result is tested.
            Res2 = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            '--------
            If Res2 <> 0 Then
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                RTB.Refresh()

                CloseDevice()
                AutoResult = 2
                Exit Sub
            End If

        Else
            ShowErrA(DriverRes_EDP, MSG_ISPBoard, True)

            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
            RTB.Refresh()

            AutoResult = 3
            Exit Sub

        End If
        ' Here the pause comes before CloseDevice, while the other steps close first.
        Thread.Sleep(10)
        CloseDevice()

        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        InBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        lEndIndex = 1024
        If InBuff(lEndIndex) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        '------
        If InBuff(8) = Hex2Bin(Right(Model_Txt, 2)) And InBuff(9) = Hex2Bin(Left(Model_Txt, 2)) And InBuff(10) = Hex2Bin(Right(Version_Txt, 2)) And InBuff(11) = Hex2Bin(Left(Version_Txt, 2)) And InBuff(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And InBuff(13) = Hex2Bin(Left(CheckSum_Txt, 2)) And InBuff(14) = Hex2Bin(Right(Trim_Txt, 2)) And InBuff(15) = Hex2Bin(Left(Trim_Txt, 2)) Then
            Res1 = 0
        Else
            Res1 = 1
        End If


        If Res1 = 0 Then
            StrA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Blue)
        Else
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
            ' A mismatch sets 1 but still moves the caret, so the full log stays visible.
            AutoResult = 1
        End If


        RTB.SelectionStart = lCurPos

        RTB.Refresh()
    End Sub
    ''' <summary>
    ''' Builds the same image as Run2's P1 without any board access, overrides the quantity fields
    ''' with LoadProgQty2, and saves the result under a name the user chooses. A reload or P1
    ''' failure ends the Sub with no file and no message.
    ''' </summary>
    Public Sub OutFile_DC6288Fo32(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog, ByVal TMPCO_TB As TextBox)

        Dim lCurPos As Long = 0

        If ReloadFile2_DC6288Fo32() <> 0 Then Exit Sub

        ' ClrSLInfoB is called with the same arguments as in Run2 before P1, so the saved file
        ' starts from the same base as a programmed image.
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6288Fo32_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) = False Then Exit Sub

        ' LoadProgQty2 runs after P1, so the output file always carries its fixed quantity bytes,
        ' whatever the quantity box held.
        LoadProgQty2()

        ' write2.tmp is used so that Run2's write.tmp is left alone.
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

        ' The error handler starts only here. Errors from the dialog, rename or copy end the Sub
        ' silently at L0.
        On Error GoTo L0
        Dim s As String


        With Save_DB
            .Filter = "Binary File (*.bin)|*.bin"
            .Title = "Output File As"
            ' The user is not asked before an existing file with the same name is replaced.
            .OverwritePrompt = False
            .RestoreDirectory = False
            .FileName = "Output1"
            ' A cancelled dialog clears the file name, which leads to the delete branch below.
            If .ShowDialog() <> DialogResult.OK Then .FileName = ""
            s = .FileName

            If s <> "" Then
                '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------


                Dim ProgramDirectoryPath As String
                ProgramDirectoryPath = My.Application.Info.DirectoryPath
                ' write2.tmp is renamed to the chosen name, copied to the chosen folder, and the
                ' local copy is deleted.
                Rename(ProgramDirectoryPath & "\write2.tmp", ProgramDirectoryPath & "\" & Path.GetFileName(s))
                FileCopy_Renamed(ProgramDirectoryPath & "\" & Path.GetFileName(s), GetFilepath(s))
                DeleteFile(ProgramDirectoryPath & "\" & Path.GetFileName(s))
            Else
                ' On cancel, the temporary file is removed so no stale output is left.
                DeleteFile(My.Application.Info.DirectoryPath & "\" & "write2.tmp")
            End If

        End With
L0:
    End Sub
    ''' <summary>
    ''' Refreshes the four-hex-digit customer strings from the current globals. For example,
    ''' CustModel &amp;H12 gives "10012", which becomes "0012". ReloadFile2 calls this after each
    ''' file that reloads successfully.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6288Fo32()
        '========================================================================================================================================================================================================
        Model_Txt = Right$(Hex$(CustModel + &H10000), 4)
        Version_Txt = Right$(Hex$(CustVersion + &H10000), 4)

        Select Case SelectWhichPartNo2
            Case "DC6288FO32(TC_12)"
                ' The checksum text is recomputed only for this part name, with 31 as the
                ' flash-size limit passed in.
                Cal_CheckSum_A(SelectFlashSize, 31, CheckSum, CheckSum_Txt)
        End Select
        '========================================================================================================================================================================================================
        '2019.04.22 add
        If TrimOE_Enable Then
            Trim_Txt = Right$(Hex$(FacTrim + &H10000), 4)
        End If
        '========================================================================================================================================================================================================
    End Sub
    ''' <summary>
    ''' Fills the 32 LCD bytes from 48 to 79: the part name from 48, the model at 64 to 67, the
    ''' version at 69 to 72, a ':' at 73, the checksum and a final "F" or "O" at 79.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()

        Dim cnt As Integer


        Dim ProjectID As String = SelectWhichPartNo2
        ' The LCD area is first filled with &H20, so positions that are not written keep that
        ' value.
        For cnt = 48 To 79
            BufferWholeBodyTx(cnt) = &H20
        Next

        Select Case ProjectID
            Case "DC6288FO32(TC_12)"
                StringToCharArray("DC6288FO32", 48)
        End Select

        PutProjectID_to_LCD()

        ' Model and version use the same padding as UPdateCustomerInfo, so they always take four
        ' characters.
        StringToCharArray(Right$(Hex$(CustModel + &H10000), 4), 64)
        BufferWholeBodyTx(&H44) = 58
        StringToCharArray(Right$(Hex$(CustVersion + &H10000), 4), 69)
        BufferWholeBodyTx(73) = Asc(":")
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

        Select Case ProjectID
            Case "DC6288FO32(TC_12)"
                ' The checksum text is written only for this part name, with 31 passed as the
                ' limit.
                Update_CS_to_BufferWholeBodyTx_A(31)
        End Select


        ' The last LCD character records which trim method P1 will load: "F" or "O".
        If Trim_Method Then
            StringToCharArray("F", 79)
        Else
            StringToCharArray("O", 79)
        End If


    End Sub
    ''' <summary>
    ''' Checked: byte 99 = 0 and bytes 100 to 103 are taken from four hex pairs, so "1A2B3C4D" gives
    ''' 1A, 2B, 3C, 4D. Unchecked: all five bytes are &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox)


        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(99) = 0

            ' The text is assumed to hold 8 characters. With shorter text, Right(…, 2) overlaps
            ' the earlier pairs.
            BufferWholeBodyTx(&H64) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(&H67) = Hex2Bin(Right(StrA, 2))
        Else

            BufferWholeBodyTx(99) = &HFF

            BufferWholeBodyTx(&H64) = &HFF
            BufferWholeBodyTx(101) = &HFF
            BufferWholeBodyTx(102) = &HFF
            BufferWholeBodyTx(&H67) = &HFF
        End If
    End Sub
    '===================================================================================================
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox)

        ' When checked, byte 97 = 0 and the quantity is split into four two-digit decimal pairs.
        ' 1234 becomes "100001234", giving pairs "00", "00", "12", "34" for bytes &H84 to &H87.
        ' CInt fails on non-numeric text, which sends P1 to 27.
        Dim cnt As Integer


        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = 0

            BufferWholeBodyTx(&H84) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))
            BufferWholeBodyTx(&H85) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))
            BufferWholeBodyTx(&H86) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))
            BufferWholeBodyTx(&H87) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))

            Dim sum As Long = 0
            ' The sum covers bytes &H80 to &HFD, which includes the quantity bytes just written.
            ' Byte 97 lies outside that range.
            For cnt = &H80 To &HFD
                sum = sum + BufferWholeBodyTx(cnt)
            Next

            ' Adding 10 to the sum before storing it is part of the stored value. For example, a
            ' sum of 300 gives 310 = &H136.
            sum = sum + 10


            ' The padded four-digit hex goes to &HFE (high) and &HFF (low). 310 gives "0136", so
            ' the bytes are &H01 and &H36.
            Dim strB As String = Right$(Hex$(sum + &H10000), 4)

            BufferWholeBodyTx(&HFE) = Hex2Bin(Left(strB, 2))
            BufferWholeBodyTx(&HFF) = Hex2Bin(Right(strB, 2))

            ' The block &H80 to &HFF is copied to &H100 to &H17F, so the second copy always
            ' matches the first.
            For cnt = &H80 To &HFF
                BufferWholeBodyTx(cnt + 128) = BufferWholeBodyTx(cnt)
            Next
        Else

            ' When unchecked, the quantity and its checksum bytes are &HFF. The block is still
            ' mirrored, so both copies match.
            BufferWholeBodyTx(97) = &HFF

            BufferWholeBodyTx(&H84) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(&H87) = &HFF

            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF

            For cnt = &H80 To &HFF
                BufferWholeBodyTx(cnt + 128) = BufferWholeBodyTx(cnt)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Used only for the output file: byte 97 = &amp;H80, and the quantity and checksum bytes are
    ''' &amp;HFF, with the same mirror copy to &amp;H100.
    ''' </summary>
    Private Sub LoadProgQty2()
        Dim cnt As Integer

        BufferWholeBodyTx(97) = &H80
        '============================
        BufferWholeBodyTx(&H84) = &HFF
        BufferWholeBodyTx(&H85) = &HFF
        BufferWholeBodyTx(&H86) = &HFF
        BufferWholeBodyTx(&H87) = &HFF

        BufferWholeBodyTx(&HFE) = &HFF
        BufferWholeBodyTx(&HFF) = &HFF

        For cnt = &H80 To &HFF
            BufferWholeBodyTx(cnt + 128) = BufferWholeBodyTx(cnt)
        Next

    End Sub
    ''' <summary>
    ''' 0.34 + 2 × (12 / frequency) + 3.5, in tenths, truncated by Int. For frequency 12 this is
    ''' 5.84, which gives 58.
    ''' </summary>
    Private Function CalTimeout_DC6288Fo32(ByVal SelectWhichFrequency As Single) As Integer
        Dim temp As Single
        temp = 0.34 + 2 * (12 / SelectWhichFrequency) + 3.5
        Return Int(temp * 10)
    End Function
    ''' <summary>
    ''' Rechecks and reloads each selected file in turn: program, then data, then custom. It stops
    ''' at the first failure. The codes are 1 or 2 for the program check or load, 3 or 4 for data,
    ''' and 5 for custom. Files with no selected name are skipped, and 0 means all selected files
    ''' are back in memory.
    ''' </summary>
    Function ReloadFile2_DC6288Fo32() As Integer
        Dim Family As String, Device As String, PartNo As String
        Family = SelectWhichFamily
        Device = SelectWhichDevice
        PartNo = SelectWhichPartNo2
        '-------
        If SelectedFileNameProgram <> "" Then
            ' CheckFile4 compares the file against the stored checksum entry. A nonzero result
            ' shows a message and returns 1.
            If LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then


                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)

                Return 1
            Else
                ' Only when LoadFileProgramSubProcedure2 returns 0 does
                ' LoadFileProgramSubProcedure3 run. Any other result returns 2 with no message.
                If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                    Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                Else

                    Return 2
                End If

                ' The customer strings are refreshed after each successful reload, so a later
                ' file's values win.
                UPdateCustomerInfo_DC6288Fo32()

            End If
        End If

        If SelectedFileNameData <> "" Then
            ' The data file follows the same pattern with its own checksum entry, giving codes 3
            ' and 4.
            If LoadCusInfo.CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then


                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)

                Return 3
            Else
                If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                    Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                Else

                    Return 4
                End If

                UPdateCustomerInfo_DC6288Fo32()

            End If
        End If

        If SelectedFileNameCustom <> "" Then
            ' Only a result of 1 counts as a failure for the custom file. The expected size comes
            ' from the family, device and part number read above.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, CustomFileSize(Family, Device, PartNo)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            Else
                UPdateCustomerInfo_DC6288Fo32()

            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Test version of RunT: it reloads the files and then runs only the EDP flow. Any other board
    ''' returns 0 without doing anything.
    ''' </summary>
    Function RunT_DC6288Fo32_TEST(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        AutoResult = 0


        '重新load check file , 防止有device 拿掉hex file
        Dim iError As Integer = ReloadFile2_DC6288Fo32()
        If (iError <> 0) Then
            Return iError
        End If

        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6288Fo32_TEST(Auto_RTB, PLK_CKB)
        End If

        Return AutoResult
    End Function
    ''' <summary>
    ''' Programs with command 1 once, with no product read, read-back, verify, lock or customer-info
    ''' check. "Done" means only that the device opened and the transfer returned 0.
    ''' </summary>
    Private Sub Run3_DC6288Fo32_TEST(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)

        Dim Res1 As Integer, Res2 As Integer
        Dim StrA As String
        Dim ByteA As Byte
        Dim lLen As Long


        Dim StrZero As String = New String(" ", 128)

        Dim Error_Status As String = ""
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        StrA = ""

        StrA = ""
        RTB.Text = StrA
        Dim lCurPos As Long = 0


        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        ByteA = &HFF


        StrA = "Erasing," & vbCrLf _
        & "Programming. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Black)

        RTB.Refresh()

        ' The command is saved to command.tmp before the device is opened, as in Run3.
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        lLen = FileLen("write.tmp")

        '=============================================================================
        Res1 = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        ' Res1 holds the open result here, not a verify result. 0 means the board opened.
        If Res1 = 0 Then
            Res2 = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Res2 <> 0 Then
                StrA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
                RTB.Refresh()
                CloseDevice()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(Res1, MSG_ISPBoard, True)
            StrA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        '=============================================================================

        CloseDevice()

        ' The short pause after closing matches Run3's timing before success is reported.
        Thread.Sleep(10)

        StrA = "Done !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrA, Blue)

        '-------
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub
End Module
