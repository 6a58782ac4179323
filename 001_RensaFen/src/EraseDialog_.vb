''' <summary>
''' Erases a target chip through an ISP programmer board, then checks that the chip reads back
''' erased, and reports progress into a RichTextBox. RunT_Erase chooses the erase routine from the
''' board name in ProjectProfileTarget. Run4_Erase drives the board step by step: firmware, voltage,
''' channel, power, erase, read back. Run_Erase sends a command file in a single USB exchange.
''' Run_Erase_old does the same work from module-level globals instead of a profile. Every path
''' reports through the shared AutoResult: 0 for a pass, 1 when verify fails, 2 when the hardware
''' exchange fails, 3 when the device cannot be opened.
''' </summary>
Module EraseDialog_

    ''' <summary>
    ''' Entry point that picks an erase routine from eMSG_ISPBoard and returns whatever AutoResult
    ''' that routine left behind. The control arguments are passed straight through, and only
    ''' Run4_Erase uses them.
    ''' </summary>
    Public Function RunT_Erase(ByRef Auto_RTB As RichTextBox, _
                               ByVal VOLT_TB As TextBox, _
                               ByVal PLK_CKB As CheckBox, _
                               ByVal DEV_CBB As ComboBox, _
                               ByVal QTY_TB As TextBox, _
                               ByVal MSK_TB As TextBox, _
                               ByVal ID_CKB As CheckBox, _
                               ByVal QTY_CKB As CheckBox, _
                               ByVal BUZ_CKB As CheckBox, _
                               ByVal ProgIC As Boolean, _
                               ByVal item As Short, _
                               ByRef TSPB As ToolStripProgressBar, _
                               ByRef TSL As ToolStripStatusLabel, _
                               ByVal TMPCO_TB As TextBox) As Integer

        ' Cleared first so that a board taking the empty branch, or matching no branch at all,
        ' returns 0.
        AutoResult = 0

        ' The first board name uses the single-exchange routine, which needs only the output box
        ' and the profile.
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run_Erase(Auto_RTB, ProjectProfileTarget)

        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" _
            Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            ' Both of these boards share the stepwise routine, which also updates the voltage box,
            ' the progress bar and the status label.
            Run4_Erase(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL, TMPCO_TB)

        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" _
            Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
            Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
            Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
            Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

        End If

        ' AutoResult is shared state, so the value returned here is the code set inside Run_Erase
        ' or Run4_Erase.
        Return AutoResult
    End Function

    ''' <summary>
    ''' Compares the image in read.tmp against the erased pattern, with the compare length and last
    ''' buffer index chosen by vendor, device and part number. Vendor, device and part combinations
    ''' that match no branch return 0, the Integer default, and callers treat 0 as a pass.
    ''' </summary>
    Private Function VerifyErased() As Integer
        Dim result As Integer
        ' Reads the selections from the shared target profile, so the profile must already
        ' describe the chip being erased.
        Dim Current_Vendor As String = ProjectProfileTarget.eSelectWhichFamily
        Dim Current_Device As String = ProjectProfileTarget.eSelectWhichDevice
        Dim Current_PartNo As String = ProjectProfileTarget.eSelectWhichPartNo2

        '開始Verify
        If Current_Vendor = "DC6288" Then

            If Current_Device = "DC6288FT" Or Current_Device = "DC6288FO" Then
                ' The end index spans program and data buffers; for example, 64 program buffers
                ' and 4 data buffers give 64 + 4 - 1 = 67.
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)
            End If

        ElseIf Current_Vendor = "DC6388" Then

            If Current_Device = "DC6388F30" Then
                ' This device checks only up to the last program buffer, even though the length
                ' passed still counts program plus data size.
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex - 1, 2)
            ElseIf Current_Device = "DC6388FL32" Or Current_Device = "DC6388FD" Then
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)

            End If

        ElseIf Current_Vendor = "DC6688" Then

            If Current_Device = "DC6688BT" Then
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)
            ElseIf Current_Device = "DC6688FLP" Then
                If Current_PartNo = "DC6688FL96P(TC_A4)" Then
                    result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)
                End If
            ElseIf Current_Device = "DC6688FLT" Then
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)

            ElseIf Current_Device = "DC6688FLE" Then
                If Current_PartNo = "DC6688FL16E/ET" Then
                    ' This part is checked at twice the program plus data size, and its end index
                    ' comes from CalBufferSize on that doubled size instead of from the stored
                    ' buffer indexes.
                    result = DC_Verify((ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize) * 2, "", "read.tmp", 0, CalBufferSize((ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize) * 2, 2) - 1, 2)
                Else
                    result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)
                End If
            ElseIf Current_Device = "DC6688FLX" Then
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)

            ElseIf Current_Device = "DC6688FSX" Then
                ' Same full size, but the end index is computed by CalBufferSize rather than taken
                ' from the file's buffer indexes.
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, CalBufferSize(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, 2) - 1, 2)

            ElseIf Current_Device = "DC6688F2SEN" _
                Or Current_Device = "DC6688F2SCN" Then

            ElseIf Current_Device = "DC6688FLB" Then
                If Current_PartNo = "DC6688FL16B/FL16BT" Then
                    result = DC_Verify((ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize) * 2, "", "read.tmp", 0, CalBufferSize((ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize) * 2, 2) - 1, 2)
                ElseIf Current_PartNo = "DC6688FL32B" Then
                    result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex + ProjectProfileTarget.eFile.eLastBufferDataIndex - 1, 2)

                End If

            ElseIf Current_Device = "DC6688FST" _
                Or Current_Device = "DC6688FSE" _
                Or Current_Device = "DC6688FSB" Then

                ' These three devices stop the compare at the last program buffer.
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex - 1, 2)

            ElseIf Current_Device = "DC6688F05S" Then

            End If

        ElseIf Current_Vendor = "DC6088" Then

            If Current_Device = "DC6088F5" Then
                ' Only the program size is passed for this vendor, and no data size is added.
                result = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize, "", "read.tmp", 0, ProjectProfileTarget.eFile.eLastBufferProgramIndex - 1, 2)
            End If

        End If

        'Verify 結束

        Return result
    End Function

    ''' <summary>
    ''' Stepwise erase: reset the profiles, prepare the controller, set voltage, select the port and
    ''' power the chip, then erase, read back and verify. Any nonzero AutoResult after a setup step
    ''' jumps to Hi_exit, which deselects the channel and powers the chip down.
    ''' </summary>
    Public Sub Run4_Erase(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel, ByVal TMPCO_TB As TextBox)
        Dim emptyMsg As String = ""
        Dim Current_Vendor As String = ProjectProfileTarget.eSelectWhichFamily
        Dim Current_Device As String = ProjectProfileTarget.eSelectWhichDevice
        Dim Current_PartNo As String = ProjectProfileTarget.eSelectWhichPartNo2
        Dim Current_Board As String = ProjectProfileTarget.eMSG_ISPBoard
        Dim readData() As Byte

        Dim Cpos As Long

        emptyMsg = ""
        RTB.Text = emptyMsg
        ' Cpos is the insertion point in the RichTextBox; each InsertTextInRTB call appends at it
        ' and returns the new end, so it must be carried from call to call.
        Cpos = 0

        ' Gives readData a two-element array before it is handed to ReadIC_Image1.
        ReDim readData(1)

        AutoResult = 0

        ' Both profiles are reset before the UI settings and the firmware check read them.
        Initial_Target_Profile()
        Initial_Controller_Profile()

        UI_SettingsA(TB, TMPCO_TB)
        ' Code 3 returns at once and skips Hi_exit, so no channel or power cleanup runs for that
        ' case.
        UpdateControllerFirmware(RTB, Cpos, OnePageConfig_UI)
        If AutoResult = 3 Then Exit Sub

        ' If the firmware step leaves any code other than 0 or 3, this block is skipped and
        ' control falls to Hi_exit.
        If AutoResult = 0 Then

            ' Voltage is set before the port is selected and before the chip is powered, and each
            ' step is checked before the next runs.
            SetBoard_Vadj(RTB, Cpos, ProjectProfileTarget.eVoltage)
            If AutoResult <> 0 Then GoTo Hi_exit
            SelectProgChannel(RTB, Cpos, ProjectProfileTarget.ePort)
            If AutoResult <> 0 Then GoTo Hi_exit
            ' Powers the chip using controller profile values; Hi_exit makes the same call with 0
            ' and 7.
            PowerOffOnIC(RTB, Cpos, 1, 3, ProjectProfileController)
            If AutoResult <> 0 Then GoTo Hi_exit

            emptyMsg = vbCrLf & "Erasing," & vbCrLf & "Verifying. . ."
            Cpos = InsertTextInRTB(RTB, Cpos, emptyMsg, Color.Black)
            RTB.Refresh()

            ' Each Hw_SettingsB call configures the board for the operation that follows it, so it
            ' must stay directly before EraseWrite_IC1 and ReadIC_Image1.
            Hw_SettingsB(22, ProjectProfileTarget.eMSG_ISPBoard, 9, 3, "write.tmp", "")
            EraseWrite_IC1(RTB, Cpos, ProjectProfileTarget, &H55, Hw1)
            ' The read-back goes to read.tmp, which VerifyErased then compares.
            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ReadIC_Image1(RTB, Cpos, ProjectProfileTarget, &H4D, readData, Hw1)

            '開始Verify
            Dim result As Integer = VerifyErased()
            ' Only the verify result decides Done or Failed here; the erase and read calls are not
            ' checked on their own.
            If result = 0 Then
                emptyMsg = "Done !!"
                Cpos = InsertTextInRTB(RTB, Cpos, emptyMsg, Color.Blue)
            Else
                emptyMsg = "Failed !!"
                Cpos = InsertTextInRTB(RTB, Cpos, emptyMsg, Color.Red)

                ' Code 1 marks a verify failure, while the channel and power cleanup below still
                ' runs.
                AutoResult = 1
            End If

            ' Moves the caret to the end of the appended text so the last message is shown.
            RTB.SelectionStart = Cpos
            RTB.Refresh()
        End If

