''' <summary>
''' Reads customer information (model, version and checksum) back from up to ten devices through a
''' programmer driven by DLL, shows it in a RichTextBox, and packs the same fields into outgoing
''' byte buffers. Run_CustInfo drives the readback: it loads the programmer, saves a command buffer
''' to command.tmp, calls a device-specific DLL routine with a timeout from one of the CalTimeout_
''' functions, and then decodes read.tmp. The StoreCustomerInfo routines work the other way,
''' splitting four-digit hex text fields into single bytes inside BufferLock, BufferWholeBodyTx or a
''' profile's buffers. Most of them read and write shared variables such as Model_Txt, CheckSum and
''' BufferLock instead of their parameters, so their output depends on what was set before the call.
''' </summary>
Module CustomInfo_

    ''' <summary>
    ''' Runs in four stages: voltage check, programmer download, command 9 with readback, and
    ''' decoding of read.tmp. Any failing stage writes "Failed !!" in red and returns early. CS_RTB
    ''' receives the checksum verdict only when CS_CKB is checked.
    ''' </summary>
    Public Sub Run_CustInfo(ByRef RTB As RichTextBox, ByRef CS_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal CS_CKB As CheckBox)
        ''Uesd By 1) DC6688FL96P, 2)CB, 3)ISP

        Dim Str As String
        Dim StrUnmatch As String
        Dim StartLen As Int64
        Dim SPChoice As Integer
        Dim CalTimeout As Integer
        Dim pt As Integer

        Dim SelectWhichFamily As String = Public1.SelectWhichFamily
        Dim SelectWhichDevice As String = Public1.SelectWhichDevice
        Dim SelectWhichPartNo2 As String = Public1.SelectWhichPartNo2

        Dim BufferRead() As Byte
        Dim pntr As Long
        Dim j, pti As Int64

STEP0:
        ' A result of 1 aborts before RTB is cleared, so earlier output stays on screen.
        If CheckVoltageTextBox(VOLT_TB) = 1 Then
            Exit Sub
        End If

        Str = ""
        RTB.Text = Str
        ' StartLen is the insertion point in RTB; each InsertTextInRTB call returns the next
        ' position, and that value must be passed to the following call so the messages append in
        ' order.
        StartLen = 0


STEP1:
        Str = "1) Download to SL Programmer" & vbCrLf & "a) Driver v00000880. . .(1min 20s)"
        StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Black)
        RTB.Refresh()
        ' DoEvents lets the form repaint the progress text before the long blocking download
        ' starts.
        Application.DoEvents()
        pt = DLL.OpenDevice(B_Description, B_Serial, 2)
        If (pt = 0) Then
            ' A zero result from the ID file skips the program file and is reported as Done. Only
            ' a nonzero result leads to loading the program file, where zero means success.
            If (DLL.XilinxPROM("SettingFile\0x00000880\SL_0x00000880-ID.tmp", 1) <> 0) Then
                If (DLL.XilinxPROM("SettingFile\0x00000880\SL_0x00000880-program.tmp", 1) = 0) Then
                    Str = "Done !!"
                    StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Blue)
                Else
                    Str = "Failed !!"
                    StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Red)
                    DLL.CloseDevice() 'close programmer
                    Exit Sub
                End If
            Else
                Str = "Done !!"
                StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Blue)
            End If
        Else
            ' The open failed, so ShowErrA reports the code and no CloseDevice is needed.
            ShowErrA(pt, MSG_ISPBoard, True)
            Str = "Failed !!"
            StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Red)
            Exit Sub
        End If
        RTB.Refresh()
        ' The programmer is reset and closed after the download; stage 2 opens it again.
        DLL.ResetXilinx(20, 1300) 'reset Xilinx
        DLL.CloseDevice() 'close programmer


STEP2:
        Str = vbCrLf & vbCrLf & "2) Get Customer Information" & vbCrLf & "Retrieving. . ."
        StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' BufferLock is built for command 9 and saved to command.tmp before the device is opened.
        ' The same 9 is the first argument of every hardware_settings call below.
        CommandCalBufferLock(9)
        Public1.SaveFile("command.tmp", Public1.ProgramDirectoryPath, BufferLock)

        pt = DLL.OpenDevice(B_Description, B_Serial, 2) 'open programmer
        If (pt = 0) Then
            ' Chooses a timeout function and a DLL entry by family, then device, then part number.
            ' Every call exchanges data through write.tmp and read.tmp. A new part must be added
            ' here: a combination not listed makes no DLL call and leaves SPChoice at its initial
            ' 0.
            If (SelectWhichFamily = "DC6288") Then
                If (SelectWhichDevice = "DC6288FT") Then
                    CalTimeout = CalTimeout_DC6688FL96X_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                ElseIf (SelectWhichDevice = "DC6288FO") Then
                    CalTimeout = CalTimeout_DC6688FL96X_V(SelectWhichFrequency)
                    Select Case SelectWhichPartNo2
                        Case "DC6288FO32(TC_12)"
                            SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                    End Select
                End If
            ElseIf SelectWhichFamily = "DC6388" Then
                If (SelectWhichDevice = "DC6388F30") Then
                    CalTimeout = CalTimeout_DC6688FSB_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                ElseIf (SelectWhichDevice = "DC6388FL32") Then
                    CalTimeout = CalTimeout_DC6688FL32E_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                ElseIf (SelectWhichDevice = "DC6388FD") Then
                    CalTimeout = CalTimeout_DC6688FL32E_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                End If
            ElseIf SelectWhichFamily = "DC6688" Then
                If (SelectWhichDevice = "DC6688BT") Then  ' 96 pt
                    CalTimeout = CalTimeout_DC6688FL96X_V(SelectWhichFrequency)
                    Select Case SelectWhichPartNo2
                        Case "DC6688BT32UL", "DC6688BT96UZ"
                            SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                    End Select
                ElseIf (SelectWhichDevice = "DC6688FLP") Then
                    CalTimeout = CalTimeout_DC6688FL96X_V(SelectWhichFrequency)
                    Select Case SelectWhichPartNo2
                        Case "DC6688FL96P(TC_A4)"
                            SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                        Case "DC6688FL64P"
                            SPChoice = DLL.hardware_settings_usb_DC6688FLX(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                        Case "DC6688FL48P"
                            SPChoice = DLL.hardware_settings_usb_DC6688FLX(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                    End Select
                ElseIf (SelectWhichDevice = "DC6688F2STR" Or SelectWhichDevice = "DC6688F2T") Then  'Original And Test Model
                    CalTimeout = CalTimeout_DC6688F2T_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                ElseIf (SelectWhichDevice = "DC6688F2SER") Then
                    CalTimeout = CalTimeout_DC6688F2T_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                ElseIf (SelectWhichDevice = "DC6688FLT") Then
                    CalTimeout = CalTimeout_DC6688FL96X_V(SelectWhichFrequency)
                    Select Case SelectWhichPartNo2
                        Case "DC6688FL96TH4", "DC6688FL32TH6(ES_B6)", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                            SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                        Case "DC6688FL96TE/TET"
                            SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                        Case "DC6688FL64TE/TET"
                            SPChoice = DLL.hardware_settings_usb_DC6688FLX(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                        Case "DC6688FL48T/TT"
                            SPChoice = DLL.hardware_settings_usb_DC6688FLX(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                    End Select
                ElseIf (SelectWhichDevice = "DC6688FLE") Then
                    ' For DC6688FLE the timeout depends on the part group: 96/64 parts use the
                    ' FL96X formula and 32/16 parts use the FL32E formula.
                    If (SelectWhichPartNo2 = "DC6688FL96E/ET" Or SelectWhichPartNo2 = "DC6688FL64E/ET/EE/EET") Then
                        CalTimeout = CalTimeout_DC6688FL96X_V(SelectWhichFrequency)
                    ElseIf (SelectWhichPartNo2 = "DC6688FL32E/ET" Or SelectWhichPartNo2 = "DC6688FL16E/ET") Then
                        CalTimeout = CalTimeout_DC6688FL32E_V(SelectWhichFrequency)
                    End If
                    SPChoice = DLL.hardware_settings_usb_01(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp", 0)
                ElseIf SelectWhichDevice = "DC6688FLX" Then
                    CalTimeout = CalTimeout_DC6688FLX_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_DC6688FLX(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                ElseIf SelectWhichDevice = "DC6688FSX" Then
                    CalTimeout = CalTimeout_DC6688FSX_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_DC6688FSX(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                ElseIf (SelectWhichDevice = "DC6688F2SEN" Or SelectWhichDevice = "DC6688F2SCN") Then
                    CalTimeout = CalTimeout_DC6688F2SCN_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_DC6688F2SCN(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                ElseIf (SelectWhichDevice = "DC6688FLB") Then
                    CalTimeout = CalTimeout_DC6688FLB_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_DC6688FLB(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                ElseIf (SelectWhichDevice = "DC6688FST" Or SelectWhichDevice = "DC6688FSE" Or SelectWhichDevice = "DC6688FSB") Then
                    CalTimeout = CalTimeout_DC6688FSB_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_DC6688FSB(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                ElseIf (SelectWhichDevice = "DC6688F05S") Then
                    CalTimeout = CalTimeout_DC6688F05S_V(SelectWhichFrequency)
                    SPChoice = DLL.hardware_settings_usb_DC6688F05S(9, MSG_ISPBoard, CalTimeout, 0, "write.tmp", "read.tmp")
                End If
            End If
            ' A nonzero DLL result counts as failure. The Xilinx is reset and the programmer is
            ' closed before returning, so the next run can open it again.
            If (SPChoice <> 0) Then
                DLL.ResetXilinx(20, 1300) 'reset Xilinx
                DLL.CloseDevice() 'close programmer
                Str = "Failed !!"
                StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Red)
                RTB.Refresh()
                Exit Sub
            End If
        Else
            ShowErrA(pt, MSG_ISPBoard, True)
            Str = "Failed !!"
            StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Red)
            RTB.Refresh()
            Exit Sub
        End If
        ' The success path closes the programmer without a reset.
        DLL.CloseDevice() 'close programmer

        ' BufferRead must hold at least 61 bytes, because byte 60 is read as a status. Any nonzero
        ' value there ends the method silently, leaving "Retrieving. . ." as the last text.
        BufferRead = Public1.ReadBinaryToBuffer(2, 60, "read.tmp", "")
        pntr = 60
        If (BufferRead(pntr) <> 0) Then
            Exit Sub
        End If
        StrUnmatch = "Unmatch device: "
        pti = 0
        Str = ""
        ' Bytes 0 to 59 hold ten six-byte records, each made of model, version and checksum stored
        ' low byte first. For j = 3, pti = 12, so the model prints byte 13 and then byte 12.
        For j = 1 To 10
            pti = (j - 1) * 6
            ' Adding 256 before Hex keeps two digits per byte: 0x0A + 256 = 0x10A, Hex gives
            ' "10A", and Right(…, 2) gives "0A".
            Str = Str & vbCrLf & vbCrLf & "Device " & j & ":" & vbCrLf & "Model: " & _
                                                                                Microsoft.VisualBasic.Right(Hex(BufferRead(pti + 1) + 256), 2) & _
                                                                                Microsoft.VisualBasic.Right(Hex(BufferRead(pti) + 256), 2) & _
                                              vbCrLf & "Version: " & _
                                                                                Microsoft.VisualBasic.Right(Hex(BufferRead(pti + 3) + 256), 2) & _
                                                                                Microsoft.VisualBasic.Right(Hex(BufferRead(pti + 2) + 256), 2) & _
                                              vbCrLf & "Checksum: " & _
                                                                                Microsoft.VisualBasic.Right(Hex(BufferRead(pti + 5) + 256), 2) & _
                                                                                Microsoft.VisualBasic.Right(Hex(BufferRead(pti + 4) + 256), 2)

            If (CS_CKB.CheckState = CheckState.Checked) Then
                ' CheckSum(1) plus 65536 is padded to four hex digits. For 0x1A2B this gives
                ' "1A2B", which matches only when byte pti+5 is 0x1A and byte pti+4 is 0x2B. Hex
                ' produces uppercase on both sides.
                If (Microsoft.VisualBasic.Right(Hex(CheckSum(1) + 65536), 4) <> Microsoft.VisualBasic.Right(Hex(BufferRead(pti + 5) + 256), 2) & _
                                                                        Microsoft.VisualBasic.Right(Hex(BufferRead(pti + 4) + 256), 2)) Then
                    ' StrUnmatch still equal to its prefix means this is the first mismatch, so it
                    ' gets no leading comma. For example, devices 2 and 7 give "Unmatch device: 2,
                    ' 7".
                    If StrUnmatch = "Unmatch device: " Then
                        StrUnmatch = StrUnmatch & j
                    Else
                        StrUnmatch = StrUnmatch & ", " & j
                    End If
                End If
            End If

        Next
        ' All ten records are built in Str and inserted in a single call after the loop.
        StartLen = Public1.InsertTextInRTB(RTB, StartLen, Str, Color.Black)
        RTB.Refresh()
        ' Moves the caret to the end of the inserted text.
        RTB.SelectionStart = StartLen
        RTB.Refresh()
        Application.DoEvents()


        If (CS_CKB.CheckState = Windows.Forms.CheckState.Checked) Then
            ' StartLen is reused from 0 for CS_RTB, because RTB receives no more output after this
            ' point.
            CS_RTB.Text = ""
            StartLen = 0
            ' An unchanged prefix means no device mismatched, so "Success" is shown in black.
            ' Otherwise the list of device numbers is shown in red.
            If (StrUnmatch = "Unmatch device: ") Then
                StrUnmatch = "Success"
                StartLen = Public1.InsertTextInRTB(CS_RTB, StartLen, StrUnmatch, Color.Black)
            Else
                StartLen = Public1.InsertTextInRTB(CS_RTB, StartLen, StrUnmatch, Color.Red)
            End If
            CS_RTB.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Each CalTimeout function scales a per-device coefficient by 12 divided by the frequency,
    ''' adds 3.5, multiplies by 10 and truncates. A frequency of 0 gives Infinity, and CInt then
    ''' throws an OverflowException.
    ''' </summary>
    Private Function CalTimeout_DC6688FL32E_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' At a frequency of 12: 2.86 + 3.5 = 6.36, and Int(63.6) returns 63. At 6: 5.72 + 3.5 =
        ' 9.22, which gives 92.
        LcalSpeed = 2.86 * (12 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    Private Function CalTimeout_DC6688F2T_V(ByVal SelectWhichFrequency As Single) As Integer
        ' Returns a fixed 100 whatever the frequency.
        Return 100
    End Function

    Private Function CalTimeout_DC6688FSX_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' At a frequency of 12: 4.098 + 3.5 = 7.598, which gives 75.
        LcalSpeed = 4.098 * (12 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    Private Function CalTimeout_DC6688FSB_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' At a frequency of 12: 0.34 + 1.975 + 3.5 = 5.815, which gives 58.
        LcalSpeed = 0.34 + 1.975 * (12 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    Private Function CalTimeout_DC6688FLX_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' At a frequency of 12: 4.22 + 3.5 = 7.72, which gives 77.
        LcalSpeed = 4.22 * (12 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    Private Function CalTimeout_DC6688FLB_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' Same formula as CalTimeout_DC6688FL32E_V.
        LcalSpeed = 2.86 * (12 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    Private Function CalTimeout_DC6688FL96X_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' At a frequency of 12: 5.32 + 3.5 = 8.82, which gives 88. At 6: 10.64 + 3.5 = 14.14,
        ' which gives 141.
        LcalSpeed = 5.32 * (12 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    Private Function CalTimeout_DC6688F2SCN_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' Same formula as CalTimeout_DC6688FL32E_V.
        LcalSpeed = 2.86 * (12 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    Private Function CalTimeout_DC6688F05S_V(ByVal SelectWhichFrequency As Single) As Integer
        Dim LcalSpeed As Single
        ' Uses 4 as the reference instead of 12. At a frequency of 4: 0.682 + 3.5 = 4.182, which
        ' gives 41.
        LcalSpeed = 0.682 * (4 / SelectWhichFrequency) + 3.5
        Return CInt(Int(LcalSpeed * 10))
    End Function

    ''' <summary>
    ''' Stores only the checksum. Indexes 3 to 6 are filled with 0xFF, and indexes 0 to 2, 9 and 10
    ''' keep their earlier values, or 0 if the array was just grown.
    ''' </summary>
    Public Sub StoreCustomerInfo5_ISP_bySPI(ByRef Profile As Public1.ProjectProfile)
        Dim TempByteCheckSum() As Byte
        ReDim Preserve Profile.eFile.eBufferLock(0 To 10)
        ' On a little-endian machine element 0 is the low byte, so index 7 receives the low byte
        ' and index 8 the high byte.
        TempByteCheckSum = BitConverter.GetBytes(Profile.eMVC.eCheckSum(5))
        Profile.eFile.eBufferLock(3) = &HFF
        Profile.eFile.eBufferLock(4) = &HFF
        Profile.eFile.eBufferLock(5) = &HFF
        Profile.eFile.eBufferLock(6) = &HFF
        Profile.eFile.eBufferLock(7) = TempByteCheckSum(0)
        Profile.eFile.eBufferLock(8) = TempByteCheckSum(1)
    End Sub


    ''' <summary>
    ''' The 0xFF in byte 2 keeps leading zeros in the last four hex digits. With coef 0x00 and trim
    ''' 0x05, the value 0x00FF0005 gives Hex "FF0005", and Right(…, 4) returns "0005".
    ''' </summary>
    Public Sub TrimByte2Int32(ByRef Profile As Public1.ProjectProfile)
        Dim TempByte(0 To 4) As Byte
        TempByte(3) = 0
        TempByte(2) = &HFF
        TempByte(1) = Profile.eTrimIC.eTempCoef
        TempByte(0) = Profile.eTrimIC.eTrimmedValue
        ' ToInt32 reads bytes 0 to 3 low first, so coef 0x12 and trim 0x34 give "1234": coef is
        ' the high byte and trim the low byte.
        Profile.eMVC.eTrim_Txt = Microsoft.VisualBasic.Right(Hex(BitConverter.ToInt32(TempByte, 0)), 4)
    End Sub

    ''' <summary>
    ''' Resets eBufferCustInfo(0 to 12) to 0xFF, then writes the low byte of the model into
    ''' eBufferLock(3), which is not resized here and so must already exist. The remaining fields go
    ''' into eBufferCustInfo.
    ''' </summary>
    Public Sub StoreCustomerInfo4_ISP_bySL(ByRef Profile As Public1.ProjectProfile)
        Dim j As Int64
        ReDim Preserve Profile.eFile.eBufferCustInfo(0 To 12)
        For j = 0 To 12
            Profile.eFile.eBufferCustInfo(j) = &HFF
        Next
        Profile.eFile.eBufferLock(3) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eModel_Txt, 2))
        ' With eModel_Txt "12AB", "AB" goes to eBufferLock(3) and "12" to eBufferCustInfo(0). The
        ' version, checksum and trim fields follow as low/high pairs at indexes 1 to 6.
        Profile.eFile.eBufferCustInfo(0) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eModel_Txt, 2))
        Profile.eFile.eBufferCustInfo(1) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eVersion_Txt, 2))
        Profile.eFile.eBufferCustInfo(2) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eVersion_Txt, 2))
        Profile.eFile.eBufferCustInfo(3) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eCheckSum_Txt, 2))
        Profile.eFile.eBufferCustInfo(4) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eCheckSum_Txt, 2))
        Profile.eFile.eBufferCustInfo(5) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eTrim_Txt, 2))
        Profile.eFile.eBufferCustInfo(6) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eTrim_Txt, 2))
    End Sub

    ''' <summary>
    ''' Like StoreCustomerInfo2_ISP_bySPI, but it grows BufferLock to 18 elements and adds seven
    ''' OTP_CTRL bytes at indexes 11 to 17. Indexes 0 to 2 keep their values.
    ''' </summary>
    Public Sub StoreCustomerInfo3_ISP_bySPI()
        ReDim Preserve BufferLock(0 To 17)
        ' Each text field is expected to hold four hex digits. Right(…, 2) supplies the low byte
        ' at the even-numbered index's partner position, and Left(…, 2) the high byte at the next
        ' index.
        BufferLock(3) = Hex2Bin(Microsoft.VisualBasic.Right(Model_Txt, 2))
        BufferLock(4) = Hex2Bin(Microsoft.VisualBasic.Left(Model_Txt, 2))
        BufferLock(5) = Hex2Bin(Microsoft.VisualBasic.Right(Version_Txt, 2))
        BufferLock(6) = Hex2Bin(Microsoft.VisualBasic.Left(Version_Txt, 2))
        BufferLock(7) = Hex2Bin(Microsoft.VisualBasic.Right(CheckSum_Txt, 2))
        BufferLock(8) = Hex2Bin(Microsoft.VisualBasic.Left(CheckSum_Txt, 2))
        BufferLock(9) = Hex2Bin(Microsoft.VisualBasic.Right(Trim_Txt, 2))
        BufferLock(10) = Hex2Bin(Microsoft.VisualBasic.Left(Trim_Txt, 2))
        BufferLock(11) = OTP_CTRL(1)
        BufferLock(12) = OTP_CTRL(2)
        BufferLock(13) = OTP_CTRL(3)
        BufferLock(14) = OTP_CTRL(4)
        BufferLock(15) = OTP_CTRL(5)
        BufferLock(16) = OTP_CTRL(6)
        BufferLock(17) = OTP_CTRL(7)
    End Sub

    ''' <summary>
    ''' Profile-based form of the parameterless overload below. It writes eBufferLock(3 to 10) from
    ''' the profile's eMVC text fields, low byte first.
    ''' </summary>
    Public Sub StoreCustomerInfo2_ISP_bySPI(ByRef Profile As Public1.ProjectProfile)
        ReDim Preserve Profile.eFile.eBufferLock(0 To 10)
        Profile.eFile.eBufferLock(3) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eModel_Txt, 2))
        Profile.eFile.eBufferLock(4) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eModel_Txt, 2))
        Profile.eFile.eBufferLock(5) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eVersion_Txt, 2))
        Profile.eFile.eBufferLock(6) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eVersion_Txt, 2))
        Profile.eFile.eBufferLock(7) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eCheckSum_Txt, 2))
        Profile.eFile.eBufferLock(8) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eCheckSum_Txt, 2))
        Profile.eFile.eBufferLock(9) = Hex2Bin(Microsoft.VisualBasic.Right(Profile.eMVC.eTrim_Txt, 2))
        Profile.eFile.eBufferLock(10) = Hex2Bin(Microsoft.VisualBasic.Left(Profile.eMVC.eTrim_Txt, 2))
    End Sub

    Public Sub StoreCustomerInfo2_ISP_bySPI()
        ' ReDim Preserve to 0 to 10 keeps indexes 0 to 2 and discards any elements above 10, such
        ' as the OTP bytes written by StoreCustomerInfo3_ISP_bySPI.
        ReDim Preserve BufferLock(0 To 10)
        BufferLock(3) = Hex2Bin(Microsoft.VisualBasic.Right(Model_Txt, 2))
        BufferLock(4) = Hex2Bin(Microsoft.VisualBasic.Left(Model_Txt, 2))
        BufferLock(5) = Hex2Bin(Microsoft.VisualBasic.Right(Version_Txt, 2))
        BufferLock(6) = Hex2Bin(Microsoft.VisualBasic.Left(Version_Txt, 2))
        BufferLock(7) = Hex2Bin(Microsoft.VisualBasic.Right(CheckSum_Txt, 2))
        BufferLock(8) = Hex2Bin(Microsoft.VisualBasic.Left(CheckSum_Txt, 2))
        BufferLock(9) = Hex2Bin(Microsoft.VisualBasic.Right(Trim_Txt, 2))
        BufferLock(10) = Hex2Bin(Microsoft.VisualBasic.Left(Trim_Txt, 2))
    End Sub

    Public Sub StoreCustomerInfo_ISP_bySPI()
        ' Shrinking to 0 to 8 drops the trim bytes at 9 and 10 if an earlier call wrote them.
        ReDim Preserve BufferLock(0 To 8)
        BufferLock(3) = Hex2Bin(Microsoft.VisualBasic.Right(Model_Txt, 2))
        BufferLock(4) = Hex2Bin(Microsoft.VisualBasic.Left(Model_Txt, 2))
        BufferLock(5) = Hex2Bin(Microsoft.VisualBasic.Right(Version_Txt, 2))
        BufferLock(6) = Hex2Bin(Microsoft.VisualBasic.Left(Version_Txt, 2))
        BufferLock(7) = Hex2Bin(Microsoft.VisualBasic.Right(CheckSum_Txt, 2))
        BufferLock(8) = Hex2Bin(Microsoft.VisualBasic.Left(CheckSum_Txt, 2))
    End Sub

    ''' <summary>
    ''' Writes only the checksum, high byte first, into BufferWholeBodyTx. The array is not resized,
    ''' so it must already hold at least 64 elements.
    ''' </summary>
    Public Sub StoreCustomerInfo1_ISP_bySPI()
        ' Adding 65536 pads Hex to four digits, so the high byte lands in 62 and the low in 63.
        BufferWholeBodyTx(62) = Hex2Bin(Microsoft.VisualBasic.Mid(Microsoft.VisualBasic.Right(Hex(CheckSum(1) + 65536), 4), 1, 2))
        ' A checksum above 0xFFFF keeps only its low 16 bits: 0x12345 + 65536 = 0x22345, Hex gives
        ' "22345", and Right(…, 4) gives "2345".
        BufferWholeBodyTx(63) = Hex2Bin(Microsoft.VisualBasic.Mid(Microsoft.VisualBasic.Right(Hex(CheckSum(1) + 65536), 4), 3, 2))
    End Sub

    Public Sub StoreCustomerInfoA_SL_V2_0()
        ' Same checksum split as StoreCustomerInfo1_ISP_bySPI, placed at 1086 and 1087, so the
        ' buffer needs at least 1088 elements.
        BufferWholeBodyTx(1086) = Hex2Bin(Microsoft.VisualBasic.Mid(Microsoft.VisualBasic.Right(Hex(CheckSum(1) + 65536), 4), 1, 2))
        BufferWholeBodyTx(1087) = Hex2Bin(Microsoft.VisualBasic.Mid(Microsoft.VisualBasic.Right(Hex(CheckSum(1) + 65536), 4), 3, 2))
    End Sub

    Public Sub StoreCustomerInfoB_SL_V2_0()
        ' Unlike the BufferLock routines, these fields are stored high byte first: model "12AB"
        ' gives 0x12 at index 0 and 0xAB at index 1.
        BufferWholeBodyTx(0) = Hex2Bin(Microsoft.VisualBasic.Left(Model_Txt, 2))
        BufferWholeBodyTx(1) = Hex2Bin(Microsoft.VisualBasic.Right(Model_Txt, 2))
        BufferWholeBodyTx(2) = Hex2Bin(Microsoft.VisualBasic.Left(Version_Txt, 2))
        BufferWholeBodyTx(3) = Hex2Bin(Microsoft.VisualBasic.Right(Version_Txt, 2))
        BufferWholeBodyTx(4) = Hex2Bin(Microsoft.VisualBasic.Left(CheckSum_Txt, 2))
        BufferWholeBodyTx(5) = Hex2Bin(Microsoft.VisualBasic.Right(CheckSum_Txt, 2))
    End Sub

    Public Sub StoreCustomerInfoB_SL_V2_0(ByRef BufferA() As Byte, ByVal StrAddr As Int32)
        ' Writes the same six high-first bytes starting at StrAddr. The caller must make sure
        ' StrAddr + 5 is within BufferA.
        BufferA(StrAddr + 0) = Hex2Bin(Microsoft.VisualBasic.Left(Model_Txt, 2))
        BufferA(StrAddr + 1) = Hex2Bin(Microsoft.VisualBasic.Right(Model_Txt, 2))
        BufferA(StrAddr + 2) = Hex2Bin(Microsoft.VisualBasic.Left(Version_Txt, 2))
        BufferA(StrAddr + 3) = Hex2Bin(Microsoft.VisualBasic.Right(Version_Txt, 2))
        BufferA(StrAddr + 4) = Hex2Bin(Microsoft.VisualBasic.Left(CheckSum_Txt, 2))
        BufferA(StrAddr + 5) = Hex2Bin(Microsoft.VisualBasic.Right(CheckSum_Txt, 2))
    End Sub

    Public Sub StoreCustomerInfoB_SL_V2_0(ByRef ProfileTarget As Public1.ProjectProfile, ByRef ProfileController As Public1.ProjectProfile, ByVal StrAddr As Int32)
        ' Reads the text fields from ProfileTarget and writes them into ProfileController's
        ' eBufferWholeBodyTx, so two profiles can be combined without touching the shared buffers.
        ProfileController.eFile.eBufferWholeBodyTx(StrAddr + 0) = Hex2Bin(Microsoft.VisualBasic.Left(ProfileTarget.eMVC.eModel_Txt, 2))
        ProfileController.eFile.eBufferWholeBodyTx(StrAddr + 1) = Hex2Bin(Microsoft.VisualBasic.Right(ProfileTarget.eMVC.eModel_Txt, 2))
        ProfileController.eFile.eBufferWholeBodyTx(StrAddr + 2) = Hex2Bin(Microsoft.VisualBasic.Left(ProfileTarget.eMVC.eVersion_Txt, 2))
        ProfileController.eFile.eBufferWholeBodyTx(StrAddr + 3) = Hex2Bin(Microsoft.VisualBasic.Right(ProfileTarget.eMVC.eVersion_Txt, 2))
        ProfileController.eFile.eBufferWholeBodyTx(StrAddr + 4) = Hex2Bin(Microsoft.VisualBasic.Left(ProfileTarget.eMVC.eCheckSum_Txt, 2))
        ProfileController.eFile.eBufferWholeBodyTx(StrAddr + 5) = Hex2Bin(Microsoft.VisualBasic.Right(ProfileTarget.eMVC.eCheckSum_Txt, 2))
    End Sub
End Module
