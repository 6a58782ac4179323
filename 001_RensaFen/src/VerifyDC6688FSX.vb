''' <summary>
''' Verifies a target chip's program and data flash against the expected image and logs each step
''' into a RichTextBox, with the outcome carried in AutoResult. The entry function reloads the
''' project file, then picks a routine by the ISP board name in the target profile. A board name
''' that matches none of the three groups runs nothing and returns 0. Both verify routines here read
''' a lock byte and split it into a program-region and a data-region status. They read the chip
''' image only when at least one region reports normal access, then compare the written and read
''' temp files over fixed ranges and display the result. The second routine also brings up the
''' programmer board and target power first, and it powers down through a single exit label.
''' </summary>
Module VerifyDC6688FSX
    Function RunT_VerifyDC6688FSX(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox,
                            ByVal DEV_CBB As ComboBox, ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox,
                            ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short) As Integer
        ' AutoResult is not declared here and is set by the routines called below; clearing it
        ' first keeps an earlier run's failure out of this call's return value.
        AutoResult = 0

        Dim Result As Integer

        Result = ReloadFile2_DC6688FSX(ProjectProfileTarget)
        ' A nonzero reload result is returned as is, before any board is touched, so the caller
        ' gets the reload's code rather than an AutoResult value.
        If Result <> 0 Then Return Result

        ' The board name alone chooses the routine; Run2_DC6688FSX is the only one that is given
        ' DLK_CKB.
        If ProjectProfileTarget.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Call Run3_VerifyDC6688FSX(Auto_RTB)
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
            Call Run4_VerifyDC6688FSX(Auto_RTB, VOLT_TB, PLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        ElseIf ProjectProfileTarget.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or
       ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or
       ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or ProjectProfileTarget.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Call Run2_DC6688FSX(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item)
        End If

        ' Returns whatever the chosen routine left in AutoResult: 1 from the failures flagged in
        ' this module, 3 from the controller firmware step in Run4, or 0 if nothing was flagged.
        Return AutoResult
    End Function

    ''' <summary>
    ''' Used when neither flash region reports normal access, so no image can be read; both verify
    ''' lines are printed as failed in red, AutoResult becomes 1, and the caret moves to the end of
    ''' the log.
    ''' </summary>
    Private Sub Unclassified_DC6688FSX(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        Dim str As String

        str = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)

        str = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)

        str = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)

        str = "Failed !!"
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)

        AutoResult = 1
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    Sub Run3_VerifyDC6688FSX(ByRef RTB As System.Windows.Forms.RichTextBox)
        Dim str As String, lCurPos As Long
        Dim iPassProgby64Bytes, iPassDataby64Bytes As Integer
        Dim Lock1, Lock2 As Byte
        Dim TmpByte() As Byte
        'Initial Status Info
        str = ""
        ' Clearing the box restarts the log, so lCurPos starts at 0 and each InsertTextInRTB call
        ' returns the position where the next piece of text goes.
        RTB.Text = str
        lCurPos = 0

        Dim dataBufferSize As Long

        '------------------------- Read Info 'Program Flash Memory Lock Status -------------------------
        str = "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)
        RTB.Refresh()
        '//////////////////////////// 1.1 Read Product Information /////////////////////////////
        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")

        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        If AutoResult <> 0 Then Exit Sub
        ' The buffer length is the size of read.tmp as it stands after the product-info read.
        dataBufferSize = FileLen("read.tmp")
        TmpByte = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, dataBufferSize, "read.tmp")
        ' The element at the index equal to the file length must be 0; any other value ends the
        ' routine with AutoResult = 1 before any lock status is printed.
        If TmpByte(dataBufferSize) <> 0 Then
            AutoResult = 1
            Exit Sub
        End If
        ' The lock byte holds two 4-bit fields, and the low nibble is the program-region status.
        ' Only 0 and 3 are named outcomes; 1, 2 and anything from 4 to 15 are reported as
        ' Unclassified and set AutoResult to 1 without stopping the routine.
        Lock1 = TmpByte(&H4) And 15 ',Lock1: 11b:for Normal Status, 00b,01b,10b:for Error Status
        If Lock1 = 0 Then
            str = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
        ElseIf Lock1 = 3 Then
            str = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Blue)
        Else
            str = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
            AutoResult = 1
        End If
        ' Integer division by 16 yields the high nibble, which is the data-region status. For
        ' example, a byte of &H30 gives Lock1 = 0 (no readback) and Lock2 = 3 (normal access), so
        ' the image is still read because one region is accessible.
        Lock2 = CByte(TmpByte(&H4) \ 16) ',Lock2: 11b:for Normal Status, 00b,01b,10b:for Error Status
        str = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)
        If Lock2 = 0 Then
            str = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
        ElseIf Lock2 = 3 Then
            str = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Blue)
        Else
            str = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
            AutoResult = 1
        End If
        str = vbCrLf & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)
        RTB.Refresh()

        ' The image is read if either region has normal access; only when neither field is 3 does
        ' the routine report both verifies as failed.
        If (Lock1 = 3) Or (Lock2 = 3) Then
            Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
            ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, 37, TmpByte, Hw1)
            If AutoResult <> 0 Then Exit Sub


            '------------------------- Program Flash Memory Verify -------------------------
            ' Convert Read Code to Checksum
            Call CalculateCheckSumByDevice(2, TmpByte, ProjectProfileTarget)

            ' Both files are compared as one image whose size is program plus data. The program
            ' bounds passed are 64 and eLastBufferProgramIndex + 63, so an index of 1023 covers
            ' offsets 64 to 1086.
            iPassProgby64Bytes = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 64,
            (ProjectProfileTarget.eFile.eLastBufferProgramIndex + 64 - 1), 1)
            '-------------------------------------------------------------------------------

            '------------------------- Data Flash Memory Verify -------------------------
            iPassDataby64Bytes = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, 63, 1)

            ' The data result comes from bounds 0 to 63, the 64 bytes just below the program
            ' range; both pass values are handed to DisplayResult_DC6688FSX for the final report.
            DisplayResult_DC6688FSX(RTB, lCurPos, iPassProgby64Bytes, iPassDataby64Bytes, ProjectProfileTarget)
            '-------------------------------------------------------------------------------
        Else
            ' Unclassified
            Unclassified_DC6688FSX(RTB, lCurPos)
        End If
    End Sub

    ''' <summary>
    ''' Unlike Run3, this path first initialises the target and controller profiles and applies the
    ''' UI settings from TB. It then brings up the board in a fixed order: controller firmware,
    ''' target voltage, programming channel, then chip power. Each failure jumps to PowerOffExit, so
    ''' power is removed and channel 0 is reselected. Only AutoResult = 3 from the firmware step
    ''' returns directly, before any of that setup has been done.
    ''' </summary>
    Private Sub Run4_VerifyDC6688FSX(ByRef RTB As RichTextBox, ByVal TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal CBB As ComboBox, ByVal QTY_TB As TextBox,
                               ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox,
                               ByVal ProgIC As Boolean, ByVal item As Short)
        Dim str As String, lCurPos As Long
        Dim iPass64Bytes As Integer
        Dim Lock1, Lock2 As Byte
        Dim TmpByte(), max As Byte
        'Initial Status Info
        str = ""
        RTB.Text = str
        lCurPos = 0
        ReDim TmpByte(1)
        max = 255

        Dim dataBufferSize As Long


        Initial_Target_Profile()
        Initial_Controller_Profile()
        UI_SettingsB(TB)

        ' Read Ctrl Information
        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)
        If AutoResult = 3 Then Exit Sub
        ' Ctrl Error
        If AutoResult <> 0 Then GoTo PowerOffExit

        SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)
        If AutoResult <> 0 Then GoTo PowerOffExit

        SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
        If AutoResult <> 0 Then GoTo PowerOffExit

        PowerOffOnIC(RTB, lCurPos, 1, 3, ProjectProfileController)
        If AutoResult <> 0 Then GoTo PowerOffExit

        '------------------------- Read Info 'Program Flash Memory Lock Status -------------------------
        str = vbCrLf & vbCrLf & "Checking Program Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)

        '//////////////////////////// 1.1 Read Product Information /////////////////////////////
        Hw_SettingsB(23, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")

        ' The read clock divider is looked up from the profile's selected frequency, and for this
        ' board the lock byte sits at index 2 rather than the index 4 used in Run3.
        GetProductInfo4(RTB, lCurPos, ProjectProfileTarget, 64, FTDI_DIV_DC6688FSX_Rd(ProjectProfileTarget.eSelectWhichFrequency), Hw1)
        If AutoResult <> 0 Then GoTo PowerOffExit
        dataBufferSize = FileLen("read.tmp")
        ' The length is taken from read.tmp while the bytes come from Hw1.DesFile; the index check
        ' below relies on that length.
        TmpByte = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, dataBufferSize, Hw1.DesFile)
        ' This exit goes through PowerOffExit, so the chip is powered off and channel 0 is selected.
        If TmpByte(dataBufferSize) <> 0 Then
            AutoResult = 1
            GoTo PowerOffExit
        End If

        '///////////////////////////////////////////////////////////////////////////////////////
        Lock1 = TmpByte(2) And 15 ',Lock1: 11b:for Normal Status, 00b,01b,10b:for Error Status
        If Lock1 = 0 Then
            str = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
        ElseIf Lock1 = 3 Then
            str = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Blue)
        Else
            str = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
            AutoResult = 1
        End If
        Lock2 = CByte(TmpByte(2) \ 16) ',Lock2: 11b:for Normal Status, 00b,01b,10b:for Error Status
        str = vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)
        If Lock2 = 0 Then
            str = "No Readback Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
        ElseIf Lock2 = 3 Then
            str = "Normal Access"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Blue)
        Else
            str = "Unclassified !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Red)
            AutoResult = 1
        End If
        str = vbCrLf & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, str, Color.Black)
        RTB.Refresh()
        '-------------------------------------------------------------------------------

        PowerOffOnIC(RTB, lCurPos, 20, 3, ProjectProfileController)
        ' The chip is power-cycled between the lock read and the image read, and any nonzero
        ' AutoResult after that step skips the verify and goes straight to power-off.
        If AutoResult <> 0 Then GoTo PowerOffExit

        If (Lock1 = 3) Or (Lock2 = 3) Then
            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write.tmp", "read.tmp")
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, FTDI_DIV_DC6688FSX_Rd(ProjectProfileTarget.eSelectWhichFrequency), TmpByte, Hw1)
            If AutoResult <> 0 Then GoTo PowerOffExit


            '------------------------- Program Flash Memory Verify -------------------------
            ' Convert Read Code to Checksum
            Call CalculateCheckSumByDevice(2, TmpByte, ProjectProfileTarget)

            ' The bounds are the same as in Run3: program bytes from offset 64 to
            ' eLastBufferProgramIndex + 63, and data bytes 0 to 63, both within an image of
            ' program plus data size.
            iPass64Bytes = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 64, (ProjectProfileTarget.eFile.eLastBufferProgramIndex + 64 - 1), 1)
            '-------------------------------------------------------------------------------

            '------------------------- Data Flash Memory Verify -------------------------
            Dim iPassDataby64Bytes As Integer
            iPassDataby64Bytes = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", 0, 63, 1)


            DisplayResult_DC6688FSX(RTB, lCurPos, iPass64Bytes, iPassDataby64Bytes, ProjectProfileTarget)
            '-------------------------------------------------------------------------------
        Else
            ' Unclassified !!
            Unclassified_DC6688FSX(RTB, lCurPos)
        End If

' Reached by every failure jump and by falling through after a normal finish, so every exit except
' the AutoResult = 3 return ends powered down with channel 0 selected.
PowerOffExit:
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)
        SelectProgChannel(RTB, lCurPos, 0)
    End Sub
End Module
