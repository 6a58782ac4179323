' Programs DC6688F2SP parts through a USB ISP box, or only writes the image file, with the hex
' image built from the loaded files and the form controls. RunT_DC6688F2SP reloads the source
' files and then picks a routine by the board name in MSG_ISPBoard. Run3_DC6688F2SP drives the EDP
' board directly. Run2_DC6688F2SP drives the SLP boards in a fixed order: read the user ID (P4),
' build BufferWholeBodyTx (P1), save it as write.tmp, load and verify it in the box (P2), then
' program the chip (P3). Steps share module state, chiefly AutoResult, BufferWholeBodyTx and
' BufferLock, and pass data to the box through files such as write.tmp, read.tmp and command.tmp.
' OutFile_DC6688F2SP builds the same image but exports it as a .bin file instead.
Option Strict Off
Option Explicit On
Module AutoDC6688F2SP
    ''' <summary>
    ''' Every success test on AutoResult in this module compares against this alias of EC_OK. The
    ''' reload results are compared with 0 directly.
    ''' </summary>
    Private Const Err_No_Error As Integer = EC_OK
    ''' <summary>
    ''' Runs one automatic cycle. A nonzero reload code (5 to 9) is returned before any board is
    ''' touched. The board name then chooses the routine: the EDP Rev2.0 board goes to Run3 and the
    ''' listed SLP boards go to Run2. Any other name runs nothing and returns the success value. The
    ''' result is whatever AutoResult holds when the chosen routine ends.
    ''' </summary>
    Public Function RunT_DC6688F2SP(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As System.Windows.Forms.TextBox,
                      ByVal PLK_CKB As System.Windows.Forms.CheckBox,
                      ByVal DLK_CKB As System.Windows.Forms.CheckBox,
                      ByVal DEV_CBB As System.Windows.Forms.ComboBox,
                      ByVal QTY_TB As System.Windows.Forms.TextBox,
                      ByVal MSK_TB As System.Windows.Forms.TextBox,
                      ByVal ID_CKB As System.Windows.Forms.CheckBox,
                      ByVal QTY_CKB As System.Windows.Forms.CheckBox,
                      ByVal BUZ_CKB As System.Windows.Forms.CheckBox,
                      ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox) As Integer
        ' The reset comes first, so a code left by an earlier cycle is not returned for this one.
        AutoResult = Err_No_Error
        Dim ReloadResult As Integer = ReloadFile2_DC6688F2SP()
        If ReloadResult <> 0 Then Return ReloadResult
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6688F2SP(Auto_RTB, PLK_CKB, DLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688F2SP(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)
        End If
        Return AutoResult

    End Function

    ''' <summary>
    ''' Has two modes, chosen by GenTmp. When GenTmp is false it drives the SLP board: it reads the
    ''' user ID, builds and saves the image, loads and verifies it in the box, and programs the chip
    ''' if ProgIC is true. It retries the whole sequence up to three times while AutoResult shows an
    ''' error. When GenTmp is true it only builds write.tmp, with user ID 255, and opens no device.
    ''' </summary>
    Public Sub Run2_DC6688F2SP(ByRef RTB As RichTextBox, ByVal TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox,
             ByVal DLK_CKB As System.Windows.Forms.CheckBox,
             ByVal CBB As System.Windows.Forms.ComboBox,
             ByVal QTY_TB As System.Windows.Forms.TextBox,
             ByVal MSK_TB As System.Windows.Forms.TextBox,
             ByVal ID_CKB As System.Windows.Forms.CheckBox,
             ByVal QTY_CKB As System.Windows.Forms.CheckBox,
             ByVal BUZ_CKB As System.Windows.Forms.CheckBox,
             ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As System.Windows.Forms.TextBox)

        AutolCurPos = 0
        Err_ShowEn = True

        If Not CBool(GenTmp) Then
            ' Err_ShowEn stays false for the first two attempts and is set again before the third,
            ' so only the last attempt runs with it true.
            Err_ShowEn = False
            ' Trace of the counter. i starts at 3 and the first attempt gets retry index 0.
            ' Afterwards i becomes 2, the code sleeps 3 s and repeats on failure with index 1.
            ' Then i becomes 1, Err_ShowEn is set, and the code sleeps again. The third attempt
            ' gets index 2, after which i becomes 0 and the loop ends.
            Dim i As Integer = 3
            Do
                AutolCurPos = Display_Retry(AutolCurPos, RTB, TSL, TSPB, (3 - i))
                ' P4 must run before P1, because P1 writes ProgUserID, read here from the board,
                ' into byte 31 of the image.
                AutolCurPos = Run2_DC6688F2SP_P4(AutolCurPos, RTB)
                If AutoResult = Err_No_Error Then
                    ' The buffer is passed through ClrSLInfoB with 0, 1024 and 255 before each
                    ' build, so a retry does not start from the previous attempt's image.
                    ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
                    If Run2_DC6688F2SP_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then
                        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                        ' A false result from OwTmpF leaves the whole sub at once, with no further
                        ' attempts.
                        If OwTmpF() = False Then Exit Sub
                        AutolCurPos = Run2_DC6688F2SP_P2(AutolCurPos, RTB)
                        ' The chip is programmed only when the image check left AutoResult at
                        ' success and the caller asked for programming. Otherwise the attempt ends
                        ' after the image check.
                        If AutoResult = Err_No_Error And ProgIC = True Then AutolCurPos = Run2_DC6688F2SP_P3(AutolCurPos, RTB, item)
                    End If
                End If
                i = i - 1
                If i = 1 Then Err_ShowEn = True
                ' Any nonzero i waits 3 s, so no sleep follows the last attempt. The loop test
                ' combines i with a Boolean through And. True converts to -1, so the test equals i
                ' while an error remains and 0 once the run succeeds.
                If i Then System.Threading.Thread.Sleep(3000)
            Loop While i And AutoResult <> Err_No_Error
        Else
            ' The generation-only path reads no board, so the user ID is fixed at 255. write.tmp
            ' is saved only if the build succeeds.
            ProgUserID = 255
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)
            If Run2_DC6688F2SP_P1(TB, PLK_CKB, DLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fills BufferWholeBodyTx from the form controls and the module's selection state, then loads
    ''' the trim program and writes the config, signature and project ID bytes. It returns True only
    ''' when the trim load returns 0. A bad voltage returns False with AutoResult 1. A nonzero trim
    ''' load or any runtime error ends at Err_, which returns False with AutoResult 27.
    ''' </summary>
    Private Function Run2_DC6688F2SP_P1(ByVal VOLT_TB As System.Windows.Forms.TextBox, ByVal PLK_CKB As System.Windows.Forms.CheckBox, ByVal DLK_CKB As System.Windows.Forms.CheckBox, ByVal DEV_CBB As System.Windows.Forms.ComboBox, ByVal QTY_TB As System.Windows.Forms.TextBox, ByVal MSK_TB As System.Windows.Forms.TextBox, ByVal ID_CKB As System.Windows.Forms.CheckBox, ByVal QTY_CKB As System.Windows.Forms.CheckBox, ByVal BUZ_CKB As System.Windows.Forms.CheckBox, ByVal TMPCO_TB As System.Windows.Forms.TextBox) As Boolean
        Dim i As Long
        On Error GoTo Err_

        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Run2_DC6688F2SP_P1 = False
            AutoResult = 1
            Exit Function
        End If

        'Chip Enable Polarity
        '--------------------
        BufferWholeBodyTx(40) = &H33
        ' Byte 40 starts as &H33, and each checked lock keeps only its own part. A checked PLK
        ' leaves &H03, a checked DLK leaves &H30, and both together leave &H00.
        If PLK_CKB.CheckState = System.Windows.Forms.CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And 3
        End If

        If DLK_CKB.CheckState = System.Windows.Forms.CheckState.Checked Then
            BufferWholeBodyTx(40) = BufferWholeBodyTx(40) And &H30
        End If

        'SI pin number
        '-------------
        BufferWholeBodyTx(8) = &H20

        'Device pin map: 00 = mapped, FF = not mapped
        Dim RealDev As Long
        RealDev = CLng(DEV_CBB.SelectedItem)
        ' With RealDev 4, slots 16 to 19 get 00.
        For i = 0 To RealDev - 1
            BufferWholeBodyTx(16 + i) = &H0
        Next

        ' This loop starts from the value i kept after the first loop, so with RealDev 4 it sets
        ' bytes 20 to 25 to FF. With RealDev 0 the first loop never runs, i stays 0, and all ten
        ' bytes become FF.
        For i = i To 10 - 1
            BufferWholeBodyTx(16 + i) = &HFF

        Next

        'Clock Selection Byte & Clock Option Byte
        Call LoadClockSelectionToWholwBodyTx()
        'Store Customer Information to program buffer
        Call StoreCustomerInfoB_SL_V2_0()
        'LCD Display
        Call LoadLCDisplayToWholwBodyTx()

        'VPP
        BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

        'User option/Main option process begin---------------------------------
        Dim part_16bits As Long
        part_16bits = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)

        ' Adding &H10000 gives five hex digits with a leading 1 for values 0 to &HFFFF, so both
        ' slices are two digits. For example, &H1234 becomes 11234: byte 88 gets 12 and byte 89
        ' gets 34.
        BufferWholeBodyTx(88) = Hex2Bin(Mid$(Hex(Int(part_16bits) + &H10000), 2, 2))  'LSB
        BufferWholeBodyTx(89) = Hex2Bin(Right(Hex(Int(part_16bits) + &H10000), 2))   'MSB

        ' Quantity bytes are written only for the develop, operator1 and operator2 accounts, and
        ' the ID check only for develop and operator1. For other accounts these bytes keep the
        ' values they had before P1.
        If (frm_login.Account = "develop" Or frm_login.Account = "operator1" Or frm_login.Account = "operator2") Then
            Call LoadProgQty(QTY_TB.Text, QTY_CKB)
        End If

        If (frm_login.Account = "develop" Or frm_login.Account = "operator1") Then
            Call LoadCheckID(MSK_TB.Text, ID_CKB)
        End If

        'User ID
        '--------
        BufferWholeBodyTx(31) = ProgUserID

        ' The buzzer setting is &HFF when checked and &H55 when not.
        If BUZ_CKB.Checked Then
            BufferWholeBodyTx(85) = &HFF
        Else
            BufferWholeBodyTx(85) = &H55
        End If
        'User option/Main option process end-----------------------------------

        'OSCCAL Value
        '------------
        BufferWholeBodyTx(6) = &H4
        BufferWholeBodyTx(7) = &H1B

        'Option Signature Byte
        '---------------------
        BufferWholeBodyTx(30) = &H55

        'Load trim program
        If LoadTrimProgramToWholeBodyTx(ProgramDirectoryPath + "\trim_prog_f2t_r1_2.hex") = 0 Then
            ' A non-empty TMPCO text replaces the OSCCAL byte set above. In both cases the final
            ' byte 6 is copied to byte 8576, after the trim program has been loaded.
            If TMPCO_TB.Text <> vbNullString Then
                BufferWholeBodyTx(6) = Hex2Bin(TMPCO_TB.Text)
            End If
            BufferWholeBodyTx(6 + 8570) = BufferWholeBodyTx(6)

            Dim F As Long
            Dim From As Long
            Dim TO_ As Long

            From = &H10
            TO_ = 2000
            Data_Program_Size(From, TO_)

            PROG_PinLocation()

            'Config word
            '-------------
            '0x54~0x56
            BufferWholeBodyTx(84) = &HD5
            BufferWholeBodyTx(86) = &H14

            ' The signature and project ID go in last, after the config bytes.
            PutSignature()
            PutProjectID()
            Return True
        End If

