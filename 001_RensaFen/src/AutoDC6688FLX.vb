' Runs one automated programming job for the DC6688FL parts: it reloads the selected program, data
' and custom files, builds a settings image in BufferWholeBodyTx, and exchanges files with the
' programmer board through write.tmp, command.tmp and read.tmp. RunT_DC6688FLX picks the path by
' the MSG_ISPBoard string. SLP boards go through Run2_DC6688FLX, which reads the chip (P4), builds
' and saves the image (P1), sends it (P2) and programs the IC (P3), repeating the whole sequence
' up to three times. The EDP board goes through Run3_DC6688FLX, which verifies, optionally locks
' and checks customer info in one pass. Steps report through the shared AutoResult (0 success, 1 a
' failed check or read-back, 2 a failed command, 3 a failed device open, 26 to 29 a runtime error
' in P4, P1, P2 or P3) and append progress to a RichTextBox at a cursor passed by reference.
' OutFile_DC6688FLX reuses the image builder to write the image to a user-chosen .bin file instead
' of a device.
Imports System.Threading

Module AutoDC6688FLX
    ''' <summary>
    ''' Returns the ReloadFile2_DC6688FLX code (1 to 5) if a reload fails, otherwise the AutoResult
    ''' left by the board run; a board string that matches neither branch runs nothing and returns
    ''' 0.
    ''' </summary>
    Function RunT_DC6688FLX(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox _
                  , ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox _
                  , ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer
        Dim res2 As Integer

        ' Cleared here because Run3_DC6688FLX never resets it, and several of its checks only set
        ' it to 1 without returning.
        AutoResult = 0
        'ReloadFile 
        res2 = ReloadFile2_DC6688FLX()
        If res2 <> 0 Then
            Return res2
        End If

        'Run by Programer 
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' Exact string match; the EDP path does not rebuild the image and works from the
            ' write.tmp already on disk.
            Run3_DC6688FLX(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" _
                Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            ' Five SLP board revisions share the retrying Run2 path.
            Run2_DC6688FLX(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If
        Return AutoResult
    End Function
    '-- 20160412 Replace by QFP32 proc
    '----------------------------------------
    'P1:prepare vcc, Prepare Write tmp
    'P2:Blank Check, Emty Data Erase Avoid WDT Config Setting
    'P3:Prog. Program by Writer(choice Prog), P4.Compare Program
    'P5:Generate Code Check Sum Numder
    '-- 20160830 useing by LED Bin2Dec 
    '------------------------------------------
    Sub Run2_DC6688FLX(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox _
                      , ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox _
                       , ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short _
                       , ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel)
        'Run Auto-Prograam 
        AutolCurPos = 0
        ' Errors pop up on the Gen path; the device path turns this off so that P3's ShowErrA only
        ' shows a popup on the last of the three attempts.
        Err_ShowEn = True
        If GenTmp = False Then
            Err_ShowEn = False
            ' m counts attempts left, 3 down to 1. Loop While m And (AutoResult <> 0) works
            ' because the Boolean becomes -1 or 0 and And is bitwise, so the result is m or 0; the
            ' loop ends when m hits 0 or a pass ends with AutoResult 0.
            Dim m% = 3
            Do
                ' Each attempt starts clean; any step below that fails sets AutoResult and skips
                ' the rest of that pass.
                AutoResult = 0
                ' The retry index passed is 0, 1 and 2 for the three attempts.
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - m)
                'm = 3, 2, 1 --> m -(3-m)
                Run2_DC6688FLX_P4(AutolCurPos, RTB) 'Read Program Differnce 
                ' P4 has to run first: it fills ProgUserID from the chip, which P1 copies into
                ' byte 31, and it overwrites write.tmp with zeros, which the SaveFile below then
                ' replaces with the real image.
                If AutoResult <> 0 Then
                Else
                    ' P1 writes only selected offsets, so every other byte keeps what this call
                    ' leaves in the buffer.
                    ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
                    ' A False return means P1 already set AutoResult to 1 (voltage check) or 27
                    ' (runtime error), so this pass counts as failed and is retried.
                    If Run2_DC6688FLX_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                        ' If OwTmpF returns False the whole run stops at once, with no retry and
                        ' AutoResult as the earlier steps left it.
                        If OwTmpF() = False Then : Return : End If
                        Run2_DC6688FLX_P2(AutolCurPos, RTB) 'Blank Check, Emty Data Erase Avoid WDT Config Setting
                        ' With ProgIC False the pass ends after P2, so no IC programming command
                        ' is sent.
                        If AutoResult = 0 And ProgIC = True Then
                            Run2_DC6688FLX_P3(AutolCurPos, RTB, item) 'Prog. Program by Writer(choice Prog)
                        End If
                    End If
                End If
                ' Err_ShowEn turns on before the third attempt; the 3 second pause separates
                ' attempts and is skipped once m reaches 0.
                m -= 1 : If m = 1 Then Err_ShowEn = True
                If m <> 0 Then Thread.Sleep(3000)
            Loop While m And (AutoResult <> 0)
        Else 'Gen://
            ' Gen mode only builds and saves write.tmp, with no device access; because P4 is
            ' skipped, the user ID byte is &HFF instead of a value read from the chip.
            ProgUserID = CByte(&HFF)
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688FLX_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True after filling the image from the form controls and shared selections. It
    ''' returns False with AutoResult 1 when the voltage box check returns 1, or 27 when any
    ''' statement raises, for example CInt on a non-numeric quantity in LoadProgQty.
    ''' </summary>
    Private Function Run2_DC6688FLX_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox _
                            , ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox _
                       , ByVal BUZ_CKB As CheckBox) As Boolean
        'Prepare Vcc 
        'Write Programming INFO to Buffer 
        On Error GoTo L0
        If CheckVoltageTextBox(VOLT_TB) = 1 Then : Run2_DC6688FLX_P1 = False : AutoResult = 1 : Exit Function : End If
        'Protect 
        BufferWholeBodyTx(40) = &H33 '40 Sar 0, 42 Far 2, 44 BoR 4 Define by Product 
        ' Byte 40 is &H33 by default and becomes 0 when the protect box is checked.
        If PLK_CKB.CheckState = CheckState.Checked Then : BufferWholeBodyTx(40) = 0 : End If
        BufferWholeBodyTx(8) = &HD
        'Voltage for ISP
        Dim i& : Dim m& = CLng(DEV_CBB.SelectedItem) 'Error Handle
        ' m is the selected device count: bytes 16 to 15+m become 0 and the rest up to byte 25
        ' become &HFF, so 3 gives 0 at 16 to 18 and &HFF at 19 to 25. A non-numeric item makes
        ' CLng raise and ends P1 with 27.
        For i& = 0 To m - 1					    'Product Write Select 1 Type Mini Q'ty
            BufferWholeBodyTx(16 + i) = &H0
        Next
        For i& = m To 9						'Product Write 10 pcs
            BufferWholeBodyTx(16 + i) = &HFF
        Next

        LoadClockSelectionToWholwBodyTx()        'Moving Cursor from here to inside function
        StoreCustomerInfoB_SL_V2_0()             'Load Customer Information  //20151001

        ' Writes the LCD text at bytes 48 to 79 from the CheckSum values, CustModel and
        ' CustVersion current at this point.
        LoadLCDisplayToWholwBodyTx()


        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)
        Dim k&

        k& = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        ' k is split through a five-digit hex string: for k = &H1234, Hex(k + 65536) is "11234",
        ' so byte 88 gets the pair "12" and byte 89 the pair "34". This split holds for k from 0
        ' to 65535.
        BufferWholeBodyTx(88) = CByte(Hex2Bin(Mid$(Hex(Int(k&) + 65536), 2, 2)))
        BufferWholeBodyTx(89) = CByte(Hex2Bin(Right$(Hex(Int(k&) + 65536), 2)))

        'Program Quantity max 255=&HFF
        If frm_login.Account = "develop" Or frm_login.Account = "qauser" Then _
            LoadProgQty(QTY_TB.Text, QTY_CKB) '20170309
        'Load Check ID
        If frm_login.Account = "develop" Or frm_login.Account = "qauser" Then _
            LoadCheckID(MSK_TB.Text, ID_CKB)    '20170309


        'SMT Message 
        BufferWholeBodyTx(31) = ProgUserID
        ' The quantity and check ID bytes above are written only for the develop and qauser
        ' accounts; for other accounts they keep the cleared values. Byte 85 is &HFF when the
        ' buzzer box is checked and &H55 otherwise.
        If BUZ_CKB.Checked Then ' 20161202 PROG_BuzzerEn_Astyle
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        PROG_PinLocation()
        BufferWholeBodyTx(84) = &HD5
        BufferWholeBodyTx(86) = 20				   'PROG_SN_Search.Checked='20161202
        PutSignature()
        PutProjectID()
        Return True 'OK!!

