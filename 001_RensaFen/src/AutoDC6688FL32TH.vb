' Programs one device part through one of two families of ISP board, picking the path by the exact
' board name in MSG_ISPBoard. RunT_DC6688FL32TH first reloads the program, data and custom files,
' then hands off to Run3 for the EDP board or to Run2 for the SLP boards. Run2 builds an image in
' the shared BufferWholeBodyTx through P1, saves it as write.tmp, sends it to the board through P2
' and can then program the IC through P3. Run3 instead reads, programs, verifies, locks and writes
' customer info itself. All paths share the global AutoResult code and a caret position that is
' threaded through InsertTextInRTB, and they exchange write.tmp, read.tmp, command.tmp and
' command2.tmp with the hardware layer.
Imports System.Threading


Module AutoDC6688FL32TH
    Public Function RunT_DC6688FL32TH(ByRef Auto_RTB As System.Windows.Forms.RichTextBox, VOLT_TB As System.Windows.Forms.TextBox, _
                                      PLK_CKB As System.Windows.Forms.CheckBox, DEV_CBB As System.Windows.Forms.ComboBox, _
                                      QTY_TB As System.Windows.Forms.TextBox, MSK_TB As System.Windows.Forms.TextBox, _
                                      ID_CKB As System.Windows.Forms.CheckBox, QTY_CKB As System.Windows.Forms.CheckBox, _
                                      BUZ_CKB As System.Windows.Forms.CheckBox, ProgIC As Boolean, item As Int16, _
                                      ByRef TSPB As System.Windows.Forms.ToolStripProgressBar, ByRef TSL As System.Windows.Forms.ToolStripStatusLabel, TMPCO_TB As System.Windows.Forms.TextBox) As Integer


        ' AutoResult is cleared first because the run routines only write it on failure, so a zero
        ' left at the end means success. A nonzero reload code (1 to 5) returns before any board
        ' is opened.
        AutoResult = 0
        Dim ResultErr As Integer = ReloadFile2_DC6688FL32TH()
        If ResultErr <> 0 Then
            Return ResultErr
        End If

        ' The board name must match one of these strings exactly. Any other name runs neither
        ' path, and the function returns the zero set just above.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Call Run3_DC6688FL32TH(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Call Run2_DC6688FL32TH(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return (AutoResult)
    End Function


    Public Sub Run2_DC6688FL32TH(ByRef RTB As System.Windows.Forms.RichTextBox, TB As System.Windows.Forms.TextBox, _
                                 PLK_CKB As System.Windows.Forms.CheckBox, CBB As System.Windows.Forms.ComboBox, _
                                 QTY_TB As System.Windows.Forms.TextBox, MSK_TB As System.Windows.Forms.TextBox, _
                                 ID_CKB As System.Windows.Forms.CheckBox, QTY_CKB As System.Windows.Forms.CheckBox, _
                                 BUZ_CKB As System.Windows.Forms.CheckBox, ProgIC As Boolean, item As Int16, _
                                 ByRef TSPB As System.Windows.Forms.ToolStripProgressBar, ByRef TSL As System.Windows.Forms.ToolStripStatusLabel, _
                                 TMPCO_TB As System.Windows.Forms.TextBox)

        ' AutolCurPos is the shared caret into the RichTextBox that each step advances. Err_ShowEn
        ' is the show flag handed to ShowErrA and is lowered during early retry attempts.
        AutolCurPos = 0
        Err_ShowEn = True
        ' When GenTmp is set, no hardware is touched: only write.tmp is built, with ProgUserID
        ' forced to &HFF because nothing was read back from the board.
        If GenTmp = False Then
            Err_ShowEn = False
            ' RetryCount counts down 3, 2, 1, so Display_Retry is given attempt indexes 0, 1 and
            ' 2. The loop test evaluates as RetryCount And (AutoResult <> 0), which is zero when
            ' retries run out or the attempt succeeded. In that expression True is -1, so the test
            ' keeps RetryCount's bits.
            Dim RetryCount As Integer = 3
            Do
                AutoResult = 0
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, 3 - RetryCount)
                ' P4 reads a block back from the board and, only when that read succeeds, copies
                ' its byte 31 into ProgUserID, which P1 later writes to header byte 31.
                AutolCurPos = Run2_DC6688FL32TH_P4(AutolCurPos, RTB)
                ' A failed read leaves this branch empty, so the attempt goes straight to the
                ' retry bookkeeping below.
                If AutoResult <> 0 Then
                Else
                    ' The header region is reset (called with 0, 1024 and &HFF) before P1 sets
                    ' selected offsets, so bytes P1 leaves alone start from a known fill value on
                    ' every attempt.
                    ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
                    If Run2_DC6688FL32TH_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then
                        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                        ' A false result from OwTmpF leaves Run2 at once, skipping the remaining
                        ' retries, and RunT then returns whatever AutoResult holds.
                        If OwTmpF() = False Then
                            Return
                        End If
                        AutolCurPos = Run2_DC6688FL32TH_P2(AutolCurPos, RTB)
                        ' ProgIC decides whether IC programming follows a successful image
                        ' download. P3 runs only when P2 left AutoResult at zero.
                        If AutoResult = 0 And ProgIC Then
                            Call Run2_DC6688FL32TH_P3(AutolCurPos, RTB, item)
                        End If
                    End If
                End If
                RetryCount = RetryCount - 1
                ' After the second attempt RetryCount is 1, so only the third attempt passes
                ' errors to ShowErrA with the show flag true.
                If RetryCount = 1 Then
                    Err_ShowEn = True
                End If
                ' The 3-second pause separates attempts and is skipped after the last one.
                If RetryCount <> 0 Then
                    Thread.Sleep(3000)
                End If
            Loop While RetryCount And AutoResult <> 0
        Else
            ' This branch only generates the file, so no board read supplies the user ID byte.
            ProgUserID = &HFF
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
            If Run2_DC6688FL32TH_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If

    End Sub


    Private Function Run2_DC6688FL32TH_P1(VOLT_TB As System.Windows.Forms.TextBox, PLK_CKB As System.Windows.Forms.CheckBox, _
                                          DEV_CBB As System.Windows.Forms.ComboBox, QTY_TB As System.Windows.Forms.TextBox, _
                                          MSK_TB As System.Windows.Forms.TextBox, ID_CKB As System.Windows.Forms.CheckBox, _
                                          QTY_CKB As System.Windows.Forms.CheckBox, BUZ_CKB As System.Windows.Forms.CheckBox, TMPCO_TB As System.Windows.Forms.TextBox) As Boolean

        ' Any runtime error below ends at L1 with AutoResult 27. Examples are a Hex2Bin failure on
        ' user text or a nonnumeric quantity passed to CInt in LoadProgQty.
        On Error GoTo L1
        '檢查電壓與UI
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            ' Voltage text that fails CheckVoltageTextBox reports code 1 rather than the generic
            ' 27.
            Run2_DC6688FL32TH_P1 = False
            AutoResult = 1
            Exit Function
        End If

        ' Byte 40 defaults to &H33 and becomes &H00 when the PLK box is checked.
        BufferWholeBodyTx(40) = &H33
        If PLK_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(40) = &H0
        End If

        '設置Security Bit
        BufferWholeBodyTx(8) = &H24
        ' Bytes 16 to 25 are split by the selected item N: the first N become &H00 and the rest
        ' &HFF. For N = 3, bytes 16 to 18 are &H00 and 19 to 25 are &HFF. No selection converts to
        ' 0, which leaves all ten at &HFF.
        Dim i As Long = 0
        Dim SecuritySelect As Long = DEV_CBB.SelectedItem
        Do While i < SecuritySelect
            BufferWholeBodyTx(16 + i) = &H0
            i = i + 1
        Loop
        Do While i < 10
            BufferWholeBodyTx(16 + i) = &HFF
            i = i + 1
        Loop

        LoadClockSelectionToWholwBodyTx()

        StoreCustomerInfoB_SL_V2_0()
        LoadLCDisplayToWholwBodyTx()

        ' The oscillator value is split big-endian into bytes 88 and 89 by adding 65536 and taking
        ' hex digits. For 12000, Hex(77536) is "12EE0", so Mid gives "2E" and Right gives "E0".
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)
        i = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        BufferWholeBodyTx(88) = Hex2Bin(Mid(Hex((Int(i) + 65536)), 2, 2))
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex((Int(i) + 65536)), 2))

        ' Quantity and check-ID fields are filled only for these two accounts. For other accounts
        ' those bytes keep the fill from the caller's reset.
        If frm_login.Account = "develop" Or frm_login.Account = "qcadmin" Then   '修改為有權限者才能使用，其他使用者規格書不使用
            LoadProgQty(QTY_TB.Text, QTY_CKB)
        End If

        If frm_login.Account = "develop" Or frm_login.Account = "qcadmin" Then   '修改為有權限者才能使用，其他使用者規格書不使用
            LoadCheckID(MSK_TB.Text, ID_CKB)
        End If

        ' ProgUserID is either the byte P4 read back or &HFF in the file-only branch.
        BufferWholeBodyTx(31) = ProgUserID
        If BUZ_CKB.Checked = True Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If

        ' Bytes 6 and 7 set here are temporary: both are overwritten after PROG_PinLocation below.
        ' Before that, byte 6 may hold the TMPCO value that is copied to byte 8576.
        BufferWholeBodyTx(6) = &H4
        BufferWholeBodyTx(7) = &H1B
        ' Both trim branches set byte 30 to &H55 and differ only in the trim hex file loaded. A
        ' nonzero result from LoadTrimProgramToWholeBodyTx takes the error exit with code 27.
        If Trim_Method Then
            BufferWholeBodyTx(30) = &H55
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_transfer_R1_0b1.hex") <> 0 Then  '2013/08/30 Modify
                GoTo L1
            End If
        Else
            BufferWholeBodyTx(30) = &H55    '2013/08/26 Modify
            If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath & "\trim_prog_R2_32.hex") <> 0 Then  '2013/08/26 Modify
                GoTo L1
            End If

            ' In VB, comparing a string with Nothing treats Nothing as an empty string, so an
            ' empty box keeps &H4 and byte 8576 receives &H4.
            If TMPCO_TB.Text <> Nothing Then
                BufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
            End If
            BufferWholeBodyTx(8576) = BufferWholeBodyTx(6)
        End If

        ' PROG_PinLocation is called both before and after the fixed header values below are
        ' written, so it sees both states of bytes 6 to 14 and 32 to 35.
        Call PROG_PinLocation()

        BufferWholeBodyTx(6) = &H4   '2013/08/26 Modify
        BufferWholeBodyTx(7) = &H27  '2013/08/26 Modify
        BufferWholeBodyTx(9) = &H0   '2013/08/26 Modify
        BufferWholeBodyTx(10) = &H0  '2013/08/26 Modify
        BufferWholeBodyTx(11) = &H0  '2013/08/26 Modify
        BufferWholeBodyTx(12) = &H0  '2013/08/26 Modify
        BufferWholeBodyTx(13) = &H7E '2013/08/26 Modify
        BufferWholeBodyTx(14) = &H0  '2013/08/26 Modify

        BufferWholeBodyTx(32) = &H0  '2013/08/26 Modify
        BufferWholeBodyTx(33) = &H72 '2013/08/26 Modify
        BufferWholeBodyTx(34) = &H0  '2013/08/26 Modify
        BufferWholeBodyTx(35) = &H2B '2013/08/26 Modify
        Call PROG_PinLocation()

        ' Bytes 84 and 86 are fixed before the signature and project ID are added. After these
        ' calls the buffer is complete, and the caller saves it as write.tmp.
        BufferWholeBodyTx(84) = &HD5
        BufferWholeBodyTx(86) = &H14

        PutSignature()
        PutProjectID()

        Run2_DC6688FL32TH_P1 = True
        Exit Function