' This point is reached both by a runtime error and by falling out of the If when the trim load
' returns nonzero, so both cases report 27.
Err_:
        AutoResult = 27
        Run2_DC6688F2SP_P1 = False
    End Function

    ''' <summary>
    ''' Loads the image into the ISP box and checks it. DN_mcs_A first checks the setting files and
    ''' fills B_Description and B_Serial, which are used to open the device. The box then runs
    ''' operation 7, taking write.tmp and producing read.tmp, and the two files are compared over
    ''' the full length. Codes are 3 for an open failure, 2 for a transfer failure, 1 for a
    ''' read-back or compare failure, and 28 for a runtime error. The log entry is added only at the
    ''' end.
    ''' </summary>
    Private Function Run2_DC6688F2SP_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim flag As Integer
        Dim OpenDev As Integer
        Dim strA As String
        Dim Length As Long
        Dim lFileSize As Long
        Dim ReadBuf() As Byte

        On Error GoTo Err_

        'Check All File Version And Read Serial Number
        '---------------------------------------------
        Call DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)

        ' Any nonzero code from the file and version check stops here, before the device is
        ' opened.
        If AutoResult Then Exit Function

        'Execute User order
        '-------------------
        strA = vbNewLine & vbNewLine & "b) Image File" & vbNewLine & "Erasing," & vbNewLine & "Programming," & vbNewLine & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        'CommandCalBufferLock_w = Erase all + program all+ verify all
        Call CommandCalBufferLock_w(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Call CommandCalBufferLock_r(1)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        ' The length of write.tmp sets both the read-back size and the compare range.
        Length = FileLen("write.tmp")

        OpenDev = OpenDevice(B_Description, B_Serial, 2)
        If OpenDev Then
            ShowErrA(OpenDev, MSG_ISPBoard, True)
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        flag = hardware_settings_usb_02(7, "", 0, 0, "write.tmp", "read.tmp", 0)
        If flag Then
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            RTB.Refresh()
            AutoResult = 2
            CloseDevice()
            Exit Function
        End If
        ' The wait and ResetXilinx(20, 1300) run only after a successful transfer, before the
        ' device is closed.
        Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()

        'Read back the buffer from the ISP box
        ReadBuf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Length, "read.tmp", "")
        lFileSize = Length
        ' The array from ReadBinaryToBuffer is indexed at Length, one past the last data byte. A
        ' nonzero value there is treated as a failed read.
        If ReadBuf(lFileSize) Then
            AutoResult = 1
            Exit Function
        End If

        ' For a 4096-byte image, DC_Verify gets 256 as its first argument and the range 0 to 4095.
        ' A nonzero result means a mismatch.
        flag = DC_Verify(Length / 16, "write.tmp", "read.tmp", 0, Length - 1, 1)
        strA = vbNewLine & vbNewLine & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
        ' The result is printed first and the error code is set afterwards, so a failure is shown
        ' before the function returns.
        If flag Then
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
        Else
            strA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Blue)
        End If
        If flag Then
            AutoResult = 1
            Exit Function
        End If

        ' Reaching this line means the compare passed, so the log entry records only a verified
        ' image.
        If AutoResult = Err_No_Error Then Add_LogFile()
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
Err_:
        AutoResult = 28
    End Function

    ''' <summary>
    ''' Programs the chip through the box with operation code item, using the write.tmp already in
    ''' place and a timeout from CalTimeout_DC6688F2SP. Nothing is read back: success means only
    ''' that the box call returned 0, and the user is told to check the board LED. Codes are 3 for
    ''' an open failure, 2 for a failed operation, and 29 for a runtime error.
    ''' </summary>
    Private Function Run2_DC6688F2SP_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal item As Short) As Long
        Dim strA As String
        Dim Timeout As Integer
        Dim OpenDev As Integer
        Dim flag As Integer

        On Error GoTo Err_

        'Execute User order
        '-------------------
        strA = vbNewLine & vbNewLine & "2) Programming IC" & vbNewLine & "Erasing," & vbNewLine & "Programming," & vbNewLine & "Verifying. . ."

        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()


        Call CommandCalBufferLock_w(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Call CommandCalBufferLock_r(item)
        SaveFile("command2.tmp", ProgramDirectoryPath, BufferLock)

        Timeout = CalTimeout_DC6688F2SP(SelectWhichFrequency)
        OpenDev = OpenDevice(B_Description, B_Serial, 11)

        If OpenDev = 0 Then
            flag = hardware_settings_usb_02(item, "", Timeout, 0, "write.tmp", "read.tmp", 0)
            If flag Then
                ' ResetXilinx runs here only on failure, before the device is closed. A successful
                ' run closes the device without a reset.
                ResetXilinx(20, 1300)
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Function
            Else
                strA = "Done !!" + vbNewLine + vbNewLine
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Blue)
                strA = "Result checks LED on board."
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
                RTB.Refresh()
            End If
        Else
            ShowErrA(OpenDev, MSG_ISPBoard, True)
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If
        CloseDevice()


        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
