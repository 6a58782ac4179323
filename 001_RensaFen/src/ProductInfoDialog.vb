''' <summary>
''' Reads identification bytes from a target chip through a programming board and shows them as a
''' tree of label and value nodes under one root node keyed "PDInfo1_1". Load enables
''' ProdInfoTimer1, and its tick calls ProductInfo, which picks a reader by the MSG_ISPBoard string.
''' Each reader disables the timer, clears the ProdInfo fields, has the board write its reply to
''' read.tmp, loads that file into a byte buffer, checks the status byte just past the data, and
''' then branches on the chip family code. Each family is either decoded inline or handed to a chain
''' of Display helpers. Those helpers share state only through the ProdInfo fields, and the last one
''' reads fields the earlier ones set, so they must run in the order shown. Outcomes go to the
''' shared AutoResult code, which ProductInfo copies to DN_Result.
''' </summary>
Friend Class ProductInfoDialog
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Label and value texts for the tree nodes. Item7 also serves as a marker: when the revision
	''' decoders store it in ProdInfo2, the TrimValue helpers skip the trim value.
	''' </summary>
	Const Item1 As String = "Device Type: "
	Const Item2 As String = "Revision: "
	Const Item3 As String = "Program Flash Memory Lock Status: "
	Const Item4 As String = "Program Flash Memory Space: "
	Const Item5 As String = "No Readback Access"
	Const Item6 As String = "Normal Access"
	Const Item7 As String = "Unclassified"
	Const Item8 As String = " Bytes"
	Const Item9 As String = "Getting Information. . ."
	Const Item10 As String = "Unknown"
	Const Item11 As String = "Data Flash Memory Lock Status: "
	Const Item12 As String = "Data Flash Memory Space: "
	Const Item13 As String = "See Marking on Package "
	Const Item14 As String = "Check Sum for Program Flash Memory: "
	Const Item15 As String = "Customer Model: "
	Const Item16 As String = "Customer Version: "
	Const Item17 As String = "Not Available"
	Const Item18 As String = "Whole Flash Memory Lock Status: "
	Const Item19 As String = "Check Sum for Whole Flash Memory: "
	Const Item20 As String = "Trim Value:"
	Const Item21 As String = "Customer Model (From 64B): "
	Const Item22 As String = "Customer Version (From 64B): "

    ''' <summary>
    ''' Decoded fields, one per tree row: 1 device name (first the family code), 2 revision, 3
    ''' program or whole-flash lock, 4 program size, 5 data lock, 6 data size, 7 checksum, 8
    ''' customer model, 9 customer version, 10 trim value. Each reader resets them all to "". A
    ''' field left empty gets no node, which is how helpers hide rows that do not apply.
    ''' </summary>
    Public ProdInfo1 As String
	Public ProdInfo2 As String
    Public ProdInfo3 As String
    Public ProdInfo4 As String
    Public ProdInfo5 As String
    Public ProdInfo6 As String
    Public ProdInfo7 As String
    Public ProdInfo8 As String
    Public ProdInfo9 As String
    Public ProdInfo10 As String
    Dim SelectLock As Boolean

    ''' <summary>
    ''' FormClosed calls this once the dialog has closed; Close, not Dispose, ends ShowDialog.
    ''' </summary>
    Private Sub Form_Close()
        MyBase.Dispose()
    End Sub
    Private Sub CloseButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseButton.Click
		Me.Close()
	End Sub
    ''' <summary>
    ''' Dispatches on an exact match of the board string. The first board uses the TreeView overload
    ''' of ProductInfo2, and the two others use ProductInfo3. Any other string runs neither reader,
    ''' so AutoResult, DN_Result and the timer stay as they were.
    ''' </summary>
    Private Sub ProductInfo()
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            ' Cleared first so a code left by an earlier operation is not read as this read's
            ' result. Each later step sets its own nonzero value on failure.
            AutoResult = 0
            ProductInfo2(PDInfo1, ProjectProfileTarget)
            ' Whatever the reader left in AutoResult becomes DN_Result: 0 on success, or the
            ' failure or unknown-device code.
            DN_Result = AutoResult
        ElseIf MSG_ISPBoard = "FT2232D TEST Rev1.0" Or MSG_ISPBoard = "DCT-EDP Rev3.0" Then
            AutoResult = 0
            ProductInfo3(PDInfo1, ProjectProfileTarget)
            DN_Result = AutoResult
        End If
    End Sub

    ''' <summary>
    ''' Reader for the two boards that need power control. It prepares profiles and controller
    ''' firmware, sets the target voltage, selects the channel, powers the chip on, reads a 64-byte
    ''' block and decodes it. Here the family code is one byte at index 0 and the model byte is at
    ''' index 1, so every Display helper gets Offset 1. Apart from the early return on AutoResult 3,
    ''' every path, success or failure, passes through ExitLine, which powers the chip off and
    ''' deselects the channel.
    ''' </summary>
    Private Sub ProductInfo3(ByRef TrV As System.Windows.Forms.TreeView, ByRef Profile As ProjectProfile)
        Dim ProdSize As Long
        ' Both buffers start with two elements. ProdBuff1 is replaced by the file read, but
        ' ProdBuff2 keeps its size unless the second-block read fills it, so MVC2Str2, which
        ' indexes 58 to 63, may only run after that read.
        Dim ProdBuff1(1), ProdBuff2(1) As Byte
        Dim NumberOfBytesToRead As Long
        Dim ICFvDev, ICFvDev2 As String
        Dim FileLength As Long
        Dim StatusLine As Long = 0
        Dim StringRead As String
        ICFvDev = Profile.eSelectWhichDevice
        ICFvDev2 = Profile.eSelectWhichPartNo2
        ' Turned off before any slow hardware work so the timer tick that started this read does
        ' not start another one.
        ProdInfoTimer1.Enabled = False
        ' Clears values from an earlier read, and from another chip family, so rows this family
        ' does not fill stay hidden.
        ProdInfo1 = ""
        ProdInfo2 = ""
        ProdInfo3 = ""
        ProdInfo4 = ""
        ProdInfo5 = ""
        ProdInfo6 = ""
        ProdInfo7 = ""
        ProdInfo8 = ""
        ProdInfo9 = ""
        ProdInfo10 = ""
        PDInfo1.Nodes.Clear()
        ' The root node shows the "Getting Information" text and stays the parent of every label
        ' node. Each later Find with True searches the whole tree for a key.
        PDInfo1.Nodes.Add("PDInfo1_1", Item9)

        ' These setup steps run before any board access, and the firmware update reports through
        ' AutoResult, which is tested next.
        Call Initial_Target_Profile()
        Call Initial_Controller_Profile()
        Call UI_SettingsA(OnePageConfig.VoltageTextBox, OnePageConfig.Text5)
        Call UpdateControllerFirmware(StatusRTB1, StatusLine, OnePageConfig_UI)

        ' Code 3 returns at once without reaching ExitLine, so no power-off or channel reset is
        ' sent. Any other nonzero code skips the read but still falls through to ExitLine.
        If AutoResult = 3 Then
            Exit Sub
        Else
            If AutoResult <> 0 Then
            Else
                ' StatusLine tracks the next free line of the status box. InsertTextInRTB returns
                ' the updated line, which must be passed back in on the next call.
                InsertvbCrLf(StatusRTB1, StatusLine)
                StringRead = "+++++++++++++++++++++++" & vbCrLf & "Reading. . ."
                StatusLine = InsertTextInRTB(StatusRTB1, StatusLine, StringRead, Color.Black)
                StatusRTB1.ScrollToCaret()
                ' Refreshed here so the "Reading" text shows before the blocking hardware calls
                ' below.
                StatusRTB1.Refresh()
                ' From here on, a nonzero AutoResult after any hardware step jumps to ExitLine, so
                ' a failed read still powers the chip back down.
                Call SetBoard_Vadj(StatusRTB1, StatusLine, ProjectProfileTarget.eVoltage)
                If AutoResult <> 0 Then GoTo ExitLine
                Call SelectProgChannel(StatusRTB1, StatusLine, ProjectProfileTarget.ePort)
                If AutoResult <> 0 Then GoTo ExitLine
                ' Powers the chip on. The same call with 0 at ExitLine reverses it.
                Call PowerOffOnIC(StatusRTB1, StatusLine, 1, 7, ProjectProfileController)
                If AutoResult <> 0 Then GoTo ExitLine
                ' Command number 20 + 3 here, where the direct-board overload uses 3 for the same
                ' first-block read. The second block later uses 20 + 5 against 5, so this board's
                ' commands are offset by 20. The reply lands in read.tmp.
                Call Hw_SettingsB(20 + 3, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
                ' Requests 64 bytes at the clock value FTDI_DIV_All_Rd picks for the selected
                ' frequency. For settings other than 4 and 12 that value is 0.
                Call GetProductInfo4(StatusRTB1, StatusLine, ProjectProfileTarget, 64, FTDI_DIV_All_Rd(ProjectProfileTarget.eSelectWhichFrequency), Hw1)
                If AutoResult <> 0 Then GoTo ExitLine
                ' The reply size decides where the status byte sits. prod.tmp keeps a copy of this
                ' first reply, because read.tmp is overwritten if the second block is read.
                FileLength = FileLen("read.tmp")
                System.IO.File.Copy("read.tmp", "prod.tmp", True)
                ProdBuff1 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FileLength, "read.tmp", "")
                NumberOfBytesToRead = FileLength
                ' The byte at index FileLength, one past the data, is checked as a status flag. A
                ' nonzero value sets AutoResult to 1 and stops the read.
                If ProdBuff1(NumberOfBytesToRead) <> 0 Then
                    AutoResult = 1
                    GoTo ExitLine
                End If
                ' Hex$ gives uppercase digits with no leading zero. A family byte of &H66 becomes
                ' "66", and any byte below &H10 becomes one digit that matches no branch, so it
                ' ends as Unknown.
                ProdInfo1 = Hex$(ProdBuff1(0))

                ' This family is decoded inline: index 1 is the model and revision byte, index 2
                ' the lock byte, and indices 3 to 5 the size fields.
                If ProdInfo1 = "60" Then
                    ProdInfo1 = Hex$(ProdBuff1(0))
                    If ProdInfo1 = "60" Then
                        ' Model byte &H0 and &H8 each give a named device. Any other value shows
                        ' Item10 ("Unknown").
                        If ProdBuff1(1) = &H0 Then
                            ProdInfo1 = "DC6088F5"
                        ElseIf ProdBuff1(1) = &H8 Then
                            ProdInfo1 = "DC6088SDF"
                        Else
                            ProdInfo1 = Item10
                        End If
                    Else
                        ProdInfo1 = Item10
                    End If
                    ' The revision is shown as hex only for the two known model bytes. For
                    ' example, &H8 becomes "8".
                    If ProdBuff1(1) = &H0 Or ProdBuff1(1) = &H8 Then
                        ProdInfo2 = Hex$(ProdBuff1(1))
                    Else
                        ProdInfo2 = Item7
                    End If
                    ' Lock byte 0 means no readback and 3 means normal access. Any other value is
                    ' shown as Unclassified.
                    If ProdBuff1(2) = &H0 Then
                        ProdInfo3 = Item5
                    ElseIf ProdBuff1(2) = &H3 Then
                        ProdInfo3 = Item6
                    Else
                        ProdInfo3 = Item7
                    End If
                    ' Size equals ProdBuff1(3) times the little-endian word in bytes 4 and 5. The
                    ' &H100& literal is a Long, so the arithmetic is done in Long and does not
                    ' overflow. Example: bytes 2, 0, 1 give 2 × (0 + 256) = 512, which is under
                    ' the 8,388,608 limit, so the row shows 512 × 512 = 262144 Bytes. The largest
                    ' possible product, 255 × 65535, exceeds the limit and shows Unclassified.
                    ProdSize = ProdBuff1(3) * (ProdBuff1(4) + ProdBuff1(5) * &H100&)
                    If ProdSize <= 512 * 16384 Then
                        ProdInfo4 = ProdSize * 512 & Item8
                    Else
                        ProdInfo4 = Item7
                    End If
                    ' Each row is two nodes: a label node under the root, found again by its key,
                    ' and the value node under that label. Rows appear in the order they are
                    ' added, not by the number in their key.
                    If ProdInfo1 <> "" Then
                        PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.1", Item1)
                        PDInfo1.Nodes.Find("PDInfo1_1.1", True)(0).Nodes.Add("PDInfo1_1.1.1", ProdInfo1)
                    End If

                    If ProdInfo2 <> "" Then
                        PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.2", Item2)
                        PDInfo1.Nodes.Find("PDInfo1_1.2", True)(0).Nodes.Add("PDInfo1_1.2.1", ProdInfo2)
                    End If
                    If ProdInfo3 <> "" Then
                        PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.3", Item3)
                        PDInfo1.Nodes.Find("PDInfo1_1.3", True)(0).Nodes.Add("PDInfo1_1.3.1", ProdInfo3)
                    End If
                    If ProdInfo4 <> "" Then
                        PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.4", Item4)
                        PDInfo1.Nodes.Find("PDInfo1_1.4", True)(0).Nodes.Add("PDInfo1_1.4.1", ProdInfo4)
                    End If
                ElseIf ProdInfo1 = "66" Then
                    If ProdBuff1(1) = &H1 Then
                        Call CreatFile("write3.tmp", 64)
                        Call Hw_SettingsB(20 + 5, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write3.tmp", "read.tmp")
                        ' The second block lands in ProdBuff2. On failure, control jumps to
                        ' ExitLine before anything is shown.
                        Call ReadIC_Image1(StatusRTB1, StatusLine, ProjectProfileTarget, 64 + 13, ProdBuff2, Hw1)
                        If AutoResult <> 0 Then
                            GoTo ExitLine
                        End If
                    ElseIf ProdBuff1(1) = &H95 Or ProdBuff1(1) = &H81 Or ProdBuff1(1) = &H81 Then
                        ' For codes &H95 and &H81 the second block is read when DC6688FSB is the
                        ' selected device, and for &H81 also with DC6688FSA or DC6688FS.
                        ' Display6688CustomInfo uses the same check to pick MVC2Str2.
                        If ICFvDev = "DC6688FSB" Or (ProdBuff1(1) = &H81 And (ICFvDev = "DC6688FSA" Or ICFvDev = "DC6688FS")) Then
                            Call CreatFile("write3.tmp", 64)
                            Call Hw_SettingsB(20 + 5, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write3.tmp", "read.tmp")
                            Call ReadIC_Image1(StatusRTB1, StatusLine, ProjectProfileTarget, 64 + 13, ProdBuff2, Hw1)
                            If AutoResult <> 0 Then
                                GoTo ExitLine
                            End If
                        End If
                    Else

                    End If
                    ' Offset 1 points the helpers at the model byte. The order matters: ProductNo
                    ' sets ProdInfo1, Revision ProdInfo2, CustomInfo ProdInfo9, and TrimValue
                    ' reads all three.
                    Call Display6688ProductNo(ProdBuff1, 1)
                    Call Display6688Revision(ProdBuff1, 1)
                    Call Display6688LockStatus(ProdBuff1, 1)
                    Call Display6688FlashSize(ProdBuff1, 1)
                    Call Display6688CustomInfo(ProdBuff1, ProdBuff2, 1)
                    Call Display6688TrimValue(ProdBuff1, 1)
                ElseIf ProdInfo1 = "63" Then
                    Call Display6388ProductNo(ProdBuff1, 1)
                    Call Display6388Revision(ProdBuff1, 1)
                    Call Display6388LockStatus(ProdBuff1, 1)
                    Call Display6388FlashSize(ProdBuff1, 1)
                    Call Display6388CustomInfo(ProdBuff1, ProdBuff2, 1)
                ElseIf ProdInfo1 = "62" Then
                    Call Display6288ProductNo(ProdBuff1, 1)
                    Call Display6288Revision(ProdBuff1, 1)
                    Call Display6288LockStatus(ProdBuff1, 1)
                    Call Display6288FlashSize(ProdBuff1, 1)
                    Call Display6288CustomInfo(ProdBuff1, ProdBuff2, 1)
                    Call Display6288TrimValue(ProdBuff1, 1)
                Else
                    ' An unrecognised family adds no rows, so the tree keeps only the root text.
                    ' Code 25 is returned through AutoResult and DN_Result.
                    ProdInfo1 = "Device Type: Unknown"
                    AutoResult = 25
                End If
                ' Expands every node so all rows show without clicking.
                Call expandCollapseAllTreeviewNodes(Me.PDInfo1.Nodes, True)
            End If
        End If
' Reached after success and after every failure except code 3. It turns the chip off and selects
' channel 0 in the reverse order of setup.
ExitLine:
        Call PowerOffOnIC(StatusRTB1, StatusLine, 0, 7, ProjectProfileController)
        Call SelectProgChannel(StatusRTB1, StatusLine, 0)
    End Sub
    ''' <summary>
    ''' Reader for the first board. It sends no voltage, channel or power steps, and failures return
    ''' straight to ProductInfo. The reply carries a two-byte family code at indices 2 (high) and 1
    ''' (low) and the model byte at index 3, so the Display helpers get Offset 3 and every inline
    ''' index sits two above ProductInfo3's.
    ''' </summary>
    Private Sub ProductInfo2(ByRef TrV As System.Windows.Forms.TreeView, ByRef Profile As ProjectProfile)
        Dim ProdSize As Long
        Dim ProdBuff1(1), ProdBuff2(1) As Byte
        Dim NumberOfBytesToRead As Long
        Dim ICFvDev, ICFvDev2 As String
        Dim FileLength As Long
        Dim StatusLine As Long = 0
        ICFvDev = Profile.eSelectWhichDevice
        ICFvDev2 = Profile.eSelectWhichPartNo2
        ProdInfoTimer1.Enabled = False
        ProdInfo1 = ""
        ProdInfo2 = ""
        ProdInfo3 = ""
        ProdInfo4 = ""
        ProdInfo5 = ""
        ProdInfo6 = ""
        ProdInfo7 = ""
        ProdInfo8 = ""
        ProdInfo9 = ""
        ProdInfo10 = ""
        PDInfo1.Nodes.Clear()
        PDInfo1.Nodes.Add("PDInfo1_1", Item9)

        ' Command 3 with write.tmp and read.tmp requests the first block, which GetProductInfo5
        ' then fetches with arguments 72 and 94.
        Call Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
		Call GetProductInfo5(TrV, ProjectProfileTarget, 72, 94, Hw1)

        FileLength = FileLen("read.tmp")
        System.IO.File.Copy("read.tmp", "prod.tmp", True)
        ProdBuff1 = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, FileLength, "read.tmp", "")
        NumberOfBytesToRead = FileLength
        ' As in ProductInfo3, a nonzero byte just past the data is a failure flag. It returns code
        ' 1 before anything is decoded.
        If ProdBuff1(NumberOfBytesToRead) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' High byte first. Example: index 2 = &H66 and index 1 = &H88 give "66" & "88" = "6688".
        ProdInfo1 = Hex$(ProdBuff1(2)) & Hex$(ProdBuff1(1))

        ' Same inline decoding as the one-byte "60" case in ProductInfo3, shifted up by two: model
        ' byte 3, lock byte 4, size bytes 5 to 7.
        If ProdInfo1 = "6088" Then
            ProdInfo1 = Hex$(ProdBuff1(2)) & Hex$(ProdBuff1(1))
            If ProdInfo1 = "6088" Then
                If ProdBuff1(3) = &H0 Then
                    ProdInfo1 = "DC6088F5"
                ElseIf ProdBuff1(3) = &H8 Then
                    ProdInfo1 = "DC6088SDF"
                Else
                    ProdInfo1 = Item10
                End If
            Else
                ProdInfo1 = Item10
            End If
            If ProdBuff1(3) = &H0 Or ProdBuff1(3) = &H8 Then
                ProdInfo2 = Hex$(ProdBuff1(3))
            Else
                ProdInfo2 = Item7
            End If
            If ProdBuff1(4) = &H0 Then
                ProdInfo3 = Item5
            ElseIf ProdBuff1(4) = &H3 Then
                ProdInfo3 = Item6
            Else
                ProdInfo3 = Item7
            End If
            ' Same size formula as ProductInfo3. Example: bytes 1, 0, 2 give 1 × (0 + 512) = 512,
            ' shown as 262144 Bytes.
            ProdSize = ProdBuff1(5) * (ProdBuff1(6) + ProdBuff1(7) * &H100&)
            If ProdSize <= 512 * 16384 Then
                ProdInfo4 = ProdSize * 512 & Item8
            Else
                ProdInfo4 = Item7
            End If
            If ProdInfo1 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.1", Item1)
                PDInfo1.Nodes.Find("PDInfo1_1.1", True)(0).Nodes.Add("PDInfo1_1.1.1", ProdInfo1)
            End If

            If ProdInfo2 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.2", Item2)
                PDInfo1.Nodes.Find("PDInfo1_1.2", True)(0).Nodes.Add("PDInfo1_1.2.1", ProdInfo2)
            End If
            If ProdInfo3 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.3", Item3)
                PDInfo1.Nodes.Find("PDInfo1_1.3", True)(0).Nodes.Add("PDInfo1_1.3.1", ProdInfo3)
            End If
            If ProdInfo4 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.4", Item4)
                PDInfo1.Nodes.Find("PDInfo1_1.4", True)(0).Nodes.Add("PDInfo1_1.4.1", ProdInfo4)
            End If
        ElseIf ProdInfo1 = "6688" Then
            ' Product code 1, codes &H95 and &H81 when DC6688FSB is selected, and &H81 when
            ' DC6688FSA or DC6688FS is selected, need the second 64-byte block for their customer
            ' fields.
            If ProdBuff1(3) = &H1 Then
                Call CreatFile("write3.tmp", 64)
                Call Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write3.tmp", "read.tmp")
                ' Command 5 plus ReadIC_Image3 with 37 fill ProdBuff2. A failure returns before
                ' any row is added, so the tree shows only the root text.
                Call ReadIC_Image3(TrV, ProjectProfileTarget, 37, ProdBuff2, Hw1)
                If AutoResult <> 0 Then
                    Exit Sub
                End If
            ElseIf ProdBuff1(3) = &H95 Or ProdBuff1(3) = &H81 Or ProdBuff1(3) = &H81 Then
                If ICFvDev = "DC6688FSB" Or (ProdBuff1(3) = &H81 And (ICFvDev = "DC6688FSA" Or ICFvDev = "DC6688FS")) Then
                    Call CreatFile("write3.tmp", 64)
                    Call Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write3.tmp", "read.tmp")
                    Call ReadIC_Image3(TrV, ProjectProfileTarget, 37, ProdBuff2, Hw1)
                    If AutoResult <> 0 Then
                        Exit Sub
                    End If
                End If
            Else

            End If
            ' Offset 3 is where the model byte sits in this reply layout, and all six helpers
            ' index from it.
            Call Display6688ProductNo(ProdBuff1, 3)
            Call Display6688Revision(ProdBuff1, 3)
            Call Display6688LockStatus(ProdBuff1, 3)
            Call Display6688FlashSize(ProdBuff1, 3)
            Call Display6688CustomInfo(ProdBuff1, ProdBuff2, 3)
            Call Display6688TrimValue(ProdBuff1, 3)
        ElseIf ProdInfo1 = "6388" Then
            ' Second-block data is never read for this family, so ProdBuff2 is passed at its
            ' initial two-element size and only ProdBuff1 is read.
            Call Display6388ProductNo(ProdBuff1, 3)
            Call Display6388Revision(ProdBuff1, 3)
            Call Display6388LockStatus(ProdBuff1, 3)
            Call Display6388FlashSize(ProdBuff1, 3)
            Call Display6388CustomInfo(ProdBuff1, ProdBuff2, 3)
        ElseIf ProdInfo1 = "6288" Then
            Call Display6288ProductNo(ProdBuff1, 3)
            Call Display6288Revision(ProdBuff1, 3)
            Call Display6288LockStatus(ProdBuff1, 3)
            Call Display6288FlashSize(ProdBuff1, 3)
            Call Display6288CustomInfo(ProdBuff1, ProdBuff2, 3)
            Call Display6288TrimValue(ProdBuff1, 3)
        Else
            ProdInfo1 = "Device Type: Unknown"
            AutoResult = 25
        End If
        ' Runs on the success and unknown-family paths only. The early returns above leave the
        ' tree collapsed.
        Call expandCollapseAllTreeviewNodes(Me.PDInfo1.Nodes, True)
    End Sub
    ''' <summary>
    ''' Direct-device variant of the first-board reader. It opens the device itself, saves the
    ''' command buffer to command.tmp, runs the transfer, closes the device and parses a fixed
    ''' 1024-byte reply. Decoding matches the TreeView overload, with Offset 3 and a two-byte family
    ''' code. Failure codes: 3 when the device does not open (after ShowErrA reports it), 2 when the
    ''' transfer fails, and 1 when the status byte is set.
    ''' </summary>
    Private Sub ProductInfo2()
        Dim llRes As Integer
        Dim Dwx As Integer
        Dim ProdSize As Long
        Dim ProdBuff() As Byte
        Dim ProdBuff2(1) As Byte
        Dim OffSetAddr, NumberOfBytesToRead As Long
        Dim ICFvDev, ICFvDev2 As String
        ICFvDev = ProjectProfileTarget.eSelectWhichDevice
        ICFvDev2 = ProjectProfileTarget.eSelectWhichPartNo2
        ProdInfoTimer1.Enabled = False
        ProdInfo1 = ""
        ProdInfo2 = ""
        ProdInfo3 = ""
        ProdInfo4 = ""
        ProdInfo5 = ""
        ProdInfo6 = ""
        ProdInfo7 = ""
        ProdInfo8 = ""
        ProdInfo9 = ""
        ProdInfo10 = ""
        PDInfo1.Nodes.Clear()
        PDInfo1.Nodes.Add("PDInfo1_1", Item9)


        ' A zero return means the device opened. Any other value is passed to ShowErrA and ends
        ' the read with code 3.
        Dwx = OpenDevice(B_Description, B_Serial, 0 + 94)
        If Dwx = 0 Then
            ' The command for request 3 is built into BufferLock and written to command.tmp in the
            ' program directory before the transfer runs.
            Call CommandCalBufferLock(3)
            Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
            llRes = hardware_settings_usb2_01(3, MSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ' A failed transfer still closes the device before returning, so the next open is not
            ' blocked by a handle left open.
            If llRes <> 0 Then
                PDInfo1.Refresh()
                AutoResult = 2
                Call CloseDevice()
                Exit Sub
            End If
        Else
            ShowErrA(Dwx, MSG_ISPBoard, True)
            PDInfo1.Refresh()
            AutoResult = 3
            Exit Sub
        End If

        ' The device is closed, and the code waits 10 ms, before read.tmp is copied and parsed.
        Call CloseDevice()
        System.Threading.Thread.Sleep(10)
        Call System.IO.File.Copy("read.tmp", "prod.tmp", True)
        ProdBuff = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "") '填入擦除空白byte值(組合語言)
        ' The status byte's position is fixed at 1024 here, whatever the file size, unlike the
        ' overloads that use FileLen.
        NumberOfBytesToRead = 1024
        If ProdBuff(NumberOfBytesToRead) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ProdInfo1 = Hex$(ProdBuff(2)) & Hex$(ProdBuff(1))

        If ProdInfo1 = "6088" Then
            ProdInfo1 = Hex$(ProdBuff(2)) & Hex$(ProdBuff(1))
            If ProdInfo1 = "6088" Then
                If ProdBuff(3) = &H0 Then
                    ProdInfo1 = "DC6088F5"
                ElseIf ProdBuff(3) = &H8 Then
                    ProdInfo1 = "DC6088SDF"
                Else
                    ProdInfo1 = Item10
                End If
            Else
                ProdInfo1 = Item10
            End If
            If ProdBuff(3) = &H0 Or ProdBuff(3) = &H8 Then
                ProdInfo2 = Hex$(ProdBuff(3))
            Else
                ProdInfo2 = Item7
            End If
            If ProdBuff(4) = &H0 Then
                ProdInfo3 = Item5
            ElseIf ProdBuff(4) = &H3 Then
                ProdInfo3 = Item6
            Else
                ProdInfo3 = Item7
            End If
            ProdSize = ProdBuff(5) * (ProdBuff(6) + ProdBuff(7) * &H100&)
            If ProdSize <= 512 * 16384 Then
                ProdInfo4 = ProdSize * 512 & Item8
            Else
                ProdInfo4 = Item7
            End If
            If ProdInfo1 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.1", Item1)
                PDInfo1.Nodes.Find("PDInfo1_1.1", True)(0).Nodes.Add("PDInfo1_1.1.1", ProdInfo1)
            End If

            If ProdInfo2 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.2", Item2)
                PDInfo1.Nodes.Find("PDInfo1_1.2", True)(0).Nodes.Add("PDInfo1_1.2.1", ProdInfo2)
            End If
            If ProdInfo3 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.3", Item3)
                PDInfo1.Nodes.Find("PDInfo1_1.3", True)(0).Nodes.Add("PDInfo1_1.3.1", ProdInfo3)
            End If
            If ProdInfo4 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.4", Item4)
                PDInfo1.Nodes.Find("PDInfo1_1.4", True)(0).Nodes.Add("PDInfo1_1.4.1", ProdInfo4)
            End If


        ElseIf ProdInfo1 = "6688" Then
            ' Second-block read for model byte 1. It uses command 5 with the 64-byte write3.tmp
            ' request and argument 37, and has the same failure codes as the first read.
            If ProdBuff(3) = &H1 Then
                Call CreatFile("write3.tmp", 64)
                Dwx = OpenDevice(B_Description, B_Serial, 0 + 37)
                If Dwx = 0 Then
                    Call CommandCalBufferLock(5)
                    Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                    llRes = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write3.tmp", "read.tmp")
                    If llRes <> 0 Then
                        PDInfo1.Refresh()
                        AutoResult = 2
                        Call CloseDevice()
                        Exit Sub
                    End If
                Else
                    ShowErrA(Dwx, MSG_ISPBoard, True)
                    PDInfo1.Refresh()
                    AutoResult = 3
                    Exit Sub
                End If
                Call CloseDevice()
                System.Threading.Thread.Sleep(10)
                ProdBuff2 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "") '填入擦除空白byte值(組合語言)
                OffSetAddr = 1024
                ' The second reply carries its own status byte at 1024 and is checked separately.
                ' A set flag ends the read with code 1 before any rows are shown.
                If ProdBuff2(OffSetAddr) <> 0 Then
                    AutoResult = 1
                    Exit Sub
                End If
            ElseIf ProdBuff(3) = &H95 Or ProdBuff(3) = &H81 Or ProdBuff(3) = &H81 Then
                ' Same device-selection rule as the other readers: &H95 only with DC6688FSB
                ' selected, and &H81 with DC6688FSA, DC6688FS or DC6688FSB.
                If ICFvDev = "DC6688FSB" Or (ProdBuff(3) = &H81 And (ICFvDev = "DC6688FSA" Or ICFvDev = "DC6688FS")) Then
                    Call CreatFile("write3.tmp", 64)
                    Dwx = OpenDevice(B_Description, B_Serial, 0 + 37)
                    If Dwx = 0 Then
                        Call CommandCalBufferLock(5)
                        Call SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
                        llRes = hardware_settings_usb2_01(5, MSG_ISPBoard, 0, 2, "write3.tmp", "read.tmp")
                        If llRes <> 0 Then
                            PDInfo1.Refresh()
                            AutoResult = 2
                            Call CloseDevice()
                            Exit Sub
                        End If
                    Else
                        ShowErrA(Dwx, MSG_ISPBoard, True)
                        PDInfo1.Refresh()
                        AutoResult = 3
                        Exit Sub
                    End If
                    Call CloseDevice()
                    System.Threading.Thread.Sleep(10)
                    ProdBuff2 = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "") '填入擦除空白byte值(組合語言)
                    OffSetAddr = 1024
                    If ProdBuff2(OffSetAddr) <> 0 Then
                        AutoResult = 1
                        Exit Sub
                    End If
                End If
            Else

            End If
            ' The same six helpers as the other readers, in the same order, with the model byte at
            ' Offset 3.
            Call Display6688ProductNo(ProdBuff, 3)
            Call Display6688Revision(ProdBuff, 3)
            Call Display6688LockStatus(ProdBuff, 3)
            Call Display6688FlashSize(ProdBuff, 3)
            Call Display6688CustomInfo(ProdBuff, ProdBuff2, 3)
            Call Display6688TrimValue(ProdBuff, 3)
        ElseIf ProdInfo1 = "6388" Then
            Call Display6388ProductNo(ProdBuff, 3)
            Call Display6388Revision(ProdBuff, 3)
            Call Display6388LockStatus(ProdBuff, 3)
            Call Display6388FlashSize(ProdBuff, 3)
            Call Display6388CustomInfo(ProdBuff, ProdBuff2, 3)
        ElseIf ProdInfo1 = "6288" Then
            Call Display6288ProductNo(ProdBuff, 3)
            Call Display6288Revision(ProdBuff, 3)
            Call Display6288LockStatus(ProdBuff, 3)
            Call Display6288FlashSize(ProdBuff, 3)
            Call Display6288CustomInfo(ProdBuff, ProdBuff2, 3)
            Call Display6288TrimValue(ProdBuff, 3)
        Else
            ' Unknown family: no rows are added and code 25 is returned.
            ProdInfo1 = "Device Type: Unknown"
            AutoResult = 25
        End If
        Call expandCollapseAllTreeviewNodes(Me.PDInfo1.Nodes, True)
    End Sub
    ''' <summary>
    ''' Only models 20 and 18 have a known revision. Example: 20 gives "0x14". Any other value gives
    ''' Item7, which also stops Display6288TrimValue. The "0x" prefix matters because the TrimValue
    ''' helpers strip the first two characters.
    ''' </summary>
    Private Sub Display6288Revision(ByRef BufferA() As Byte, ByVal Offset As Integer)
        If (BufferA(Offset) = 20) Or (BufferA(Offset) = 18) Then
            ProdInfo2 = "0x" & Hex$(BufferA(Offset))
        Else
            ProdInfo2 = Item7
        End If
        If ProdInfo2 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.2", Item2)
            PDInfo1.Nodes.Find("PDInfo1_1.2", True)(0).Nodes.Add("PDInfo1_1.2.1", ProdInfo2)
        End If
    End Sub
    ''' <summary>
    ''' Model 20 and 18 map to names. Any other value shows its decimal form, for example 7 gives
    ''' "7(Unknown)". ProdInfo1 is therefore never empty, so the row is always added.
    ''' </summary>
    Private Sub Display6288ProductNo(ByRef BufferA() As Byte, ByVal Offset As Integer)
        If BufferA(Offset) = 20 Then
            ProdInfo1 = "DC6288FT"
        ElseIf (BufferA(Offset) = 18) Then
            ProdInfo1 = "DC6288FO"
        Else
            ProdInfo1 = BufferA(Offset) & "(Unknown)"
        End If
        If ProdInfo1 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.1", Item1)
            PDInfo1.Nodes.Find("PDInfo1_1.1", True)(0).Nodes.Add("PDInfo1_1.1.1", ProdInfo1)
        End If
    End Sub
    ''' <summary>
    ''' The lock byte follows the model byte. Known models hold one whole-flash value (LockState2).
    ''' Others are split into program and data nibbles (LockState1).
    ''' </summary>
    Private Sub Display6288LockStatus(ByRef BufferA() As Byte, ByVal Offset As Integer)
        If (BufferA(Offset) = 20) Or (BufferA(Offset) = 18) Then
            Call LockState2(BufferA(Offset + 1))
        Else
            Call LockState1(BufferA(Offset + 1))
        End If
    End Sub
    ''' <summary>
    ''' Known models report both sizes as Not Available. Any other model gets the Unclassified text
    ''' as the program size and Unknown as the data size.
    ''' </summary>
    Private Sub Display6288FlashSize(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Select Case BufferA(Offset)
            Case 20
                ProdInfo4 = Item17
                ProdInfo6 = Item17
            Case 18
                ProdInfo4 = Item17
                ProdInfo6 = Item17
            Case Else
                ProdInfo4 = "Program Flash Memory Space: Unclassified"
                ProdInfo6 = Item10
        End Select
        If ProdInfo4 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.4", Item4)
            PDInfo1.Nodes.Find("PDInfo1_1.4", True)(0).Nodes.Add("PDInfo1_1.4.1", ProdInfo4)
        End If
        If ProdInfo6 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.6", Item12)
            PDInfo1.Nodes.Find("PDInfo1_1.6", True)(0).Nodes.Add("PDInfo1_1.6.1", ProdInfo6)
        End If
    End Sub
    ''' <summary>
    ''' Customer fields come from the first block only, for models 20 and 18. For other models
    ''' ProdInfo7 to ProdInfo9 keep the "" from the reset, so none of these rows appear. Rows are
    ''' added in the order model, version, checksum.
    ''' </summary>
    Private Sub Display6288CustomInfo(ByRef BufferA() As Byte, ByRef BufferD() As Byte, ByVal Offset As Integer)
        Dim ICFvDev, ICFvDev2 As String
        ICFvDev = ProjectProfileTarget.eSelectWhichDevice
        ICFvDev2 = ProjectProfileTarget.eSelectWhichPartNo2
        If (BufferA(Offset) = 20) Or (BufferA(Offset) = 18) Then
            Call MVC2Str1(BufferA, Offset)
        End If
        If ProdInfo8 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.8", Item15)
            PDInfo1.Nodes.Find("PDInfo1_1.8", True)(0).Nodes.Add("PDInfo1_1.8.1", ProdInfo8)
        End If
        If ProdInfo9 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.9", Item16)
            PDInfo1.Nodes.Find("PDInfo1_1.9", True)(0).Nodes.Add("PDInfo1_1.9.1", ProdInfo9)
        End If
        If ProdInfo7 <> "" Then
            If (BufferA(Offset) = 20) Or (BufferA(Offset) = 18) Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item19)
            Else
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item14)
            End If
            PDInfo1.Nodes.Find("PDInfo1_1.7", True)(0).Nodes.Add("PDInfo1_1.7.1", ProdInfo7)
        End If
    End Sub
    ''' <summary>
    ''' Runs only when the revision was recognised. The trim word is big-endian at Offset+11 (high)
    ''' and Offset+12 (low). Example: &amp;H12 and &amp;H34 give "0x1234". Hex does not pad, so
    ''' &amp;H00, &amp;H34 gives "0x34". It needs ProdInfo9 to be set, that is, after MVC2Str1 has
    ''' run.
    ''' </summary>
    Private Sub Display6288TrimValue(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Dim ICDev, ICFvDev As String
        Dim PIDev2 As Integer
        If ProdInfo2 <> Item7 Then
            ICDev = Microsoft.VisualBasic.Left(ProdInfo1, 6)
            ICFvDev = ProdInfo1
            PIDev2 = Hex2Bin(ProdInfo2.Remove(0, 2))
            If ProdInfo9 <> "" Then
                Dim sum As Long
                sum = BufferA(Offset + 12) + BufferA(Offset + 11) * &H100&
                ProdInfo10 = "0x" & Hex(sum)
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.10", Item20)
                PDInfo1.Nodes.Find("PDInfo1_1.10", True)(0).Nodes.Add("PDInfo1_1.10.1", ProdInfo10)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Codes 153, 152 and 16 are known revisions and are shown as "0x99", "0x98" and "0x10".
    ''' Anything else shows Item7.
    ''' </summary>
    Private Sub Display6388Revision(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Select Case (BufferA(Offset))
            Case 153, 152, 16
                ProdInfo2 = "0x" & Hex$(BufferA(Offset))
            Case Else
                ProdInfo2 = Item7
        End Select
        If ProdInfo2 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.2", Item2)
            PDInfo1.Nodes.Find("PDInfo1_1.2", True)(0).Nodes.Add("PDInfo1_1.2.1", ProdInfo2)
        End If
    End Sub
    ''' <summary>
    ''' Unlisted codes show their decimal value followed by "(Unknown)", so a row is always added.
    ''' </summary>
    Private Sub Display6388ProductNo(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Select Case BufferA(Offset)
            Case 153
                ProdInfo1 = "DC6388F30"
            Case 152
                ProdInfo1 = "DC6388FL32"
            Case 16
                ProdInfo1 = "DC6388FD"
            Case Else
                ProdInfo1 = BufferA(Offset) & "(Unknown)"
        End Select
        If ProdInfo1 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.1", Item1)
            PDInfo1.Nodes.Find("PDInfo1_1.1", True)(0).Nodes.Add("PDInfo1_1.1.1", ProdInfo1)
        End If
    End Sub
    ''' <summary>
    ''' Code 153 and unknown codes split the lock byte into program and data nibbles (LockState1).
    ''' Codes 152 and 16 read it as one whole-flash value (LockState2).
    ''' </summary>
    Private Sub Display6388LockStatus(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Select Case BufferA(Offset)
            Case 153
                Call LockState1(BufferA(Offset + 1))
            Case 152
                Call LockState2(BufferA(Offset + 1))
            Case 16
                Call LockState2(BufferA(Offset + 1))
            Case Else
                Call LockState1(BufferA(Offset + 1))
        End Select
    End Sub
    ''' <summary>
    ''' Code 153 sends the user to the package marking for program size and shows 64 bytes of data
    ''' flash. Codes 152 and 16 report both sizes as Not Available.
    ''' </summary>
    Private Sub Display6388FlashSize(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Select Case BufferA(Offset)
            Case 153
                ProdInfo4 = Item13
                ProdInfo6 = "64 Bytes"
            Case 152
                ProdInfo4 = Item17
                ProdInfo6 = Item17
            Case 16
                ProdInfo4 = Item17
                ProdInfo6 = Item17
            Case Else
                ProdInfo4 = "Program Flash Memory Space: Unclassified"
                ProdInfo6 = Item10
        End Select
        If ProdInfo4 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.4", Item4)
            PDInfo1.Nodes.Find("PDInfo1_1.4", True)(0).Nodes.Add("PDInfo1_1.4.1", ProdInfo4)
        End If
        If ProdInfo6 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.6", Item12)
            PDInfo1.Nodes.Find("PDInfo1_1.6", True)(0).Nodes.Add("PDInfo1_1.6.1", ProdInfo6)
        End If
    End Sub
    ''' <summary>
    ''' All three known codes take the customer words from the first block through MVC2Str1. The
    ''' checksum label comes from the part number selected in the profile (ICFvDev2), not from the
    ''' chip bytes: five listed parts get the whole-flash label and the rest get the program-flash
    ''' label.
    ''' </summary>
    Private Sub Display6388CustomInfo(ByRef BufferA() As Byte, ByRef BufferD() As Byte, ByVal Offset As Integer)
        Dim ICFvDev, ICFvDev2 As String
        ICFvDev = ProjectProfileTarget.eSelectWhichDevice
        ICFvDev2 = ProjectProfileTarget.eSelectWhichPartNo2
        Select Case BufferA(Offset)
            Case 153
                Call MVC2Str1(BufferA, Offset)
            Case 152
                Call MVC2Str1(BufferA, Offset)
            Case 16
                Call MVC2Str1(BufferA, Offset)
        End Select
        If ProdInfo8 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.8", Item15)
            PDInfo1.Nodes.Find("PDInfo1_1.8", True)(0).Nodes.Add("PDInfo1_1.8.1", ProdInfo8)
        End If
        If ProdInfo9 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.9", Item16)
            PDInfo1.Nodes.Find("PDInfo1_1.9", True)(0).Nodes.Add("PDInfo1_1.9.1", ProdInfo9)
        End If
        If ProdInfo7 <> "" Then
            If ICFvDev2 = "DC6388FD32A4" Or ICFvDev2 = "DC6388FD32D4" Or ICFvDev2 = "DC6388FD16T4/A4" Or ICFvDev2 = "DC6388FD16D4" Or ICFvDev2 = "DC6388FD8T4/A4" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item19)
            Else
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item14)
            End If
            PDInfo1.Nodes.Find("PDInfo1_1.7", True)(0).Nodes.Add("PDInfo1_1.7.1", ProdInfo7)
        End If
    End Sub

    ''' <summary>
    ''' Codes 137 to 139 are shown as bare hex, for example 137 gives "89". The long list below is
    ''' shown with a "0x" prefix, for example 150 gives "0x96". Any other code gives Item7, which
    ''' turns off the trim value.
    ''' </summary>
    Private Sub Display6688Revision(ByRef BufferA() As Byte, ByVal Offset As Integer)
        If (BufferA(Offset) = 137) Or (BufferA(Offset) = 138) Or (BufferA(Offset) = 139) Then
            ProdInfo2 = Hex$(BufferA(Offset))
        ElseIf (BufferA(Offset) = 177) Or (BufferA(Offset) = 174) Or (BufferA(Offset) = 174) Or (BufferA(Offset) = 176) Or (BufferA(Offset) = 178) Or (BufferA(Offset) = 173) Or (BufferA(Offset) = 175) Or (BufferA(Offset) = 170) Or (BufferA(Offset) = 186) Or (BufferA(Offset) = 169) Or (BufferA(Offset) = 185) Or (BufferA(Offset) = 166) Or (BufferA(Offset) = 165) Or (BufferA(Offset) = 164) Or (BufferA(Offset) = 159) Or (BufferA(Offset) = 158) Or (BufferA(Offset) = 151) Or (BufferA(Offset) = 150) Or (BufferA(Offset) = 140) Or (BufferA(Offset) = 141) Or (BufferA(Offset) = 142) Or (BufferA(Offset) = 143) Or (BufferA(Offset) = 144) Or (BufferA(Offset) = 145) Or (BufferA(Offset) = 146) Or (BufferA(Offset) = 147) Or (BufferA(Offset) = 148) Or (BufferA(Offset) = 149) Or (BufferA(Offset) = 1) Or (BufferA(Offset) = 129) Or (BufferA(Offset) = 130) Or (BufferA(Offset) = 133) Or (BufferA(Offset) = 134) Or (BufferA(Offset) = 136) Or (BufferA(Offset) = 135) Or (BufferA(Offset) = 154) Then
            ProdInfo2 = "0x" & Hex$(BufferA(Offset))
        Else
            ProdInfo2 = Item7
        End If
        If ProdInfo2 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.2", Item2)
            PDInfo1.Nodes.Find("PDInfo1_1.2", True)(0).Nodes.Add("PDInfo1_1.2.1", ProdInfo2)
        End If
    End Sub
    ''' <summary>
    ''' Several model bytes share one name. Codes handled by the lock and size helpers but not
    ''' listed here, such as &amp;H8B, show their decimal value followed by "(Unknown)" while still
    ''' getting lock and size rows.
    ''' </summary>
    Private Sub Display6688ProductNo(ByRef BufferA() As Byte, ByVal Offset As Integer)
        If (BufferA(Offset) = &HAE) Or (BufferA(Offset) = 174) Then
            ProdInfo1 = "DC6688F2SPN"
        ElseIf (BufferA(Offset) = &HAF) Or (BufferA(Offset) = 173) Then
            ProdInfo1 = "DC6688F2STR"
        ElseIf (BufferA(Offset) = 170) Or (BufferA(Offset) = 186) Or (BufferA(Offset) = 177) Then
            ProdInfo1 = "DC6688FST"
        ElseIf (BufferA(Offset) = &HA6) Or (BufferA(Offset) = 165) Then
            ProdInfo1 = "DC6688F2SER"
        ElseIf (BufferA(Offset) = &HA4) Then
            ProdInfo1 = "DC6688FLP"
        ElseIf (BufferA(Offset) = &H97) Then
            ProdInfo1 = "DC6688F2P"
        ElseIf (BufferA(Offset) = &H96) Then
            ProdInfo1 = "DC6688F2T"
        ElseIf (BufferA(Offset) = &H95) Or (BufferA(Offset) = &H8F) Then
            ProdInfo1 = "DC6688FSE"
        ElseIf (BufferA(Offset) = &H8C) Or (BufferA(Offset) = &H9E) Or (BufferA(Offset) = &HA9) Or (BufferA(Offset) = &HB9) Or (BufferA(Offset) = &HB0) Or (BufferA(Offset) = &HB2) Then
            ProdInfo1 = "DC6688FLT"
        ElseIf (BufferA(Offset) = &H8D) Or (BufferA(Offset) = &H9F) Then
            ProdInfo1 = "DC6688FSTS"
        ElseIf (BufferA(Offset) = &H8E) Or (BufferA(Offset) = &H92) Or (BufferA(Offset) = &H94) Then
            ProdInfo1 = "DC6688FLE"
        ElseIf (BufferA(Offset) = &H93) Then
            ProdInfo1 = "DC6688FSX"
        ElseIf (BufferA(Offset) = &H90) Then
            ProdInfo1 = "DC6688FLTX"
        ElseIf (BufferA(Offset) = &H91) Then
            ProdInfo1 = "DC6688FSTX"
        ElseIf (BufferA(Offset) = &H86) Then
            ProdInfo1 = "DC6688FLX"
        ElseIf (BufferA(Offset) = &H85) Then
            ProdInfo1 = "DC6688FSX"
        ElseIf (BufferA(Offset) = 1) Then
            ProdInfo1 = "DC6688FS"
        ElseIf (BufferA(Offset) = &H81) Then
            ProdInfo1 = "DC6688FSA/DC6688FSB"
        ElseIf (BufferA(Offset) = &H82) Then
            ProdInfo1 = "DC6688FL32/FL32A/DC6688FLB"
        ElseIf (BufferA(Offset) = &H87) Then
            ProdInfo1 = "DC6688F2SCN"
        ElseIf (BufferA(Offset) = &H9A) Then
            ProdInfo1 = "DC6688F2SEN"
        Else
            ProdInfo1 = BufferA(Offset) & "(Unknown)"
        End If
        If ProdInfo1 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.1", Item1)
            PDInfo1.Nodes.Find("PDInfo1_1.1", True)(0).Nodes.Add("PDInfo1_1.1.1", ProdInfo1)
        End If
    End Sub
    ''' <summary>
    ''' Three decoders apply to the byte after the model byte. LockState1 splits it into program and
    ''' data nibbles. LockState2 reads it as one whole-flash value. LockState3 uses only the program
    ''' nibble. LockState3 covers &amp;H96, &amp;H97, &amp;H87, &amp;H9A and &amp;H8B. LockState2
    ''' covers &amp;H94, &amp;H88, &amp;H86 and the ten-code group. Every other code, listed or not,
    ''' uses LockState1.
    ''' </summary>
    Private Sub Display6688LockStatus(ByRef BufferA() As Byte, ByVal Offset As Integer)
        If (BufferA(Offset) = &HAE) Or (BufferA(Offset) = 174) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &HAD) Or (BufferA(Offset) = &HAF) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &HAA) Or (BufferA(Offset) = &HBA) Or (BufferA(Offset) = &HB1) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &HA5) Or (BufferA(Offset) = &HA6) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H96) Or (BufferA(Offset) = &H97) Then
            Call LockState3(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H95) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H94) Then
            Call LockState2(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H88) Then
            Call LockState2(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &HB0) Or (BufferA(Offset) = &HB2) Or (BufferA(Offset) = &HA9) Or (BufferA(Offset) = &HB9) Or (BufferA(Offset) = &HA4) Or (BufferA(Offset) = &H8C) Or (BufferA(Offset) = &H8E) Or (BufferA(Offset) = &H90) Or (BufferA(Offset) = &H92) Or (BufferA(Offset) = &H9E) Then
            Call LockState2(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H8D) Or (BufferA(Offset) = &H8F) Or (BufferA(Offset) = &H91) Or (BufferA(Offset) = &H93) Or (BufferA(Offset) = &H9F) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H86) Then
            Call LockState2(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H85) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H87) Or (BufferA(Offset) = &H9A) Then
            Call LockState3(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H8B) Then
            Call LockState3(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H89) Or (BufferA(Offset) = &H8A) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = 1) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H81) Then
            Call LockState1(BufferA(Offset + 1))
        ElseIf (BufferA(Offset) = &H82) Then
            Call LockState1(BufferA(Offset + 1))
        Else
            Call LockState1(BufferA(Offset + 1))
        End If
    End Sub
    ''' <summary>
    ''' Sizes are fixed per model byte, not read from the chip. Codes &amp;H87 and &amp;H9A leave
    ''' ProdInfo6 empty, so no data-flash row appears. Unknown codes show the Unclassified text and
    ''' Unknown.
    ''' </summary>
    Private Sub Display6688FlashSize(ByRef BufferA() As Byte, ByVal Offset As Integer)
        If (BufferA(Offset) = &HAE) Or (BufferA(Offset) = 174) Then
            ProdInfo4 = "2000 Bytes"
            ProdInfo6 = "16 Bytes"
        ElseIf (BufferA(Offset) = &HAD) Or (BufferA(Offset) = &HAF) Then
            ProdInfo4 = "2000 Bytes"
            ProdInfo6 = "16 Bytes"
        ElseIf (BufferA(Offset) = &HAA) Or (BufferA(Offset) = &HBA) Or (BufferA(Offset) = &HB1) Then
            ProdInfo4 = Item13
            ProdInfo6 = "64 Bytes"
        ElseIf (BufferA(Offset) = &HA5) Or (BufferA(Offset) = &HA6) Then
            ProdInfo4 = "2000 Bytes"
            ProdInfo6 = "16 Bytes"
        ElseIf (BufferA(Offset) = &H97) Then
            ProdInfo4 = "2000 Bytes"
            ProdInfo6 = "16 Bytes"
        ElseIf (BufferA(Offset) = &H96) Then
            ProdInfo4 = "2000 Bytes"
            ProdInfo6 = "16 Bytes"
        ElseIf (BufferA(Offset) = &H95) Then
            ProdInfo4 = Item13
            ProdInfo6 = "64 Bytes"
        ElseIf (BufferA(Offset) = &H94) Then
            ProdInfo4 = Item17
            ProdInfo6 = Item17
        ElseIf (BufferA(Offset) = &H88) Then
            ProdInfo4 = Item17
            ProdInfo6 = Item17
        ElseIf (BufferA(Offset) = &HB0) Or (BufferA(Offset) = &HB2) Or (BufferA(Offset) = &HA9) Or (BufferA(Offset) = &HB9) Or (BufferA(Offset) = &HA4) Or (BufferA(Offset) = &H8C) Or (BufferA(Offset) = &H8E) Or (BufferA(Offset) = &H90) Or (BufferA(Offset) = &H92) Or (BufferA(Offset) = &H9E) Then
            ProdInfo4 = Item17
            ProdInfo6 = Item17
        ElseIf (BufferA(Offset) = &H8D) Or (BufferA(Offset) = &H8F) Or (BufferA(Offset) = &H91) Or (BufferA(Offset) = &H93) Or (BufferA(Offset) = &H9F) Then
            ProdInfo4 = Item13
            ProdInfo6 = "64 Bytes"
        ElseIf (BufferA(Offset) = &H86) Then
            ProdInfo4 = Item17
            ProdInfo6 = Item17
        ElseIf (BufferA(Offset) = &H85) Then
            ProdInfo4 = Item13
            ProdInfo6 = "64 Bytes"
        ElseIf (BufferA(Offset) = &H87) Or (BufferA(Offset) = &H9A) Then
            ProdInfo4 = "2048 Bytes"
            ProdInfo6 = ""
        ElseIf (BufferA(Offset) = &H8B) Then
            ProdInfo4 = Item13
            ProdInfo6 = "0 Bytes"
        ElseIf (BufferA(Offset) = &H89) Or (BufferA(Offset) = &H8A) Then
            ProdInfo4 = Item13
            ProdInfo6 = "64 Bytes"
        ElseIf (BufferA(Offset) = 1) Then
            ProdInfo4 = Item13
            ProdInfo6 = "64 Bytes"
        ElseIf (BufferA(Offset) = &H81) Then
            ProdInfo4 = Item13
            ProdInfo6 = "64 Bytes"
        ElseIf (BufferA(Offset) = &H82) Then
            ProdInfo4 = Item13
            ProdInfo6 = "max.8192 Bytes"
        Else
            ProdInfo4 = "Program Flash Memory Space: Unclassified"
            ProdInfo6 = Item10
        End If
        If ProdInfo4 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.4", Item4)
            PDInfo1.Nodes.Find("PDInfo1_1.4", True)(0).Nodes.Add("PDInfo1_1.4.1", ProdInfo4)
        End If
        If ProdInfo6 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.6", Item12)
            PDInfo1.Nodes.Find("PDInfo1_1.6", True)(0).Nodes.Add("PDInfo1_1.6.1", ProdInfo6)
        End If
    End Sub
    ''' <summary>
    ''' Chooses where the customer words come from. Model 1 always uses the second block. &amp;H95
    ''' uses it only with DC6688FSB selected. &amp;H81 uses it with DC6688FSA, DC6688FS or
    ''' DC6688FSB, and with any other selection it sets nothing, so no rows appear. All other listed
    ''' codes read the first block through MVC2Str1.
    ''' </summary>
    Private Sub Display6688CustomInfo(ByRef BufferA() As Byte, ByRef BufferD() As Byte, ByVal Offset As Integer)
        Dim ICFvDev, ICFvDev2 As String
        ICFvDev = ProjectProfileTarget.eSelectWhichDevice
        ICFvDev2 = ProjectProfileTarget.eSelectWhichPartNo2
        If (BufferA(Offset) = &HAE) Or (BufferA(Offset) = 174) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &HAD) Or (BufferA(Offset) = &HAF) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &HAA) Or (BufferA(Offset) = &HBA) Or (BufferA(Offset) = &HB1) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &HA5) Or (BufferA(Offset) = &HA6) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H96) Or (BufferA(Offset) = &H97) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H95) Then
            If ICFvDev = "DC6688FSB" Then
                Call MVC2Str2(BufferD)
            Else
                Call MVC2Str1(BufferA, Offset)
            End If

        ElseIf (BufferA(Offset) = &H94) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H88) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &HB0) Or (BufferA(Offset) = &HB2) Or (BufferA(Offset) = &HA9) Or (BufferA(Offset) = &HB9) Or (BufferA(Offset) = &HA4) Or (BufferA(Offset) = &H8C) Or (BufferA(Offset) = &H8E) Or (BufferA(Offset) = &H90) Or (BufferA(Offset) = &H92) Or (BufferA(Offset) = &H9E) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H8D) Or (BufferA(Offset) = &H8F) Or (BufferA(Offset) = &H91) Or (BufferA(Offset) = &H93) Or (BufferA(Offset) = &H9F) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H86) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H85) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H87) Or (BufferA(Offset) = &H9A) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = &H89) Or (BufferA(Offset) = &H8A) Or (BufferA(Offset) = &H8B) Then
            Call MVC2Str1(BufferA, Offset)
        ElseIf (BufferA(Offset) = 1) Then
            Call MVC2Str2(BufferD)
        ElseIf (BufferA(Offset) = &H81) Then
            If ICFvDev = "DC6688FSA" Or ICFvDev = "DC6688FS" Then
                Call MVC2Str2(BufferD)
            ElseIf ICFvDev = "DC6688FSB" Then
                Call MVC2Str2(BufferD)
            End If
        ElseIf (BufferA(Offset) = &H82) Then
            Call MVC2Str1(BufferA, Offset)
        End If
        ' The label set follows the selected device, not the decoder that ran. With DC6688FSB
        ' selected the "From 64B" labels and the program checksum label are always used.
        If ICFvDev = "DC6688FSB" Then
            If ProdInfo8 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.8", Item21)
                PDInfo1.Nodes.Find("PDInfo1_1.8", True)(0).Nodes.Add("PDInfo1_1.8.1", ProdInfo8)
            End If
            If ProdInfo9 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.9", Item22)
                PDInfo1.Nodes.Find("PDInfo1_1.9", True)(0).Nodes.Add("PDInfo1_1.9.1", ProdInfo9)
            End If
            If ProdInfo7 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item14)
                PDInfo1.Nodes.Find("PDInfo1_1.7", True)(0).Nodes.Add("PDInfo1_1.7.1", ProdInfo7)
            End If
        Else
            If ProdInfo8 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.8", Item15)
                PDInfo1.Nodes.Find("PDInfo1_1.8", True)(0).Nodes.Add("PDInfo1_1.8.1", ProdInfo8)
            End If
            If ProdInfo9 <> "" Then
                PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.9", Item16)
                PDInfo1.Nodes.Find("PDInfo1_1.9", True)(0).Nodes.Add("PDInfo1_1.9.1", ProdInfo9)
            End If
            If ProdInfo7 <> "" Then
                ' The checksum label depends on the selected part number: the listed parts get the
                ' whole-flash label (Item19) and every other part gets Item14.
                If ICFvDev2 = "DC6688BT32UL" Then
                    PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item19)
                ElseIf ICFvDev2 = "DC6688FL32E/ET" Or ICFvDev2 = "DC6688FL96E/ET" Or ICFvDev2 = "DC6688FL64E/ET/EE/EET" Or ICFvDev2 = "DC6688FL48E/ET" Or ICFvDev2 = "DC6688FL64X/XE" Or ICFvDev2 = "DC6688FL48X" Then
                    PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item19)
                ElseIf ICFvDev2 = "DC6688FL32TH6(ES_B6)" Or ICFvDev2 = "DC6688FL96TH4" Or ICFvDev2 = "DC6688FL96TT/TH" Or ICFvDev2 = "DC6688FL64TT/TH" Or ICFvDev2 = "DC6688FL16TT" Or ICFvDev2 = "DC6688FL16TK/TV" Or ICFvDev2 = "DC6688FL32TH" Or ICFvDev2 = "DC6688FL32TT" Or ICFvDev2 = "DC6688FL32TC" Or ICFvDev2 = "DC6688FL48T/TT" Or ICFvDev2 = "DC6688FL64TE/TET" Or ICFvDev2 = "DC6688FL96P(TC_A4)" Or ICFvDev2 = "DC6688FL96TE/TET" Then
                    PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item19)
                Else
                    PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.7", Item14)
                End If

                PDInfo1.Nodes.Find("PDInfo1_1.7", True)(0).Nodes.Add("PDInfo1_1.7.1", ProdInfo7)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the trim word only for known name and revision pairs. ICDev is the first six
    ''' characters of the name. PIDev2 is the revision with its "0x" removed, converted by Hex2Bin
    ''' and compared with the model codes. Example: name "DC6688FST" with revision "0xAA" matches
    ''' &amp;HAA, so bytes &amp;H01 and &amp;H02 at Offset+11 and Offset+12 show "0x102".
    ''' </summary>
    Private Sub Display6688TrimValue(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Dim ICDev, ICFvDev As String
        Dim PIDev2 As Integer
        If ProdInfo2 <> Item7 Then
            ICDev = Microsoft.VisualBasic.Left(ProdInfo1, 6)
            ICFvDev = ProdInfo1
            PIDev2 = Hex2Bin(ProdInfo2.Remove(0, 2))
            If ICDev = "DC6688" Then
                If ICFvDev = "DC6688BT" Then
                    If PIDev2 = &HA9 Or PIDev2 = &HB0 Then
                        If ProdInfo9 <> "" Then
                            Dim sum1 As Long
                            sum1 = BufferA(Offset + 12) + BufferA(Offset + 11) * &H100&
                            ProdInfo10 = "0x" & Hex(sum1)
                            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.10", Item20)
                            PDInfo1.Nodes.Find("PDInfo1_1.10", True)(0).Nodes.Add("PDInfo1_1.10.1", ProdInfo10)
                        End If
                    End If
                ElseIf ICFvDev = "DC6688F2SPN" Then
                    If PIDev2 = &HAE Or PIDev2 = 174 Then
                        If ProdInfo9 <> "" Then
                            Dim sum1 As Long
                            sum1 = BufferA(Offset + 12) + BufferA(Offset + 11) * &H100&
                            ProdInfo10 = "0x" & Hex(sum1)
                            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.10", Item20)
                            PDInfo1.Nodes.Find("PDInfo1_1.10", True)(0).Nodes.Add("PDInfo1_1.10.1", ProdInfo10)
                        End If
                    End If
                ElseIf ICFvDev = "DC6688F2STR" Then
                    If PIDev2 = &HAD Or PIDev2 = &HAF Then
                        If ProdInfo9 <> "" Then
                            Dim sum1 As Long
                            sum1 = BufferA(Offset + 12) + BufferA(Offset + 11) * &H100&
                            ProdInfo10 = "0x" & Hex(sum1)
                            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.10", Item20)
                            PDInfo1.Nodes.Find("PDInfo1_1.10", True)(0).Nodes.Add("PDInfo1_1.10.1", ProdInfo10)
                        End If
                    End If
                ElseIf ICFvDev = "DC6688FST" Then
                    If PIDev2 = &HAA Or PIDev2 = &HBA Or PIDev2 = &HB1 Then
                        If ProdInfo9 <> "" Then
                            Dim sum1 As Long
                            sum1 = BufferA(Offset + 12) + BufferA(Offset + 11) * &H100&
                            ProdInfo10 = "0x" & Hex(sum1)
                            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.10", Item20)
                            PDInfo1.Nodes.Find("PDInfo1_1.10", True)(0).Nodes.Add("PDInfo1_1.10.1", ProdInfo10)
                        End If
                    End If
                ElseIf ICFvDev = "DC6688F2T" Then
                    If PIDev2 = &H96 Then
                        If ProdInfo9 <> "" Then
                            Dim sum1 As Long
                            sum1 = BufferA(Offset + 12) + BufferA(Offset + 11) * &H100&
                            ProdInfo10 = "0x" & Hex(sum1)
                            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.10", Item20)
                            PDInfo1.Nodes.Find("PDInfo1_1.10", True)(0).Nodes.Add("PDInfo1_1.10.1", ProdInfo10)
                        End If
                    End If
                ElseIf ICFvDev = "DC6688FLT" Then
                    If PIDev2 = &HA9 Or PIDev2 = &HB9 Or PIDev2 = &HB0 Or PIDev2 = &HB2 Then
                        If ProdInfo9 <> "" Then
                            Dim sum1 As Long
                            sum1 = BufferA(Offset + 12) + BufferA(Offset + 11) * &H100&
                            ProdInfo10 = "0x" & Hex(sum1)
                            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.10", Item20)
                            PDInfo1.Nodes.Find("PDInfo1_1.10", True)(0).Nodes.Add("PDInfo1_1.10.1", ProdInfo10)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads three little-endian words from the first block: model at Offset+5/+6, version at +7/+8
    ''' and checksum at +9/+10. With Offset 3 these are indices 8 to 13, the same as the
    ''' one-argument overload below.
    ''' </summary>
    Private Sub MVC2Str1(ByRef BufferA() As Byte, ByVal Offset As Integer)
        Dim sum1 As Long
        sum1 = BufferA(Offset + 5) + BufferA(Offset + 6) * &H100&
        ' Adding &H10000 and keeping the last four hex digits pads to four places. Example: low
        ' &H34, high 0 gives &H10034, "10034", then "0034", so the row shows "0x0034".
        ProdInfo8 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
        sum1 = BufferA(Offset + 7) + BufferA(Offset + 8) * &H100&
        ProdInfo9 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
        sum1 = BufferA(Offset + 9) + BufferA(Offset + 10) * &H100&
        ProdInfo7 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
    End Sub
    ''' <summary>
    ''' Fixed-index form for layouts where the model byte sits at index 3. It stores the same three
    ''' fields.
    ''' </summary>
    Private Sub MVC2Str1(ByRef BufferA() As Byte)
        Dim sum1 As Long
        sum1 = BufferA(8) + BufferA(9) * &H100&
        ProdInfo8 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
        sum1 = BufferA(10) + BufferA(11) * &H100&
        ProdInfo9 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
        sum1 = BufferA(12) + BufferA(13) * &H100&
        ProdInfo7 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
    End Sub
    ''' <summary>
    ''' Reads the last six bytes of the second 64-byte block as big-endian words: model at 58/59,
    ''' version at 60/61, checksum at 62/63. Example: 58 = &amp;H12 and 59 = &amp;H34 give "0x1234".
    ''' ProdBuff2 must already hold that block.
    ''' </summary>
    Private Sub MVC2Str2(ByRef BufferD() As Byte)
        Dim sum1 As Long
        sum1 = BufferD(59) + BufferD(58) * &H100&
        ProdInfo8 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
        sum1 = BufferD(61) + BufferD(60) * &H100&
        ProdInfo9 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
        sum1 = BufferD(63) + BufferD(62) * &H100&
        ProdInfo7 = "0x" & Microsoft.VisualBasic.Right(Hex(sum1 + &H10000), 4)
    End Sub

    ''' <summary>
    ''' The low nibble is the program lock and the high nibble the data lock. In each, 0 means no
    ''' readback, 3 means normal access, and any other value is Unclassified. Example: &amp;H30
    ''' gives program No Readback Access and data Normal Access. Integer division by &amp;H10 yields
    ''' the high nibble.
    ''' </summary>
    Private Sub LockState1(ByVal BufferA As Byte)
        Dim PInfo4 As Byte
        PInfo4 = BufferA And &HF
        If PInfo4 = 0 Then
            ProdInfo3 = Item5
        ElseIf PInfo4 = 3 Then
            ProdInfo3 = Item6
        Else
            ProdInfo3 = Item7
        End If
        PInfo4 = BufferA \ &H10
        If PInfo4 = 0 Then
            ProdInfo5 = Item5
        ElseIf PInfo4 = 3 Then
            ProdInfo5 = Item6
        Else
            ProdInfo5 = Item7
        End If
        If ProdInfo3 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.3", Item3)
            PDInfo1.Nodes.Find("PDInfo1_1.3", True)(0).Nodes.Add("PDInfo1_1.3.1", ProdInfo3)
        End If
        If ProdInfo5 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.5", Item11)
            PDInfo1.Nodes.Find("PDInfo1_1.5", True)(0).Nodes.Add("PDInfo1_1.5.1", ProdInfo5)
        End If
    End Sub
    ''' <summary>
    ''' The whole byte is compared as one value: 0 or 48 means no readback, 51 means normal access,
    ''' anything else is Unclassified. The row carries the whole-flash label, and clearing ProdInfo5
    ''' means no data-lock row is added.
    ''' </summary>
    Private Sub LockState2(ByVal BufferA As Byte)
        If (BufferA = 0) Or (BufferA = 48) Then
            ProdInfo3 = Item5
        ElseIf (BufferA = 51) Then
            ProdInfo3 = Item6
        Else
            ProdInfo3 = Item7
        End If
        ProdInfo5 = ""
        If ProdInfo3 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.3", Item18)
            PDInfo1.Nodes.Find("PDInfo1_1.3", True)(0).Nodes.Add("PDInfo1_1.3.1", ProdInfo3)
        End If
        If ProdInfo5 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.5", Item11)
            PDInfo1.Nodes.Find("PDInfo1_1.5", True)(0).Nodes.Add("PDInfo1_1.5.1", ProdInfo5)
        End If
    End Sub
    ''' <summary>
    ''' Only the low nibble is decoded, and the high nibble is ignored. ProdInfo5 is left as reset
    ''' to "", so no data-lock row appears.
    ''' </summary>
    Private Sub LockState3(ByVal BufferA As Byte)
        Dim PInfo4 As Byte
        PInfo4 = BufferA And &HF
        If PInfo4 = 0 Then
            ProdInfo3 = Item5
        ElseIf PInfo4 = 3 Then
            ProdInfo3 = Item6
        Else
            ProdInfo3 = Item7
        End If
        If ProdInfo3 <> "" Then
            PDInfo1.Nodes.Find("PDInfo1_1", True)(0).Nodes.Add("PDInfo1_1.3", Item3)
            PDInfo1.Nodes.Find("PDInfo1_1.3", True)(0).Nodes.Add("PDInfo1_1.3.1", ProdInfo3)
        End If
    End Sub

    Private Sub ProductInfoDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Runs after the form has closed and disposes it through Form_Close.
        Form_Close()
    End Sub
    Private Sub ProductInfoDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Centers the dialog over OnePageConfig. Example: owner at X 100 and 800 wide, dialog 400
        ' wide, gives Left = 100 + (800 - 400) / 2 = 300. Top is worked out the same way from the
        ' heights.
        Me.Left = My.Forms.OnePageConfig.Location.X + (My.Forms.OnePageConfig.Width - Me.Width) / 2
        Me.Top = My.Forms.OnePageConfig.Location.Y + (My.Forms.OnePageConfig.Height - Me.Height) / 2

        StatusRTB1.Clear()
        ' The read starts on the first timer tick rather than here, so Load finishes and the form
        ' is shown before the blocking hardware calls begin.
        ProdInfoTimer1.Enabled = True
    End Sub
    Private Sub ProdInfoTimer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProdInfoTimer1.Tick
        ' Each reader disables the timer as its first step, so one open gives one read. If the
        ' board string matches neither reader, the timer stays on and this tick keeps calling
        ' ProductInfo.
        ProductInfo()
    End Sub
    '20140923
    Private Function FTDI_DIV_All_Rd(ByVal Freq As UInteger) As UInteger
        ' Maps the frequency setting to the clock value passed to GetProductInfo4: 4 gives &HA8
        ' and 12 gives 100. Any other setting leaves the return value at its default of 0.
        Select Case (Freq)
            Case 4
                FTDI_DIV_All_Rd = &HA8
            Case 12
                FTDI_DIV_All_Rd = 100
        End Select
    End Function
End Class
