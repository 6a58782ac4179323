''' <summary>
''' Programs DC6688 flash parts through a USB programmer board and exports the setting image as a
''' file. RunT_DC6688FSB reloads the selected files, then picks a path by board name: the EDP board
''' goes to Run3_DC6688FSB_Opt1, and the listed SLP boards go to Run2_DC6688FSB. Run2 first reads
''' the board's stored user ID (P4), then builds the setting image in BufferWholeBodyTx (P1) and
''' saves it as write.tmp. It then fast-downloads and verifies that image (P2), and can also program
''' the IC (P3). The steps share module-level state: AutoResult holds the error code, which each
''' step sets and the caller checks; lCurPos/AutolCurPos tracks where text goes in the RichTextBox.
''' Data passes to and from the hardware calls through command.tmp, write.tmp and read.tmp.
''' </summary>
Module AutoDC6688FSB
''' <summary>
''' Returns the ReloadFile2 code (1–9) if reloading fails, or otherwise AutoResult after the
''' board-specific run. A board name not in either list leaves AutoResult at 0, so the function
''' returns 0 without programming anything.
''' </summary>
Public Function RunT_DC6688FSB(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer
    ' Cleared here so that a code left by an earlier run cannot leak into this result.
    AutoResult = 0

    RunT_DC6688FSB = ReloadFile2_DC6688FSB()
    If RunT_DC6688FSB <> 0 Then Exit Function
    Dim TMPSelectPartNoStr As String = SelectWhichPartNo2

    ' Board names are compared as exact strings, so a new board revision needs its own entry here.
    If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
        Run3_DC6688FSB_Opt1(Auto_RTB, PLK_CKB, DLK_CKB)
    ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
        Run2_DC6688FSB(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
    End If

    RunT_DC6688FSB = AutoResult
End Function

''' <summary>
''' When GenTmp is False, this makes up to three attempts and repeats while AutoResult is nonzero.
''' The loop test parses as X And (AutoResult &lt;&gt; 0): the Boolean is -1 or 0, so the bitwise
''' And gives X or 0. Trace: the first attempt has index 0 and X=3. Afterwards X=2, followed by a 3
''' s sleep and the second attempt with index 1. X then becomes 1, which turns Err_ShowEn on. The
''' third attempt has index 2, X becomes 0, there is no sleep and the loop exits. Error dialogs that
''' P3 gates on Err_ShowEn therefore appear only on the last attempt.
''' </summary>
Public Sub Run2_DC6688FSB(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Int16, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel)
    Dim X As Integer

    AutolCurPos = 0
    Err_ShowEn = True
    If GenTmp = False Then
        Err_ShowEn = False
        X = 3
        Do
            AutoResult = 0
            AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - X)
            ' P4 overwrites write.tmp and sets ProgUserID from the board. This is why the image is
            ' rebuilt and saved again below, and why P1 can write the stored ID back into byte 31.
            Run2_DC6688FSB_P4(AutolCurPos, RTB)
            If AutoResult = 0 Then
                ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
                If Run2_DC6688FSB_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                    SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                    ' A False here leaves the sub at once, with no further retries.
                    If OwTmpF() = False Then Exit Sub
                    Run2_DC6688FSB_P2(AutolCurPos, RTB)
                    ' The IC step runs only when the download and verify succeeded and the caller
                    ' asked for IC programming.
                    If AutoResult = 0 And ProgIC = True Then Run2_DC6688FSB_P3(AutolCurPos, RTB, item)
                End If
            End If
            X = X - 1
            If X = 1 Then
                Err_ShowEn = True
            End If
            If X <> 0 Then System.Threading.Thread.Sleep(3000)

        Loop While X And AutoResult <> 0
    Else
        ' With GenTmp set, the board is never contacted, so there is no read-back ID; 255 goes
        ' into byte 31 instead, and only write.tmp is produced.
        ProgUserID = 255
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
        If Run2_DC6688FSB_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
    End If

End Sub

''' <summary>
''' Fills the setting image and returns True. A failed voltage check returns False with AutoResult
''' 1. Any runtime error, including one raised inside the helpers it calls, jumps to L6, which sets
''' AutoResult 27 and returns the default False.
''' </summary>
Private Function Run2_DC6688FSB_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox) As Boolean
    On Error GoTo L6

    If CheckVoltageTextBox(VOLT_TB) = 1 Then
        Run2_DC6688FSB_P1 = False
        AutoResult = 1
        Exit Function
    End If

    ' Byte 40 holds the lock bits. Program lock keeps only the low pair (&H33 And &H3 = &H03), and
    ' data lock keeps only the high pair (And &H30). With both checked the byte becomes &H03 And
    ' &H30 = &H00.
    BufferWholeBodyTx(40) = &H33 ' DC6688FSB
    If PLK_CKB.CheckState = CheckState.Checked Then
        BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H3
    End If

    If DLK_CKB.CheckState = CheckState.Checked Then
        BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H30
    End If

    ' Byte 8 is set by part number, and F2 and F4 share the value 1. A part not listed leaves byte
    ' 8 as it was.
    Select Case SelectWhichPartNo2
        Case "DC6688F2SB/SBT"
            BufferWholeBodyTx(8) = &H1
        Case "DC6688F4SB/SBT"
            BufferWholeBodyTx(8) = &H1
        Case "DC6688F8SB/SBT"
            BufferWholeBodyTx(8) = &H2
        Case "DC6688F16SB/SBT"
            BufferWholeBodyTx(8) = &H3
        Case "DC6688F24SB/SBT"
            BufferWholeBodyTx(8) = &H4
        Case "DC6688F30SB/SBT/SBE"
            BufferWholeBodyTx(8) = &H5
    End Select

    'ID NUMBER
    Dim X As Long
    Dim Y As Long
    ' The selected count decides bytes 16–25. The first Y of them become 0 and the rest &HFF; for
    ' example, Y=3 gives zeros in 16–18 and &HFF in 19–25, and Y=0 leaves all ten at &HFF.
    Y = DEV_CBB.SelectedItem
    X = 0
    Do While X < Y
        BufferWholeBodyTx(16 + X) = &H0
        X = X + 1
    Loop
    Do While X < 10
        BufferWholeBodyTx(16 + X) = &HFF
        X = X + 1
    Loop

    LoadClockSelectionToWholwBodyTx()

    CustomInfo_.StoreCustomerInfoA_SL_V2_0()

    LoadLCDisplayToWholwBodyTx()

    'LVP
    BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

    ' Osc Div
    Dim Freq As Long
    ' Adding 65536 makes Hex yield five digits, so Mid(…,2,2) is the high byte and Right(…,2) the
    ' low byte. For example, 12000 becomes &H12EE0, giving "2E" for byte 88 and "E0" for byte 89.
    ' This split holds for frequencies from 0 to 65535.
    Freq = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
    BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex(Int(Freq) + 65536), 2, 2))
    BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(Freq) + 65536), 2))

    BufferWholeBodyTx(96) = 255

    ' Quantity fields are written only for these three accounts. For any other account LoadProgQty
    ' does not run, and bytes 97 and 128–383 are not touched here.
    If (frm_login.Account = "develop" Or frm_login.Account = "user_one" Or frm_login.Account = "user_two") Then LoadProgQty(QTY_TB.Text, QTY_CKB)

    ' This is the ID read back by P4, or 255 on the GenTmp path.
    BufferWholeBodyTx(31) = ProgUserID

    ' The buzzer flag is &HFF when checked and &H55 when not.
    If BUZ_CKB.Checked = True Then BufferWholeBodyTx(85) = &HFF Else BufferWholeBodyTx(85) = &H55

    PROG_PinLocation()

    BufferWholeBodyTx(84) = &HD5
    BufferWholeBodyTx(86) = &H14

    PutSignature()
    PutProjectID()

    Run2_DC6688FSB_P1 = True

    Exit Function

