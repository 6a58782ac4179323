''' <summary>
''' Drives a programmer board through reading, building, downloading and checking a 1024-byte
''' configuration image for three chip variants, and reports progress into a RichTextBox.
''' RunT_DC6688FL96TE reloads the selected files and then picks a path by MSG_ISPBoard: the Run2
''' path (USB/SLP boards) or the Run3 path (EDP board). All steps share module-level state:
''' BufferWholeBodyTx, BufferLock, ProgUserID, AutoResult and the files write.tmp, read.tmp and
''' command.tmp. Each hardware step writes command.tmp and write.tmp, opens the device, runs one
''' numbered command, closes the device and reads read.tmp back. AutoResult ends at 0 for success, 1
''' for a verify or check failure, 2 for a failed hardware command and 3 when the device cannot be
''' opened.
''' </summary>
Module AutoDC6688FL96TE
    Function RunT_DC6688FL96TE(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox,
                           QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short) As Integer
        Dim i32 As Integer

        ' AutoResult is reset here because every later step only sets it on failure, and the value
        ' left at the end is what this function returns.
        AutoResult = 0

        ' A nonzero code (1 to 5) from the reload is returned as is, so callers see file errors
        ' and hardware results in the same Integer.
        i32 = ReloadFile2_DC6688FL96TE()
        If i32 Then Return i32

        ' A board name matching neither branch runs no step, so the function returns 0 with
        ' nothing done.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_DC6688FL96TE(Auto_RTB, PLK_CKB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688FL96TE(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If
        Return AutoResult
    End Function

    Sub Run2_DC6688FL96TE(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox,
                           QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short)

        ' AutolCurPos is the insert position in the RichTextBox, carried from step to step so each
        ' message lands after the previous one.
        AutolCurPos = 0
        ' With GenTmp set, only write.tmp is built and no device is touched; ProgUserID is then
        ' forced to &HFF, because there is no device to read it from.
        If Not CBool(GenTmp) Then
            ' The read step runs first because it sets ProgUserID from the device, and P1 later
            ' writes that value to byte 31. It also overwrites write.tmp with a blank buffer,
            ' which is why write.tmp is saved again below.
            AutolCurPos = Run2_DC6688FL96TE_P4(AutolCurPos, RTB)
            If AutoResult Then Exit Sub

            ' The image is cleared after the read step and before P1 fills it, so bytes that P1
            ' does not write keep the cleared value.
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

            If Run2_DC6688FL96TE_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
                ' write.tmp is saved first because OwTmpF and the download step both work on that
                ' file.
                If Not OwTmpF() Then Exit Sub

                ' On early exit P2 returns 0, and this assignment then sets AutolCurPos back to 0
                ' even though P2 received it ByRef.
                AutolCurPos = Run2_DC6688FL96TE_P2(AutolCurPos, RTB)
                ' The IC is only programmed after a clean image download, and only when the caller
                ' asks for it.
                If (AutoResult = 0) And ProgIC Then
                    AutolCurPos = Run2_DC6688FL96TE_P3(AutolCurPos, RTB, item)
                End If
            End If

        Else
            ProgUserID = &HFF
            ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

            If Run2_DC6688FL96TE_P1(TB, PLK_CKB, CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then
                SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills BufferWholeBodyTx with the settings image from the form controls and shared
    ''' selections. It returns False, with AutoResult = 1, only when the voltage box fails its
    ''' check. Callers must clear the buffer first, because some fields are written only on some
    ''' branches.
    ''' </summary>
    Private Function Run2_DC6688FL96TE_P1(VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox,
                           QTY_CKB As CheckBox, BUZ_CKB As CheckBox) As Boolean

        Dim StrA As String
        Dim DevAct As Long, Count As Long

        If CheckVoltageTextBox(VOLT_TB) = 1 Then

            Run2_DC6688FL96TE_P1 = False
            AutoResult = 1

        Else

            ' Byte 40 defaults to &H33 and becomes 0 when the lock box is checked.
            BufferWholeBodyTx(40) = &H33
            If PLK_CKB.CheckState = CheckState.Checked Then BufferWholeBodyTx(40) = &H0

            ' A part name not listed here leaves byte 8 as the cleared buffer left it.
            Select Case SelectWhichPartNo2
                Case "DC6688FL96TE/TET" : BufferWholeBodyTx(&H8) = &HF
                Case "DC6688FL64TE/TET" : BufferWholeBodyTx(&H8) = &HD
                Case "DC6688FL48T/TT" : BufferWholeBodyTx(&H8) = &HD
            End Select

            ' Ten slots from &H10 to &H19 mark active devices. With DevAct = 3, bytes &H10..&H12
            ' become 0 and &H13..&H19 become &HFF. When DevAct is 10 or more, the second loop
            ' writes nothing.
            DevAct = CLng(DEV_CBB.SelectedItem)

            Count = 0
            Do While Count < DevAct
                BufferWholeBodyTx(&H10 + Count) = 0
                Count = Count + 1
            Loop
            Do While Count < 10
                BufferWholeBodyTx(&H10 + Count) = &HFF
                Count = Count + 1
            Loop

            LoadClockSelectionToWholwBodyTx()

            StoreCustomerInfoB_SL_V2_0()

            LoadLCDisplayToWholwBodyTx()

            'Program V33, program V18
            BufferWholeBodyTx(80) = LoadProgramVoltage(ProgramVoltage)

            'Clock frequency
            Count = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
            ' The +&H10000 pads the hex text so the two Mid/Right cuts are fixed. For Count =
            ' &H1234, Hex gives "11234", so "12" goes to &H58 and "34" to &H59, high byte first.
            ' This holds for values below &H10000.
            BufferWholeBodyTx(&H58) = Hex2Bin(Mid(Hex(Int(Count) + &H10000), &H2, &H2))
            BufferWholeBodyTx(&H59) = Hex2Bin(Right(Hex(Int(Count) + &H10000), &H2))

            ' Quantity and ID fields are only filled for these two accounts; for any other login
            ' they keep the cleared value.
            If frm_login.Account = "develop" Or frm_login.Account = "qauser" Then
                StrA = QTY_TB.Text
                LoadProgQty(StrA, QTY_CKB)
            End If
            If frm_login.Account = "develop" Or frm_login.Account = "qauser" Then
                StrA = MSK_TB.Text
                LoadCheckID(StrA, ID_CKB)
            End If

            ' ProgUserID comes from the device read in P4, or is &HFF when only generating the
            ' file.
            BufferWholeBodyTx(31) = ProgUserID

            ' The buzzer flag is &HFF when checked and &H55 when not.
            If BUZ_CKB.Checked = True Then
                BufferWholeBodyTx(&H55) = &HFF
            Else
                BufferWholeBodyTx(&H55) = &H55
            End If

            PROG_PinLocation()

            BufferWholeBodyTx(&H54) = &HD5
            BufferWholeBodyTx(&H56) = &H14

            ' The signature and project ID are written last, after every other field of the image
            ' is in place.
            PutSignature()
            PutProjectID()

            Run2_DC6688FL96TE_P1 = True
        End If
    End Function

    ''' <summary>
    ''' Downloads write.tmp as the image to the board with command 7, then reads it back and
    ''' compares. It returns the new text position on success. On any failure it exits early, sets
    ''' AutoResult and returns 0.
    ''' </summary>
    Private Function Run2_DC6688FL96TE_P2(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long

        Dim Tmp As Integer, VerifyResult As Long, DropDownB As String, Den As Integer

        ' Clearing the box here means output from the earlier read step is not shown alongside
        ' this step's messages.
        RTB.Text = ""

        ' DN_mcs_A runs before the image download and can itself set AutoResult, which stops this
        ' step.
        DN_mcs_A("v00001050", "SettingFile\0x00001050\SL_0x00001050-ID.tmp", "SettingFile\0x00001050\SL_0x00001050-program.tmp", AutoResult, lCurPos, RTB, B_Description, B_Serial)
        If AutoResult Then Exit Function

        DropDownB = vbCrLf & vbCrLf & "b) Image File" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . .(25seconds)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Black)
        ' Refresh and DoEvents let the message show during the long blocking hardware call that
        ' follows.
        RTB.Refresh()
        Application.DoEvents()

        ' command.tmp must hold the command buffer for command 1 before the device is opened.
        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        Dim Size As Long
        ' Size is taken from the write.tmp that Run2 just saved; the read-back and verify ranges
        ' below depend on it.
        Size = FileLen("write.tmp")

        Den = OpenDevice(B_Description, B_Serial, 2)

        ' A nonzero open result means the board could not be reached, which is reported as
        ' AutoResult 3 and not as a command failure.
        If Den Then ShowErrA(Den, MSG_ISPBoard, True) : DropDownB = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Red) : RTB.Refresh() : AutoResult = 3 : Exit Function
        Dim tmp_var As String
        tmp_var = SelectWhichPartNo2
        ' The 96-pin part uses a different hardware routine from the other two; all three send the
        ' same command number.
        Select Case tmp_var
            Case "DC6688FL96TE/TET"
                Tmp = hardware_settings_usb_01(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp", 0)
            Case "DC6688FL64TE/TET"
                Tmp = hardware_settings_usb_DC6688FLX(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            Case "DC6688FL48T/TT"
                Tmp = hardware_settings_usb_DC6688FLX(7, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
        End Select

        ' A failed command closes the device before exiting so the next attempt can open it again.
        If Tmp Then DropDownB = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Red) : RTB.Refresh() : AutoResult = 2 : CloseDevice() : Exit Function

        ' The board is given fixed pauses and a reset before the device is closed and read.tmp is
        ' read.
        System.Threading.Thread.Sleep(1300)
        ResetXilinx(20, 1300)
        CloseDevice()

        Dim CheckTag() As Byte, i As Long

        ' The element at index Size, just past the data, is used as a failure flag; any nonzero
        ' value there is treated as a bad read.
        CheckTag = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Size, "read.tmp", "")
        i = Size
        If CheckTag(i) Then AutoResult = 1 : Exit Function

        ' The whole image is compared, bytes 0 to Size-1, with Size/16 as the first argument; for
        ' a 1024-byte file that is 64.
        VerifyResult = DC_Verify(Size / 16, "write.tmp", "read.tmp", 0, Size - 1, 1)

        DropDownB = vbCrLf & vbCrLf & "Verifying Image File. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Black)
        If VerifyResult = 0 Then
            DropDownB = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Blue)
        Else
            DropDownB = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Red)
        End If

        If VerifyResult Then AutoResult = 1 : Exit Function

        ' A log entry is only added when every step of the download succeeded.
        If AutoResult = 0 Then Add_LogFile()

        RTB.Refresh()
        Application.DoEvents()

        Run2_DC6688FL96TE_P2 = lCurPos
    End Function

    ''' <summary>
    ''' Programs the chip using item both as the command buffer selector and as the hardware command
    ''' number, with a timeout from the clock frequency. Success is only shown as text, because the
    ''' result is checked on the board's LED.
    ''' </summary>
    Private Function Run2_DC6688FL96TE_P3(ByRef lCurPos As Long, ByRef RTB As RichTextBox, item As Short) As Long
        Dim Result As Integer
        Dim DropDownB As String, Den As Integer, m3 As Integer

        DropDownB = vbCrLf & vbCrLf & "2) Programming IC" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Black)
        RTB.ScrollToCaret()
        Application.DoEvents()

        CommandCalBufferLock(item)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        ' For a 12 MHz clock the timeout is 145; see CalTimeout_DC6688FL96TE.
        m3 = CalTimeout_DC6688FL96TE(SelectWhichFrequency)
        ' This step opens the device with mode 11, while the download and read steps use mode 2.
        Den = OpenDevice(B_Description, B_Serial, 11)
        If Den Then ShowErrA(Den, MSG_ISPBoard, True) : DropDownB = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Red) : RTB.Refresh() : AutoResult = 3 : Exit Function
        Dim tmp_var As String
        tmp_var = SelectWhichPartNo2
        Select Case tmp_var
            Case "DC6688FL96TE/TET"
                Result = hardware_settings_usb_01(item, MSG_ISPBoard, m3, 0, "write.tmp", "read.tmp", 0)
            Case "DC6688FL64TE/TET"
                Result = hardware_settings_usb_DC6688FLX(item, MSG_ISPBoard, m3, 0, "write.tmp", "read.tmp")
            Case "DC6688FL48T/TT"
                Result = hardware_settings_usb_DC6688FLX(item, MSG_ISPBoard, m3, 0, "write.tmp", "read.tmp")
        End Select
        If Result Then
            ' On a failed program command the board is reset before closing, which the read step
            ' does not do.
            ResetXilinx(20, 1300) : CloseDevice()
            DropDownB = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Red) : RTB.Refresh() : AutoResult = 2 : Exit Function
        End If

        DropDownB = "Done !!" & vbCrLf & vbCrLf : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Blue)
        DropDownB = "Result checks LED on board." : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Black)
        RTB.Refresh()


        CloseDevice()

        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()


        Run2_DC6688FL96TE_P3 = lCurPos

    End Function

    ''' <summary>
    ''' Reads the current image from the device by sending command 12 with a 128-byte zero
    ''' write.tmp. It stores byte &amp;H1F of the read-back as ProgUserID for P1 to write back into
    ''' the image.
    ''' </summary>
    Private Function Run2_DC6688FL96TE_P4(ByRef lCurPos As Long, ByRef RTB As RichTextBox) As Long
        Dim Result As Integer, Size As Long
        Dim CheckTag() As Byte, i As Long, BlankTx() As Byte
        Dim DropDownB As String, Den As Integer

        RTB.Text = ""

        DropDownB = "" : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Black)
        RTB.Refresh()
        Application.DoEvents()

        ' ReDim with upper bound &H7F gives 128 bytes of zero.
        ReDim BlankTx(&H7F)
        SaveFile("write.tmp", ProgramDirectoryPath, BlankTx)

        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

        ' The read-back length and the flag index both follow this 128-byte file.
        Size = FileLen("write.tmp")

        Den = OpenDevice(B_Description, B_Serial, 2)
        If Den Then ShowErrA(Den, MSG_ISPBoard, True) : DropDownB = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Red) : RTB.Refresh() : AutoResult = 3 : Exit Function
        Dim tmp_var As String
        tmp_var = SelectWhichPartNo2
        Select Case tmp_var
            Case "DC6688FL96TE/TET"
                Result = hardware_settings_usb_01(12, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp", 0)
            Case "DC6688FL64TE/TET"
                Result = hardware_settings_usb_DC6688FLX(12, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
            Case "DC6688FL48T/TT"
                Result = hardware_settings_usb_DC6688FLX(12, MSG_ISPBoard, 0, 0, "write.tmp", "read.tmp")
        End Select
        If Result Then DropDownB = "Failed !!" : lCurPos = InsertTextInRTB(RTB, lCurPos, DropDownB, Color.Red) : RTB.Refresh() : AutoResult = 2 : CloseDevice() : Exit Function

        CloseDevice()
        CheckTag = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Size, "read.tmp", "")
        i = Size

        ' The flag just past the read data must be zero before any byte of it is used.
        If CheckTag(i) Then AutoResult = 1 : Exit Function

        'Retrieve the ProgUserID
        ProgUserID = CheckTag(&H1F)

        Run2_DC6688FL96TE_P4 = lCurPos

    End Function

    ''' <summary>
    ''' Programs the EDP board in separate sessions for erase, program, optional lock and
    ''' customer-info check. Each session opens the device with its own mode, sends one command and
    ''' closes. Verify and check failures set AutoResult = 1 and keep going; open and command
    ''' failures end the sub.
    ''' </summary>
    Sub Run3_DC6688FL96TE(ByRef RTB As RichTextBox, CKB As CheckBox)

        Dim i As Integer, j As Integer, k As Integer, Result As Integer
        Dim StrA As String, Status As Byte
        Dim CheckTag() As Byte, TagIndex As Long, Size As Long, CurPos As Long = 0

        RTB.Text = ""

        ' Status is only read when locking is requested; the &HFF start value is not otherwise
        ' used.
        Status = &HFF

        StrA = "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
        RTB.Refresh()

        CommandCalBufferLock(1)
        SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
        Size = FileLen("write.tmp")

        ' Erase and program are separate device sessions, and each is closed before the next open.
        k = OpenDevice_EDP(B_Description, B_Serial, &H5E)    'Erase Flash(ISP)
        If k = 0 Then
            Result = hardware_settings_usb2_01(1, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result Then StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 2 : CloseDevice() : Exit Sub
        Else
            ShowErrA(k, MSG_ISPBoard, True)
            StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 3 : Exit Sub
        End If
        CloseDevice()

        k = OpenDevice_EDP(B_Description, B_Serial, &H25)    'Program Flash(ISP)
        If k = 0 Then
            Result = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result Then StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 2 : CloseDevice() : Exit Sub
        Else
            ShowErrA(k, MSG_ISPBoard, True)
            StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 3 : Exit Sub
        End If
        CloseDevice()

        System.Threading.Thread.Sleep(10)    'Just for safe

        ' read.tmp now holds the programmed memory read back by command 5.
        CheckTag = ReadBinaryToBuffer(FillNotUsedByteProgramOld, Size, "read.tmp", "")
        TagIndex = Size
        If CheckTag(TagIndex) Then AutoResult = 1 : Exit Sub

        ' The checksums shown below (CheckSum(2) and CheckSum(4)) are computed from this
        ' read-back.
        CalculateCheckSumByDevice(2, CheckTag)
        ' The read-back is split at CalBufferSize(ProgSize, 2). j covers the program area below
        ' that offset, and k covers the data area from it up to LastBufferProgramIndex +
        ' LastBufferDataIndex - 1.
        j = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, CalBufferSize(ProgSize, 2) - 1, 1)
        k = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", CalBufferSize(ProgSize, 2), LastBufferProgramIndex + LastBufferDataIndex - 1, 1)

        StrA = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
        If j = 0 Then
            StrA = "Done !!"
            CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Blue)
        Else
            StrA = "Failed !!"
            CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red)
            AutoResult = 1
        End If

        Dim tmp_var As String
        tmp_var = SelectWhichPartNo2
        Select Case tmp_var
            Case "DC6688FL96TE/TET"


                ' The data-area result is only reported when the flash size leaves room for data;
                ' the thresholds are 95 here, 63.5 and 48 for the other parts. At or above the
                ' threshold, k is ignored.
                If Single.Parse(SelectFlashSize) < 95 Then

                    StrA = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
                    If k = 0 Then
                        StrA = "Done !!"
                        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Blue)
                    Else
                        StrA = "Failed !!"
                        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red)
                        AutoResult = 1
                    End If

                End If

            Case "DC6688FL64TE/TET"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    StrA = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
                    If k = 0 Then
                        StrA = "Done !!"
                        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Blue)
                    Else
                        StrA = "Failed !!"
                        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red)
                        AutoResult = 1
                    End If
                End If
            Case "DC6688FL48T/TT"
                If Single.Parse(SelectFlashSize) < 48 Then
                    StrA = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
                    CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
                    If k = 0 Then
                        StrA = "Done !!"
                        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Blue)
                    Else
                        StrA = "Failed !!"
                        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red)
                        AutoResult = 1
                    End If
                End If

        End Select

        ' Adding &H10000 and keeping the right four hex digits pads the checksum to four digits.
        ' For a checksum of &HAB this gives "100AB" and then "00AB".
        StrA = vbCrLf & vbCrLf & "Check Sum for " & "Program Flash Memory: 0x" & Right(Hex(CheckSum(2) + &H10000), 4)
        Select Case tmp_var
            Case "DC6688FL96TE/TET"
                If Single.Parse(SelectFlashSize) < 95 Then
                    StrA = StrA & vbCrLf & vbCrLf & "Check Sum for " & "Data Flash Memory: 0x" & Right(Hex(CheckSum(4) + &H10000), 4)
                End If
            Case "DC6688FL64TE/TET"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    StrA = StrA & vbCrLf & vbCrLf & "Check Sum for " & "Data Flash Memory: 0x" & Right(Hex(CheckSum(4) + &H10000), 4)
                End If
            Case "DC6688FL48T/TT"
                If Single.Parse(SelectFlashSize) < 48 Then
                    StrA = StrA & vbCrLf & vbCrLf & "Check Sum for " & "Data Flash Memory: 0x" & Right(Hex(CheckSum(4) + &H10000), 4)
                End If

        End Select
        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
        RTB.SelectionStart = CurPos
        RTB.Refresh()

        If CKB.CheckState = CheckState.Checked Then

            StrA = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
            CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
            RTB.Refresh()

            ' The lock sends command 4, with byte 2 of its command buffer cleared, and then
            ' command 3 to read back. The two results are ORed so that either failure stops the
            ' sub.
            k = OpenDevice_EDP(B_Description, B_Serial, &H5E)    'Lock Device(ISP)
            If k = 0 Then
                CommandCalBufferLock(4)
                If CKB.CheckState = CheckState.Checked Then BufferLock(2) = &H0
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Result = hardware_settings_usb2_01(4, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                CommandCalBufferLock(3)
                SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                Result = Result Or hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                If Result Then StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 2 : CloseDevice() : Exit Sub
            Else
                ShowErrA(k, MSG_ISPBoard, True)
                StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 3 : Exit Sub
            End If
            CloseDevice()

            System.Threading.Thread.Sleep(10)    'Just for safe

            ' The lock read-back is &H400 bytes, so the failure flag sits at index &H400 and the
            ' status at byte 4.
            CheckTag = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
            TagIndex = &H400
            If CheckTag(TagIndex) Then AutoResult = 1 : Exit Sub

            Status = CheckTag(&H4)
            ' The lock only counts as done when byte 4 of the read-back is 0.
            If CKB.CheckState = CheckState.Checked And Status = 0 Then
                StrA = "Done !!"
                CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Blue)
            Else
                StrA = "Failed !!"
                CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red)
                AutoResult = 1
            End If
            RTB.SelectionStart = CurPos
            RTB.Refresh()
        End If

        StrA = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Black)
        RTB.Refresh()

        i = OpenDevice_EDP(B_Description, B_Serial, &H5E)      'Customer Information Memory(ISP)
        If i = 0 Then
            ' StoreCustomerInfo_ISP_bySPI runs after the command 6 buffer is built and before
            ' command.tmp is saved, so its work is part of the saved command.
            CommandCalBufferLock(6)
            StoreCustomerInfo_ISP_bySPI()
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Result = hardware_settings_usb2_01(6, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            CommandCalBufferLock(3)
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            Result = Result Or hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            If Result Then StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 2 : CloseDevice() : Exit Sub
        Else
            ShowErrA(i, MSG_ISPBoard, True)
            StrA = "Failed !!" : CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red) : RTB.Refresh() : AutoResult = 3 : Exit Sub
        End If
        System.Threading.Thread.Sleep(10)    'Just for safe
        CloseDevice()

        CheckTag = ReadBinaryToBuffer(FillNotUsedByteProgramOld, &H400, "read.tmp", "")
        TagIndex = &H400
        If CheckTag(TagIndex) Then AutoResult = 1 : Exit Sub

        ' Each 4-digit text holds its low byte in the right two characters, which must match the
        ' even offset. For Model_Txt "12AB", byte 8 must equal Hex2Bin("AB") and byte 9 must equal
        ' Hex2Bin("12"). Any mismatch among the six bytes fails the check.
        If CheckTag(&H8) = Hex2Bin(Right(Model_Txt, 2)) And CheckTag(&H9) = Hex2Bin(Left(Model_Txt, 2)) And _
            CheckTag(&HA) = Hex2Bin(Right(Version_Txt, 2)) And CheckTag(&HB) = Hex2Bin(Left(Version_Txt, 2)) And _
                       CheckTag(&HC) = Hex2Bin(Right(CheckSum_Txt, 2)) And CheckTag(&HD) = Hex2Bin(Left(CheckSum_Txt, 2)) Then k = 0 Else k = 1

        If k = 0 Then
            StrA = "Done !!"
            CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Blue)
        Else
            StrA = "Failed !!"
            CurPos = InsertTextInRTB(RTB, CurPos, StrA, Color.Red)
            AutoResult = 1
        End If
        RTB.SelectionStart = CurPos
        RTB.Refresh()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds the same image as the Run2 path, without touching the device, and lets the user save
    ''' it as a .bin file. The quantity fields are reset by LoadProgQty2 after P1 has filled them.
    ''' </summary>
    Sub OutFile_DC6688FL96TE(VOLT_TB As TextBox, PLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox,
                           QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ByVal Save_DB As SaveFileDialog)
        Dim lCurPos As Long = 0

        ' Any reload error ends the export silently, because the code is only used as a condition
        ' here.
        If ReloadFile2_DC6688FL96TE() Then Exit Sub

        ClrSLInfoB(BufferWholeBodyTx, 0, 1024, 255)

        If Not Run2_DC6688FL96TE_P1(VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB) Then Exit Sub

        LoadProgQty2()

        SaveFile("write2.tmp", ProgramDirectoryPath, BufferWholeBodyTx)


        Dim Tmp_str As String

        ' From here, any runtime error in the dialog or file steps jumps to L0 and the sub ends
        ' without a message.
        On Error GoTo L0

        Save_DB.Filter = "Binary File (*.bin)|*.bin"
        Save_DB.Title = "Output File As"
        ' With OverwritePrompt off, an existing file is replaced without asking.
        Save_DB.OverwritePrompt = False
        Save_DB.RestoreDirectory = False
        Save_DB.FileName = "Output1"

        If Save_DB.ShowDialog() <> DialogResult.OK Then Save_DB.FileName = ""

        If Save_DB.FileName <> "" Then
            Tmp_str = My.Application.Info.DirectoryPath
            ' The file is renamed in My.Application.Info.DirectoryPath while SaveFile wrote it
            ' under ProgramDirectoryPath, so both must name the same folder. It is then copied to
            ' the chosen folder, and the local copy is deleted.
            Rename(Tmp_str + "\write2.tmp", Tmp_str + "\" + System.IO.Path.GetFileName(Save_DB.FileName))
            FileCopy_Renamed(Tmp_str + "\" + System.IO.Path.GetFileName(Save_DB.FileName), GetFilepath(Save_DB.FileName))
            DeleteFile(Tmp_str + "\" + System.IO.Path.GetFileName(Save_DB.FileName))
        Else
            ' On cancel the temporary export file is removed so no stale write2.tmp is left
            ' behind.
            DeleteFile(My.Application.Info.DirectoryPath + "\write2.tmp")
        End If
L0:
    End Sub

    ''' <summary>
    ''' Sets Model_Txt, Version_Txt and CheckSum_Txt as four-digit hex text. Run3 compares device
    ''' bytes against these, and the checksum rule must match the one in LoadLCDisplayToWholwBodyTx.
    ''' </summary>
    Sub UPdateCustomerInfo_DC6688FL96TE()
        Model_Txt = Right(Hex(CustModel + &H10000), 4)
        Version_Txt = Right(Hex(CustVersion + &H10000), 4)

        Dim tmp_var = SelectWhichPartNo2
        Select Case tmp_var
            Case "DC6688FL96TE/TET"
                If Single.Parse(SelectFlashSize) < 95 Then
                    ' Adding &H1FE00 and keeping four digits adds &HFE00 modulo &H10000. For
                    ' CheckSum(1)+CheckSum(3) = &H1234, the total is &H31034, which gives "1034".
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL64TE/TET"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
                ElseIf Single.Parse(SelectFlashSize) = 64 Then
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL48T/TT"
                If Single.Parse(SelectFlashSize) < 48 Then
                    ' For this part no &H1FE00 term is added, whatever the flash size.
                    CheckSum_Txt = Right(Hex(CheckSum(1) + CheckSum(3) + &H10000), 4)
                Else
                    CheckSum_Txt = Right(Hex(CheckSum(1) + &H10000), 4)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Lays out the 32-byte display area from &amp;H30 to &amp;H4F. It holds the part name at
    ''' &amp;H30, the model at &amp;H40, a ':' at &amp;H44, the version at &amp;H45, a ':' at
    ''' &amp;H49 and the checksum at &amp;H4A. Unused positions stay as spaces.
    ''' </summary>
    Private Sub LoadLCDisplayToWholwBodyTx()
        Dim tmp_var = SelectWhichPartNo2
        Dim i As Integer
        For i = &H30 To &H4F
            ' &H20 is the ASCII space, so a short name is padded with blanks.
            BufferWholeBodyTx(i) = &H20
        Next

        Select Case tmp_var
            Case "DC6688FL96TE/TET"
                StringToCharArray("DC6688FL96TE", &H30)
            Case "DC6688FL64TE/TET"
                StringToCharArray("DC6688FL64TE", &H30)
            Case "DC6688FL48T/TT"
                StringToCharArray("DC6688FL48T", &H30)
        End Select

        ' PutProjectID_to_LCD runs after the part name and before the model, version and checksum
        ' are written at &H40 onward.
        PutProjectID_to_LCD()

        StringToCharArray(Right(Hex(CustModel + &H10000), 4), &H40)
        BufferWholeBodyTx(&H44) = &H3A

        StringToCharArray(Right(Hex(CustVersion + &H10000), 4), &H45)
        BufferWholeBodyTx(&H49) = &H3A
        Select Case tmp_var
            Case "DC6688FL96TE/TET"
                ' The checksum branches must stay identical to UPdateCustomerInfo_DC6688FL96TE, or
                ' the display would disagree with the value Run3 checks.
                If Single.Parse(SelectFlashSize) < 95 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 95 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 95.5 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H10000), 4), &H4A)
                End If
            Case "DC6688FL64TE/TET"
                If Single.Parse(SelectFlashSize) < 63.5 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 63.5 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4), &H4A)
                ElseIf Single.Parse(SelectFlashSize) = 64 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + &H10000), 4), &H4A)
                End If
            Case "DC6688FL48T/TT"
                If Single.Parse(SelectFlashSize) < 48 Then
                    StringToCharArray(Right(Hex(CheckSum(1) + CheckSum(3) + &H10000), 4), &H4A)
                Else
                    StringToCharArray(Right(Hex(CheckSum(1) + &H10000), 4), &H4A)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' When enabled, writes a 0 flag at &amp;H63 and then the eight hex characters of StrA as four
    ''' bytes, in order, at &amp;H64..&amp;H67. For "0A1B2C3D", Hex2Bin receives "0A", "1B", "2C"
    ''' and "3D". When disabled, all five bytes become &amp;HFF.
    ''' </summary>
    Private Sub LoadCheckID(ByRef StrA As String, ID_CKB As CheckBox)

        If ID_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(&H63) = &H0
            BufferWholeBodyTx(&H64) = Hex2Bin(Left(StrA, 2))
            BufferWholeBodyTx(&H65) = Hex2Bin(Mid(StrA, 3, 2))
            BufferWholeBodyTx(&H66) = Hex2Bin(Mid(StrA, 5, 2))
            BufferWholeBodyTx(&H67) = Hex2Bin(Right(StrA, 2))
        Else
            BufferWholeBodyTx(&H63) = &HFF
            BufferWholeBodyTx(&H64) = &HFF
            BufferWholeBodyTx(&H65) = &HFF
            BufferWholeBodyTx(&H66) = &HFF
            BufferWholeBodyTx(&H67) = &HFF
        End If
    End Sub

    ''' <summary>
    ''' When enabled, puts the quantity as four two-digit decimal groups at &amp;H84..&amp;H87. It
    ''' then sums bytes &amp;H80..&amp;HFD, adds 10, and stores the low 16 bits high byte first at
    ''' &amp;HFE/&amp;HFF. Finally it copies the block &amp;H80..&amp;HFF to &amp;H100..&amp;H17F.
    ''' </summary>
    Private Sub LoadProgQty(ByRef StrA As String, QTY_CKB As CheckBox)
        Dim i As Long, Tmp As Long, StrB As String

        If QTY_CKB.CheckState = CheckState.Checked Then
            BufferWholeBodyTx(&H61) = &H0
            ' &H5F5E100 is 100000000, which makes the text nine digits long. For StrA = "1234",
            ' the text is "100001234", so the groups are "00", "00", "12" and "34". This holds for
            ' quantities up to 99999999.
            BufferWholeBodyTx(&H84) = Hex2Bin(Mid(CStr(CInt(StrA) + &H5F5E100), &H2, &H2))
            BufferWholeBodyTx(&H85) = Hex2Bin(Mid(CStr(CInt(StrA) + &H5F5E100), &H4, &H2))
            BufferWholeBodyTx(&H86) = Hex2Bin(Mid(CStr(CInt(StrA) + &H5F5E100), &H6, &H2))
            BufferWholeBodyTx(&H87) = Hex2Bin(Mid(CStr(CInt(StrA) + &H5F5E100), &H8, &H2))
            For i = &H80 To &HFD
                ' Tmp starts at 0 because VB initializes Long locals to 0.
                Tmp = Tmp + BufferWholeBodyTx(i)
            Next
            Tmp = Tmp + 10
            ' The sum is padded with +&H10000 and cut to four hex digits. A sum of &H2F1 becomes
            ' "02F1", so &HFE gets "02" and &HFF gets "F1".
            StrB = Right(Hex(Tmp + &H10000), 4)
            BufferWholeBodyTx(&HFE) = Hex2Bin(Left(StrB, 2))
            BufferWholeBodyTx(&HFF) = Hex2Bin(Right(StrB, 2))
            For i = &H80 To &HFF
                ' The second copy at &H100..&H17F must be kept in step with the first whenever any
                ' byte from &H80 to &HFF changes.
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
    ''' Used only by the file export: sets &amp;H61 to &amp;H80, clears the quantity and checksum
    ''' bytes to &amp;HFF, and copies the block again.
    ''' </summary>
    Private Sub LoadProgQty2()
        Dim i As Long

        BufferWholeBodyTx(&H61) = &H80
        BufferWholeBodyTx(&H84) = &HFF
        BufferWholeBodyTx(&H85) = &HFF
        BufferWholeBodyTx(&H86) = &HFF
        BufferWholeBodyTx(&H87) = &HFF
        BufferWholeBodyTx(&HFE) = &HFF
        BufferWholeBodyTx(&HFF) = &HFF
        For i = &H80 To &HFF
            BufferWholeBodyTx(i + &H80) = BufferWholeBodyTx(i)
        Next
    End Sub
    'ICT , offline:0.9 + ICT:1.75mS  + 277mS, 0.38 + 2.4mS + 277mS Fix too close between END and ACK
    'Gang, offline:0.9 + ICT:1.75mS  + 996mS, 0.38 + 2.4mS + 996mS
    'SeaGang, offline:0.9 + 20mS + 998mS, 0.34 + 16.3mS + 999mS
    'SeaGang, offline:100ms  + ICT:1.75mS  + 277mS
    'osc:12MHz    1.7508mS
    'osc:6MHz , 0.34 + 21.48mS  + 3.5mS
    Private Function CalTimeout_DC6688FL96TE(ByVal SelectWhichFrequency As Single) As Integer
        ' For a 12 MHz clock, n = 0.34 + 10.73 + 3.5 = 14.57, and Int(145.7) returns 145, in
        ' tenths. A lower frequency scales up only the middle term.
        Dim n As Single
        n = 0.34 + 10.73 * (12 / SelectWhichFrequency) + 3.5
        CalTimeout_DC6688FL96TE = Int(n * 10)
    End Function

    ''' <summary>
    ''' Reloads the program, data and custom files, if each is selected. It refreshes the customer
    ''' info text after each one, so the checksum text reflects the latest load. It returns 1 to 5
    ''' for the first failure and skips the files after it.
    ''' </summary>
    Public Function ReloadFile2_DC6688FL96TE() As Integer
        If SelectedFileNameProgram <> "" Then

            ' Return codes 1 and 2 mean the program file failed its check or its load; 3 and 4
            ' mean the same for the data file; 5 means the custom file failed.
            If CheckFile4(SelectedFileNameProgram, "Program", ProgSize, FillNotUsedByteProgramOld, Launch_Wizard.NowCheckSum(1)) Then DisplayErrMessage(ShowMsgMode, "Program File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return 1
            If Select_File_1.LoadFileProgramSubProcedure2(SelectedFileNameProgram, "Program") = 0 Then Select_File_1.LoadFileProgramSubProcedure3(SelectedFileNameProgram) Else Return 2

            UPdateCustomerInfo_DC6688FL96TE()

        End If
        If SelectedFileNameData <> "" Then

            If CheckFile6(SelectedFileNameData, "Data", DataSize, FillNotUsedByteDataOld, Launch_Wizard.NowCheckSum(3)) Then DisplayErrMessage(ShowMsgMode, "Data File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return 3
            If Select_File_2.LoadFileDataSubProcedure2(SelectedFileNameData, "Data") = 0 Then Select_File_2.LoadFileDataSubProcedure3(SelectedFileNameData) Else Return 4

            UPdateCustomerInfo_DC6688FL96TE()

        End If

        If SelectedFileNameCustom <> "" Then

            ' The custom file loader signals failure with 1; other return values are treated as
            ' success.
            If LoadFileCustomSubProcedure(SelectedFileNameCustom, 6) = 1 Then DisplayErrMessage(ShowMsgMode, "Custom File Reload Fail!", sFile_SYS, ErrLineNo, 0, Nothing) : Return 5
            UPdateCustomerInfo_DC6688FL96TE()

        End If

        Return 0
    End Function

End Module
