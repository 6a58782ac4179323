''' <summary>
''' Verifies a device's flash against the programming image and picks the verify routine by the ISP
''' board name in MSG_ISPBoard. The entry function reloads the project file first and returns that
''' error code if it is nonzero. Each step reports failure through the shared AutoResult, where 0
''' means success. The Opt1 path reads product info into read.tmp and decodes the program and data
''' lock nibbles from byte 4. Only when at least one region allows normal access does it read the
''' chip image and compare both regions; otherwise it reports both regions as failed.
''' </summary>
Module VerifyDC6688FSE
    
    Public Function RunT_VerifyDC6688FSE(ByRef Auto_RTB As RichTextBox, ByVal VOLT_TB As TextBox, ByVal PLK_CKB As CheckBox, ByVal DLK_CKB As CheckBox, ByVal DEV_CBB As ComboBox, _
                         ByVal QTY_TB As TextBox, ByVal MSK_TB As TextBox, ByVal ID_CKB As CheckBox, ByVal QTY_CKB As CheckBox, ByVal BUZ_CKB As CheckBox, ByVal ProgIC As Boolean, ByVal item As Short, _
                         ByRef TSPB As ToolStripProgressBar, ByRef TSL As ToolStripStatusLabel) As Integer

        ' Reset before any step, so a failure left from an earlier run cannot leak into this
        ' result.
        AutoResult = 0
        Dim ReloadResult As Integer = ReloadFile2_DC6688FSE(ProjectProfileTarget)
        If ReloadResult <> 0 Then Return ReloadResult

        ' A board name not listed in either branch runs nothing, so the function returns 0.
        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
            Run3_VerifyDC6688FSE_Opt1(Auto_RTB)
        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
            MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
            Run2_DC6688FSE(Auto_RTB, VOLT_TB, PLK_CKB, DLK_CKB, DEV_CBB, QTY_TB, MSK_TB, ID_CKB, QTY_CKB, BUZ_CKB, ProgIC, item, TSPB, TSL)
        End If

        Return AutoResult
    End Function

    ''' <summary>
    ''' Prints a failure line for both regions and sets AutoResult to 1; Opt1 calls it when neither
    ''' lock nibble equals 3.
    ''' </summary>
    Private Sub Unclassified_DC6688FSE(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Verifying Program Flash Memory. . .", Color.Black)
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Verifying Data Flash Memory. . .", Color.Black)
        lCurPos = InsertTextInRTB(RTB, lCurPos, "Failed !!", Color.Red)
        AutoResult = 1
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
    End Sub

    Sub Run3_VerifyDC6688FSE_Opt1(ByRef RTB As RichTextBox)
        Dim iResult As Integer, iResultData As Integer
        RTB.Text = ""
        Dim lCurPos As Long = 0

        lCurPos = InsertTextInRTB(RTB, lCurPos, "Checking Program Flash Memory Lock Status. . ." & vbCrLf, Color.Black)
        lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . .", Color.Black)
        RTB.Refresh()

        Hw_SettingsB(3, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
        GetProductInfo3(RTB, lCurPos, ProjectProfileTarget, 72, 94, Hw1)
        ' GetProductInfo3 signals failure only through AutoResult, so stop before read.tmp is
        ' used.
        If AutoResult <> 0 Then Exit Sub

        Dim TotalLen As Long = FileLen("read.tmp")
        Dim Temp_array As Byte() = ReadBinaryToBuffer(ProjectProfileTarget.eFile.eFillNotUsedByteProgram, TotalLen, "read.tmp", "")
        ' The index equals the file length, one past the file's own bytes, so the buffer from
        ' ReadBinaryToBuffer must hold at least TotalLen + 1 bytes; a nonzero byte there ends with
        ' AutoResult = 1 and no message.
        Dim index As Long = TotalLen

        If Temp_array(index) <> &H0 Then
            AutoResult = 1
            Exit Sub
        Else
            ' Low nibble of byte 4 gives the program lock: 0x33 gives 3 (Normal Access), 0x30
            ' gives 0 (No Readback), 0x34 gives 4 (Unclassified).
            Dim ReadMode_PLK As Byte = Temp_array(&H4) And &HF
            ' Removes the placeholder data heading written earlier, so the program result follows
            ' the program heading; the data heading is written again further down.
            lCurPos = UndoTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . .")
            If ReadMode_PLK = &H0 Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "No Readback Access", Color.Red)
            ElseIf ReadMode_PLK = &H3 Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Normal Access", Color.Blue)
            Else
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Unclassified !!", Color.Red)
                ' Marks failure but keeps going, so the data region is still reported.
                AutoResult = 1
            End If

            Dim ReadMode_DLK As Byte
            ' Takes the high nibble through integer division. For example, 0x34 \ 0x10 =
            ' 3, and 0x3C \ 0x10 is also 3.
            ReadMode_DLK = CByte(Temp_array(&H4) \ &H10)

            lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & "Checking Data Flash Memory Lock Status. . ." & vbCrLf, Color.Black)
            If ReadMode_DLK = &H0 Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "No Readback Access", Color.Red)
            ElseIf ReadMode_DLK = &H3 Then
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Normal Access", Color.Blue)
            Else
                lCurPos = InsertTextInRTB(RTB, lCurPos, "Unclassified !!", Color.Red)
                AutoResult = 1
            End If
            lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLf & vbCrLf & ". . .", Color.Black)
            RTB.Refresh()

            ' Readback proceeds if either region is readable, even when the other was unclassified
            ' and AutoResult is already 1.
            If ReadMode_PLK = &H3 Or ReadMode_DLK = &H3 Then
                Hw_SettingsB(5, ProjectProfileTarget.eMSG_ISPBoard, 0, 2, "write.tmp", "read.tmp")
                ' Temp_array is replaced by the image read, and that image is what the checksum
                ' step uses.
                ReadIC_Image2(RTB, lCurPos, ProjectProfileTarget, &H25&, Temp_array, Hw1)
                If AutoResult <> 0 Then Exit Sub
                CalculateCheckSumByDevice(2, Temp_array, ProjectProfileTarget)

                ' Program region spans indices 0x40 to eLastBufferProgramIndex + 0x3F; for a last
                ' index of 0xFFF that is 0x40 through 0x103F.
                iResult = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                                    &H40, ProjectProfileTarget.eFile.eLastBufferProgramIndex + &H40 - 1, 1)
                ' Data region is the first 0x40 bytes, indices 0 through 0x3F, ahead of the
                ' program bytes.
                iResultData = DC_Verify(ProjectProfileTarget.eFlashSize.eProgSize + ProjectProfileTarget.eFlashSize.eDataSize, "write.tmp", "read.tmp", _
                                    &H0, &H40 - 1, 1)
                ' Both compare codes go to the display routine, which reports each region
                ' separately.
                DisplayResult_DC6688FSE(RTB, lCurPos, iResult, iResultData, ProjectProfileTarget)
            Else
                Unclassified_DC6688FSE(RTB, lCurPos)
            End If
        End If
    End Sub

End Module
