''' <summary>
''' Verifies a DC6688FSB target after programming by reading back its lock state and flash contents
''' through a USB programmer, and reports each step as colored text in a RichTextBox.
''' RunT_VerifyDC6688FSB reloads the image file and then picks a path from the board name in
''' MSG_ISPBoard: the legacy EDP board goes to Run3_VerifyDC6688FSB_Opt1, and the listed SLP boards
''' go to AutoDC6688FSB.Run2_DC6688FSB. The verify routines work with the device through
''' command.tmp, write.tmp and read.tmp in a fixed order: open the device, build and save a command
''' buffer, run the transfer, close the device, then parse read.tmp. They report through the shared
''' AutoResult: 1 means a failure where work may go on, 2 a transfer failure that stops later steps,
''' and 3 a device open failure that moves to the next phase.
''' </summary>
Module VerifyDC6688FSB

  Public Function RunT_VerifyDC6688FSB(ByRef Auto_RTB As RichTextBox, VOLT_TB As TextBox, PLK_CKB As CheckBox, DLK_CKB As CheckBox, DEV_CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ProgIC As Boolean, item As Short, ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer

    ' AutoResult is shared with the routines below, so it is reset first and a value from an
    ' earlier run cannot become this run's return.
    AutoResult = 0
    Dim tempErr As Integer
    ' A nonzero code from reloading the file is returned at once, and no device access happens.
    tempErr = ReloadFile2_DC6688FSB()
    If tempErr <> 0 Then
      Return tempErr
    End If

    Dim DeviceOrder As String = SelectWhichPartNo2

    '******************************************************************************************
    If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
      'Option 1 Data remove while legacy EDP board only
      'false mask need build P Checksum and D Checksum  , below opt1 need not to use p cheksum and D checksum
      Run3_VerifyDC6688FSB_Opt1(Auto_RTB)
    '******************************************************************************************
    ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or
        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or
        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or
        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or
        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

      'false mask need build P Checksum
      AutoDC6688FSB.Run2_DC6688FSB(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB,
                 QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
      '********************************************************************************
    End If
    ' If MSG_ISPBoard matches neither group, nothing runs and 0 is returned.
    Return AutoResult

  End Function


  ''' <summary>
  ''' Reads the lock byte first. The full image is sent and compared only when at least one flash
  ''' area reads as Normal Access. Program flash and data flash each get their own lock nibble,
  ''' verify range and checksum line.
  ''' </summary>
  Public Sub Run3_VerifyDC6688FSB_Opt1(ByRef RTB As RichTextBox)
    Dim temp As String = ""
    Dim tempErr As Integer
    RTB.Text = ""
    '2016
    Dim ReadBinaryByte As Byte
    Dim ReadLockByte As Byte
    Dim tempBuffer() As Byte
    Dim tempCount As Long
    Dim S_Index As Long
    '2016
    Dim StartPosition As Long = 0
    temp = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
    StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)

    temp = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ."
    StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
    RTB.Refresh()

    ' Lock read stage: after the device opens, command 3 is built into BufferLock and saved as
    ' command.tmp, and then the transfer runs with write.tmp and read.tmp.
    tempErr = OpenDevice_EDP(B_Description, B_Serial, &H5E)
    If (tempErr = 0) Then
      CommandCalBufferLock(3)
      SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
      ' A nonzero transfer result closes the device and stops with AutoResult 2.
      If hardware_settings_usb2_DC6688FSB(3, MSG_ISPBoard, 0, &H2, "write.tmp", "read.tmp") <> 0 Then
        CloseDevice()
        temp = "Failed !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
        RTB.Refresh()
        AutoResult = &H2 'Verify Read Fail Stop Extesr Next Steps
        Exit Sub
      End If
    Else
      ' An open failure shows the error for this board and ends with AutoResult 3; CloseDevice is
      ' not called on this path.
      ShowErrA(tempErr, MSG_ISPBoard, True)
      temp = "Failed !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      RTB.Refresh()
      AutoResult = &H3 'Change to Next Phase
      Exit Sub
    End If
    CloseDevice()
    System.Threading.Thread.Sleep(10)
    ' Reads 1024 bytes of read.tmp. The byte at index 1024, one past that count, is checked as a
    ' status flag and must be zero for the code to go on.
    tempBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
    S_Index = 1024

    If tempBuffer(S_Index) <> &H0 Then
      AutoResult = &H1 'Verify Read Fail but keep Working
      Exit Sub
    End If

    ' The low nibble of byte 4 is the program flash lock state, and the high nibble is the data
    ' flash lock state. Example: byte 4 = &H30 gives low nibble 0, shown as No Readback Access,
    ' and high nibble 3, shown as Normal Access. Only 0 and 3 are recognized; any other value sets
    ' AutoResult 1.
    ReadLockByte = tempBuffer(&H4) And &HF
    StartPosition = UndoTextInRTB(RTB, StartPosition, temp)
    If ReadLockByte = &H0 Then
      temp = "No Readback Access"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
    ElseIf ReadLockByte = &H3 Then
      temp = "Normal Access"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Blue)
    Else
      temp = "Unclassified !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      AutoResult = &H1 'Verify Read Fail but keep Working
    End If

    ' Integer division by 16 drops the low nibble, leaving a value from 0 to 15.
    ReadBinaryByte = tempBuffer(&H4) \ 16
    temp = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
    StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)

    If ReadBinaryByte = &H0 Then
      temp = "No Readback Access"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
    ElseIf ReadBinaryByte = &H3 Then
      temp = "Normal Access"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Blue)
    Else
      temp = "Unclassified !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      AutoResult = &H1 'Verify Read Fail but keep Working
    End If

    temp = vbCrLf & vbCrLf & ". . ."
    StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
    RTB.Refresh()

    ' The full verify runs when either nibble is 3. Only when neither is 3 does the code skip to
    ' the two Failed lines without touching the device again.
    If ReadLockByte = &H3 Or ReadBinaryByte = &H3 Then
      CommandCalBufferLock(5)
      SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
      ' Fills BufferWholeBodyTx, which is then saved as write.tmp. The length of that file sets
      ' how many bytes are read back.
      CustomInfo_.StoreCustomerInfo1_ISP_bySPI()
      SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
      tempCount = FileLen("write.tmp")
      ' The device is opened with a different code than in the lock stage (&H25 instead of &H5E),
      ' and command 5 drives this transfer.
      tempErr = OpenDevice_EDP(B_Description, B_Serial, &H25)
      If (tempErr = 0) Then
        If hardware_settings_usb2_DC6688FSB(5, MSG_ISPBoard, 0, &H2, "write.tmp", "read.tmp") <> 0 Then
          CloseDevice()
          temp = "Failed !!"
          StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
          RTB.Refresh()
          AutoResult = &H2 'Verify Read Fail Stop Extesr Next Steps
          Exit Sub
        End If
      Else
        ShowErrA(tempErr, MSG_ISPBoard, True)
        temp = "Failed !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
        RTB.Refresh()
        AutoResult = &H3 'Change to Next Phase
        Exit Sub
      End If
      CloseDevice()
      System.Threading.Thread.Sleep(10)

      ' The status flag sits at index tempCount, just past the read data, the same check as in the
      ' lock stage.
      tempBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, tempCount, "read.tmp", "")
      S_Index = tempCount
      If tempBuffer(S_Index) <> &H0 Then
        AutoResult = &H1 'Verify Read Fail but keep Working
        Exit Sub
      End If
      ' Fills CheckSum from the readback buffer; entries 2 and 4 are displayed below.
      CalculateCheckSumByDevice(2, tempBuffer)

      Dim warn_PF_BEGIN As Integer
      Dim warn_DF_BEGIN As Integer
      ' DC_Verify compares write.tmp with read.tmp over an index range, and a result of 0 is
      ' reported as Done. Program flash covers 64 to LastBufferProgramIndex - 1, and data flash
      ' covers 0 to 63.
      warn_PF_BEGIN = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 64, LastBufferProgramIndex - 1, 1)
      warn_DF_BEGIN = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 0, 63, 1)

      temp = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
      If warn_PF_BEGIN = 0 Then
        temp = "Done !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Blue)
      Else
        temp = "Failed !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
        AutoResult = &H1 'Verify Read Fail but keep Working 
      End If

      temp = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
      If warn_DF_BEGIN = 0 Then
        temp = "Done !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Blue)
      Else
        temp = "Failed !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
        AutoResult = &H1 'Verify Read Fail but keep Working 
      End If

      'Check Sum Display
      temp = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: " & "0x" & Right(Hex(CheckSum(2)), 4) & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: " & "0x" & Right(Hex(CheckSum(4)), 4)
      ' Right(Hex(...), 4) keeps the last four hex digits. A checksum of &H12ABCD shows as 0xABCD,
      ' while &HAB shows as 0xAB with no padding.
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)

    Else
      ' Neither area allows readback, so both verifies are reported as Failed with AutoResult 1.
      temp = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
      temp = "Failed !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      temp = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
      temp = "Failed !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      AutoResult = &H1 'Verify Read Fail but keep Working
    End If

    ' Places the caret at the end of the written text.
    RTB.SelectionStart = StartPosition
    RTB.Refresh()

  End Sub

  ''' <summary>
  ''' Follows the same sequence as Opt1 but for program flash only. The data flash nibble is never
  ''' read, and the full verify runs only when the program flash nibble is 3. Customer info comes
  ''' from StoreCustomerInfo_ISP_bySPI instead of the Info1 variant.
  ''' </summary>
  Public Sub Run3_VerifyDC6688FSB_Opt3(ByRef RTB As RichTextBox)
    Dim temp As String = ""
    Dim tempErr As Integer
    RTB.Text = ""
    '2016
    Dim ReadLockByte As Byte
    Dim tempBuffer() As Byte
    Dim tempCount As Long
    Dim S_Index As Long
    '2016
    Dim StartPosition As Long = 0

    temp = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
    StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
    RTB.Refresh()

    tempErr = OpenDevice_EDP(B_Description, B_Serial, &H5E)
    If (tempErr = 0) Then
      CommandCalBufferLock(3)
      SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
      If hardware_settings_usb2_DC6688FSB(3, MSG_ISPBoard, 0, &H2, "write.tmp", "read.tmp") <> 0 Then
        CloseDevice()
        temp = "Failed !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
        RTB.Refresh()
        AutoResult = &H2 'Verify Read Fail Stop Extesr Next Steps
        Exit Sub
      End If
    Else
      ShowErrA(tempErr, MSG_ISPBoard, True)
      temp = "Failed !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      RTB.Refresh()
      AutoResult = &H3 'Change to Next Phase
      Exit Sub
    End If
    CloseDevice()
    System.Threading.Thread.Sleep(10)
    ' Same status check as in Opt1: index 1024 must be zero, or AutoResult becomes 1 and no lock
    ' state is shown.
    tempBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, 1024, "read.tmp", "")
    S_Index = 1024

    If tempBuffer(S_Index) <> &H0 Then
      AutoResult = &H1 'Verify Read Fail but keep Working
      Exit Sub
    End If

    ' Only the low nibble is used, so &H33 and &H03 both read as Normal Access here.
    ReadLockByte = tempBuffer(&H4) And &HF
    If ReadLockByte = &H0 Then
      temp = "No Readback Access"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
    ElseIf ReadLockByte = &H3 Then
      temp = "Normal Access"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Blue)
    Else
      temp = "Unclassified !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      AutoResult = &H1 'Verify Read Fail but keep Working
    End If

    temp = vbCrLf & vbCrLf & ". . ."
    StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
    RTB.Refresh()

    ' If the low nibble is not 3, no image is sent and the program flash verify is reported as
    ' Failed.
    If ReadLockByte = &H3 Then
      CommandCalBufferLock(5)
      SaveFile("command.tmp", ProgramDirectoryPath, BufferLock)
      CustomInfo_.StoreCustomerInfo_ISP_bySPI()
      SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)
      tempCount = FileLen("write.tmp")
      tempErr = OpenDevice_EDP(B_Description, B_Serial, &H25)
      If (tempErr = 0) Then
        If hardware_settings_usb2_DC6688FSB(5, MSG_ISPBoard, 0, &H2, "write.tmp", "read.tmp") <> 0 Then
          CloseDevice()
          temp = "Failed !!"
          StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
          RTB.Refresh()
          AutoResult = &H2 'Verify Read Fail Stop Extesr Next Steps
          Exit Sub
        End If
      Else
        ShowErrA(tempErr, MSG_ISPBoard, True)
        temp = "Failed !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
        RTB.Refresh()
        AutoResult = &H3 'Change to Next Phase
        Exit Sub
      End If
      CloseDevice()
      System.Threading.Thread.Sleep(10)

      tempBuffer = ReadBinaryToBuffer(FillNotUsedByteProgramOld, tempCount, "read.tmp", "")
      S_Index = tempCount
      If tempBuffer(S_Index) <> &H0 Then
        AutoResult = &H1 'Verify Read Fail but keep Working
        Exit Sub
      End If
      CalculateCheckSumByDevice(2, tempBuffer)

      Dim warn_PF_BEGIN As Integer
      ' Only the program flash range starting at 64 is compared; bytes 0 to 63 are not checked in
      ' this variant.
      warn_PF_BEGIN = DC_Verify(ProgSize + DataSize, "write.tmp", "read.tmp", 64, LastBufferProgramIndex - 1, 1)

      temp = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
      If warn_PF_BEGIN = 0 Then
        temp = "Done !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Blue)
      Else
        temp = "Failed !!"
        StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
        AutoResult = &H1 'Verify Read Fail but keep Working 
      End If

      'Check Sum Display
      temp = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: " & "0x" & Right(Hex(CheckSum(2)), 4)
      ' Only CheckSum(2) is shown, trimmed to its last four hex digits as in Opt1.
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)

    Else
      temp = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Black)
      temp = "Failed !!"
      StartPosition = InsertTextInRTB(RTB, StartPosition, temp, Color.Red)
      AutoResult = &H1 'Verify Read Fail but keep Working
    End If

    RTB.SelectionStart = StartPosition
    RTB.Refresh()

  End Sub
End Module