' This is reached on any runtime error in the build, such as a non-numeric quantity.
L6:
    AutoResult = 27
End Function

''' <summary>
''' Downloads the ID and program setting files with DN_mcs_A, then fast-downloads write.tmp with
''' command 7. It then reads the result into read.tmp and compares it with write.tmp. The error
''' codes are 2 for a failed transfer, 3 for a failed open, 5 for a nonzero read-back status, 1 for
''' a mismatch and 28 for a runtime error. The return value is set only on success; callers rely on
''' the ByRef lCurPos instead.
''' </summary>
Private Function Run2_DC6688FSB_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
    On Error GoTo L0

    DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
    If AutoResult <> 0 Then Exit Function

    'Fast Download

    Dim X As Integer
    Dim Y As Integer
    Dim Z As Integer
    lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)", Color.Black)
    RTB.Refresh()
    System.Windows.Forms.Application.DoEvents()

    ' The command buffer is saved to command.tmp before the device is opened; the transfer call
    ' below receives only file names.
    CommandCalBufferLock(1)

    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

    Dim LongI As Long
    Dim BL() As Byte

    ' The length of write.tmp sets both the read-back length and the range that is verified.
    LongI = FileLen("write.tmp")

    Z = OpenDevice(B_Description, B_Serial, 2)
    If Z = 0 Then
        Y = hardware_settings_usb_DC6688FSB(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp") 'FAST
        If Y <> 0 Then
            CloseDevice()
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 2
            Exit Function
        End If
    Else
        ShowErrA(Z, MSG_ISPBoard, True)
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        RTB.Refresh()
        AutoResult = 3
        Exit Function
    End If

    System.Threading.Thread.Sleep(1300)

    ResetXilinx(20, 1300)

    ' The device stays open through the pause and the ResetXilinx call, and is closed only after
    ' both.
    CloseDevice()

    ' The byte at index LongI, just past the data, is the status flag checked below.
    BL = ReadBinaryToBuffer(FillNotUsedByteProgramOld, LongI, "read.tmp", "")
    If BL(LongI) <> &H0 Then
        AutoResult = 5
        Exit Function
    End If

    ' Compares bytes 0 to LongI-1 of the two files; for a 1024-byte image the range is 0–1023 and
    ' the first argument is 64.
    X = DC_Verify(LongI / 16, "write.tmp", "read.tmp", 0, LongI - 1, 1)

    lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Verifying Image File. . .", Color.Black)

    If X = 0 Then
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!", Color.Blue)
    Else
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
    End If

    If X <> 0 Then
        AutoResult = 1 :    Exit Function
    End If

    ' A log entry is added only after a verify that passed.
    If AutoResult = 0 Then Call Add_LogFile()

    RTB.Refresh()

    System.Windows.Forms.Application.DoEvents()

    Run2_DC6688FSB_P2 = lCurPos

    Exit Function

L0:
    AutoResult = 28
End Function


''' <summary>
''' Programs the IC with command item through hardware_settings_usb_01, making up to three
''' open-and-transfer attempts. The On Error handler restarts from ComeBack once. ErrRetry starts at
''' 2: the first runtime error drops it to 1 and resumes, and the second drops it to 0, sets
''' AutoResult 29 and exits. On a restart, the command file, RetryTimes (3) and CloseArea (0) are
''' all rebuilt.
''' </summary>
Public Function Run2_DC6688FSB_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Int16) As Long
    Dim Y As Integer
    Dim Z As Integer
    Dim ErrRetry As Integer = 2
    On Error GoTo L1
    lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .", Color.Black)
    RTB.ScrollToCaret()
    System.Windows.Forms.Application.DoEvents()