Err_:
        AutoResult = 29
    End Function

    ''' <summary>
    ''' Reads the 128-byte record with Read_AT29LV_128byte and takes byte 31 as ProgUserID only if
    ''' AutoResult is still at success. lCurPos is passed by reference, so the text position the
    ''' read advances carries back to the caller.
    ''' </summary>
    Private Function Run2_DC6688F2SP_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim Buf() As Byte
        ReDim Buf(1)

        Read_AT29LV_128byte(lCurPos, RTB, Buf)
        If AutoResult = Err_No_Error Then
            ProgUserID = Buf(31)
        End If
        Return lCurPos
    End Function

    ''' <summary>
    ''' Runs a fixed sequence for the EDP board. Each hardware step opens the device with code 94,
    ''' runs one operation through hardware_settings_usb2_01, then closes it. The steps are: read
    ''' product info (3), program (1), read back (5), optionally lock (4) and read status (3), then
    ''' write customer info (6) and read it back (3). An open failure sets 3 and a failed box call
    ''' sets 2, and both exit. A bad read-back sets 1 and exits. A verify, lock or info mismatch
    ''' sets 1 but lets later steps run.
    ''' </summary>
    Public Sub Run3_DC6688F2SP(ByRef RTB As RichTextBox,
                 ByVal PLK_CKB As System.Windows.Forms.CheckBox,
                 ByVal DLK_CKB As System.Windows.Forms.CheckBox)
        Dim Verify_Flag1 As Integer
        Dim Verify_Flag2 As Integer
        Dim strA As String
        Dim ProgDataFileLen As Long

        Dim P_Lock_Status As Byte
        Dim D_Lock_Status As Byte
        Dim lFileSize As Long
        Dim lCount As Long
        Dim Buf() As Byte
        Dim OpenDev As Integer
        Dim flag As Integer

        Dim FTDI_EEPROM_Trim As String
        ' This 128-space string is the working buffer handed to OpenDevice_EDP2 and
        ' Read_FTDI_EEPROM_TRIM.
        FTDI_EEPROM_Trim = New String(" "c, 128) 'padding space
        Dim EEPROM_Serial As String
        EEPROM_Serial = ""
        strA = ""
        RTB.Text = strA

        Dim lCurPos As Long
        lCurPos = 0
        ' The lock byte is built from this &HFF start value.
        P_Lock_Status = &HFF

        'Read TRIM Start
        '---------------
        strA = "Read Product Info. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
        RTB.Refresh()
        'Read Product info
        If TrimEMT Then
            OpenDev = OpenDevice_EDP2(B_Description, B_Serial, 94, FTDI_EEPROM_Trim)
            Call Read_FTDI_EEPROM_TRIM(OpenDev, FTDI_EEPROM_Trim, EEPROM_Serial, lCurPos, RTB, AutoResult, True)

            ' Trim(Chr(34)) strips double quotes from both ends of the serial before it is stored.
            ProjectProfileTarget.eMVC.eTrim_Txt = EEPROM_Serial.Trim(Chr(34))
            If AutoResult Then
                Exit Sub
            Else
                CloseDevice()
                Threading.Thread.Sleep(10)
            End If
        Else
            OpenDev = OpenDevice_EDP(B_Description, B_Serial, 94)
            If OpenDev = 0 Then
                Call CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                flag = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If flag Then
                    strA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    CloseDevice()
                    Exit Sub
                End If
            Else
                ShowErrA(OpenDev, MSG_ISPBoard, True)
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If

            'Read Trim
            CloseDevice()
            Threading.Thread.Sleep(10)
            lFileSize = FileLen("read.tmp")
            Buf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, lFileSize, "read.tmp", "")
            lCount = lFileSize
            ' As in the other read-backs, a nonzero byte at index lFileSize, past the data, marks
            ' a failed read.
            If Buf(lCount) Then
                strA = "Failed !!" + vbNewLine
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                AutoResult = 1
                Exit Sub
            Else
                strA = "Done !!" + vbNewLine
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Blue)
                'Cal Trim
                If Not TrimOE_Enable Then
                    FacTrim = GetTrimValue(Buf(15), Buf(14))
                    Trim_Txt = Right(Hex(FacTrim + &H10000), 4)
                End If
            End If
        End If

        'Execute User order
        '-------------------
        strA = "Erasing," & vbNewLine & "Programming," & vbNewLine & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
        RTB.Refresh()

        Call CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        ' The length of write.tmp is taken before programming. It sizes the read-back buffer after
        ' operation 5.
        ProgDataFileLen = FileLen("write.tmp")

        OpenDev = OpenDevice_EDP(B_Description, B_Serial, 94)
        If OpenDev = 0 Then
            flag = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If flag Then
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(OpenDev, MSG_ISPBoard, True)
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()

        Dim A_ As Integer
        ' Operation 5 fills read.tmp with the chip contents for the two compares below.
        A_ = 5

        OpenDev = OpenDevice_EDP(B_Description, B_Serial, 94)
        If OpenDev = 0 Then
            flag = hardware_settings_usb2_01(A_, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If flag Then
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(OpenDev, MSG_ISPBoard, True)
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If
        CloseDevice()
        Threading.Thread.Sleep(10)

        Buf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, ProgDataFileLen, "read.tmp", "")
        lCount = ProgDataFileLen
        If Buf(lCount) Then
            AutoResult = 1
            Exit Sub
        End If
        ' This call must follow the read-back, because it fills the CheckSum entries printed in
        ' the report further down.
        Call CalculateCheckSumByDevice(2, Buf)
        'Verify program flash memory
        Verify_Flag1 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(DataSize, 2), CalBufferSize(ProgSize + DataSize, 2) - 1, 1)

        'Verify data flash memory
        Verify_Flag2 = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(DataSize, 2) - 1, 1)

        strA = vbNewLine & vbNewLine & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)

        ' A failed compare sets 1 without exiting, so the other compare, the lock step and the
        ' customer info check still run and print their results.
        If Verify_Flag1 Then
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            AutoResult = 1
        Else
            strA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Blue)
        End If

        strA = vbNewLine & vbNewLine & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
        If Verify_Flag2 Then
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            AutoResult = 1
        Else
            strA = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Blue)
        End If

        'Check Sum
        strA = vbNewLine + vbNewLine + "Check Sum for Program Flash Memory: 0x" + Right(Hex(CheckSum(2)), 4) + vbNewLine + vbNewLine + "Check Sum for Data Flash Memory: 0x" + Right(Hex(CheckSum(4)), 4)
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        ' The lock step runs only when at least one lock box is checked. Otherwise the sequence
        ' goes straight to the customer info.
        If PLK_CKB.CheckState = System.Windows.Forms.CheckState.Checked Or DLK_CKB.CheckState = System.Windows.Forms.CheckState.Checked Then
            strA = vbNewLine & vbNewLine & "Locking," & vbNewLine & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
            RTB.Refresh()

            OpenDev = OpenDevice_EDP(B_Description, B_Serial, 94)
            If OpenDev = 0 Then
                'locking
                Call CommandCalBufferLock(4)
                ' Starting from &HFF, a checked PLK leaves &H0F, a checked DLK leaves &HF0, and
                ' both leave &H00.
                BufferLock(2) = P_Lock_Status
                If PLK_CKB.CheckState = System.Windows.Forms.CheckState.Checked Then
                    BufferLock(2) = BufferLock(2) And &HF
                End If
                If DLK_CKB.CheckState = System.Windows.Forms.CheckState.Checked Then
                    BufferLock(2) = BufferLock(2) And &HF0
                End If
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                flag = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                'Verify the chip lock status.
                Call CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                flag = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                If flag Then
                    strA = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                    RTB.Refresh()
                    AutoResult = 2
                    CloseDevice()
                    Exit Sub
                End If
            Else
                ShowErrA(OpenDev, MSG_ISPBoard, True)
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                RTB.Refresh()
                AutoResult = 3
                Exit Sub
            End If
            CloseDevice()
            Threading.Thread.Sleep(10)

            'Verify lock bit flag=0
            Buf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
            lCount = 1024
            If Buf(lCount) Then
                AutoResult = 1
                Exit Sub
            End If
            ' Byte 4 of the status read holds the program lock in its low nibble and the data lock
            ' in its high nibble. For example, &H30 gives P 0 and D 3.
            P_Lock_Status = Buf(4) And &HF
            D_Lock_Status = Buf(4) \ &H10

            ' Passes only when every checked lock reads back as 0.
            If (PLK_CKB.CheckState <> System.Windows.Forms.CheckState.Checked Or P_Lock_Status = 0) And (DLK_CKB.CheckState <> System.Windows.Forms.CheckState.Checked Or D_Lock_Status = 0) Then
                strA = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Blue)
            Else
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                AutoResult = 1
            End If

            RTB.SelectionStart = lCurPos
            RTB.Refresh()

        End If

        strA = vbNewLine & vbNewLine & "Verifying Customer Info" & vbNewLine & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Black)
        RTB.Refresh()

        OpenDev = OpenDevice_EDP(B_Description, B_Serial, 94)
        If OpenDev = 0 Then
            'Program customer info through SPI
            Call CommandCalBufferLock(6)
            ' StoreCustomerInfo3_ISP_bySPI runs after the operation 6 command buffer is built and
            ' before it is saved to command.tmp.
            StoreCustomerInfo3_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            flag = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            'Read back
            Call CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            flag = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            If flag Then
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(OpenDev, MSG_ISPBoard, True)
            strA = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Sub
        End If


        System.Threading.Thread.Sleep(10)
        CloseDevice()
        Buf = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
        lCount = 1024
        If Buf(lCount) Then
            AutoResult = 1
            Exit Sub
        Else
            ' Bytes 8 to 15 must hold model, version, checksum and trim, each as the low byte (the
            ' Right digits) followed by the high byte. Bytes 16 to 22 must equal OTP_CTRL(1) to
            ' OTP_CTRL(7). For Model_Txt 001A, byte 8 must be 1A and byte 9 must be 00.
            If Buf(8) = Hex2Bin(Right(Model_Txt, 2)) And
                        Buf(9) = Hex2Bin(Left(Model_Txt, 2)) And
                        Buf(10) = Hex2Bin(Right(Version_Txt, 2)) And
                        Buf(11) = Hex2Bin(Left(Version_Txt, 2)) And
                        Buf(12) = Hex2Bin(Right(CheckSum_Txt, 2)) And
                        Buf(13) = Hex2Bin(Left(CheckSum_Txt, 2)) And
                        Buf(14) = Hex2Bin(Right(Trim_Txt, 2)) And
                        Buf(15) = Hex2Bin(Left(Trim_Txt, 2)) And
                        Buf(16) = OTP_CTRL(1) And
                        Buf(17) = OTP_CTRL(2) And
                        Buf(18) = OTP_CTRL(3) And
                        Buf(19) = OTP_CTRL(4) And
                        Buf(20) = OTP_CTRL(5) And
                        Buf(21) = OTP_CTRL(6) And
                        Buf(22) = OTP_CTRL(7) Then
                flag = 0

            Else
                flag = 1
            End If

            If flag = 0 Then
                strA = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Blue)
            Else
                strA = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, strA, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = lCurPos
            RTB.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Builds the same image as P1, then overwrites the quantity area with LoadProgQty2 and saves
    ''' the result as write2.tmp. The user then chooses a name to export it as a .bin file. A failed
    ''' reload or build ends the sub with nothing written.
    ''' </summary>
    Public Sub OutFile_DC6688F2SP(ByVal VOLT_TB As System.Windows.Forms.TextBox,
                        ByVal PLK_CKB As System.Windows.Forms.CheckBox,
                        ByVal DLK_CKB As System.Windows.Forms.CheckBox,
                        ByVal DEV_CBB As System.Windows.Forms.ComboBox,
                        ByVal QTY_TB As System.Windows.Forms.TextBox,
                        ByVal MSK_TB As System.Windows.Forms.TextBox,
                        ByVal ID_CKB As System.Windows.Forms.CheckBox,
                        ByVal QTY_CKB As System.Windows.Forms.CheckBox,
                        ByVal BUZ_CKB As System.Windows.Forms.CheckBox,
                        ByVal Save_DB As System.Windows.Forms.SaveFileDialog,
                        ByVal TMPCO_TB As System.Windows.Forms.TextBox)

        Dim iFlag As Long
        iFlag = 0
        If ReloadFile2_DC6688F2SP() <> 0 Then Exit Sub

        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

        ' A failed reload or build stops here, before the save step.
        If Not Run2_DC6688F2SP_P1(VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, TMPCO_TB) Then Exit Sub

        ' For the exported file, LoadProgQty2 replaces whatever LoadProgQty wrote during the
        ' build.
        Call LoadProgQty2()

        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
        ' Errors from here on end the sub through Err_, which shows a message; errors above this
        ' line reach the caller.
        On Error GoTo Err_
        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"

        ' On OK, write2.tmp is renamed to the chosen name in the application directory, copied to
        ' the folder GetFilepath returns, and then the renamed copy is deleted. On cancel,
        ' write2.tmp is deleted. Both paths use My.Application.Info.DirectoryPath, so they expect
        ' SaveFile to have put write2.tmp in that folder.
        If Save_DB.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso Save_DB.FileName <> "" Then
            Dim appPath As String = My.Application.Info.DirectoryPath

            Rename(appPath + "\write2.tmp", appPath + "\" + System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(appPath + "\" + System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(appPath + "\" + System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
        End If
        Exit Sub
Err_:
        DisplayErrMessage(ShowMsgMode, "Output File Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Formats the values as four hex digits, padded by adding &amp;H10000: for example, a
    ''' CustModel of &amp;H1A gives 1001A, and 001A is kept. Only the last four digits survive for
    ''' larger values. Run3 compares these texts against the customer info it reads back from the
    ''' chip.
    ''' </summary>
    Public Sub UPdateCustomerInfo_DC6688F2SP()
        Model_Txt = Right(Hex(CustModel + &H10000), 4)
        Version_Txt = Right(Hex(CustVersion + &H10000), 4)
        CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
        If TrimOE_Enable Then Trim_Txt = Right(Hex(FacTrim + &H10000), 4)
    End Sub
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim N As Integer
        Dim StrA As String
        ' The 32-byte LCD area, bytes 48 to 79, is filled with spaces first, so positions that are
        ' not written show blanks.
        For N = 48 To 79
            BufferWholeBodyTx(N) = &H20
        Next
        Dim startI As Integer
        StrA = "DC6688F2SP"
        startI = 48
        StringToCharArray(StrA, startI)
        Call PutProjectID_to_LCD()
        ' Layout of the LCD area: model at 64 to 67, ':' at 68, version at 69 to 72, ':' at 73,
        ' checksum at 74 to 77, and a method letter at 79. Nothing here writes byte 78.
        StrA = Right(Hex(CustModel + &H10000), 4)  '4 BYTE
        startI = 64
        StringToCharArray(StrA, startI)
        BufferWholeBodyTx(68) = &H3A '":"
        StrA = Right(Hex(CustVersion + &H10000), 4)  '4 BYTE
        startI = 69
        StringToCharArray(StrA, startI)
        BufferWholeBodyTx(73) = &H3A  '":"
        StrA = Right(Hex(CheckSum(1) + &H10000), 4)   '4 BYTE
        startI = 74
        StringToCharArray(StrA, startI)
        ' The last position shows F when Trim_Method is true and O otherwise.
        If Trim_Method Then
            StrA = "F"
            startI = 79
            StringToCharArray(StrA, startI)
        Else
            StrA = "O"
            startI = 79
            StringToCharArray(StrA, startI)
        End If
    End Sub

    ''' <summary>
    ''' StrA is read as eight hex digits, taken in pairs into bytes 100 to 103, so "12345678" gives
    ''' 12, 34, 56 and 78. Byte 99 is 0 when the ID check is on. When it is off, bytes 99 to 103 are
    ''' all FF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ByVal ID_CKB As System.Windows.Forms.CheckBox)
        If ID_CKB.CheckState = System.Windows.Forms.CheckState.Checked Then
            BufferWholeBodyTx(99) = &H0
            BufferWholeBodyTx(100) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(101) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(102) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(103) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(99) = &HFF
            BufferWholeBodyTx(100) = &HFF
            BufferWholeBodyTx(101) = &HFF
            BufferWholeBodyTx(102) = &HFF
            BufferWholeBodyTx(103) = &HFF
        End If
    End Sub

    ''' <summary>
    ''' Stores the quantity, adds a checksum over bytes 128 to 253, and then copies the block 128 to
    ''' 255 to 256 to 383, so the record exists twice. When the box is unchecked, byte 97, the count
    ''' bytes and the checksum bytes are set to FF before the copy.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, ByVal QTY_CKB As System.Windows.Forms.CheckBox)
        Dim i As Long, sum As Long

        If QTY_CKB.CheckState = System.Windows.Forms.CheckState.Checked Then

            BufferWholeBodyTx(97) = &H0
            ' Adding 100000000 makes a nine-digit decimal string, and the four two-digit pairs
            ' after its leading 1 go to bytes 132 to 135. For 1234 the text is 100001234, giving
            ' pairs 00, 00, 12 and 34, each passed through Hex2Bin.
            BufferWholeBodyTx(129 + 3) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 2, 2))
            BufferWholeBodyTx(130 + 3) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 4, 2))
            BufferWholeBodyTx(131 + 3) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 6, 2))
            BufferWholeBodyTx(132 + 3) = Hex2Bin(Mid(CStr(CInt(StrA) + 100000000), 8, 2))

            ' The checksum is the sum of bytes 128 to 253 plus &HA. Only its low 16 bits are kept
            ' as four hex digits: the high byte goes to 254 and the low byte to 255.
            For i = 128 To 253
                sum += BufferWholeBodyTx(i)
            Next

            sum += (&HA)

            Dim b As String
            b = Right(Hex(sum + &H10000), 4)
            BufferWholeBodyTx(254) = Hex2Bin(Left(b, 2))
            BufferWholeBodyTx(255) = Hex2Bin(Right(b, 2))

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

    Private Sub LoadProgQty2()
        Dim i As Long

        ' For the exported file, byte 97 is &H80. The count and checksum bytes are FF, and the
        ' block is copied to 256 to 383 as in LoadProgQty.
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

    Private Function CalTimeout_DC6688F2SP(ByVal SelectWhichFrequency As Single) As Integer
        Dim TimeOut As Single
        ' For SelectWhichFrequency 4, the formula gives 0.35 + 0.727 + 3.5 = 4.577, which becomes
        ' Int(45.77) = 45. For 8 it gives 4.2135, which becomes 42.
        TimeOut = 0.35 + 0.7270000000000001 * (4 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6688F2SP = Int(TimeOut * 10)
    End Function

    ''' <summary>
    ''' Reloads up to three files in order: program, data, then custom. Empty names are skipped. It
    ''' returns on the first failure: 5 or 6 for the program check or load, 7 or 8 for the data
    ''' check or load, and 9 for the custom file. After each successful reload the customer info
    ''' texts are rebuilt, so they match the newly loaded state.
    ''' </summary>
    Public Function ReloadFile2_DC6688F2SP() As Integer
        Dim Family As String = SelectWhichFamily
        Dim Device As String = SelectWhichDevice
        Dim PartNo As String = SelectWhichPartNo2
        If SelectedFileNameProgram <> "" Then
            ' A nonzero CheckFile4 result means failure. The check is passed the program size,
            ' fill byte and Launch_Wizard.NowCheckSum(1).
            If CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) Then
                DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 5
            Else
                If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") Then
                    Return 6
                Else
                    Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram)
                End If
            End If

            UPdateCustomerInfo_DC6688F2SP()
        End If
        If SelectedFileNameData <> "" Then
            If CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) Then
                DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 7
            Else
                If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") Then
                    Return 8
                Else
                    Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData)
                End If
            End If

            UPdateCustomerInfo_DC6688F2SP()
        End If
        If SelectedFileNameCustom <> "" Then
            ' The custom file size comes from CustomFileSize for the family, device and part
            ' number read at entry.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, CustomFileSize(Family, Device, PartNo)) = 1 Then
                DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing)
                Return 9
            End If

            UPdateCustomerInfo_DC6688F2SP()
        End If
        Return Err_No_Error
    End Function

End Module
