' Programs a DC6688F2T part through a USB programmer board. RunT_DC6688F2T reloads the program and
' custom files, then picks the EDP routine (Run3) or the SLP routine (Run2) by the exact board
' name in MSG_ISPBoard. The SLP path builds a setting image in the shared BufferWholeBodyTx, saves
' it as write.tmp, sends it to the board, verifies the board's read.tmp reply, and can then
' program the IC. The EDP path writes, reads back, can lock, and checks customer info. The steps
' share module-level globals, chiefly AutoResult (0 success, 1 voltage/status/verify failure, 2
' transfer failure, 3 device-open failure), the RichTextBox caret position, and temp files.
' OutFile_DC6688F2T reuses the image builder to save a .bin file instead of programming.
Imports System.ComponentModel.ByteConverter
Imports System.Threading
Imports Microsoft.Win32.SafeHandles
Imports System.IO

Module AutoDC6688F2T
    ''' <summary>
    ''' A reload error (1 program check, 2 program load, 3 custom load) is returned before any
    ''' hardware is touched. Otherwise the result is AutoResult as the chosen routine left it. A
    ''' board name matching neither list runs nothing and returns 0, because AutoResult was reset
    ''' first.
    ''' </summary>
    Function RunT_DC6688F2T(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer

        ' This reset is needed because later steps only ever set AutoResult on failure, and
        ' several of them skip work when it is nonzero.
        AutoResult = 0

        Dim ReLoadRes As Integer
        ReLoadRes = ReloadFile2_DC6688F2T()
        If ReLoadRes <> 0 Then
            Return ReLoadRes
        End If

        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6688F2T(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688F2T(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        Return AutoResult
    End Function

    ''' <summary>
    ''' With GenTmp False the order is: read device info (P4), rebuild and save write.tmp, OwTmpF,
    ''' download and verify (P2), then program the IC (P3), but only if ProgIC is True and nothing
    ''' failed. With GenTmp True no device is opened and only write.tmp is produced.
    ''' </summary>
    Sub Run2_DC6688F2T(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short)
        AutolCurPos = 0
        Err_ShowEn = True
        If GenTmp = False Then
            ' P4 sets ProgUserID, which P1 stores at byte 0x1F, so P4 must run before P1. A failed
            ' read stops the sequence here.
            AutolCurPos = Run2_DC6688F2T_P4(AutolCurPos, RTB)
            If AutoResult <> 0 Then
                Exit Sub
            End If
            ' The buffer is reset through ClrSLInfoB before P1 writes its fields. Any field P1
            ' leaves alone, such as the quantity and ID areas for accounts not listed in P1, keeps
            ' what ClrSLInfoB put there.
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2T_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                ' P2 sizes write.tmp with FileLen and hands it to the board, so it must be saved
                ' first.
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                If OwTmpF() = True Then
                    AutolCurPos = Run2_DC6688F2T_P2(AutolCurPos, RTB)
                    If AutoResult = 0 And ProgIC = True Then
                        ' item selects the command files built for IC programming and is passed as
                        ' the mode of the board call.
                        AutolCurPos = Run2_DC6688F2T_P3(AutolCurPos, RTB, item)
                    End If
                End If
            End If
        Else
            ' The device is not read on this path, so the user ID byte at 0x1F gets 255.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2T_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = True Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False and sets AutoResult to 1 when CheckVoltageTextBox reports 1. Otherwise it
    ''' fills fixed offsets of BufferWholeBodyTx and returns True. It reads the globals
    ''' ProgramVoltage, the SelectWhich* selections, ProgUserID and frm_login.Account, so these must
    ''' be set beforehand.
    ''' </summary>
    Private Function Run2_DC6688F2T_P1(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox) As Boolean
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6688F2T_P1 = False
            AutoResult = 1

        Else
            BufferWholeBodyTx(&H28) = &H33

            If PLK_CKB.CheckState = CheckState.Checked Then
                ' 0x33 And 0x03 gives 0x03 when the lock box is checked; unchecked, the byte stays
                ' 0x33.
                BufferWholeBodyTx(&H28) = BufferWholeBodyTx(&H28) And &H3
            End If

            BufferWholeBodyTx(&H8) = &H12
            Dim i As Long
            Dim Dev_No As Long = DEV_CBB.SelectedItem

            ' The combo value read above is replaced here. The loops below therefore always give
            ' byte 0x10 the value 0 and bytes 0x11 through 0x19 the value 0xFF.
            Dev_No = 1

            i = 0
            Do While i < Dev_No
                BufferWholeBodyTx(&H10 + i) = &H0
                i = i + 1
            Loop

            Do While i < 10
                BufferWholeBodyTx(&H10 + i) = &HFF
                i = i + 1
            Loop

            LoadClockSelectionToWholwBodyTx()
            StoreCustomerInfoB_SL_V2_0()

            LoadLCDisplayToWholwBodyTx()

            BufferWholeBodyTx(&H50) = LoadProgramVoltage(ProgramVoltage)
            ' i is reused to hold the oscillator value, written big-endian to 0x58 (high) and 0x59
            ' (low). Adding 65536 forces a five-digit hex string for values 0 to 65535. For
            ' example, 12000 becomes 12EE0; Mid gives 2E and Right gives E0.
            i = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
            BufferWholeBodyTx(&H58) = Hex2Bin(Mid$(Hex(Int(i) + 65536), 2, 2))
            BufferWholeBodyTx(&H59) = Hex2Bin(Right$(Hex(Int(i) + 65536), 2))

            ' Quantity is written only for develop, operator1 and operator2. The check ID below is
            ' written only for develop and operator1. Other accounts keep the ClrSLInfoB contents
            ' in those areas.
            If frm_login.Account = "develop" Or frm_login.Account = "operator1" Or frm_login.Account = "operator2" Then
                LoadProgQty(QTY_TB.Text, QTY_CKB)
            End If
            If frm_login.Account = "develop" Or frm_login.Account = "operator1" Then
                LoadCheckID(MSK_TB.Text, ID_CKB)
            End If
            ' This is 255 on the GenTmp path and the byte P4 read from the device otherwise.
            BufferWholeBodyTx(&H1F) = ProgUserID
            If BUZ_CKB.Checked = True Then
                ' Buzzer flag: 0xFF when checked, 0x55 when not.
                BufferWholeBodyTx(&H55) = &HFF
            Else
                BufferWholeBodyTx(&H55) = &H55
            End If
            Call PROG_PinLocation()

            PutSignature()
            PutProjectID()

            Run2_DC6688F2T_P1 = True
        End If
    End Function

    ''' <summary>
    ''' Downloads write.tmp to the board and checks the reply. It returns the new caret position.
    ''' Any early exit returns 0 while AutoResult carries the error, and the caller checks
    ''' AutoResult before going on.
    ''' </summary>
    Private Function Run2_DC6688F2T_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim FillValue As Integer
        Dim StrTemp As String = ""
        Dim lCurColor As Color

        RTB.Text = StrTemp

        ' DN_mcs_A runs the first stage with the files under SettingFile\0x00000860 and receives
        ' B_Description and B_Serial, the same values OpenDevice uses below. A nonzero AutoResult
        ' from it ends this step.
        Call DN_mcs_A("v00000860", "SettingFile\0x00000860\SL_0x00000860-ID.tmp", "SettingFile\0x00000860\SL_0x00000860-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult <> 0 Then
            Exit Function
        End If

        StrTemp = vbcrlf & vbcrlf & "b) Image File" & vbcrlf & "Erasing," & vbcrlf & "Programming," & vbcrlf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' Item 1 is used for both command files here, whatever item Run2 was given. P3 rebuilds
        ' them with the real item.
        Call CommandCalBufferLock_w(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Call CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Dim lLen As Long
        ' FileLen uses a relative name, so write.tmp is found through the current directory. That
        ' must be the ProgramDirectoryPath folder where SaveFile wrote it.
        lLen = FileLen("write.tmp")
        Dim DevStaA As Integer
        Dim DevReturnCode As Integer

        DevStaA = OpenDevice(B_Description, B_Serial, 2)

        If DevStaA = 0 Then
            FillValue = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
        Else
            Call ShowErrA(DevStaA, MSG_ISPBoard, True)
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        ' A transfer failure closes the device before leaving. The open-failure branch above has
        ' nothing to close.
        If FillValue <> 0 Then
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            CloseDevice()
            Exit Function
        End If
        ' The wait and ResetXilinx run only after a successful transfer, before the device is
        ' closed.
        Thread.Sleep(1300)
        Call ResetXilinx(20, 1300)
        CloseDevice()

        Dim ReadBuffer() As Byte
        ' lLen bytes are read, and the byte at index lLen, just past the data, is checked. Any
        ' nonzero value there fails with AutoResult 1.
        ReadBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lLen, "read.tmp", "")

        If ReadBuffer(lLen) <> 0 Then
            AutoResult = 1
            Exit Function
        End If

        Dim VerifyCheck, lSize As Long

        lSize = lLen
        ' Run3 passes lLen itself, but this passes lSize / 16. VB's / is floating point, so a
        ' length of 1000 gives 62.5. Bytes 0 to lLen - 1 are compared.
        VerifyCheck = DC_Verify(lSize / 16, "write.tmp", "read.tmp", 0, lLen - 1, 1)

        StrTemp = vbcrlf & vbcrlf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)

        If VerifyCheck = 0 Then
            StrTemp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Blue)
        Else
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
        End If

        If VerifyCheck <> 0 Then
            AutoResult = 1
            Exit Function
        End If

        If AutoResult = 0 Then
            ' A log entry is added only when download and verify both succeeded.
            Call Add_LogFile()
        End If

        RTB.Refresh()
        Application.DoEvents()

        Run2_DC6688F2T_P2 = lCurPos
    End Function

    ''' <summary>
    ''' Programs the target IC with the item-specific command files and a timeout derived from the
    ''' selected frequency. Success rests only on the board's return code; no read.tmp comparison
    ''' follows, and the operator is told to check the board LED. Early exits return 0, as in P2.
    ''' </summary>
    Private Function Run2_DC6688F2T_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim FillValue As Integer
        Dim StrTemp As String = ""
        Dim lCurColor As Color

        StrTemp = vbcrlf & vbcrlf & "2) Programming IC" & vbcrlf & "Erasing," & vbcrlf & "Programming," & vbcrlf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        Call CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Call CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Dim iRetval As Integer
        ' The timeout is passed to hardware_settings_usb_02 below; see CalTimeout_DC6688F2T for
        ' the formula.
        iRetval = CalTimeout_DC6688F2T(SelectWhichFrequency)

        Dim DevStaA As Integer
        Dim DevReturnCode As Integer

        DevStaA = OpenDevice(B_Description, B_Serial, 11)

        If DevStaA = 0 Then
            FillValue = hardware_settings_usb_02(item, "", iRetval, 0, "write.tmp", "read.tmp", 0)
        Else
            Call ShowErrA(DevStaA, MSG_ISPBoard, True)
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        If FillValue <> 0 Then
            ' On failure the board is reset before closing, whereas P2 resets after success.
            Call ResetXilinx(20, 1300)
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            CloseDevice()
            Exit Function
        Else
            StrTemp = "Done !!" & vbcrlf & vbcrlf
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Blue)
            StrTemp = "Result checks LED on board."
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)
            RTB.Refresh()
        End If

        CloseDevice()
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()

        Run2_DC6688F2T_P3 = lCurPos
    End Function

    ''' <summary>
    ''' Calls Read_AT29LV_128byte with ReadBuffer and, only if AutoResult is still 0, takes index 31
    ''' as ProgUserID. The array is declared with indices 0 and 1, so index 31 exists only if the
    ''' read call replaces it with a longer one.
    ''' </summary>
    Private Function Run2_DC6688F2T_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim ReadBuffer(1) As Byte

        Call Read_AT29LV_128byte(lCurPos, RTB, ReadBuffer)

        If AutoResult = 0 Then
            ProgUserID = ReadBuffer(31)
        End If

        Run2_DC6688F2T_P4 = lCurPos
    End Function

    ''' <summary>
    ''' Runs the EDP board sequence, opening and closing the device around each stage: write (mode
    ''' 1), read back (mode 5), verify and show the checksum, optional lock (modes 4 then 3), then
    ''' customer-info write (6) and readback (3). A verify failure sets AutoResult to 1 but later
    ''' stages still run. Open and transfer failures exit at once with 3 or 2. It uses the existing
    ''' write.tmp; nothing on this path rebuilds it.
    ''' </summary>
    Sub Run3_DC6688F2T(ByRef RTB As RichTextBox, ByVal PLK_CKB As CheckBox)
        Dim VerifyCheck, lSize, lLen, lCurPos As Long
        Dim StrTemp As String = ""
        Dim lCurColor As Color
        Dim FillValue As Integer
        Dim LockReg, UserID As Byte

        RTB.Text = StrTemp

        lCurPos = 0
        ' UserID stays 0xFF and is used only as the lock byte below.
        UserID = &HFF

        StrTemp = "Erasing," & vbcrlf & "Programming," & vbcrlf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)
        RTB.Refresh()

        ' command.tmp holds the mode 1 command. Each later stage rewrites it before its own board
        ' call.
        Call CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        lLen = FileLen("write.tmp")

        Dim DevStaA As Integer
        Dim DevReturnCode As Integer

        DevStaA = OpenDevice_EDP(B_Description, B_Serial, 94)

        If DevStaA = 0 Then
            FillValue = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        Else
            Call ShowErrA(DevStaA, MSG_ISPBoard, True)
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        If FillValue <> 0 Then
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            CloseDevice()
            Exit Sub
        End If

        CloseDevice()

        ' The device is reopened for mode 5, after which read.tmp is loaded and compared with
        ' write.tmp.
        DevStaA = OpenDevice_EDP(B_Description, B_Serial, 94)

        If DevStaA = 0 Then
            FillValue = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        Else
            Call ShowErrA(DevStaA, MSG_ISPBoard, True)
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        If FillValue <> 0 Then
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            CloseDevice()
            Exit Sub
        End If

        CloseDevice()

        Dim ReadBuffer() As Byte
        Thread.Sleep(10)
        ReadBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lLen, "read.tmp", "")

        lSize = lLen
        ' The byte at index lLen, just past the data, is checked; nonzero ends the routine with
        ' AutoResult 1.
        If ReadBuffer(lLen) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        ' The message below shows CheckSum(2), the entry matching the index passed here. Right$(…,
        ' 4) keeps its last four hex digits.
        CalculateCheckSumByDevice(2, ReadBuffer)
        VerifyCheck = DC_Verify(lLen, "write.tmp", "read.tmp", 0, lLen - 1, 1)

        StrTemp = vbcrlf & vbcrlf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)

        If VerifyCheck = 0 Then
            StrTemp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Blue)
        Else
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            AutoResult = 1
        End If

        StrTemp = vbcrlf & vbcrlf & "Check Sum for Program Flash Memory: 0x" & Right$(Hex(CheckSum(2)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        ' Locking runs only when the lock box is checked. The customer-info check after it always
        ' runs.
        If PLK_CKB.CheckState = CheckState.Checked Then
            StrTemp = vbcrlf & vbcrlf & "Locking," & vbcrlf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)
            RTB.Refresh()

            DevStaA = OpenDevice_EDP(B_Description, B_Serial, 94)
            If DevStaA = 0 Then
                Call CommandCalBufferLock(4)
                ' With the box checked, which is always true inside this block, 0xFF And 0x0F puts
                ' 0x0F at index 2.
                BufferLock(2) = UserID
                If PLK_CKB.CheckState = CheckState.Checked Then
                    BufferLock(2) = BufferLock(2) And &HF
                End If

                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

                ' The mode 4 result is overwritten by the mode 3 call, so only the second call
                ' decides the failure branch.
                FillValue = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                Call CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

                FillValue = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If FillValue <> 0 Then
                    StrTemp = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    CloseDevice()
                    Exit Sub
                End If
            Else
                Call ShowErrA(DevStaA, MSG_ISPBoard, True)
                StrTemp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            CloseDevice()

            Thread.Sleep(10)
            ' 1024 bytes are read, and index 1024 is checked the same way as in the verify step.
            ReadBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")

            If ReadBuffer(1024) <> 0 Then
                AutoResult = 1
                Exit Sub
            End If

            ' The lock counts as done only when the low nibble of byte 4 is 0. For example, 0xF0
            ' passes and 0x01 fails.
            LockReg = ReadBuffer(&H4) And &HF

            If PLK_CKB.CheckState = CheckState.Checked And LockReg = 0 Then
                StrTemp = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Blue)
            Else
                StrTemp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
                AutoResult = 1
            End If

            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

        StrTemp = vbcrlf & vbcrlf & "Verifying Customer Info" & vbcrlf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Black)
        RTB.Refresh()

        Dim iRetval As Integer
        DevStaA = OpenDevice_EDP(B_Description, B_Serial, 94)
        If DevStaA = 0 Then
            Call CommandCalBufferLock(6)
            StoreCustomerInfo_ISP_bySPI()
            ' ReDim Preserve keeps the earlier command bytes and grows BufferLock to indices 0 to
            ' 10, so the two trim bytes fit at 9 and 10.
            ReDim Preserve BufferLock(10)
            BufferLock(9) = Launch_Wizard.NowTriming(0)
            BufferLock(10) = Launch_Wizard.NowTriming(1)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            ' iRetval from mode 6 is overwritten by the mode 3 readback, so only the readback
            ' result is checked.
            iRetval = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            Call CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            iRetval = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If iRetval <> 0 Then
                StrTemp = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            Call ShowErrA(DevStaA, MSG_ISPBoard, True)
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        Thread.Sleep(10)
        CloseDevice()

        ReadBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")

        If ReadBuffer(1024) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If

        ' Each four-digit text is compared low pair first. Model_Txt 1A2B must read back as 0x2B
        ' at 0x08 and 0x1A at 0x09. Version uses 0x0A/0x0B and checksum 0x0C/0x0D. The texts come
        ' from UPdateCustomerInfo_DC6688F2T.
        If ReadBuffer(&H8) = Hex2Bin(Right(Model_Txt, 2)) And ReadBuffer(&H9) = Hex2Bin(Left(Model_Txt, 2)) And ReadBuffer(&HA) = Hex2Bin(Right(Version_Txt, 2)) And ReadBuffer(&HB) = Hex2Bin(Left(Version_Txt, 2)) And ReadBuffer(&HC) = Hex2Bin(Right(CheckSum_Txt, 2)) And ReadBuffer(&HD) = Hex2Bin(Left(CheckSum_Txt, 2)) Then
            VerifyCheck = 0
        Else
            VerifyCheck = 1
        End If

        If VerifyCheck = 0 Then
            StrTemp = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Blue)
        Else
            StrTemp = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, StrTemp, Color.Red)
            AutoResult = 1
        End If

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    ''' <summary>
    ''' Builds the same image as the SLP path but saves it as a .bin file chosen by the user. A
    ''' reload or P1 failure leaves without a message, though P1 still sets AutoResult to 1 on a
    ''' voltage error. LoadProgQty2 runs after P1, so its markers replace whatever LoadProgQty
    ''' wrote. The user ID byte is whatever ProgUserID last held.
    ''' </summary>
    Sub OutFile_DC6688F2T(ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim lCurPos As Long = 0
        If ReloadFile2_DC6688F2T() <> 0 Then
            Exit Sub
        End If

        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
        If Run2_DC6688F2T_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) = False Then
            Exit Sub
        End If
        LoadProgQty2()
        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        ' Only errors from here on jump to L0. Failures in the reload and image build above are
        ' not caught by it.
        On Error GoTo L0

        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        ' With OverwritePrompt off, the dialog gives no warning about an existing file of the
        ' chosen name.
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"

        ' Cancel clears FileName, and the branch below then deletes the temp file.
        If Save_DB.ShowDialog() <> DialogResult.OK Then
            Save_DB.FileName = ""
        End If

        If Save_DB.FileName <> "" Then
            Dim TmpAA As String
            TmpAA = My.Application.Info.DirectoryPath
            ' The file is renamed in the application folder, copied to the chosen folder, and the
            ' local copy is then deleted. SaveFile wrote it under ProgramDirectoryPath, so that
            ' must be the application folder. Rename throws if a file of that name already exists
            ' there, and On Error then jumps to L0, which shows a message.
            Rename(TmpAA + "\write2.tmp", TmpAA + "\" + Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(TmpAA + "\" + Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(TmpAA + "\" + Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
        End If
        Exit Sub
L0:
        DisplayErrMessage(ShowMsgMode, "Output File Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub

    Sub UPdateCustomerInfo_DC6688F2T()

        ' Right$(Hex$(x + 65536), 4) zero-pads to four hex digits: 0x12 gives 10012, kept as 0012.
        ' Run3 checks the read-back customer info against these texts, so this must run after
        ' every file reload.
        Model_Txt = Right$(Hex$(CustModel + 65536), 4)
        Version_Txt = Right$(Hex$(CustVersion + 65536), 4)
        CheckSum_Txt = Right$(Hex$(CheckSum(1) + 65536), 4)


    End Sub
    ''' <summary>
    ''' Fills 0x30–0x4F with ASCII spaces (0x20) and writes the device name from 0x30. Model,
    ''' version and checksum follow as four hex digits each at 0x40, 0x45 and 0x4A, with ':' (0x3A)
    ''' at 0x44 and 0x49. The offsets assume one byte per character. PutProjectID_to_LCD runs
    ''' between the name and the model.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim i As Integer
        Dim TempStrA As String

        'Load LC message to BufferWholeBufferTx
        i = &H30

        ' The loop stops when i reaches 0x50, so 0x4F is the last byte cleared.
        Do Until i = &H50
            BufferWholeBodyTx(i) = &H20
            i = i + 1
        Loop

        TempStrA = "DC6688F2T"

        Call StringToCharArray(TempStrA, &H30)

        Call PutProjectID_to_LCD()
        TempStrA = Right$(Hex$(CustModel + 65536), 4)
        Call StringToCharArray(TempStrA, &H40)

        BufferWholeBodyTx(&H44) = &H3A
        TempStrA = Right$(Hex$(CustVersion + 65536), 4)
        Call StringToCharArray(TempStrA, &H45)

        BufferWholeBodyTx(&H49) = &H3A
        TempStrA = Right$(Hex$(CheckSum(1) + 65536), 4)
        Call StringToCharArray(TempStrA, &H4A)
    End Sub

    ''' <summary>
    ''' A checked box writes 0 to the flag byte 0x63 and four ID bytes from an eight-hex-digit text:
    ''' 12345678 gives 0x12, 0x34, 0x56, 0x78. Shorter text makes the Left, Mid and Right pieces
    ''' overlap or come out short. An unchecked box sets all five bytes to 0xFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As CheckBox)

        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(&H63) = &H0
            BufferWholeBodyTx(&H64) = Hex2Bin(Left$(StrA, 2))
            BufferWholeBodyTx(&H65) = Hex2Bin(Mid$(StrA, 3, 2))
            BufferWholeBodyTx(&H66) = Hex2Bin(Mid$(StrA, 5, 2))
            BufferWholeBodyTx(&H67) = Hex2Bin(Right$(StrA, 2))
        Else
            BufferWholeBodyTx(&H63) = &HFF
            BufferWholeBodyTx(&H64) = &HFF
            BufferWholeBodyTx(&H65) = &HFF
            BufferWholeBodyTx(&H66) = &HFF
            BufferWholeBodyTx(&H67) = &HFF
        End If
    End Sub

    ''' <summary>
    ''' A checked box writes 0 to the flag byte 0x61 and the quantity to 0x84–0x87. It then adds a
    ''' checksum at 0xFE–0xFF and mirrors 0x80–0xFF into 0x100–0x17F. Unchecked, the same bytes are
    ''' set to 0xFF and mirrored.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As CheckBox)
        Dim i, total As Long

        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(&H61) = &H0
            ' Adding 100000000 gives a nine-digit decimal string, and each digit pair is read as
            ' hex, packing the value as BCD. For 1234 the string is 100001234, giving 0x00, 0x00,
            ' 0x12, 0x34. This holds for 0 to 99999999. Text CInt cannot convert throws.
            BufferWholeBodyTx(&H84) = Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 2, 2))
            BufferWholeBodyTx(&H85) = Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 4, 2))
            BufferWholeBodyTx(&H86) = Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 6, 2))
            BufferWholeBodyTx(&H87) = Hex2Bin(Mid$(CStr(CInt(StrA) + 100000000), 8, 2))

            ' The sum covers the 126 bytes 0x80–0xFD, plus 10. At most 126 × 255 + 10 = 32140, so
            ' it fits in 16 bits.
            For i = &H80 To &HFD
                total = total + BufferWholeBodyTx(i)
            Next
            total = total + 10
            Dim Tmp, ChecksumTxt As String
            ' The checksum is stored big-endian. A total of 0x123E gives 0x12 at 0xFE and 0x3E at
            ' 0xFF.
            ChecksumTxt = Right$(Hex$(total + 65536), 4)
            BufferWholeBodyTx(&HFE) = Hex2Bin(Left$(ChecksumTxt, 2))
            BufferWholeBodyTx(&HFF) = Hex2Bin(Right$(ChecksumTxt, 2))

            ' The copy must follow the checksum so the mirror at 0x100–0x17F includes it.
            For i = &H80 To &HFF
                BufferWholeBodyTx(i + &H80) = BufferWholeBodyTx(i)
            Next

        Else
            BufferWholeBodyTx(&H61) = &HFF
            BufferWholeBodyTx(&H84) = &HFF
            BufferWholeBodyTx(&H85) = &HFF
            BufferWholeBodyTx(&H86) = &HFF
            BufferWholeBodyTx(&H87) = &HFF
            BufferWholeBodyTx(&HFE) = &HFF
            BufferWholeBodyTx(&HFF) = &HFF
            For i = &H80 To &HFF
                BufferWholeBodyTx(i + &H80) = BufferWholeBodyTx(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Used only for the .bin output: flag 0x61 is set to 0x80, unlike 0x00 (enabled) and 0xFF
    ''' (disabled) in LoadProgQty. The quantity and checksum are set to 0xFF and mirrored the same
    ''' way.
    ''' </summary>
    Private Sub LoadProgQty2()
        BufferWholeBodyTx(&H61) = &H80
        BufferWholeBodyTx(&H84) = &HFF
        BufferWholeBodyTx(&H85) = &HFF
        BufferWholeBodyTx(&H86) = &HFF
        BufferWholeBodyTx(&H87) = &HFF
        BufferWholeBodyTx(&HFE) = &HFF
        BufferWholeBodyTx(&HFF) = &HFF
        Dim i As Long
        For i = &H80 To &HFF
            BufferWholeBodyTx(i + &H80) = BufferWholeBodyTx(i)
        Next
    End Sub
    ''' <summary>
    ''' The result is ten times 0.35 + 0.727 × (4 / frequency) + 3.5, truncated. A frequency of 4
    ''' gives 4.577, so 45; 8 gives 4.2135, so 42. A zero frequency makes the Single division
    ''' infinite, and converting that to Integer overflows.
    ''' </summary>
    Private Function CalTimeout_DC6688F2T(ByVal SelectWhichFrequency As Single) As Integer
        Dim Timeout As Single = 0

        Timeout = 0.35 + 0.727 * (4 / SelectWhichFrequency) + 3.5

        CalTimeout_DC6688F2T = Int(Timeout * 10)


    End Function
    ''' <summary>
    ''' Returns 1 if the program file check fails, 2 if the program load fails, 3 if the custom load
    ''' fails, and 0 otherwise. An empty file name skips that file. UPdateCustomerInfo_DC6688F2T
    ''' runs after each successful load, so the customer texts reflect the latest data.
    ''' </summary>
    Public Function ReloadFile2_DC6688F2T() As Integer
        Dim tmp_File_CUS As String
        Dim BitSel As Integer
        Dim TmpFam, tmpDev, tmpPart As String
        TmpFam = SelectWhichFamily
        tmpDev = SelectWhichDevice
        tmpPart = SelectWhichPartNo2
        'Load Program File
        If SelectedFileNameProgram <> "" Then
            ' CheckFile4 runs first. The program is loaded and post-processed only if it passes.
            If LoadCusInfo.CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) <> 0 Then
                Call DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688F2T = 1
                Exit Function
            End If
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") <> 0 Then
                ReloadFile2_DC6688F2T = 2
                Exit Function
            Else
                Call Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
            End If
            Call UPdateCustomerInfo_DC6688F2T()
        End If
        If SelectedFileNameCustom <> "" Then
            ' The expected custom file size comes from the current family, device and part
            ' selections, captured at the top.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, CustomFileSize(TmpFam, tmpDev, tmpPart)) = 1 Then
                Call DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                ReloadFile2_DC6688F2T = 3
                Exit Function
            End If
            Call UPdateCustomerInfo_DC6688F2T()
        End If
        ReloadFile2_DC6688F2T = 0
    End Function

End Module