L1:
        AutoResult = 27
        Run2_DC6688FL32TH_P1 = False

    End Function

    ''' <summary>
    ''' Sends the prepared image to the board and checks what it reads back. It returns the advanced
    ''' caret. AutoResult becomes 3 when the device cannot be opened, 2 when the transfer fails, 1
    ''' for a bad status byte or verify mismatch, and 28 on a runtime error.
    ''' </summary>
    Private Function Run2_DC6688FL32TH_P2(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        On Error GoTo L0
        Dim IntTmp As Integer
        Dim ByteTmoAry As Byte()
        Dim lDataIndex As Long
        Dim lTemp As Long
        ' DN_mcs_A runs first with the ID and program setting files under SettingFile. Its
        ' AutoResult stops the step before any image transfer.
        Call DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then Return (lCurPos)

        ' Refresh and DoEvents repaint the log before the long blocking transfer that follows.
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)", Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        '寫入 Command
        Call CommandCalBufferLock_w(1)
        ' command.tmp receives the write command and command2.tmp the read command, both built for
        ' item 1 in BufferLock. The hardware call below works from these files.
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Call CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        '將資料燒錄入Device
        lTemp = FileSystem.FileLen("write.tmp")

        '開啟USB
        IntTmp = OpenDevice(B_Description, B_Serial, 2)
        ' The length of write.tmp is taken before the transfer. It is later used both as the index
        ' of the status byte in the read-back buffer and as the end of the verify range.
        If IntTmp = 0 Then
            '將control和Command碼送到FPGA
            IntTmp = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)    'EDP2
            If IntTmp <> 0 Then
                Call CloseDevice()
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Return (lCurPos)
            End If
        Else
            ' Only an open failure is passed to ShowErrA. A transfer failure just closes the
            ' device and logs Failed.
            ShowErrA(IntTmp, MSG_ISPBoard, Err_ShowEn)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Return (lCurPos)
        End If
        ' The device stays open through the 1.3-second wait and ResetXilinx, and is closed only
        ' afterwards.
        Thread.Sleep(1300)
        Call ResetXilinx(20, 1300)

        '關閉USB
        Call CloseDevice()

        ''檢查寫入Flash的byte是否正確
        ByteTmoAry = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lTemp, "read.tmp", "")
        ' The read buffer is checked at index lTemp, one past the last image byte, and any nonzero
        ' value there fails the step. For an 8192-byte write.tmp, element 8192 is checked.
        lDataIndex = lTemp
        If ByteTmoAry(lDataIndex) <> &H0 Then
            AutoResult = 1
            Return (lCurPos)
        End If

        ' DC_Verify compares write.tmp with read.tmp from offset 0 through lTemp - 1, and a
        ' nonzero return sets AutoResult 1 after the log line.
        IntTmp = DC_Verify(lTemp / 16, "write.tmp", "read.tmp", 0, lTemp - 1, 1)
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Verifying Image File. . .", Color.Black)
        If IntTmp = 0 Then
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!", Color.Blue)
        Else
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        End If
        If IntTmp <> 0 Then
            AutoResult = 1
            Return (lCurPos)
        End If

        If AutoResult = 0 Then
            ' Add_LogFile runs only on a successful image download.
            Call Add_LogFile()
        End If

        RTB.Refresh()
        Application.DoEvents()
        Return (lCurPos)
L0:
        ' A runtime error jumps here with code 28 and returns the caret as far as it had advanced.
        AutoResult = 28
        Return (lCurPos)

    End Function

    ''' <summary>
    ''' Programs the IC through the board with up to three attempts, counting J from 3 down to 1.
    ''' Exit Function paths return 0 as the value, but the caret is still updated through the ByRef
    ''' lCurPos. A runtime error sets AutoResult 29.
    ''' </summary>
    Public Function Run2_DC6688FL32TH_P3(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox, item As Int16) As Long
        On Error GoTo L0
        Dim IntTmp As Integer
        Dim ReadStatus As Integer
        Dim ErrorCount As Integer
        Dim IntTimeout As Integer
        Dim J As Integer

        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .", Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        '寫入 Command
        Call CommandCalBufferLock_w(item)
        ' The write and read command files are rebuilt for the chosen item, so they replace the
        ' item-1 files that P2 wrote.
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Call CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' The timeout comes from the selected frequency through CalTimeout_DC6688FL32TH and is
        ' passed to every attempt.
        IntTimeout = CalTimeout_DC6688FL32TH(SelectWhichFrequency)

        ErrorCount = 0
        For J = 3 To 1 Step -1
            '開啟USB 確認找到相同編號
            IntTmp = OpenDevice5(B_Description, B_Serial, 11)
            If IntTmp = 0 Then

                ' ErrorCount carries the result of the previous attempt: after a status of &H304
                ' the next call passes 1 as its last argument instead of 0. Any other failure
                ' status resets it to 0.
                If ErrorCount = 0 Then
                    ReadStatus = hardware_settings_usb_02(item, "", IntTimeout, 0, "write.tmp", "read.tmp", 0)
                Else
                    ReadStatus = hardware_settings_usb_02(item, "", IntTimeout, 0, "write.tmp", "read.tmp", 1)
                End If

                If ReadStatus <> 0 Then
                    '關閉USB
                    If ReadStatus = &H304 Then
                        ErrorCount = 1
                    Else
                        ErrorCount = 0
                    End If

                    CloseDevice3()

                    ' A failed attempt waits 1.3 seconds here and 1 second at the loop end, 2.3
                    ' seconds in all before the next try. Only the third failure writes Failed and
                    ' sets code 2.
                    Thread.Sleep(1300)
                    If J = 1 Then
                        lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                        RTB.Refresh()
                        AutoResult = 2
                        Exit Function
                    End If
                Else
                    CloseDevice3()
                    ' Success closes the device and uses Exit For, skipping the 1-second pause.
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!" & vbCrLf & vbCrLf, Color.Blue)
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Result checks LED on board.", Color.Black)
                    RTB.Refresh()
                    Exit For
                End If
            Else
                '關閉USB
                CloseDevice3()

                Thread.Sleep(1300)
                ' An open failure is retried the same way. ShowErrA and code 3 are reached only
                ' when the third open also fails.
                If J = 1 Then
                    ShowErrA(IntTmp, MSG_ISPBoard, Err_ShowEn)
                    lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                    RTB.Refresh()
                    AutoResult = 3
                    Exit Function
                End If
            End If
            Thread.Sleep(1000)
        Next

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return (lCurPos)