' Any runtime error in P1 lands here, leaving a partly filled buffer and AutoResult 27.
L0: : AutoResult = 27 : Return False : End Function
    ''' <summary>
    ''' Runs DN_mcs_A, issues command 7 on USB port 2 with write.tmp, calls DLL.ResetXilinx, then
    ''' checks read.tmp and verifies it against write.tmp. The position is returned and also written
    ''' back through lCurPos; failures return 0 with AutoResult 2, 3, 1 or 28.
    ''' </summary>
    Private Function Run2_DC6688FLX_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        'Select File To System 
        On Error GoTo L0
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        ' DN_mcs_A reports through AutoResult, so a non-zero value stops the step before the
        ' device is opened.
        If AutoResult <> 0 Then : Return Nothing : End If
        Dim s As String : Dim i As Integer, res As Integer
        s = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black) : RTB.Refresh() : Application.DoEvents()
        'Erase+Blank Check(Program+Data)
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        'Prog. Program by Writer (choice Prog)
        Dim lFileSize As Long = FileLen("write.tmp")
        ' lFileSize was taken from write.tmp before the exchange and sizes both the read-back and
        ' the verify below.
        i = OpenDevice(B_Description, B_Serial, 2)
        If i = 0 Then 'Open USB Port 2 
            res = hardware_settings_usb_DC6688FLX(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            If res <> 0 Then
                CloseDevice()
                s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh()
                AutoResult = 2 : Return Nothing
            End If
        Else
            ShowErrA(i, MSG_ISPBoard, True) : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh()
            AutoResult = 3 : Return Nothing
        End If
        ' The pause and DLL.ResetXilinx(20, 1300) run while the device is still open, before
        ' CloseDevice.
        Thread.Sleep(1300)

        DLL.ResetXilinx(20, 1300)
        CloseDevice()
        Dim temp_bytes() As Byte
        Dim CheckLocation As Long

        temp_bytes = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileSize, "read.tmp", "")
        CheckLocation = lFileSize
        ' The read buffer is indexed one past the data: index lFileSize holds a status byte, and
        ' any non-zero value fails the step with AutoResult 1.
        If temp_bytes(CheckLocation) <> 0 Then
            AutoResult = 1 : Return Nothing
        End If

        'Verifying
        Dim n% = DC_Verify(lFileSize / 16, "write.tmp", "read.tmp", 0, lFileSize - 1, 1)
        ' DC_Verify above covers bytes 0 to lFileSize - 1 of both files and gets lFileSize / 16 as
        ' its first argument, 8 for a 128-byte file; any non-zero result is a failure.
        s = vbCrLf & vbCrLf & "Verifying Image File. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black)
        If n% = 0 Then
            s = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
        Else
            s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red)
        End If
        If n% <> 0 Then AutoResult = 1 : Return Nothing
        ' The log entry is added only after the status byte and the verify have both passed.
        If AutoResult = 0 Then Add_LogFile()
        RTB.Refresh() : Application.DoEvents()

        Return (lCurPos) 'OK!!
L0: : AutoResult = 28 : Return Nothing : End Function
    ' '' '' '-- 20160412 Replace by QFP32 proc
    Function Run2_DC6688FLX_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim i As Integer
        Dim s As String
        Dim e As Integer
        Dim retry As Integer
        ' retry = 2 allows one Resume L0: the first error drops it to 1 and resumes, and the
        ' second drops it to 0 and ends the step with 29.
        retry = 2
        On Error GoTo L1
        s = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black) : RTB.ScrollToCaret() : Application.DoEvents()

' Resume L0 lands here, so the command file, the timeout and DriverReloaded (back to 0) are
' rebuilt on each pass.
L0:     'Erase+Blank Check+Program+Verify
        CommandCalBufferLock(item) : SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Dim c As Integer = CalTimeout_DC6688FLX(SelectWhichFrequency)
        SaveTextB("Machine_status.txt", "Start" & vbCrLf, False)
        ' Set to 1 after a result of 772, so the next attempt passes 1 as the last argument of
        ' hardware_settings_usb_01; any other failure sets it back to 0.
        Dim DriverReloaded As Integer = 0 ' For Disable Driver for Reload driver open fail
        ' e counts attempts down from 3; a failure ends the step only when e is 1, and otherwise
        ' the loop waits 1 second and tries again.
        For e = 3 To 1 Step -1
            'Open USB Port 11
            i = OpenDevice5(B_Description, B_Serial, 11)
            If i = 0 Then
                If DriverReloaded = 0 Then
                    i = hardware_settings_usb_01(item, MSG_ISPBoard, c, 0, "write.tmp", "read.tmp", 0)
                Else  ' For Disable Driver for Reload driver open fail
                    i = hardware_settings_usb_01(item, MSG_ISPBoard, c, 0, "write.tmp", "read.tmp", 1)
                End If
                If (i = 0) Then
                    CloseDevice3()
                    SaveTextB("Machine_status.txt", "Complete" & vbCrLf, False)
                    s = "Done !!" & vbCrLf & vbCrLf : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
                    s = "Result checks LED on board." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black)
                    RTB.Refresh()
                    Exit For
                Else
                    If i = 772 Then
                        DriverReloaded = 1
                    Else
                        DriverReloaded = 0
                    End If
                    ' A failed command closes the device and waits 1.3 s; on the last attempt the
                    ' driver is reloaded before the step returns AutoResult 2.
                    CloseDevice3()
                    Thread.Sleep(1300)
                    SaveTextB("debug.txt", "CMD_01 Fail: " & i & vbCrLf, File_M_Append)
                    If e = 1 Then   'Final Time Error
                        DLL.Reload_Driver(4573, 769)    'Reload Driver
                        s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh()
                        AutoResult = 2 : Return Nothing
                    End If
                End If
            Else
                ' On an open failure the device is closed, the driver reloaded and the failure
                ' logged before the next attempt; the popup on the last attempt depends on
                ' Err_ShowEn.
                CloseDevice3()
                DLL.Reload_Driver(4573, 769)    'Reload Driver
                SaveTextB("debug.txt", "CloseDevice3:" & e & "DATE=" & Chr(34) & Date.Now & Chr(34) & vbCrLf, File_M_Append)
                SaveTextB("debug.txt", "CMD_02 Fail: " & i & vbCrLf, File_M_Append)
                'Open USB Port 11 
                Thread.Sleep(300)
                If e = 1 Then   'Final Time Error
                    ShowErrA(i, MSG_ISPBoard, Err_ShowEn)
                    s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh()
                    AutoResult = 3 : Return Nothing
                End If
            End If
            Thread.Sleep(1000)
        Next
        RTB.SelectionStart = lCurPos : RTB.Refresh() : Application.DoEvents()
        Return (lCurPos) 'OK!!
' Any runtime error after On Error GoTo L1 comes here, including errors raised during the
' attempts, and gets the same close-and-reload as an open failure before the resume decision.
L1:     '=================================================================
        'Power fail, Close Comm. Port, Power Reset Board Enter Command1 From New
        CloseDevice3()
        DLL.Reload_Driver(4573, 769)    'Reload Driver
        SaveTextB("debug.txt", "Unexpected Error: DATE=" & Chr(34) & Date.Now & Chr(34) & vbCrLf, File_M_Append)
        Thread.Sleep(500)
        retry -= 1 : If retry > 0 Then
            Resume L0
        End If
        AutoResult = 29 : Return Nothing
    End Function '-- 20160412 Replace by QFP32 proc '-- 20160830 useing by LED Bin2Dec
    ''' <summary>
    ''' Single-attempt form of P3: one open on port 11 and command item through
    ''' hardware_settings_usb_DC6688FLX, with no driver reload or retry. A failed command calls
    ''' ResetXilinx before closing. AutoResult is 2 for a failed command, 3 for a failed open and 29
    ''' for an error; otherwise the cursor is returned.
    ''' </summary>
    Function Run2_DC6688FLX_P3_CopyA(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        'Erase+Blank Check+Program+Verify
        On Error GoTo L0      '========================================================================
        Dim i As Integer
        Dim s As String = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black) : RTB.ScrollToCaret() : Application.DoEvents()
        CommandCalBufferLock(item) : SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim c As Integer = CalTimeout_DC6688FLX(SelectWhichFrequency)
        'Prog. Program by Writer (choice Prog)
        Dim e As Integer = OpenDevice(B_Description, B_Serial, 11) 'Open USB Port 11
        If e = 0 Then
            i = hardware_settings_usb_DC6688FLX(item, MSG_ISPBoard, c, 0, "write.tmp", "read.tmp")
            If i <> 0 Then
                ResetXilinx(20, 1300) '20160412 Stop Ehco Disorder 
                CloseDevice()
                s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 2 : Return Nothing
            Else
                s = "Done !!" & vbCrLf & vbCrLf : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
                s = "Result checks LED on board." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black) : RTB.Refresh()
            End If
        Else
            ShowErrA(e, MSG_ISPBoard, True) : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh()
            AutoResult = 3 : Return Nothing
        End If
        ' On success the device stays open through the messages and is closed only here.
        CloseDevice() : RTB.SelectionStart = lCurPos : RTB.Refresh() : Application.DoEvents() : Return (lCurPos) 'OK!!
L0: : AutoResult = 29 : Return Nothing : End Function
    ''' <summary>
    ''' Reads the chip before programming: zero bytes go to write.tmp, command 12 runs on USB port
    ''' 2, and byte 31 of read.tmp becomes ProgUserID for P1 to write into the new image. Failures
    ''' return 0 with AutoResult 2, 3, 1 (status byte) or 26 (error).
    ''' </summary>
    Private Function Run2_DC6688FLX_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        'Reading Content
        On Error GoTo L0 : Dim i%, e% : Dim s$ = ""
        Dim temp_bytes() As Byte 'Fill 0 in the Write.tmp
        ' bs(127) has 128 elements, so write.tmp is 128 bytes and the status byte checked below
        ' sits at index 128.
        Dim bs(127) As Byte : SaveFile("write.tmp", ProgramDirectoryPath, bs)
        CommandCalBufferLock(1) : SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Dim CheckLocation As Long, lFileSize As Long
        lFileSize = FileLen("write.tmp")
        e = OpenDevice(B_Description, B_Serial, 2) 'Open USB Port 2 
        If e = 0 Then
            i = hardware_settings_usb_DC6688FLX(12, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            If i <> 0 Then : CloseDevice() : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 2 : Return Nothing : End If
        Else
            ShowErrA(e, MSG_ISPBoard, True) : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 3 : Return Nothing
        End If
        CloseDevice()

        temp_bytes = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileSize, "read.tmp", "")
        CheckLocation = lFileSize
        If temp_bytes(CheckLocation) <> 0 Then : AutoResult = 1 : Return Nothing : End If
        ProgUserID = temp_bytes(31)
        Return (lCurPos) 'OK!!