ComeBack:
    CommandCalBufferLock(item)
    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

    Dim XXXX As Integer
    ' For example, at 12 the result is Int((0.34+3.715+3.5)*10) = 75, and at 24 it is
    ' Int(5.6975*10) = 56.
    XXXX = CalTimeout_DC6688FSB(SelectWhichFrequency)
    Dim CloseArea As Integer = 0

    Dim RetryTimes As Integer = 3
    Do
        SaveTextB("debug.txt", "Open:" & RetryTimes & "DATE=" & Chr(34) & DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
        Y = OpenDevice5(B_Description, B_Serial, 11)
        If Y = 0 Then
            SaveTextB("debug.txt", "Auto Start: DATE=" & Chr(34) & DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
            If CloseArea = 0 Then
                Z = hardware_settings_usb_01(item, MSG_ISPBoard, XXXX, 0, "write.tmp", "read.tmp", 0)
            Else
                Z = hardware_settings_usb_01(item, MSG_ISPBoard, XXXX, 0, "write.tmp", "read.tmp", 1)
            End If
            SaveTextB("debug.txt", "Auto Stop: DATE=" & Chr(34) & DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
            If Z <> 0 Then
                ' Error code &H304 makes the next attempt pass 1 as the last argument; any other
                ' failure sets it back to 0.
                If Z = &H304 Then CloseArea = 1 Else CloseArea = 0
                CloseDevice3()
                System.Threading.Thread.Sleep(1300)
                SaveTextB("debug.txt", "CMD_01 Fail: " & Z & vbCrLf, File_M_Append)
                ' On the third failed transfer, the driver is reloaded before the function reports
                ' AutoResult 2.
                If RetryTimes = 1 Then
                    Reload_Driver(&H11DD, &H301)
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Function
                End If
            Else
                ' On success the loop ends with Exit Do, so the 1 s sleep and the decrement are
                ' skipped.
                CloseDevice3()

                SaveTextB("Machine_status.txt", "Complete" & vbCrLf, False)

                lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!" & vbCrLf & vbCrLf, Color.Blue)
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Result checks LED on board.", Color.Black)
                RTB.Refresh()
                Exit Do
            End If
        Else
            ' When the open fails, the device is closed and the driver reloaded before the next
            ' attempt. The dialog on the last attempt follows Err_ShowEn rather than always
            ' showing.
            CloseDevice3()
            Reload_Driver(&H11DD, &H301)
            SaveTextB("debug.txt", "CloseDevice3:" & RetryTimes & "DATE=" & Chr(34) & DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
            SaveTextB("debug.txt", "CMD_02 Fail: " & Y & vbCrLf, File_M_Append)
            System.Threading.Thread.Sleep(300)
            If RetryTimes = 1 Then
                ShowErrA(Y, MSG_ISPBoard, Err_ShowEn)
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Function
            End If
        End If
        System.Threading.Thread.Sleep(1000)
        RetryTimes = RetryTimes - 1
    Loop While RetryTimes > 0
    RTB.SelectionStart = lCurPos
    RTB.Refresh()
    System.Windows.Forms.Application.DoEvents()
    Run2_DC6688FSB_P3 = lCurPos
    Exit Function

L1:
    CloseDevice3()
    Reload_Driver(&H11DD, &H301)
    SaveTextB("debug.txt", "Unexpected Error: DATE=" & Chr(34) & DateTime.Now & Chr(34) & vbCrLf, File_M_Append)
    System.Threading.Thread.Sleep(500)
    ErrRetry = ErrRetry - 1
    If ErrRetry > 0 Then
        Resume ComeBack
    End If
    AutoResult = 29 :    Exit Function
End Function

''' <summary>
''' A single-attempt form of P3 that uses OpenDevice and hardware_settings_usb_DC6688FSB, with no
''' retries and no driver reload. After a failed transfer it calls ResetXilinx before closing the
''' device. Its codes are 2, 3 and 29, as in P3.
''' </summary>
Public Function Run2_DC6688FSB_P3_temp(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Int16) As Long
    On Error GoTo L0
    Dim Y As Integer
    Dim Z As Integer
    lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .", Color.Black)
    RTB.ScrollToCaret()
    System.Windows.Forms.Application.DoEvents()

    CommandCalBufferLock(item)

    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

    Dim XXXX As Integer
    XXXX = CalTimeout_DC6688FSB(SelectWhichFrequency)

    ' The device is closed only on the success path or after a failed transfer; a failed open
    ' returns without closing it.
    Z = OpenDevice(B_Description, B_Serial, 11)
    If Z = 0 Then
        Y = hardware_settings_usb_DC6688FSB(item, MSG_ISPBoard, XXXX, 0, "write.tmp", "read.tmp") 'AUTO
        If Y <> 0 Then
            ResetXilinx(20, 1300)
            CloseDevice()
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 2
            Exit Function
        End If
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!" & vbCrLf & vbCrLf, Color.Blue)
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Result checks LED on board.", Color.Black)
        RTB.Refresh()
    Else
        ShowErrA(Z, MSG_ISPBoard, True)
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        RTB.Refresh()
        AutoResult = 3
        Exit Function
    End If
    CloseDevice()
    RTB.SelectionStart = lCurPos
    RTB.Refresh()
    System.Windows.Forms.Application.DoEvents()

    Run2_DC6688FSB_P3_temp = lCurPos

    Exit Function

L0:
    AutoResult = 29 :    Exit Function
End Function

''' <summary>
''' Sends command 12 using a 128-byte zero buffer as write.tmp, then reads read.tmp and checks the
''' status byte just past the data. On success it takes byte 31 as ProgUserID. It returns AutoResult
''' 1 for a bad status, 2 or 3 for transfer or open failures, and 26 for a runtime error.
''' </summary>
Private Function Run2_DC6688FSB_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
    On Error GoTo L0
    Dim Y As Integer
    Dim Z As Integer
    Dim AppMd As String = ""
    Dim BL() As Byte
    Dim BufferReset(127) As Byte
    ' This replaces any earlier write.tmp, so callers must rebuild the image afterwards.
    Call SaveFile("write.tmp", ProgramDirectoryPath, BufferReset)

    CommandCalBufferLock(1)

    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

    Dim LongI As Long
    Dim LongX As Long

    LongX = FileLen("write.tmp")

    Z = OpenDevice(B_Description, B_Serial, 2)
    If Z = 0 Then
        Y = hardware_settings_usb_DC6688FSB(12, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
        If Y <> 0 Then
            CloseDevice()
            AppMd = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            Exit Function
        End If
    Else
        ShowErrA(Z, MSG_ISPBoard, True)
        AppMd = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
        RTB.Refresh()
        AutoResult = 3
        Exit Function
    End If

    CloseDevice()

    BL = ReadBinaryToBuffer(FillNotUsedByteProgramOld, LongX, "read.tmp", "")
    LongI = LongX

    If BL(LongI) <> &H0 Then
        AutoResult = 1
        Exit Function
    End If

    ProgUserID = BL(31)

    Run2_DC6688FSB_P4 = lCurPos

    Exit Function

L0:
    AutoResult = 26
End Function


''' <summary>
''' Handles the EDP board. It builds customer info with StoreCustomerInfo1_ISP_bySPI rather than P1,
''' then runs command 1 (opened with 94) and command 5 (opened with 37). It then reads back,
''' verifies the program and data ranges, prints checksums and, if a lock box is checked, locks and
''' checks the lock bits.
''' </summary>
Public Sub Run3_DC6688FSB_Opt1(ByRef RTB As RichTextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox)
    Dim X As Integer
    Dim Y As Integer
    Dim Z As Integer
    Dim AppMd As String = ""
    RTB.Text = AppMd
    Dim LK As Byte
    Dim LX As Byte
    Dim LY As Byte
    Dim BL() As Byte

    Dim LongI As Long
    Dim LongX As Long

    Dim lCurPos As Long = 0

    ' LY is the all-unlocked starting value for the lock byte sent below.
    LY = &HFF
    AppMd = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
    lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Black)
    RTB.Refresh()

    CommandCalBufferLock(1)

    SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

    CustomInfo_.StoreCustomerInfo1_ISP_bySPI()

    SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

    LongX = FileLen("write.tmp")

    Z = OpenDevice_EDP(B_Description, B_Serial, 94)
    If Z = 0 Then
        Y = hardware_settings_usb2_DC6688FSB(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        If Y <> 0 Then
            CloseDevice()
            AppMd = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            Exit Sub
        End If
    Else
        ShowErrA(Z, MSG_ISPBoard, True)
        AppMd = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
        RTB.Refresh()
        AutoResult = 3
        Exit Sub
    End If

    CloseDevice()

    Z = OpenDevice_EDP(B_Description, B_Serial, 37)
    If Z = 0 Then
        Y = hardware_settings_usb2_DC6688FSB(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

        If Y <> 0 Then
            CloseDevice()
            AppMd = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            Exit Sub
        End If
    Else
        ShowErrA(Z, MSG_ISPBoard, True)
        AppMd = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
        RTB.Refresh()
        AutoResult = 3
        Exit Sub
    End If

    CloseDevice()

    System.Threading.Thread.Sleep(10)

    ' The length of write.tmp sets the read-back length, and the status byte sits at that index.
    BL = ReadBinaryToBuffer(FillNotUsedByteProgramOld, LongX, "read.tmp", "")
    LongI = LongX
    If BL(LongI) <> &H0 Then
        AutoResult = 1
    Else

        Call CalculateCheckSumByDevice(2, BL)

        ' Y covers bytes 64 to LastBufferProgramIndex+63 and is reported as program flash. X
        ' covers bytes 0–63 and is reported as data flash.
        Y = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 64, LastBufferProgramIndex + 64 - 1, 1)
        X = DC_Verify(CInt(ProgSize + DataSize), "write.tmp", "read.tmp", 0, 63, 1)
        AppMd = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."

        lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Black)

        If Y = 0 Then
            AppMd = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Blue)
        Else
            AppMd = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
            ' A mismatch sets AutoResult 1 but does not stop the run; both results and the
            ' checksums are still printed, and the lock step can still run.
            AutoResult = 1
        End If
        AppMd = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."

        lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Black)

        If X = 0 Then
            AppMd = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Blue)
        Else
            AppMd = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
            AutoResult = 1
        End If

        ' Right(Hex(…),4) shows at most four digits and does not pad, so &H12A prints as 0x12A.
        AppMd = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: " & "0x" & Right(Hex(CheckSum(2)), 4) & vbCrLf & vbCrLf & _
           "Check Sum for Data Flash Memory: " & "0x" & Right(Hex(CheckSum(4)), 4)

        lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        If PLK_CKB.CheckState = CheckState.Checked Or DLK_CKB.CheckState = CheckState.Checked Then
            'Lock
            AppMd = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Black)
            RTB.Refresh()
            Z = OpenDevice_EDP(B_Description, B_Serial, 94)
            If Z = 0 Then
                CommandCalBufferLock(4)
                ' Program lock keeps the low nibble (&HFF And &HF = &H0F), and data lock keeps the
                ' high nibble (&HF0); both together give &H00.
                BufferLock(2) = LY
                If PLK_CKB.CheckState = CheckState.Checked Then
                    BufferLock(2) = BufferLock(2) And &HF
                End If
                If DLK_CKB.CheckState = CheckState.Checked Then
                    BufferLock(2) = BufferLock(2) And &HF0
                End If
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' Command 4 (lock) and command 3 run on one open device, with command.tmp
                ' rewritten between them. The results are ORed, so a failure in either gives a
                ' nonzero Y.
                Y = hardware_settings_usb2_DC6688FSB(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

                Y = Y Or hardware_settings_usb2_DC6688FSB(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If Y <> 0 Then
                    CloseDevice()
                    AppMd = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(Z, MSG_ISPBoard, True)
                AppMd = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            CloseDevice()

            System.Threading.Thread.Sleep(10)

            ' The lock read-back uses a fixed 1024 bytes, so its status byte is at index 1024
            ' whatever the image size.
            BL = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            LongI = 1024

            If BL(LongI) <> &H0 Then
                AutoResult = 1
            Else
                LK = BL(4) And &HF
                LX = BL(4) \ 16
                ' LK is the low nibble of byte 4 and LX is the high nibble. The result passes when
                ' every checked lock reads back as 0.
                If (PLK_CKB.CheckState <> CheckState.Checked Or LK = 0) And _
                   (DLK_CKB.CheckState <> CheckState.Checked Or LX = 0) Then
                    AppMd = "Done !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Blue)
                Else
                    AppMd = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, AppMd, Color.Red)
                    AutoResult = 1
                End If
                RTB.SelectionStart = lCurPos
                RTB.Refresh()
            End If
        End If
    End If
End Sub

''' <summary>
''' Builds the same image that Run2 builds on its GenTmp path, but uses the current ProgUserID and
''' lets LoadProgQty2 override the quantity fields. It writes write2.tmp and, if the user confirms a
''' name, moves it to the chosen folder; otherwise it deletes it. The handler covers only the steps
''' after the temp file is saved, and it ends silently.
''' </summary>
Public Sub OutFile_DC6688FSB(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
    Dim LineNO As Long = 0

    If ReloadFile2_DC6688FSB() <> 0 Then Exit Sub

    ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)

    If Run2_DC6688FSB_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = False Then Exit Sub
    ' Runs after P1, so its values replace whatever LoadProgQty wrote.
    Call LoadProgQty2()

    SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)


    On Error GoTo L0

    Save_DB.Filter = "Binary File (*.bin)|*.bin"
    Save_DB.Title = "Output File As"
    Save_DB.OverwritePrompt = False
    Save_DB.RestoreDirectory = False
    Save_DB.FileName = "Output1"
    If Save_DB.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso Save_DB.FileName <> "" Then
        'Rename To User Define the FileName
        Dim sPath As String
        sPath = My.Application.Info.DirectoryPath
        ' The file is first renamed to the chosen name inside the application directory. It is
        ' then copied to the chosen folder and the local copy deleted, which assumes write2.tmp
        ' was saved to that same directory.
        Rename(sPath & "\write2.tmp", sPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))

        FileManage.FileCopy_Renamed(sPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName), FileManage.GetFilepath(Save_DB.FileName))
        FileManage.DeleteFile(sPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
    Else
        FileManage.DeleteFile(My.Application.Info.DirectoryPath & "\write2.tmp")
    End If
L0:
End Sub


Public Sub UPdateCustomerInfo_DC6688FSB()
    ' Adding 65536 pads to four hex digits; for example, &H12A becomes &H1012A, which gives
    ' "012A". Only the low 16 bits appear.
    Model_Txt = Right(Hex(CustModel + 65536), 4)
    Version_Txt = Right(Hex(CustVersion + 65536), 4)
    CheckSum_Txt = Right(Hex(CheckSum(1) + 65536), 4)
End Sub

''' <summary>
''' Fills the display area (bytes 48–79) with spaces, then writes the part name at 48. It then
''' writes three four-digit hex groups from bytes 1082–1087 at 64, 69 and 74, with colons (&amp;H3A)
''' at 68 and 73. For example, bytes &amp;H01 and &amp;HA2 give "01A2". A part not listed leaves 48
''' onward as spaces, except for what PutProjectID_to_LCD writes.
''' </summary>
Private Sub LoadLCDisplayToWholwBodyTx()

    Dim X As Integer

    For X = 48 To 79
        BufferWholeBodyTx(X) = &H20
    Next

    Select Case SelectWhichPartNo2
        Case "DC6688F2SB/SBT"
            Call StringToCharArray("DC6688F2SB", 48)
        Case "DC6688F4SB/SBT"
            Call StringToCharArray("DC6688F4SB", 48)
        Case "DC6688F8SB/SBT"
            Call StringToCharArray("DC6688F8SB", 48)
        Case "DC6688F16SB/SBT"
            Call StringToCharArray("DC6688F16SB", 48)
        Case "DC6688F24SB/SBT"
            Call StringToCharArray("DC6688F24SB", 48)
        Case "DC6688F30SB/SBT/SBE"
            Call StringToCharArray("DC6688F30SB", 48)
    End Select

    PutProjectID_to_LCD()

    Dim tmpStr As String
    ' Adding 256 keeps each byte at two hex digits, so &H0A gives "0A", not "A".
    tmpStr = Right(Hex(BufferWholeBodyTx(1082) + 256), 2) + Right(Hex(BufferWholeBodyTx(1083) + 256), 2)
    Call StringToCharArray(tmpStr, 64)
    BufferWholeBodyTx(68) = &H3A

    tmpStr = Right(Hex(BufferWholeBodyTx(1084) + 256), 2) + Right(Hex(BufferWholeBodyTx(1085) + 256), 2)
    Call StringToCharArray(tmpStr, 69)
    BufferWholeBodyTx(73) = &H3A

    tmpStr = Right(Hex(BufferWholeBodyTx(1086) + 256), 2) + Right(Hex(BufferWholeBodyTx(1087) + 256), 2)
    Call StringToCharArray(tmpStr, 74)

End Sub

''' <summary>
''' When checked, the quantity becomes nine digits by adding 100000000, and each pair of digits
''' after the leading 1 goes through Hex2Bin. For example, 1234 gives "100001234", and the pairs
''' "00", "00", "12" and "34" go into bytes 132–135. Quantities of more than eight digits do not fit
''' this layout. A non-numeric entry raises an error that P1's handler turns into AutoResult 27.
''' </summary>
Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox)
    Dim LongI As Long
    Dim CheckSum As Long
    If QTY_CKB.CheckState = CheckState.Checked Then
        BufferWholeBodyTx(97) = 0
        BufferWholeBodyTx(132) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))
        BufferWholeBodyTx(133) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))
        BufferWholeBodyTx(134) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))
        BufferWholeBodyTx(135) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))

        ' The checksum is the sum of bytes 128–253 plus 10, stored high byte first in 254 and 255.
        ' For example, a sum of 8000 gives 8010 = &H1F4A, which splits into "1F" and "4A".
        For LongI = 128 To 253
            CheckSum = CheckSum + BufferWholeBodyTx(LongI)
        Next
        CheckSum = CheckSum + 10

        Dim Str_CheckSum As String
        Str_CheckSum = Right(Hex(CheckSum + 65536), 4)
        BufferWholeBodyTx(254) = Hex2Bin(Left(Str_CheckSum, 2))
        BufferWholeBodyTx(255) = Hex2Bin(Right(Str_CheckSum, 2))

        ' Bytes 128–255 are copied to 256–383 in both branches, so the second copy always matches
        ' the first.
        For LongI = 128 To 255
            BufferWholeBodyTx(LongI + 128) = BufferWholeBodyTx(LongI)
        Next
    Else
        ' When unchecked, the flag, quantity and checksum bytes are all set to 255.
        BufferWholeBodyTx(97) = 255
        BufferWholeBodyTx(132) = 255
        BufferWholeBodyTx(133) = 255
        BufferWholeBodyTx(134) = 255
        BufferWholeBodyTx(135) = 255
        BufferWholeBodyTx(254) = 255
        BufferWholeBodyTx(255) = 255

        For LongI = 128 To 255
            BufferWholeBodyTx(LongI + 128) = BufferWholeBodyTx(LongI)
        Next
    End If