L0:
        AutoResult = 29

    End Function

    ''' <summary>
    ''' Single-attempt form of P3: one OpenDevice call and one transfer with no retry or
    ''' status-dependent argument. ResetXilinx is called on a failed transfer, and the codes are 2,
    ''' 3 and 29 as in P3.
    ''' </summary>
    Public Function Run2_DC6688FL32TH_P3_CopyA(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox, item As Int16) As Long
        On Error GoTo L0
        Dim IntTmp As Integer
        Dim ReadStatus As Integer
        Dim IntTimeout As Integer

        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .", Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        '寫入 Command
        Call CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Call CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        IntTimeout = CalTimeout_DC6688FL32TH(SelectWhichFrequency)
        '開啟USB 確認找到相同編號
        IntTmp = OpenDevice(B_Description, B_Serial, 11)
        If IntTmp = 0 Then
            ReadStatus = hardware_settings_usb_02(item, "", IntTimeout, 0, "write.tmp", "read.tmp", 0)
            If ReadStatus <> 0 Then
                ' On this path the reset runs before CloseDevice, while the device is still open.
                Call ResetXilinx(20, 1300)
                CloseDevice()
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Function
            Else
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Done !!" & vbCrLf & vbCrLf, Color.Blue)
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Result checks LED on board.", Color.Black)
                RTB.Refresh()
            End If
        Else
            ShowErrA(IntTmp, MSG_ISPBoard, Err_ShowEn)
            lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        '關閉USB
        CloseDevice()

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return (lCurPos)

L0:
        AutoResult = 29

    End Function

    ''' <summary>
    ''' ByteTempAry is passed to Read_AT29LV_128byte, and byte 31 is used only when that call leaves
    ''' AutoResult at zero.
    ''' </summary>
    Private Function Run2_DC6688FL32TH_P4(ByRef lCurPos As Long, ByRef RTB As System.Windows.Forms.RichTextBox) As Long
        Dim ByteTempAry(1) As Byte
        Call Read_AT29LV_128byte(lCurPos, RTB, ByteTempAry)
        If AutoResult = 0 Then
            ProgUserID = ByteTempAry(31)
        End If
        Return lCurPos
    End Function

    ''' <summary>
    ''' Drives the EDP board one transfer per device open. It reads product info, programs with
    ''' command 1 and then 5, verifies, optionally locks with command 4, writes customer info with
    ''' command 6, and reads back with command 3. Open failures set code 3 and transfer failures
    ''' code 2, each ending the Sub. A bad status byte also sets 1 and ends it. Verify mismatches
    ''' set 1 but let the report continue.
    ''' </summary>
    Public Sub Run3_DC6688FL32TH(ByRef RTB As System.Windows.Forms.RichTextBox, CKB As System.Windows.Forms.CheckBox)


        Dim Msgstr As String
        Dim TrimData As String
        Dim ReadStatus As Integer

        Dim IntTmp As Integer
        Dim IntTempA As Integer
        Dim IntTempB As Integer
        Dim ByteTemp As Byte
        Dim lDataIndex As Long
        Dim lTemp As Long
        ' This 128-space string is passed to OpenDevice_EDP2 on the EEPROM trim path and then
        ' parsed by Read_FTDI_EEPROM_TRIM.
        Dim strTemp As String = New String(" ", 128)
        Dim strTrim As String = ("")


        Msgstr = ""
        RTB.Text = Msgstr

        Dim lCurPos As Long = 0
        ByteTemp = &HFF

        Msgstr = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Black)
        RTB.Refresh()

        ' With TrimEMT, the trim text comes from the EEPROM rather than from a flash read. Chr(34)
        ' characters are trimmed from both ends before the text is stored in eTrim_Txt.
        If TrimEMT = True Then
            '開啟USB
            ReadStatus = OpenDevice_EDP2(B_Description, B_Serial, &H5E, strTemp)

            Call Read_FTDI_EEPROM_TRIM(ReadStatus, strTemp, strTrim, lCurPos, RTB, AutoResult, True)
            ProjectProfileTarget.eMVC.eTrim_Txt = strTrim.Trim(Chr(34))
            ' On failure the device is closed here, because the normal CloseDevice below is
            ' skipped by the Return.
            If AutoResult <> 0 Then CloseDevice() : Return

            Call CloseDevice()
            Thread.Sleep(10)
        Else
            '開啟USB
            ReadStatus = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If ReadStatus = 0 Then
                '將control和Command碼送到FPGA
                Call CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' Command 3 reads the device into read.tmp, and the status byte and trim bytes are
                ' taken from that file below.
                IntTempA = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If IntTempA <> 0 Then
                    Call CloseDevice()
                    Msgstr = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(ReadStatus, MSG_ISPBoard, True)
                Msgstr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            '關閉USB
            Call CloseDevice()
            Thread.Sleep(10)

            ''讀取Mcu Flash
            '判斷檔案長度
            lTemp = FileSystem.FileLen("read.tmp")


            Dim ByteTmpAry As Byte() = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lTemp, "read.tmp", "")
            lDataIndex = lTemp
            '檢查讀取出來的byte是否為空的mcu
            If ByteTmpAry(lDataIndex) <> &H0 Then
                Msgstr = "Failed !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                AutoResult = 1
                Exit Sub
            End If

            Msgstr = "Done !!" & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Blue)

            '取出原廠TRIM值
            If TrimOE_Enable = False Then
                ' When TrimOE_Enable is false, FacTrim is built from read bytes 15 and 14 and
                ' formatted as four hex digits. FacTrim &H1A2 becomes Hex(&H101A2) = "101A2", and
                ' Right keeps "01A2". When it is true, UPdateCustomerInfo sets Trim_Txt instead.
                FacTrim = GetTrimValue(ByteTmpAry(15), ByteTmpAry(14))
                Trim_Txt = Right(Hex((FacTrim + 65536)), 4)
            End If
        End If

        Msgstr = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Black)
        RTB.Refresh()

        ' Programming takes two opens: command 1 with option &H5E, then command 5 with option
        ' &H25. Only the read.tmp left by the second transfer is checked.
        Call CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        '將資料燒錄入Device
        lTemp = FileSystem.FileLen("write.tmp")

        ReadStatus = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If ReadStatus = 0 Then
            '將control和Command碼送到FPGA
            IntTempA = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If IntTempA <> 0 Then
                Call CloseDevice()
                Msgstr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(ReadStatus, MSG_ISPBoard, True)
            Msgstr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        '關閉USB
        Call CloseDevice()

        ReadStatus = OpenDevice_EDP(B_Description, B_Serial, &H25)
        If ReadStatus = 0 Then
            '將control和Command碼送到FPGA
            IntTempA = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If IntTempA <> 0 Then
                Call CloseDevice()
                Msgstr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(ReadStatus, MSG_ISPBoard, True)
            Msgstr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        '關閉USB
        Call CloseDevice()
        Thread.Sleep(10)

        ''檢查寫入Flash的byte是否正確
        Dim ByteTmpAry1 As Byte() = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lTemp, "read.tmp", "")
        lDataIndex = lTemp
        If ByteTmpAry1(lDataIndex) <> &H0 Then
            AutoResult = 1
            Exit Sub
        End If

        '運算CheckSum
        Call CalculateCheckSumByDevice(2, ByteTmpAry1)

        ' Two verify ranges are computed. The program range runs from 0 to CalBufferSize(ProgSize,
        ' 2) - 1, and the data range from that size to LastBufferProgramIndex +
        ' LastBufferDataIndex - 1. Only the program result always affects AutoResult.
        IntTempA = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
        IntTempB = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

        Msgstr = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Black)
        If IntTempA = 0 Then
            Msgstr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Blue)
        Else
            Msgstr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
            AutoResult = 1
        End If

        ' The data-flash result is reported, and can fail the run, only for this part number with
        ' a flash size below 31. Other sizes ignore IntTempB.
        Select Case SelectWhichPartNo2
            Case "DC6688FL32TH6(ES_B6)"
                If Single.Parse(SelectFlashSize) < 31 Then
                    Msgstr = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Black)
                    If IntTempB = 0 Then
                        Msgstr = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Blue)
                    Else
                        Msgstr = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                        AutoResult = 1
                    End If
                End If
        End Select

        '顯示 Check Sum
        Msgstr = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" & Right(Hex((CheckSum(2) + 65536)), 4)
        Select Case SelectWhichPartNo2
            Case "DC6688FL32TH6(ES_B6)"
                If Single.Parse(SelectFlashSize) < 31 Then
                    Msgstr = Msgstr & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" & Right(Hex((CheckSum(4) + 65536)), 4)
                End If
        End Select
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Black)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        '========================================================================='
        If CKB.CheckState = CheckState.Checked Then
            Msgstr = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Black)
            RTB.Refresh()

            ReadStatus = OpenDevice_EDP(B_Description, B_Serial, &H5E)
            If ReadStatus = 0 Then
                Call CommandCalBufferLock(4)
                If CKB.CheckState = CheckState.Checked Then
                    BufferLock(2) = &H0
                End If
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

                IntTempA = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") 'EDP2
                Call CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                ' The lock result and the command 3 read-back result are OR-ed, so either failure
                ' gives code 2.
                IntTempA = IntTempA Or hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp") 'EDP2

                If IntTempA <> 0 Then
                    Call CloseDevice()
                    Msgstr = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    Exit Sub
                End If
            Else
                ShowErrA(ReadStatus, MSG_ISPBoard, True)
                Msgstr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            '關閉USB
            Call CloseDevice()
            Thread.Sleep(10)

            Dim ByteTmpAry3 As Byte() = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            lDataIndex = 1024
            ' Lock read-back uses a fixed 1024-byte length, so its status byte is element 1024.
            ' Locking counts as done only when read byte 4 is zero.
            If ByteTmpAry3(lDataIndex) <> &H0 Then
                AutoResult = 1
                Exit Sub
            Else
                ByteTemp = ByteTmpAry3(4)
            End If
            If CKB.CheckState = CheckState.Checked And ByteTemp = &H0 Then
                Msgstr = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Blue)
            Else
                Msgstr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos

            RTB.Refresh()
        End If
        '========================================================================='

        '寫入Customer Field
        Msgstr = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Black)
        RTB.Refresh()

        ReadStatus = OpenDevice_EDP(B_Description, B_Serial, &H5E)
        If ReadStatus = 0 Then
            '將control和Command碼送到FPGA
            Call CommandCalBufferLock(6)
            ' StoreCustomerInfo2_ISP_bySPI runs after CommandCalBufferLock(6) and before
            ' command.tmp is saved, so whatever it writes to the buffers goes into this transfer.
            Call StoreCustomerInfo2_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            IntTempA = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            Call CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' The customer-info write and the read-back are OR-ed the same way as in the lock
            ' step.
            IntTempA = IntTempA Or hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If IntTempA <> 0 Then
                Call CloseDevice()
                Msgstr = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                Exit Sub
            End If
        Else
            ShowErrA(ReadStatus, MSG_ISPBoard, True)
            Msgstr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        Thread.Sleep(10)
        '關閉USB
        Call CloseDevice()

        '檢查寫入Flash的byte是否正確
        Dim ByteTmpAry2 As Byte() = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        lDataIndex = 1024
        If ByteTmpAry2(lDataIndex) <> &H0 Then
            AutoResult = 1
            Exit Sub
        End If
        '檢查讀出來的Customer Info
        If ByteTmpAry2(8) = Hex2Bin(Right(Model_Txt, 2)) And ByteTmpAry2(9) = Hex2Bin(Left(Model_Txt, 2)) And
            ByteTmpAry2(10) = Hex2Bin(Right(Version_Txt, 2)) And ByteTmpAry2(11) = Hex2Bin(Left(Version_Txt, 2)) And
            ByteTmpAry2(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And ByteTmpAry2(13) = Hex2Bin(Left(CheckSum_Txt, 2)) And
            ByteTmpAry2(14) = Hex2Bin(Right(Trim_Txt, 2)) And ByteTmpAry2(15) = Hex2Bin(Left(Trim_Txt, 2)) Then
            IntTempA = 0
        Else
            IntTempA = 1
        End If

        If IntTempA = 0 Then
            Msgstr = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Blue)
        Else
            Msgstr = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, Msgstr, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    '這個Procedure 是用來製作寫入底層燒錄器的檔案，做完後會存在Write.tmp內
    Public Sub OutFile_DC6688FL32TH(VOLT_TB As System.Windows.Forms.TextBox, PLK_CKB As System.Windows.Forms.CheckBox,
                                 DEV_CBB As System.Windows.Forms.ComboBox, QTY_TB As System.Windows.Forms.TextBox,
                                 MSK_TB As System.Windows.Forms.TextBox, ID_CKB As System.Windows.Forms.CheckBox,
                                 QTY_CKB As System.Windows.Forms.CheckBox, BUZ_CKB As System.Windows.Forms.CheckBox,
                                  Save_DB As System.Windows.Forms.SaveFileDialog, TMPCO_TB As System.Windows.Forms.TextBox)

        ' Builds the same image as Run2 but with the quantity fields cleared by LoadProgQty2. The
        ' image is saved as write2.tmp and moved to a file the user picks; no board is opened. A
        ' reload or P1 failure exits silently, since both report through their own paths.
        Dim strTemp As String
        Dim lTemp As Long = 0

        '檢查檔案是否符合原檔尺寸
        If ReloadFile2_DC6688FL32TH() <> 0 Then
            Exit Sub
        End If
        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, &HFF)
        If Run2_DC6688FL32TH_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) = False Then
            Exit Sub
        End If

        ' LoadProgQty2 runs after P1, so it overrides any quantity that P1 wrote for privileged
        ' accounts.
        Call LoadProgQty2()

        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

        ' The error handler starts here, so only the dialog and file moves report through
        ' DisplayErrMessage.
        On Error GoTo L0
        '設定開檔 儲存視窗
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"

        ' Cancelling clears FileName, which sends control to the branch that deletes write2.tmp.
        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""

        If Save_DB.FileName <> "" Then '當有輸入檔名時才執行
            ' This local shadows the module-level ProgramDirectoryPath for the block and holds the
            ' application directory. The temp file is renamed there to the chosen bare name,
            ' copied into the chosen folder, and the renamed copy is deleted.
            Dim ProgramDirectoryPath As String = My.Application.Info.DirectoryPath
            '將temp檔rename
            FileSystem.Rename(ProgramDirectoryPath & "\write2.tmp", ProgramDirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
            '複製到原本路徑
            FileCopy_Renamed((ProgramDirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName)), GetFilepath(Save_DB.FileName))
            '刪除temp檔
            DeleteFile(ProgramDirectoryPath & "\" & System.IO.Path.GetFileName(Save_DB.FileName))
        Else            '當取消時, 則刪除暫存的write2.tmp檔
            DeleteFile(My.Application.Info.DirectoryPath & "\" & "write2.tmp")
        End If
        Exit Sub
L0:
        DisplayErrMessage(ShowMsgMode, "Output File Fail! " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub



    '更新 CustomerInfo 裡的 Model, Version, Checksum, Trim
    Public Sub UPdateCustomerInfo_DC6688FL32TH()
        ' Adding 65536 and keeping four hex digits zero-pads the model and version: &H12 becomes
        ' "0012". Values above &HFFFF keep only the last four digits.
        Model_Txt = Right(Hex(CustModel + 65536), 4)
        Version_Txt = Right(Hex(CustVersion + 65536), 4)

        Select Case SelectWhichPartNo2
            Case "DC6688FL32TH6(ES_B6)"
                ' The checksum formula depends on flash size. Below 31 it sums CheckSum(1),
                ' CheckSum(3) and &H1FE00; at 31 it drops CheckSum(3); at 31.5 it uses CheckSum(1)
                ' alone. For CheckSum(1) = &H1234 at size 31, &H1234 + &H1FE00 + 65536 = &H31034
                ' gives "1034". Any other size or part leaves CheckSum_Txt unchanged.
                If Single.Parse(SelectFlashSize) < 31 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 31 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FE00 + 65536), 4)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + 65536), 4)
                End If
        End Select

        ' With TrimOE_Enable, the trim text comes from FacTrim here; otherwise Run3 takes it from
        ' the device read-back.
        If TrimOE_Enable = True Then
            Trim_Txt = Right(Hex(FacTrim + 65536), 4)
        End If
    End Sub

    ''' <summary>
    ''' Fills bytes 48 to 79 as display text. It writes the part name from 48, the model at 64 to
    ''' 67, an ASCII colon at 68, the version at 69 to 72, a colon at 73, the checksum at 74 to 77
    ''' and a trim letter at 79. The checksum uses the same flash-size rule as UPdateCustomerInfo.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim IntTempA As Integer
        Dim StrTempA As String

        ' Every display byte starts as an ASCII space, so positions no field writes, such as 78,
        ' stay blank unless PutProjectID_to_LCD writes there.
        For IntTempA = 48 To 80 - 1
            BufferWholeBodyTx(IntTempA) = &H20
        Next


        Select Case SelectWhichPartNo2
            Case "DC6688FL32TH6(ES_B6)"
                StrTempA = "DC6688FL32TH/C"
                StringToCharArray(StrTempA, 48)
        End Select

        PutProjectID_to_LCD()


        StrTempA = Right(Hex(CustModel + 65536), 4)
        StringToCharArray(StrTempA, 64)
        BufferWholeBodyTx(68) = &H3A
        StrTempA = Right(Hex(CustVersion + 65536), 4)
        StringToCharArray(StrTempA, 69)
        BufferWholeBodyTx(73) = &H3A

        Select Case SelectWhichPartNo2
            Case "DC6688FL32TH6(ES_B6)"
                If Single.Parse(SelectFlashSize) < 31 Then
                    StrTempA = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + 65536), 4)
                    StringToCharArray(StrTempA, 74)
                ElseIf Single.Parse(SelectFlashSize) = 31 Then
                    StrTempA = Right(Hex(CheckSum(1) + &H1FE00 + 65536), 4)
                    StringToCharArray(StrTempA, 74)
                ElseIf Single.Parse(SelectFlashSize) = 31.5 Then
                    StrTempA = Right(Hex(CheckSum(1) + 65536), 4)
                    StringToCharArray(StrTempA, 74)
                End If

        End Select

        ' Byte 79 holds "F" when Trim_Method is set and "O" otherwise, matching the trim file P1
        ' chooses.
        If Trim_Method = True Then
            StrTempA = "F"
            StringToCharArray(StrTempA, 79)
        Else
            StrTempA = "O"
            StringToCharArray(StrTempA, 79)
        End If

    End Sub

    '寫入Check ID到 Bufrerwholebody
    Private Sub LoadCheckID(ByRef StrA As String, ID_CKB As System.Windows.Forms.CheckBox)
        ' When checked, mask byte 99 is &H00 and four hex pairs of the text go to bytes 100 to 103
        ' in order: "1A2B3C4D" gives &H1A, &H2B, &H3C and &H4D. Right takes the last pair, so text
        ' shorter than eight digits makes fields overlap.
        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(99) = &H0  'Check ID Mask
            BufferWholeBodyTx(100) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(103) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(99) = &HFF  'Check ID Mask
            BufferWholeBodyTx(100) = &HFF
            BufferWholeBodyTx(101) = &HFF
            BufferWholeBodyTx(102) = &HFF
            BufferWholeBodyTx(103) = &HFF
        End If
    End Sub

    '寫入Prog QTY到 Bufrerwholebody
    Private Sub LoadProgQty(ByRef StrA As String, QTY_CKB As System.Windows.Forms.CheckBox)
        ' The local CheckSum shadows the module-level CheckSum array within this Sub and starts at
        ' 0.
        Dim IntTemp As Long
        Dim CheckSum As Long
        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(97) = &H0  'Check ID Mask
            ' The quantity is read as decimal, and 100000000 is added so the string always has
            ' nine digits. Each pair of decimal digits then goes to Hex2Bin: "1234" becomes
            ' "100001234", and bytes 132 to 135 receive "00", "00", "12" and "34".
            BufferWholeBodyTx(128 + 4) = Hex2Bin(Mid(CInt(StrA) + 100000000, 2, 2))
            BufferWholeBodyTx(128 + 5) = Hex2Bin(Mid(CInt(StrA) + 100000000, 4, 2))
            BufferWholeBodyTx(128 + 6) = Hex2Bin(Mid(CInt(StrA) + 100000000, 6, 2))
            BufferWholeBodyTx(128 + 7) = Hex2Bin(Mid(CInt(StrA) + 100000000, 8, 2))
            ' Bytes 128 to 253 are summed, &HA is added, and the low 16 bits go big-endian into
            ' bytes 254 and 255. The sum is at most 126 * 255 + 10, so it never needs more than
            ' four hex digits.
            For IntTemp = 128 To 128 + 125
                CheckSum = CheckSum + BufferWholeBodyTx(IntTemp)
            Next
            CheckSum = CheckSum + &HA
            Dim CheckSumValue = Right(Hex(CheckSum + 65536), 4)
            BufferWholeBodyTx(128 + 126) = Hex2Bin(Left(CheckSumValue, 2))
            BufferWholeBodyTx(128 + 127) = Hex2Bin(Right(CheckSumValue, 2))
            ' Bytes 128 to 255 are mirrored into 256 to 383 in both branches, so the second copy
            ' always matches the first, including the checksum.
            For IntTemp = 128 To 255
                BufferWholeBodyTx(IntTemp + 128) = BufferWholeBodyTx(IntTemp)
            Next
        Else
            BufferWholeBodyTx(97) = &HFF
            BufferWholeBodyTx(128 + 4) = &HFF
            BufferWholeBodyTx(128 + 5) = &HFF
            BufferWholeBodyTx(128 + 6) = &HFF
            BufferWholeBodyTx(128 + 7) = &HFF
            BufferWholeBodyTx(128 + 126) = &HFF
            BufferWholeBodyTx(128 + 127) = &HFF
            For IntTemp = 128 To 255
                BufferWholeBodyTx(IntTemp + 128) = BufferWholeBodyTx(IntTemp)
            Next
        End If
    End Sub

    '寫入Prog QTY到 Bufrerwholebody
    Private Sub LoadProgQty2()
        Dim IntTemp As Long
        ' Byte 97 becomes &H80 and the quantity and checksum bytes become &HFF. The block is then
        ' mirrored into 256 to 383 the same way LoadProgQty does.
        BufferWholeBodyTx(97) = &H80
        BufferWholeBodyTx(132) = &HFF
        BufferWholeBodyTx(133) = &HFF
        BufferWholeBodyTx(134) = &HFF
        BufferWholeBodyTx(135) = &HFF
        BufferWholeBodyTx(254) = &HFF
        BufferWholeBodyTx(255) = &HFF
        For IntTemp = 128 To 255
            BufferWholeBodyTx(IntTemp + 128) = BufferWholeBodyTx(IntTemp)
        Next

    End Sub

    Private Function CalTimeout_DC6688FL32TH(SelectWhichFrequency As Single) As Integer
        Dim T1 As Single

        '120317 modify bi table address內部有wait約12*2ms
        '120404 modify puw需增加0.5ms DC6688FL32TH6(ES_B6) 將puw改為3.5ms
        T1 = 0.34 + 2! * (12! / SelectWhichFrequency) + 3.5
        ' The result is in tenths of the computed time and is truncated toward zero by Int. At a
        ' frequency of 12, T1 = 0.34 + 2 + 3.5 = 5.84, which returns 58.
        Return (Int(T1 * 10))

    End Function


    Function ReloadFile2_DC6688FL32TH() As Integer
        Dim Msgstr As String
        Dim SelectWhichFamily As String
        Dim SelectWhichDevice As String
        Dim SelectWhichPartNo2 As String
        ' These locals shadow the Public1 selections for the CustomFileSize call below.
        SelectWhichFamily = Public1.SelectWhichFamily
        SelectWhichDevice = Public1.SelectWhichDevice
        SelectWhichPartNo2 = Public1.SelectWhichPartNo2

        ' Each file is processed only if a name is selected, in order: program, data, custom.
        ' Failures return 1 or 3 when the check fails, 2 or 4 when the load fails, and 5 for the
        ' custom file. Each successful load refreshes the customer info text, so checksums reflect
        ' the latest buffers.
        If SelectedFileNameProgram <> "" Then
            If CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 1
            End If
            ' LoadFileProgramSubProcedure3 runs only after SubProcedure2 returns 0. Any other
            ' return value gives code 2 with no message from this function.
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then
                '更新實際檔案在Buffer Data
                Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
            Else
                Return 2
            End If
            Call UPdateCustomerInfo_DC6688FL32TH()
        End If

        If SelectedFileNameData <> "" Then
            If CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) <> 0 Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 3
            End If
            If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then
                Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
            Else
                Return 4
            End If
            Call UPdateCustomerInfo_DC6688FL32TH()
        End If

        If SelectedFileNameCustom <> "" Then
            ' Only a return of exactly 1 counts as a custom-file failure here. Any other value is
            ' treated as success.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, CustomFileSize(SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            End If

            Call UPdateCustomerInfo_DC6688FL32TH()
        End If
        Return 0
    End Function


End Module