' Reached on success, on a verify failure and on any setup failure other than code 3.
Hi_exit:
        SelectProgChannel(RTB, Cpos, 0)
        PowerOffOnIC(RTB, Cpos, 0, 7, ProjectProfileController)
    End Sub

    ''' <summary>
    ''' Single-exchange erase: build command.tmp from the profile, open the USB device, run the
    ''' vendor or device specific hardware routine on write.tmp and read.tmp, close, then check the
    ''' read-back. iSize plays the same role as Cpos in Run4_Erase, holding the text insertion
    ''' point.
    ''' </summary>
    Public Sub Run_Erase(ByRef RTB As RichTextBox, ByRef Profile As ProjectProfile)
        Dim emptyMsg As String = ""
        Dim Current_Vendor As String = Profile.eSelectWhichFamily
        Dim Current_Device As String = Profile.eSelectWhichDevice
        Dim Current_PartNo As String = Profile.eSelectWhichPartNo2
        Dim Current_Board As String = Profile.eMSG_ISPBoard
        Dim result, rsp As Integer
        Dim readData() As Byte
        Dim i, leng, iSize As Long

        Dim isOpen As Integer

        emptyMsg = ""
        RTB.Text = emptyMsg
        iSize = 0

        AutoResult = 0

        emptyMsg = "Erasing," & vbCrLf & "Verifying. . ."
        iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Black)
        RTB.Refresh()

        '判斷Board種類
        If Current_Board = "DC6688EDP-USB Rev2.0" Then

        End If

        ' command.tmp must be written before the hardware routine runs, because that routine
        ' exchanges the prepared files with the board.
        CommandCalBufferB_w(2, Profile) '產生command.tmp檔
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        ' The length of write.tmp is taken before the exchange and later sets how much of read.tmp
        ' is loaded.
        leng = FileLen("write.tmp")
        ' 0 means the device opened; any other value is passed to ShowErrA to describe the
        ' failure.
        isOpen = OpenDevice(B_Description, B_Serial, 94)
        If isOpen = 0 Then
            If Current_Vendor = "DC6288" Then
                rsp = hardware_settings_usb2_01(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            ElseIf Current_Vendor = "DC6388" Then
                rsp = hardware_settings_usb2_01(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

            ElseIf Current_Vendor = "DC6688" Then
                ' Most devices of this vendor use the generic routine, and the rest have their own
                ' routines. Devices in the empty branches leave rsp at its default 0 and continue
                ' as a success.
                If Current_Device = "DC6688BT" _
                    Or Current_Device = "DC6688F2SPN" _
                    Or Current_Device = "DC6688F2STR" _
                    Or Current_Device = "DC6688FST" _
                    Or Current_Device = "DC6688FLP" _
                    Or Current_Device = "DC6688F2SER" _
                    Or Current_Device = "DC6688F2T" _
                    Or Current_Device = "DC6688FSE" _
                    Or Current_Device = "DC6688FLT" _
                    Or Current_Device = "DC6688FLE" Then
                    rsp = hardware_settings_usb2_01(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ElseIf Current_Device = "DC6688FLX" Then
                    rsp = hardware_settings_usb2_DC6688FLX(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ElseIf Current_Device = "DC6688FSX" Then
                    rsp = hardware_settings_usb2_DC6688FSX(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ElseIf Current_Device = "DC6688F2SEN" _
                            Or Current_Device = "DC6688F2SCN" Then

                ElseIf Current_Device = "DC6688FLB" Then
                    rsp = hardware_settings_usb2_DC6688FLB(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ElseIf Current_Device = "DC6688FSB" Then
                    rsp = hardware_settings_usb2_DC6688FSB(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ElseIf Current_Device = "DC6688F05S" Then

                End If

            ElseIf Current_Vendor = "DC6088" Then
                If Current_Device = "DC6088F5" Then
                    rsp = hardware_settings_usb2_DC6088F5(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                End If
            End If
            ' A nonzero rsp aborts with code 2, and the device is closed first because it was
            ' opened.
            If rsp <> 0 Then
                emptyMsg = "Failed !!"
                iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Red)
                RTB.Refresh()

                AutoResult = 2

                CloseDevice()
                Exit Sub
            End If
        Else
            ' The device never opened, so no CloseDevice is needed before leaving with code 3.
            Call ShowErrA(isOpen, Current_Board, True)
            emptyMsg = "Failed !!"
            iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Red)
            RTB.Refresh()

            AutoResult = 3

            Exit Sub
        End If    '檢查裝置是否開啟
        ' The device is closed and a short pause follows before read.tmp is read.
        CloseDevice()
        Threading.Thread.Sleep(10)
        ' Loads leng bytes of read.tmp, using the profile's fill byte for unused space.
        readData = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, leng, "read.tmp", "")
        i = leng
        ' If the byte at index leng is nonzero, the routine exits with code 1 and adds no Failed
        ' message to the box.
        If readData(i) <> &H0 Then
            AutoResult = 1

            Exit Sub

        End If

        '開始Verify
        result = VerifyErased()
        'Verify 結束

        If result = 0 Then
            ' Blue Done on a pass; red Failed with code 1 when the erased check fails.
            emptyMsg = "Done !!"
            iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Blue)
        Else
            emptyMsg = "Failed !!"
            iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Red)

            AutoResult = 1
        End If

        ' Leaves the caret after the final status text.
        RTB.SelectionStart = iSize
        RTB.Refresh()

    End Sub

    ''' <summary>
    ''' Same flow as Run_Erase, but it reads family, device, board, sizes and buffer indexes from
    ''' module-level globals, and it builds the verify logic inline instead of calling VerifyErased.
    ''' </summary>
    Public Sub Run_Erase_old(ByRef RTB As RichTextBox)
        Dim emptyMsg As String = ""
        Dim Current_Vendor As String = SelectWhichFamily
        Dim Current_Device As String = SelectWhichDevice
        Dim Current_PartNo As String = SelectWhichPartNo2
        Dim result, rsp As Integer
        Dim readData() As Byte
        Dim i, leng, iSize As Long

        Dim isOpen As Integer

        emptyMsg = ""
        RTB.Text = emptyMsg
        iSize = 0

        AutoResult = 0

        emptyMsg = "Erasing," & vbCrLf & "Verifying. . ."
        iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Black)
        RTB.Refresh()

        '判斷Board種類
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then

            ' The device exchange runs only for the first board name. Any other board skips
            ' straight to verification of whatever read.tmp already holds.
            CommandCalBufferLock(2) '產生command.tmp檔
            SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)

            leng = FileLen("write.tmp")
            isOpen = OpenDevice(B_Description, B_Serial, 94)
            If isOpen = 0 Then
                If Current_Vendor = "DC6288" Then
                    rsp = hardware_settings_usb2_01(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                ElseIf Current_Vendor = "DC6388" Then
                    rsp = hardware_settings_usb2_01(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

                ElseIf Current_Vendor = "DC6688" Then
                    If Current_Device = "DC6688BT" _
                        Or Current_Device = "DC6688F2SPN" _
                        Or Current_Device = "DC6688F2STR" _
                        Or Current_Device = "DC6688FST" _
                        Or Current_Device = "DC6688FLP" _
                        Or Current_Device = "DC6688F2SER" _
                        Or Current_Device = "DC6688F2T" _
                        Or Current_Device = "DC6688FSE" _
                        Or Current_Device = "DC6688FLT" _
                        Or Current_Device = "DC6688FLE" Then
                        rsp = hardware_settings_usb2_01(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    ElseIf Current_Device = "DC6688FLX" Then
                        rsp = hardware_settings_usb2_DC6688FLX(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    ElseIf Current_Device = "DC6688FSX" Then
                        rsp = hardware_settings_usb2_DC6688FSX(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    ElseIf Current_Device = "DC6688F2SEN" _
                                Or Current_Device = "DC6688F2SCN" Then

                    ElseIf Current_Device = "DC6688FLB" Then
                        rsp = hardware_settings_usb2_DC6688FLB(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    ElseIf Current_Device = "DC6688FSB" Then
                        rsp = hardware_settings_usb2_DC6688FSB(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    ElseIf Current_Device = "DC6688F05S" Then

                    End If

                ElseIf Current_Vendor = "DC6088" Then
                    If Current_Device = "DC6088F5" Then
                        rsp = hardware_settings_usb2_DC6088F5(2, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                    End If
                End If
                If rsp <> 0 Then
                    emptyMsg = "Failed !!"
                    iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Red)
                    RTB.Refresh()

                    AutoResult = 2

                    CloseDevice()
                    Exit Sub
                End If
            Else
                Call ShowErrA(isOpen, MSG_ISPBoard, True)
                emptyMsg = "Failed !!"
                iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Red)
                RTB.Refresh()

                AutoResult = 3

                Exit Sub
            End If    '檢查裝置是否開啟
            CloseDevice()
            Threading.Thread.Sleep(10)
            ' Uses the global FillNotUsedByteProgramOld as the fill byte, not the profile value.
            readData = ReadBinaryToBuffer(FillNotUsedByteProgramOld, leng, "read.tmp", "")
            i = leng
            If readData(i) <> &H0 Then
                AutoResult = 1

                Exit Sub

            End If

        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
            Or MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

        End If


        '開始Verify
        If Current_Vendor = "DC6288" Then

            If Current_Device = "DC6288FT" Or Current_Device = "DC6288FO" Then
                ' These compare ranges mirror VerifyErased but use the global ProgSize, DataSize
                ' and buffer indexes, so the globals must be current.
                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)
            End If

        ElseIf Current_Vendor = "DC6388" Then

            If Current_Device = "DC6388F30" Then
                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex - 1, 2)
            ElseIf Current_Device = "DC6388FL32" Or Current_Device = "DC6388FD" Then
                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)

            End If

        ElseIf Current_Vendor = "DC6688" Then

            If Current_Device = "DC6688BT" Then
                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)
            ElseIf Current_Device = "DC6688FLP" Then
                If Current_PartNo = "DC6688FL96P(TC_A4)" Then
                    result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)
                End If
            ElseIf Current_Device = "DC6688FLT" Then
                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)

            ElseIf Current_Device = "DC6688FLE" Then
                If Current_PartNo = "DC6688FL16E/ET" Then
                    result = DC_Verify((ProgSize + DataSize) * 2, "", "read.tmp", 0, CalBufferSize((ProgSize + DataSize) * 2, 2) - 1, 2)
                Else
                    result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)
                End If
            ElseIf Current_Device = "DC6688FLX" Then
                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)

            ElseIf Current_Device = "DC6688FSX" Then
                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, CalBufferSize(ProgSize + DataSize, 2) - 1, 2)

            ElseIf Current_Device = "DC6688F2SEN" _
                Or Current_Device = "DC6688F2SCN" Then

            ElseIf Current_Device = "DC6688FLB" Then
                If Current_PartNo = "DC6688FL16B/FL16BT" Then
                    result = DC_Verify((ProgSize + DataSize) * 2, "", "read.tmp", 0, CalBufferSize((ProgSize + DataSize) * 2, 2) - 1, 2)
                ElseIf Current_PartNo = "DC6688FL32B" Then
                    result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex + LastBufferDataIndex - 1, 2)

                End If

            ElseIf Current_Device = "DC6688FST" _
                Or Current_Device = "DC6688FSE" _
                Or Current_Device = "DC6688FSB" Then

                result = DC_Verify(ProgSize + DataSize, "", "read.tmp", 0, LastBufferProgramIndex - 1, 2)

            ElseIf Current_Device = "DC6688F05S" Then

            End If

        ElseIf Current_Vendor = "DC6088" Then

            If Current_Device = "DC6088F5" Then
                result = DC_Verify(ProgSize, "", "read.tmp", 0, LastBufferProgramIndex - 1, 2)
            End If

        End If

        'Verify 結束

        If result = 0 Then
            ' When no vendor branch matches, result stays 0 and the routine reports Done.
            emptyMsg = "Done !!"
            iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Blue)
        Else
            emptyMsg = "Failed !!"
            iSize = InsertTextInRTB(RTB, iSize, emptyMsg, Color.Red)

            AutoResult = 1
        End If

        ' Places the caret after the last message, as the other routines do.
        RTB.SelectionStart = iSize
        RTB.Refresh()

    End Sub

End Module