End Sub

Private Sub LoadProgQty2()
    ' &H80 marks the exported file; the quantity and checksum bytes are set to 255 and mirrored as
    ' in LoadProgQty.
    BufferWholeBodyTx(97) = &H80
    BufferWholeBodyTx(132) = 255
    BufferWholeBodyTx(133) = 255
    BufferWholeBodyTx(134) = 255
    BufferWholeBodyTx(135) = 255
    BufferWholeBodyTx(254) = 255
    BufferWholeBodyTx(255) = 255

    Dim LongI As Long

    For LongI = 128 To 255
        BufferWholeBodyTx(LongI + 128) = BufferWholeBodyTx(LongI)
    Next

End Sub

''' <summary>
''' The frequency must be nonzero.
''' </summary>
Private Function CalTimeout_DC6688FSB(ByVal SelectWhichFrequency As Single) As Integer
    Dim XXX As Single
    XXX = 0.34 + 3.715 * (12 / SelectWhichFrequency) + 3.5
    CalTimeout_DC6688FSB = Int(XXX * 10)
End Function

''' <summary>
''' Reloads the selected program, data and custom files. It returns 0 when every selected file loads
''' or none is selected. An empty file name skips that file.
''' </summary>
Public Function ReloadFile2_DC6688FSB() As Integer

    'Reload File
    Select Case SelectWhichPartNo2
        ' The F16 part returns codes 5–9, refreshes customer info after each file, and is the only
        ' part that reloads a custom file.
        Case "DC6688F16SB/SBT"
            If Public1.SelectedFileNameProgram <> "" Then
                If LoadCusInfo.CheckFile4(Public1.SelectedFileNameProgram, "Program", Public1.ProgSize, Public1.FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                    DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                    Return 5
                Else
                    If Select_File_1.LoadFileProgramSubProcedure2(Public1.SelectedFileNameProgram, "Program") <> 0 Then
                        Return 6
                    Else
                        Select_File_1.LoadFileProgramSubProcedure3(Public1.SelectedFileNameProgram)
                    End If
                    UPdateCustomerInfo_DC6688FSB()
                End If
            End If

            If Public1.SelectedFileNameData <> "" Then
                If LoadCusInfo.CheckFile6(Public1.SelectedFileNameData, "Data", Public1.DataSize, Public1.FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                    DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                    Return 7
                Else
                    If Select_File_2.LoadFileDataSubProcedure2(Public1.SelectedFileNameData, "Data") <> 0 Then
                        Return 8
                    Else
                        Select_File_2.LoadFileDataSubProcedure3(Public1.SelectedFileNameData)
                    End If
                    UPdateCustomerInfo_DC6688FSB()
                End If
            End If

            If Public1.SelectedFileNameCustom <> "" Then
                If Public1.LoadFileCustomSubProcedure(Public1.SelectedFileNameCustom, 6) = 1 Then
                    DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                    Return 9
                End If
                UPdateCustomerInfo_DC6688FSB()
            End If
        ' Every other part returns codes 1–4, ignores the custom file and calls
        ' LoadFileCustomSubProcedure3 after the data file loads.
        Case Else
            If Public1.SelectedFileNameProgram <> "" Then
                If LoadCusInfo.CheckFile4(Public1.SelectedFileNameProgram, "Program", Public1.ProgSize, Public1.FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                    DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                    Return 1
                Else
                    If Select_File_1.LoadFileProgramSubProcedure2(Public1.SelectedFileNameProgram, "Program") <> 0 Then
                        Return 2
                    Else
                        Select_File_1.LoadFileProgramSubProcedure3(Public1.SelectedFileNameProgram)
                    End If
                End If
            End If

            If Public1.SelectedFileNameData <> "" Then
                If LoadCusInfo.CheckFile6(Public1.SelectedFileNameData, "Data", Public1.DataSize, Public1.FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                    DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                    Return 3
                Else
                    If Select_File_2.LoadFileDataSubProcedure2(Public1.SelectedFileNameData, "Data") <> 0 Then
                        Return 4
                    Else
                        Select_File_2.LoadFileDataSubProcedure3(Public1.SelectedFileNameData)
                        Public1.LoadFileCustomSubProcedure3()
                    End If
                End If
            End If
    End Select

    Return 0
End Function

End Module