L0: : AutoResult = 26 : Return Nothing : End Function
    ''' <summary>
    ''' Single pass for the EDP board over the existing write.tmp: command 1 on device 94, command 5
    ''' on device 37, read-back, checksums and verify, an optional lock (commands 4 and 3), then the
    ''' customer info write and check (commands 6 and 3). Failed opens and commands return at once
    ''' with 3 or 2, and a bad status byte returns with 1. Verify, lock and customer info mismatches
    ''' set 1, but the later steps still run.
    ''' </summary>
    Sub Run3_DC6688FLX(ByRef RTB As RichTextBox, ByVal CKB As CheckBox)
        Dim i As Integer, Result As Integer, res1 As Integer
        Dim s As String = ""
        ' Clears the log box, so the insert cursor restarts at 0.
        RTB.Text = s
        Dim ProgConfig1 As Byte = &HFF, temp_bytes() As Byte
        Dim CheckLocation As Long
        Dim lFileSize As Long
        'Show Message poing to next page 
        Dim lCurPos As Long = 0
        'Erase+Blank Check(Program+Data)
        s = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black) : RTB.Refresh()
        CommandCalBufferLock(1) : SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        ' write.tmp is not rebuilt here, so its size comes from the image already on disk.
        lFileSize = FileLen("write.tmp")
        'Config Setting
        'Confige Setting 
        i = OpenDevice_EDP(B_Description, B_Serial, 94)  '94:USB5
        If i = 0 Then
            Result = hardware_settings_usb2_DC6688FLX(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result <> 0 Then : CloseDevice() : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 2 : Return : End If
        Else
            ShowErrA(i, MSG_ISPBoard, True) : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 3 : Return
        End If
        CloseDevice()
        'XDATA CodeGen=OFF XDATA CKSZ? Setting
        i = OpenDevice_EDP(B_Description, B_Serial, 37)  '37:U2
        If i = 0 Then
            Result = hardware_settings_usb2_DC6688FLX(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result <> 0 Then : CloseDevice() : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 2 : Return : End If
        Else
            ShowErrA(i, MSG_ISPBoard, True) : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 3 : Return
        End If
        CloseDevice()

        Thread.Sleep(10)
        temp_bytes = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileSize, "read.tmp", "")
        CheckLocation = lFileSize
        ' The status byte checked is the one read back after command 5; the same buffer feeds
        ' CalculateCheckSumByDevice.
        If temp_bytes(CheckLocation) <> 0 Then : AutoResult = 1 : Return : End If
        CalculateCheckSumByDevice(2, temp_bytes) 'Generate Check Sum Number
        '20170411 Config Setting Verify
        'Verifying Program Flash Memory
        Dim i1% = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
        Dim i2% = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)
        s = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black)
        If i1% = 0 Then
            s = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
        Else
            s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : AutoResult = 1
        End If
        ' The data verify is reported only when the part has a data area by this test:
        ' DC6688FL64X/XE with SelectFlashSize below 63.5, or DC6688FL48X below 48. Otherwise i2 is
        ' ignored, and any other part name skips it.
        Select Case SelectWhichPartNo2
            Case "DC6688FL64X/XE"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    'LV
                    'Verifying Data Flash Memory
                    s = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black)
                    If i2% = 0 Then
                        s = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
                    Else
                        s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : AutoResult = 1
                    End If
                End If
            Case "DC6688FL48X"
                'LV 20170530
                If Single.Parse(SelectFlashSize) < 48.0! Then
                    'Verifying Data Flash Memory
                    s = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black)
                    If i2% = 0 Then
                        s = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
                    Else
                        s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : AutoResult = 1
                    End If
                End If
        End Select
        ' Shows the last four hex digits of CheckSum(2), and of CheckSum(4) under the same size
        ' test; with no +65536 padding here, a value below &H1000 shows fewer digits.
        s = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: " & "0x" & Right$(Hex(CheckSum(2)), 4)
        Select Case SelectWhichPartNo2
            Case "DC6688FL64X/XE"
                If Single.Parse(SelectFlashSize) < 63.5 Then s += vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right$(Hex(CheckSum(4)), 4)
            Case "DC6688FL48X"
                If Single.Parse(SelectFlashSize) < 48.0! Then s += vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right$(Hex(CheckSum(4)), 4)
        End Select
        lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black)
        RTB.SelectionStart = lCurPos : RTB.Refresh()
        'Lock 
        If CKB.CheckState = CheckState.Checked Then
            s = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black) : RTB.Refresh()
            i = OpenDevice_EDP(B_Description, B_Serial, 94)  '94:USB5
            If i = 0 Then
                ' Commands 4 and 3 run in one open session, with command.tmp rebuilt before each;
                ' the results are ORed, so either one being non-zero fails the lock with
                ' AutoResult 2.
                CommandCalBufferLock(4)
                ' This test is always true inside the block, so byte 2 of the lock command is
                ' always 0 here.
                If CKB.CheckState = CheckState.Checked Then BufferLock(2) = &H0
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Result = hardware_settings_usb2_DC6688FLX(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Result = Result Or hardware_settings_usb2_DC6688FLX(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If Result <> 0 Then : CloseDevice() : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 2 : Return : End If
            Else
                ShowErrA(i, MSG_ISPBoard, True) : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 3 : Return
            End If
            CloseDevice()
            'Verify Locking 20170318
            Thread.Sleep(10) '20170417 Config to 10 reduce process time
            ' Reads back &H400 bytes with the status byte at index &H400; byte 4 is the config
            ' byte and must read 0 for the lock to count as done.
            temp_bytes = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
            CheckLocation = &H400
            If temp_bytes(CheckLocation) <> 0 Then
                AutoResult = 1 : Return
            Else
                ProgConfig1 = temp_bytes(4)
                If CKB.CheckState = CheckState.Checked And ProgConfig1 = &H0 Then
                    s = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
                Else
                    s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : AutoResult = 1
                End If
            End If
            RTB.SelectionStart = lCurPos : RTB.Refresh()
        End If
        'Writing Customer Info 
        s = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ." : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Black) : RTB.Refresh()
        i = OpenDevice_EDP(B_Description, B_Serial, 94)  '94:USB5
        If i = 0 Then
            ' StoreCustomerInfo_ISP_bySPI runs after command 6 is built and before command.tmp is
            ' saved.
            CommandCalBufferLock(6)
            StoreCustomerInfo_ISP_bySPI() '20150818 SL_V2.0 Format
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Result = hardware_settings_usb2_DC6688FLX(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            CommandCalBufferLock(3) : SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Result = Result Or hardware_settings_usb2_DC6688FLX(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result <> 0 Then
                CloseDevice()
                s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 2 : Return
            End If
        Else
            ShowErrA(i, MSG_ISPBoard, True) : s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : RTB.Refresh() : AutoResult = 3 : Return
        End If
        ' Here the pause comes before CloseDevice, while the lock step closes the device first.
        Thread.Sleep(10) : CloseDevice()
        temp_bytes = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
        CheckLocation = &H400
        If temp_bytes(CheckLocation) <> 0 Then
            AutoResult = 1 : Return
        Else
            'Customer Info
            If temp_bytes(8 + 0) = Hex2Bin(Right$(Model_Txt, 2)) And
               temp_bytes(8 + 1) = Hex2Bin(Left$(Model_Txt, 2)) And
                temp_bytes(8 + 2) = Hex2Bin(Right$(Version_Txt, 2)) And
                 temp_bytes(8 + 3) = Hex2Bin(Left$(Version_Txt, 2)) And
                  temp_bytes(8 + 4) = Hex2Bin(Right$(CheckSum_Txt, 2)) And
                   temp_bytes(8 + 5) = Hex2Bin(Left$(CheckSum_Txt, 2)) Then res1 = 0 Else res1 = 1
            ' res1 comes from matching bytes 8 to 13 of the read-back against Model_Txt,
            ' Version_Txt and CheckSum_Txt, low pair first: with Model_Txt "1A2B", byte 8 must
            ' match the pair "2B" and byte 9 the pair "1A".
            If res1 = 0 Then ' '20170301 Result2
                s = "Done !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Blue)
            Else
                s = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, s, Color.Red) : AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos : RTB.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Builds the same image as the device path, with LoadProgQty2's fixed quantity fields, saves
    ''' it as write2.tmp and lets the user choose a .bin target. It carries on whatever
    ''' ReloadFile2_DC6688FLX and P1 return, so the file holds whatever the buffer contains.
    ''' </summary>
    Sub OutFile_DC6688FLX(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox _
                          , ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox _
                           , ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim TempCurPos& = 0
        ReloadFile2_DC6688FLX()
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
        Run2_DC6688FLX_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB)
        ' Runs after P1, so its quantity bytes replace any written by LoadProgQty.
        LoadProgQty2()
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        ' From here on any error jumps to L2 and ends the sub without a message.
        On Error GoTo L2
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"
        ' Cancel clears FileName, which selects the delete branch below.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""
        If Save_DB.FileName <> "" Then
            Dim AssemblyPath As String = My.Application.Info.DirectoryPath
            ' Renames write2.tmp to the chosen name inside My.Application.Info.DirectoryPath,
            ' copies it to the chosen folder, then deletes the local copy; SaveFile wrote it under
            ' ProgramDirectoryPath, so Rename finds it only when that is the same directory.
            Rename(AssemblyPath & "\write2.tmp", AssemblyPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            FileManage.FileCopy_Renamed(AssemblyPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName), FileManage.GetFilepath(Save_DB.FileName))
            FileManage.DeleteFile(AssemblyPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            Dim AssemblyPath As String = My.Application.Info.DirectoryPath
            FileManage.DeleteFile(AssemblyPath & "\write2.tmp")
        End If
L2:     ' "Close File" 20160822 If not choose file name cause error
    End Sub
    ''' <summary>
    ''' Sets Model_Txt, Version_Txt and CheckSum_Txt as four upper-case hex digits each; Run3
    ''' compares them with the customer info read from the chip. Adding 65536 before Hex and keeping
    ''' the right four digits zero-pads small values and drops carries past 16 bits: CustModel
    ''' &amp;H12 gives "10012" and so "0012".
    ''' </summary>
    Sub UPdateCustomerInfo_DC6688FLX()
        Model_Txt = Right$(Hex$(CustModel + 65536), 4)
        Version_Txt = Right$(Hex$(CustVersion + 65536), 4)
        ' CheckSum(3) is added only when the part has a data area by the flash size test, and the
        ' 64X/XE cases below 64 also add 130560. For DC6688FL48X below 48, CheckSum(1) &H1234 and
        ' CheckSum(3) &H100 give "1334". A 64X/XE size that is not below 63.5 and not exactly 63.5
        ' or 64 leaves CheckSum_Txt unchanged.
        Select Case SelectWhichPartNo2
            Case "DC6688FL64X/XE"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    CheckSum_Txt = Right$(Hex(CheckSum(1) + CheckSum(3) + 130560 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    CheckSum_Txt = Right$(Hex(CheckSum(1) + 130560 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 64.0! Then
                    CheckSum_Txt = Right$(Hex(CheckSum(1) + 65536), 4)
                End If
            Case "DC6688FL48X"
                If Single.Parse(SelectFlashSize) < 48.0! Then
                    CheckSum_Txt = Right$(Hex(CheckSum(1) + CheckSum(3) + 65536), 4)
                Else
                    CheckSum_Txt = Right$(Hex(CheckSum(1) + 65536), 4)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Fills bytes 48 to 79 with spaces, writes the part name from byte 48, then four hex digits
    ''' each of model, version and checksum at 64, 69 and 74, with ':' at 68 and 73, for example
    ''' "0012:0003:1334". Unknown part names leave the name field as spaces, and the checksum
    ''' formulas match UPdateCustomerInfo_DC6688FLX.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()  '20150616 StringToCharArray
        Dim i%
        Dim ProjectID As String = SelectWhichPartNo2

        For i% = 48 To 79 : BufferWholeBodyTx(i) = &H20 : Next

        Select Case ProjectID
            Case "DC6688FL64X/XE"
                StringToCharArray("DC6688FL64X", 48) 'Left 
            Case "DC6688FL48X"
                StringToCharArray("DC6688FL48X", 48) 'Left 
        End Select

        PutProjectID_to_LCD()

        'Load CustModel4 & CustVersion 4 
        StringToCharArray(Right$(Hex$(CustModel + 65536), 4), 64) '20160105
        BufferWholeBodyTx(68) = &H3A 'tag=":"  
        StringToCharArray(Right$(Hex$(CustVersion + 65536), 4), 69) '20160105
        BufferWholeBodyTx(73) = &H3A 'tag=":"
        Select Case ProjectID
            Case "DC6688FL64X/XE"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    StringToCharArray(Right$(Hex(CheckSum(1) + CheckSum(3) + 130560 + 65536), 4), 74) '20160527
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    StringToCharArray(Right$(Hex(CheckSum(1) + 130560 + 65536), 4), 74) '20160527
                ElseIf Single.Parse(SelectFlashSize) = 64.0! Then
                    StringToCharArray(Right$(Hex(CheckSum(1) + 65536), 4), 74) '20160527
                End If
            Case "DC6688FL48X"
                If Single.Parse(SelectFlashSize) < 48.0! Then
                    StringToCharArray(Right$(Hex(CheckSum(1) + CheckSum(3) + 65536), 4), 74) '20160527
                Else
                    StringToCharArray(Right$(Hex(CheckSum(1) + 65536), 4), 74) '20160527
                End If
        End Select

    End Sub
    ''' <summary>
    ''' With the box checked, byte 99 becomes 0 and bytes 100 to 103 take the hex pairs of StrA in
    ''' order, so "1A2B3C4D" gives the pairs 1A, 2B, 3C, 4D; byte 103 takes the last two characters,
    ''' so StrA needs exactly eight. Unchecked sets bytes 99 to 103 to &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox) 'As Long
        'Input 8 hex chars as 4 bytes buffer from 100~103
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(99) = &H0
            BufferWholeBodyTx(100) = CByte(Hex2Bin(Microsoft.VisualBasic.Left(StrA, 2)))
            BufferWholeBodyTx(101) = CByte(Hex2Bin(Mid(StrA, 3, 2)))
            BufferWholeBodyTx(102) = CByte(Hex2Bin(Mid(StrA, 5, 2)))
            BufferWholeBodyTx(103) = CByte(Hex2Bin(Right(StrA, 2))) '20161202
        Else
            BufferWholeBodyTx(99) = &HFF
            BufferWholeBodyTx(100) = &HFF
            BufferWholeBodyTx(101) = &HFF
            BufferWholeBodyTx(102) = &HFF
            BufferWholeBodyTx(103) = &HFF
        End If
    End Sub
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox) '20160105
        'Src: 255 pcs 128~255
        'Backup: 255 pcs 256~383
        Dim i&, j&
        If QTY_CKB.CheckState = CheckState.Checked Then '20161202
            BufferWholeBodyTx(97) = &H0
            ' Adding 100000000 makes a nine-digit decimal string whose last eight digits are split
            ' into four pairs for bytes 132 to 135: 255 becomes "100000255", giving 00, 00, 02,
            ' 55. The quantity must fit in eight digits; a non-numeric StrA makes CInt raise,
            ' which sends P1 to its error exit.
            BufferWholeBodyTx(132) = CByte(Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 2, 2)))
            BufferWholeBodyTx(133) = CByte(Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 4, 2)))
            BufferWholeBodyTx(134) = CByte(Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 6, 2)))
            BufferWholeBodyTx(135) = CByte(Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 8, 2)))
            ' The check word is the sum of bytes 128 to 253 plus 10, stored high byte at 254 and
            ' low byte at 255; the sum is at most 126 × 255 + 10 = 32140, so Hex(j + 65536) always
            ' has five digits.
            For i = 128 To 253
                j = j + BufferWholeBodyTx(i)
            Next
            j = j + 10
            Dim k$ = Right$(Hex(j + 65536), 4)
            BufferWholeBodyTx(254) = CByte(Hex2Bin(Left$(k$, 2)))
            BufferWholeBodyTx(255) = CByte(Hex2Bin(Right$(k$, 2)))
            ' Both branches mirror bytes 128 to 255 into 256 to 383 as the backup copy.
            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next
        Else
            BufferWholeBodyTx(97) = &HFF
            BufferWholeBodyTx(132) = &HFF
            BufferWholeBodyTx(133) = &HFF
            BufferWholeBodyTx(134) = &HFF
            BufferWholeBodyTx(135) = &HFF
            BufferWholeBodyTx(254) = &HFF
            BufferWholeBodyTx(255) = &HFF
            For i = 128 To 255
                BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Fixed quantity block for saved files: byte 97 becomes &amp;H80, the count and check bytes
    ''' become &amp;HFF, and the block is mirrored to 256 to 383 as in LoadProgQty.
    ''' </summary>
    Private Sub LoadProgQty2()
        'Src: 255 pcs 128~255
        'Backup: 255 pcs 256~383
        Dim i&
        'Qty=1 always 20160907
        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF
        For i = 128 To 255
            BufferWholeBodyTx(i + 128) = BufferWholeBodyTx(i)
        Next
    End Sub
    '-- 20160412 Replace by QFP32 proc
    Private Function CalTimeout_DC6688FLX(ByVal SelectWhichFrequency As Single) As Integer '20160829 Osc: 5~51Mhz
        Dim CT As Single
        ' 20160830 Use equation
        CT = 0.34 + 7.932 * (12 / SelectWhichFrequency) + 3.5
        Return Int(CT * 10)
    End Function
    '----------------------------------------
    Function ReloadFile2_DC6688FLX() As Integer
        'ReloadFile
        '20170523
        If SelectedFileNameProgram <> "" Then
            ' Each selected file is checked, then loaded. Check failures show a message and return
            ' 1, 3 or 5; load failures return 2 or 4 without a message; empty file names are
            ' skipped. RunT_DC6688FLX passes any non-zero code straight back.
            If CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return (1)
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram) Else Return (2)
            'P5
            UPdateCustomerInfo_DC6688FLX()
        End If
        ' UPdateCustomerInfo_DC6688FLX runs after each loaded file, so the text values reflect
        ' every file loaded so far.
        If SelectedFileNameData <> "" Then
            If CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return (3)
            If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData) Else Return (4)
            UPdateCustomerInfo_DC6688FLX()
        End If
        If SelectedFileNameCustom <> "" Then
            ' Only a return of exactly 1 counts as a custom file failure.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 6) = 1 Then DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return (5)
            UPdateCustomerInfo_DC6688FLX()
        End If
        Return (0) 'OK!
    End Function
End Module
