' Loads customer-information bytes and program images from files into byte buffers and copies them
' into a larger transmit buffer at fixed or caller-given offsets. It also stamps a signature, a
' project ID and 4-digit hex checksum text into that buffer, writes coloured progress text into a
' RichTextBox, and shows error dialogs. Most routines come in two forms: one works on a
' ProjectProfile passed by reference, the other on module-level globals such as CustModel,
' BufferWholeBodyTx, CheckSum and SelectFlashSize. A load goes LoadTrimProgramToWholeBodyTx or
' LoadControllerProgramToWholeBodyTx, then LoadFile2Buf, then ReadBinaryToBuffer. A failure goes
' to ShowErrC; a success goes to LoadBufToWholeBodyTx, which copies the data and can save the
' result. ReadBinaryToBuffer reports failure through the byte at index sFileSize of the array it
' returns, so every caller checks that slot before using the data.
Imports System.IO
Partial Module Public1

    ''' <summary>
    ''' Returns 1 when the read fails and leaves every output untouched; otherwise returns 0. Model
    ''' and version are each built from two bytes as high*Setting_BLK+low, e.g. bytes 0x12 and 0x34
    ''' give 0x12*Setting_BLK+0x34. Even in this profile form, FacTrim and OTP_CTRL are
    ''' module-level, so shared state is still written.
    ''' </summary>
    Public Function LoadFileCustomSubProcedure(ByRef Profile As ProjectProfile, ByVal sFileSize As Integer) As Byte
        Dim sS1_Family As String, sS2_Family As String, sS3_Family As String, sR As String
        Dim ReadMode As Integer, FileExtension As String, sW As Byte, sN() As Byte
        sS1_Family = Profile.eSelectWhichFamily
        sS2_Family = Profile.eSelectWhichDevice
        sS3_Family = Profile.eSelectWhichPartNo2
        FileExtension = Path.GetExtension(Profile.eFile.eSelectedFileNameCustom)
        ' The extension test is case-insensitive, so ".BIN" also selects read mode 2; an empty
        ' extension falls to mode 1.
        If FileExtension.ToLower = ".bin" Or FileExtension.ToLower = ".tmp" Then
            ReadMode = 2
        Else
            ReadMode = 1
        End If
        sN = ReadBinaryToBuffer(ReadMode, sFileSize, Profile.eFile.eSelectedFileNameCustom, "Customer Information")
        ' The element just past the data is the read status, so the returned array must hold at
        ' least sFileSize+1 bytes.
        If sN(sFileSize) <> 0 Then
            LoadFileCustomSubProcedure = 1
            Exit Function
        Else
            Profile.eMVC.eCustModel = sN(0) * Setting_BLK + sN(1)
            Profile.eMVC.eCustVersion = sN(2) * Setting_BLK + sN(3)
            ' The trim value is decoded only for the listed family, device and part-number
            ' combinations, and only when TrimOE_Enable is set. Byte 7 is always passed first and
            ' byte 6 second.
            If (sS1_Family = "DC6288") Then
                If (sS2_Family = "DC6288FT") Or (sS2_Family = "DC6288FO") Then
                    If (TrimOE_Enable = True) Then
                        FacTrim = GetTrimValue(sN(7), sN(6))
                    End If
                End If
            ElseIf (sS1_Family = "DC6688") Then
                If (sS2_Family = "DC6688BT") Then
                    If ((sS3_Family = "DC6688BT96UZ") Or (sS3_Family = "DC6688BT32UL")) Then
                        If (TrimOE_Enable = True) Then
                            FacTrim = GetTrimValue(sN(7), sN(6))
                        End If
                    End If
                ElseIf ((sS2_Family = "DC6688F2STR") Or (sS2_Family = "DC6688F2SPN")) Then
                    If (TrimOE_Enable = True) Then
                        FacTrim = GetTrimValue(sN(7), sN(6))
                    End If
                    ' Only these two devices fill OTP_CTRL slots 1 to 7, from bytes 8 to 12, index
                    ' FieldSt_DCMPfileSize, and byte 14. Slot 0 is never written here.
                    OTP_CTRL(1) = sN(8)
                    OTP_CTRL(2) = sN(9)
                    OTP_CTRL(3) = sN(10)
                    OTP_CTRL(4) = sN(11)
                    OTP_CTRL(5) = sN(12)
                    OTP_CTRL(6) = sN(FieldSt_DCMPfileSize)
                    OTP_CTRL(7) = sN(14)
                ElseIf ((sS2_Family = "DC6688F2T") Or (sS2_Family = "DC6688FST")) Then
                    If (TrimOE_Enable = True) Then
                        FacTrim = GetTrimValue(sN(7), sN(6))
                    End If
                ElseIf (sS2_Family = "DC6688FLT") Then
                    If ((sS3_Family = "DC6688FL96TH4") Or (sS3_Family = "DC6688FL32TH6(ES_B6)") Or (sS3_Family = "DC6688FL96TT/TH") Or (sS3_Family = "DC6688FL64TT/TH") Or (sS3_Family = "DC6688FL32TH") Or (sS3_Family = "DC6688FL32TT") Or (sS3_Family = "DC6688FL32TC") Or (sS3_Family = "DC6688FL16TT") Or (sS3_Family = "DC6688FL16TK/TV")) Then
                        If (TrimOE_Enable = True) Then
                            FacTrim = GetTrimValue(sN(7), sN(6))
                        End If
                    End If
                End If
            End If
            LoadFileCustomSubProcedure = 0
        End If
    End Function
    ''' <summary>
    ''' Same decoding as the profile overload, but the selections come from SelectWhichFamily,
    ''' SelectWhichDevice and SelectWhichPartNo2, and the results go to the globals CustModel and
    ''' CustVersion.
    ''' </summary>
    Public Function LoadFileCustomSubProcedure(ByVal FileName1 As String, ByVal sFileSize As Integer) As Byte
        Dim sS1_Family As String, sS2_Family As String, sS3_Family As String, sR As String
        Dim ReadMode As Integer, FileExtension As String, sW As Byte, sN() As Byte
        sS1_Family = SelectWhichFamily
        sS2_Family = SelectWhichDevice
        sS3_Family = SelectWhichPartNo2
        FileExtension = Path.GetExtension(FileName1)
        If FileExtension.ToLower = ".bin" Or FileExtension.ToLower = ".tmp" Then
            ReadMode = 2
        Else
            ReadMode = 1
        End If
        sN = ReadBinaryToBuffer(ReadMode, sFileSize, FileName1, "Customer Information")
        If sN(sFileSize) <> 0 Then
            LoadFileCustomSubProcedure = 1
            Exit Function
        Else
            CustModel = sN(0) * Setting_BLK + sN(1)
            CustVersion = sN(2) * Setting_BLK + sN(3)
            If (sS1_Family = "DC6288") Then
                If (sS2_Family = "DC6288FT") Or (sS2_Family = "DC6288FO") Then
                    If (TrimOE_Enable = True) Then
                        FacTrim = GetTrimValue(sN(7), sN(6))
                    End If
                End If
            ElseIf (sS1_Family = "DC6688") Then
                If (sS2_Family = "DC6688BT") Then
                    If ((sS3_Family = "DC6688BT96UZ") Or (sS3_Family = "DC6688BT32UL")) Then
                        If (TrimOE_Enable = True) Then
                            FacTrim = GetTrimValue(sN(7), sN(6))
                        End If
                    End If
                ElseIf ((sS2_Family = "DC6688F2STR") Or (sS2_Family = "DC6688F2SPN")) Then
                    If (TrimOE_Enable = True) Then
                        FacTrim = GetTrimValue(sN(7), sN(6))
                    End If
                    OTP_CTRL(1) = sN(8)
                    OTP_CTRL(2) = sN(9)
                    OTP_CTRL(3) = sN(10)
                    OTP_CTRL(4) = sN(11)
                    OTP_CTRL(5) = sN(12)
                    OTP_CTRL(6) = sN(FieldSt_DCMPfileSize)
                    OTP_CTRL(7) = sN(14)
                ElseIf ((sS2_Family = "DC6688F2T") Or (sS2_Family = "DC6688FST")) Then
                    If (TrimOE_Enable = True) Then
                        FacTrim = GetTrimValue(sN(7), sN(6))
                    End If
                ElseIf (sS2_Family = "DC6688FLT") Then
                    If ((sS3_Family = "DC6688FL96TH4") Or (sS3_Family = "DC6688FL32TH6(ES_B6)") Or (sS3_Family = "DC6688FL96TT/TH") Or (sS3_Family = "DC6688FL64TT/TH") Or (sS3_Family = "DC6688FL32TH") Or (sS3_Family = "DC6688FL32TT") Or (sS3_Family = "DC6688FL32TC") Or (sS3_Family = "DC6688FL16TT") Or (sS3_Family = "DC6688FL16TK/TV")) Then
                        If (TrimOE_Enable = True) Then
                            FacTrim = GetTrimValue(sN(7), sN(6))
                        End If
                    End If
                End If
            End If
            LoadFileCustomSubProcedure = 0
        End If
    End Function
    ''' <summary>
    ''' Reads nothing from disk. It assumes BufferData already holds the customer bytes and combines
    ''' them the same high*Setting_BLK+low way, taking the version's low byte from index 61.
    ''' </summary>
    Public Sub LoadFileCustomSubProcedure3()
        CustModel = BufferData(EC_UrlFileNotExist_B) * Setting_BLK + BufferData(EC_UNCFileNotExist)
        CustVersion = BufferData(EC_ImageCorrupt) * Setting_BLK + BufferData(61)
    End Sub

    ''' <summary>
    ''' Appends a CR LF only when the cursor is past 0 and the text does not already end in a line
    ''' feed, so repeated calls never stack blank lines. For example, text "abc" with lCurPos 3
    ''' gains a line break and lCurPos becomes 5.
    ''' </summary>
    Public Sub InsertvbCrLf(ByRef RTB As System.Windows.Forms.RichTextBox, ByRef lCurPos As Long)
        Dim vbCrLfA As String = Chr(13) + Chr(10)
        With RTB
            If lCurPos > (0) Then
                If .Text.EndsWith(vbLf) Then
                Else
                    lCurPos = InsertTextInRTB(RTB, lCurPos, vbCrLfA, Color.Black)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Every call replaces the whole control's font with a bold copy of its current font. At the
    ''' end of the text the selection is empty and Text is appended; before the end, up to Len(Text)
    ''' existing characters after lCurPos are overwritten. The caller's lCurPos is not changed here;
    ''' the new position is returned, e.g. 10 plus "OK" gives 12.
    ''' </summary>
    Public Function InsertTextInRTB(ByRef RTB As System.Windows.Forms.RichTextBox, _
            ByRef lCurPos As Long, ByRef Text As String, _
            ByRef Color As System.Drawing.Color) As Long
        Dim font1 As System.Drawing.Font
        font1 = New Font(RTB.Font, FontStyle.Bold)
        With RTB
            .Font = font1
            .SelectionStart = lCurPos
            .SelectionLength = Len(Text)
            .SelectionColor = Color
            .SelectedText = Text
        End With
        InsertTextInRTB = lCurPos + Len(Text)
    End Function

    ''' <summary>
    ''' Reverses the last InsertTextInRTB at this position. lCurPos is moved back by Len(Text)
    ''' through ByRef, that span is deleted, and the resulting caret is returned. For example,
    ''' lCurPos 12 with Text "OK" deletes characters 10 and 11 and returns 10.
    ''' </summary>
    Public Function UndoTextInRTB(ByRef RTB As System.Windows.Forms.RichTextBox, _
        ByRef lCurPos As Long, ByRef Text As String) As Long
        lCurPos = lCurPos - Len(Text)
        With RTB
            .SelectionStart = lCurPos
            .SelectionLength = Len(Text)
            .SelectedText = ""
            UndoTextInRTB = .SelectionStart
        End With
    End Function

    ''' <summary>
    ''' Only the listed Err numbers produce a dialog. Any other error returns 3 at once without
    ''' showing anything, the same value an unrecognised reply gives.
    ''' </summary>
    Public Function FileErrors() As Integer
        Dim errormessage As String, TypeM As Integer
        TypeM = 48 'vbExclamation
        Select Case Err().Number
            Case 68
                errormessage = "That device appears unavailable."
                TypeM = ErrBadFileNameOrNumber
            Case 71
                errormessage = "Insert a disk in the drive "
                errormessage += "and close the door."
                TypeM = ErrBadFileNameOrNumber
            Case 57
                errormessage = "Internal disk error."
                TypeM = ErrBadFileNameOrNumber
            Case 61
                errormessage = "Disk is full. Continue?"
                TypeM = 51 'vbExclamation + vbYesNoCancel
            Case 52, 64
                errormessage = "That filename is illegal."
                TypeM = ErrBadFileNameOrNumber
            Case 76
                errormessage = "That path doesn't exist."
                TypeM = ErrBadFileNameOrNumber
            Case 54
                errormessage = "Can't open your file for that "
                errormessage += "type of access."
                TypeM = ErrBadFileNameOrNumber
            Case 55
                errormessage = "This file is already open."
                TypeM = ErrBadFileNameOrNumber
            Case 62
                errormessage = "This file has a nonstandard "
                errormessage += "end-of-file marker, "
                errormessage += "or an attempt was made "
                errormessage += "to read beyond "
                errormessage += "the end-of-file marker."
                TypeM = ErrBadFileNameOrNumber
            Case Else
                Return 3
        End Select
        ' The reply code from DisplayErrMessage decides what the caller does next.
        Select Case DisplayErrMessage(ShowMsgMode, errormessage, sFile_SYS, ErrLineNo, TypeM, "Disk Error")
            ' Replies map to 0 for &H1, &H4 or &H6, 1 for &H5, 2 for &H2, &H3 or &H7, and 3 for
            ' anything else.
            Case &H1, &H4, &H6
                Return 0
            Case &H5
                Return 1
            Case &H2, &H3, &H7
                Return 2
            Case Else
                Return 3
        End Select
    End Function

    ''' <summary>
    ''' Nothing is shown when bShow is False. Codes 1, 9 to 18, 20 and 21 share the USB text; 3, 4
    ''' and 7 share the no-board text; 5, 6 and 19 embed sA. Because Select Case takes the first
    ''' match, EC_Trim_Corrupt is reached only if its value differs from every literal listed above
    ''' it. The dialog's reply is ignored.
    ''' </summary>
    Public Sub ShowErrA(ByVal iK As Integer, ByVal sA As String, Optional ByVal bShow As Boolean = True)
        Dim stringA1 As String, stringA2 As String, stringA3 As String
        stringA1 = "USB communication error! Try again."
        stringA2 = "If error continues, Please unplug cable and re-try"
        stringA3 = "No board found."
        If bShow = False Then
        Else
            Dim sTmp As String = ""
            Select Case iK
                Case 1
                    sTmp = stringA1 + " " + stringA2
                Case 9
                    sTmp = stringA1 + " " + stringA2
                Case 10
                    sTmp = stringA1 + " " + stringA2
                Case 11
                    sTmp = stringA1 + " " + stringA2
                Case 12
                    sTmp = stringA1 + " " + stringA2
                Case 13
                    sTmp = stringA1 + " " + stringA2
                Case 14
                    sTmp = stringA1 + " " + stringA2
                Case 15
                    sTmp = stringA1 + " " + stringA2
                Case 16
                    sTmp = stringA1 + " " + stringA2
                Case 17
                    sTmp = stringA1 + " " + stringA2
                Case 18
                    sTmp = stringA1 + " " + stringA2
                Case 20
                    sTmp = stringA1 + " " + stringA2
                Case 21
                    sTmp = stringA1 + " " + stringA2
                Case 3
                    sTmp = stringA3 + " " + stringA2
                Case 4
                    sTmp = stringA3 + " " + stringA2
                Case 7
                    sTmp = stringA3 + " " + stringA2
                Case 5
                    sTmp = "The board is not " + sA
                Case 6
                    sTmp = "More than one " + sA + " board detected"
                Case 19
                    sTmp = "More than one " + sA + " board detected"
                Case 8
                    sTmp = "Board version not match/not found. Please get the right one"
                Case EC_Trim_Corrupt
                    sTmp = "Trim value corrupted!"
                Case Else
                    sTmp = "Unknown"
            End Select
            Select Case DisplayErrMessage(ShowMsgMode, sTmp, sFile_SYS, ErrLineNo, &H40, "Error")
                Case Else
                    Exit Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only EC_Trim_Corrupt has its own text; every other code shows "Unknown".
    ''' </summary>
    Public Sub ShowErrB(ByVal iK As Integer, Optional ByVal sA As String = "", Optional ByVal bShow As Boolean = True)
        If bShow = False Then
        Else
            Dim sTmp As String = ""
            Select Case iK
                Case EC_Trim_Corrupt
                    sTmp = "Trim value corrupted!"
                Case Else
                    sTmp = "Unknown"
            End Select
            Select Case DisplayErrMessage(ShowMsgMode, sTmp, sFile_SYS, ErrLineNo, &H40, "Error")
                Case Else
                    Exit Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Receives LoadFile2Buf's status code. Code 0 leaves the message empty, so no dialog appears.
    ''' Code 1 joins "Missed File:" directly to sA with no space, and any other non-zero code shows
    ''' "Unknown".
    ''' </summary>
    Public Sub ShowErrC(ByVal iK As Integer, ByVal sA As String, ByVal bShow As Boolean)
        Dim stringA1 As String
        stringA1 = "Missed File:"
        If bShow = False Then
        Else
            Dim sTmp As String = ""
            Select Case iK
                Case 0
                Case 1
                    sTmp = stringA1 + sA
                Case Else
                    sTmp = "Unknown"
            End Select
            If sTmp <> "" Then
                Select Case DisplayErrMessage(ShowMsgMode, sTmp, sFile_SYS, ErrLineNo, &H40, "Error")
                    Case Else
                        Exit Select
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' In mode 1, settings are saved unless UI_Mode(0) equals one of the seven listed command
    ''' values. iOperatingMode 1 selects SaveSettingsA and any other value SaveSettingsB, and the
    ''' D2XX library is unloaded in every mode-1 path. Any other iMode only calls SaveSettingsA and
    ''' leaves the library loaded.
    ''' </summary>
    Public Sub ExitProgram(ByVal iMode As Integer)
        If iMode = 1 Then
            If (UI_Mode(0) = SLPA_cmd) Or (UI_Mode(0) = SLPV_cmd) Or _
                (UI_Mode(0) = SLPC_cmd) Or (UI_Mode(0) = SLPL_cmd) Or _
                (UI_Mode(0) = SLPX_cmd) Or (UI_Mode(0) = EMT_cmd) Or _
                (UI_Mode(0) = DN_cmd) Then
            Else
                If iOperatingMode = 1 Then
                    SaveSettingsA("SETTINGS.TXT")
                Else
                    SaveSettingsB("SETTINGS.TXT")
                End If
            End If
            DLL.UnLoadD2XXDLL()
        Else
            SaveSettingsA("SETTINGS.TXT")
        End If
    End Sub

    ''' <summary>
    ''' Copies CalBufferSize(SIZE, 2) bytes from BufSrc index 0 onward into BufDst starting at
    ''' iStartAdd, so BufSrc must hold that many bytes and BufDst must reach iStartAdd plus that
    ''' count minus 1. For example, a computed length of 512 at 8192 fills 8192 through 8703. An
    ''' empty sSaveFile skips writing BufDst to disk.
    ''' </summary>
    Public Sub LoadBufToWholeBodyTx(ByVal iStartAdd As Integer, ByVal SIZE As Long, ByRef BufSrc() As Byte, ByRef BufDst() As Byte, ByVal sSaveFile As String)
        Dim lCntA As Long, lFileSizeA As Long, lCntB As Long
        lFileSizeA = CalBufferSize(SIZE, 2)
        lCntB = iStartAdd + lFileSizeA - 1
        For lCntA = iStartAdd To lCntB
            BufDst(lCntA) = BufSrc(lCntA - iStartAdd)
        Next
        If sSaveFile = "" Then
        Else
            SaveFile(sSaveFile, ProgramDirectoryPath, BufDst)
        End If
    End Sub


    ''' <summary>
    ''' A non-zero status byte is returned unchanged as the error code, and BufDst is left as it
    ''' was. On success, BufDst is replaced by a new array, so the caller's reference changes and
    ''' earlier contents are lost.
    ''' </summary>
    Public Function LoadFile2Buf(ByVal FileName1 As String, ByVal Message1 As String, ByVal SIZE As Long, ByRef BufDst() As Byte, ByVal FillUnusedValue As Integer) As Byte
        Dim lCntA As Long, lFileSizeA As Long, bufferA() As Byte
        Dim sR As String
        Dim FileExtension As String
        FileExtension = Path.GetExtension(FileName1)
        If FileExtension.ToLower = ".bin" Or FileExtension.ToLower = ".tmp" Then
            ' Launch_Wizard.NowFillNotUsedByteProgram is set only for .bin and .tmp files; other
            ' extensions leave its previous value in place.
            Launch_Wizard.NowFillNotUsedByteProgram = 2
        End If
        ' FillUnusedValue is passed as the first argument of ReadBinaryToBuffer, the same slot the
        ' customer loaders use for the read mode.
        bufferA = ReadBinaryToBuffer(FillUnusedValue, CalBufferSize(SIZE, 2), FileName1, Message1)
        lFileSizeA = CalBufferSize(SIZE, 2)
        If bufferA(lFileSizeA) <> 0 Then
            Return bufferA(lFileSizeA)
        Else
            ' If file size not zero, add error check
            If SIZE <> 0 Then
                ReDim BufDst(lFileSizeA - 1)
                For lCntA = 0 To lFileSizeA - 1
                    BufDst(lCntA) = bufferA(lCntA)
                Next lCntA
            Else
                ' A SIZE of zero still produces a one-element array rather than an empty one.
                ReDim BufDst(0)
            End If
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Loads a 512-byte trim program into the global BufferTrimProgram, places it at 8192 in
    ''' BufferWholeBodyTx and saves the result to File_E. A load failure is shown through ShowErrC
    ''' and its code is returned.
    ''' </summary>
    Public Function LoadTrimProgramToWholeBodyTx(ByVal sFile1 As String) As Integer
        Dim lRtn As Integer
        Dim lSize As Integer
        lSize = 512
        ResizeBufferK(lSize, BufferTrimProgram, LastBufferTrimProgramIndex)

        lRtn = LoadFile2Buf(sFile1, "", 512, BufferTrimProgram, 1)
        If lRtn <> 0 Then
            ShowErrC(lRtn, sFile1, True)
            Return lRtn
        End If
        LoadBufToWholeBodyTx(8192, 512, BufferTrimProgram, BufferWholeBodyTx, File_E)
        Return 0
    End Function

    ''' <summary>
    ''' The profile form sizes the buffer for 512 but loads and copies with size 128. It places the
    ''' data at StrAddr in the profile's whole-body buffer and saves to sFile unless that name is
    ''' empty.
    ''' </summary>
    Public Function LoadTrimProgramToWholeBodyTx(ByVal sFile1 As String, ByRef Profile As ProjectProfile, ByVal StrAddr As Integer, ByVal sFile As String) As Integer
        Dim lRtn As Integer
        Dim lSize As Integer
        lSize = 512
        ResizeBufferK(lSize, Profile.eFile.eBufferTrimProgram, Profile.eFile.eLastBufferTrimProgramIndex)

        lRtn = LoadFile2Buf(sFile1, "", 128, Profile.eFile.eBufferTrimProgram, 1)
        If lRtn <> 0 Then
            ShowErrC(lRtn, sFile1, True)
            Return lRtn
        End If
        LoadBufToWholeBodyTx(StrAddr, 128, Profile.eFile.eBufferTrimProgram, Profile.eFile.eBufferWholeBodyTx, sFile)
        Return 0
    End Function

    ''' <summary>
    ''' On a load failure the error code is also stored in eLastBufferProgramIndex before returning.
    ''' On success, 1024 sized bytes go into BufferA at StrAddr and are saved to File_1A.
    ''' </summary>
    Public Function LoadControllerProgramToWholeBodyTx(ByVal sFile1 As String, ByRef BufferA() As Byte, ByVal StrAddr As Integer) As Integer
        Dim lRtn As Integer
        lRtn = LoadFile2Buf(sFile1, "", 1024, ProjectProfileController.eFile.eBufferProgram, 1)
        If lRtn <> 0 Then
            ShowErrC(lRtn, sFile1, True)
            ProjectProfileController.eFile.eLastBufferProgramIndex = lRtn
            Return lRtn
        End If
        LoadBufToWholeBodyTx(StrAddr, 1024, ProjectProfileController.eFile.eBufferProgram, BufferA, File_1A)
        Return 0
    End Function

    ''' <summary>
    ''' Writes Controller_ActionNG at index EC_SLP_P3_Unknown and Controller_ActionSuccess at index
    ''' 127 of the global buffer.
    ''' </summary>
    Public Sub PutSignature()
        BufferWholeBodyTx(EC_SLP_P3_Unknown) = Controller_ActionNG
        BufferWholeBodyTx(127) = Controller_ActionSuccess
    End Sub

    ''' <summary>
    ''' An empty SLPID_ID leaves the buffer untouched. A non-numeric or out-of-range ID makes CInt
    ''' throw.
    ''' </summary>
    Public Sub PutProjectID()
        If SLPID_ID = "" Then
        Else
            Dim iID As Integer
            Dim bID() As Byte

            iID = CInt(SLPID_ID)
            ' BitConverter returns bytes in machine order, and on a little-endian machine the
            ' reversal stores the most significant byte first. For example, 305419896 (&H12345678)
            ' writes &H12, &H34, &H56 and &H78 to indices 106 through 109.
            bID = System.BitConverter.GetBytes(iID)
            BufferWholeBodyTx(106) = bID(&H3)
            BufferWholeBodyTx(107) = bID(&H2)
            BufferWholeBodyTx(108) = bID(&H1)
            BufferWholeBodyTx(109) = bID(&H0)
        End If
    End Sub
    Public Sub PutProjectID_to_LCD()
        If SLPID_ID = "" Then
        Else
            Dim sL As String
            Dim sTemp As String
            ' Adding 10000000000 pads the number to a fixed width so that Substring(7) yields the
            ' last four digits with leading zeros. For example, ID 56 becomes "10000000056" and
            ' gives "0056", and ID 123456 gives "3456".
            sL = CStr(CLng(SLPID_ID) + 10000000000)
            ' A space (&H20) is written at index EC_UNCFileNotExist before the four digits go in
            ' at EC_ImageCorrupt.
            BufferWholeBodyTx(EC_UNCFileNotExist) = &H20
            sTemp = sL.Substring(7)
            StringToCharArray(sTemp, EC_ImageCorrupt)
        End If
    End Sub

    ''' <summary>
    ''' Same two signature bytes as the global form, but at offsets relative to StrAddr in the
    ''' caller's buffer.
    ''' </summary>
    Public Sub PutSignature(ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        BufferA(StrAddr + EC_SLP_P3_Unknown) = Controller_ActionNG
        BufferA(StrAddr + 127) = Controller_ActionSuccess
    End Sub

    ''' <summary>
    ''' Same big-endian ID layout as the global form, placed at StrAddr+106 through StrAddr+109.
    ''' </summary>
    Public Sub PutProjectID(ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        If SLPID_ID = "" Then
        Else
            Dim iID As Integer
            Dim bID() As Byte

            iID = CInt(SLPID_ID)
            bID = System.BitConverter.GetBytes(iID)
            BufferA(StrAddr + 106) = bID(&H3)
            BufferA(StrAddr + 107) = bID(&H2)
            BufferA(StrAddr + 108) = bID(&H1)
            BufferA(StrAddr + 109) = bID(&H0)
        End If
    End Sub
    ''' <summary>
    ''' Unlike PutSignature and PutProjectID, the space and the digits go to absolute indices in
    ''' BufferA with no StrAddr offset.
    ''' </summary>
    Public Sub PutProjectID_to_LCD(ByRef BufferA() As Byte)
        If SLPID_ID = "" Then
        Else
            Dim sL As String
            Dim sTemp As String
            sL = CStr(CLng(SLPID_ID) + 10000000000)
            BufferA(EC_UNCFileNotExist) = &H20
            sTemp = sL.Substring(7)
            StringToCharArray(sTemp, EC_ImageCorrupt, BufferA)
        End If
    End Sub

    ''' <summary>
    ''' GetVersionInfo throws FileNotFoundException for a missing file, and FileVersion can be
    ''' Nothing when the file carries no version resource.
    ''' </summary>
    Public Function GetFileVersionInfo(ByVal sFileName As String) As String
        Dim versionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(sFileName)
        GetFileVersionInfo = versionInfo.FileVersion
    End Function
    ''' <summary>
    ''' Afterwards TextB holds the last text written. A non-zero status prints the failure text in
    ''' red and sets AutoResult to 1; success never resets AutoResult.
    ''' </summary>
    Public Sub Display_Data_Flash_Result(ByVal DataStatusA As Integer, ByRef TextB As String, ByRef lCurPosA As Long, ByRef RTB_A As System.Windows.Forms.RichTextBox)
        TextB = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
        lCurPosA = InsertTextInRTB(RTB_A, lCurPosA, TextB, Color.Black)
        If DataStatusA = 0 Then
            TextB = DownloadProcess8
            lCurPosA = InsertTextInRTB(RTB_A, lCurPosA, TextB, Color.Blue)
        Else
            TextB = DownloadProcess9
            lCurPosA = InsertTextInRTB(RTB_A, lCurPosA, TextB, Color.Red)
            AutoResult = 1
        End If
    End Sub

    ''' <summary>
    ''' Adding &amp;H10000 makes Hex produce at least five digits, so Right(…, 4) always yields four
    ''' zero-padded digits: &amp;H34 alone would give "34", but &amp;H10034 gives "0034". In the
    ''' equal case, lCS(1)=&amp;H300 gives &amp;H30100, so the text is "0100". If the parsed size is
    ''' neither below, equal to, nor exactly 0.5 above sSize, sTxt keeps its previous value.
    ''' </summary>
    Public Sub Cal_CheckSum_A(ByVal sFS As String, ByVal sSize As Single, ByVal lCS() As Long, ByRef sTxt As String)
        ' Single.Parse follows the current culture and throws on text that is not a number.
        If Single.Parse(sFS) < sSize Then
            sTxt = Microsoft.VisualBasic.Right(Hex(lCS(1) + lCS(3) + &H1FE00 + &H10000), 4)
        ElseIf Single.Parse(sFS) = sSize Then
            sTxt = Microsoft.VisualBasic.Right(Hex(lCS(1) + &H1FE00 + &H10000), 4)
        ElseIf Single.Parse(sFS) = (sSize + 0.5) Then
            sTxt = Microsoft.VisualBasic.Right(Hex(lCS(1) + &H10000), 4)
        End If
    End Sub
    ''' <summary>
    ''' Unlike Cal_CheckSum_A, no &amp;H1FE00 term is added, and every size not below sSize uses
    ''' lCS(1) alone, so sTxt is always set.
    ''' </summary>
    Public Sub Cal_CheckSum_B(ByVal sFS As String, ByVal sSize As Single, ByVal lCS() As Long, ByRef sTxt As String)
        If Single.Parse(sFS) < sSize Then
            sTxt = Microsoft.VisualBasic.Right(Hex(lCS(1) + lCS(3) + &H10000), 4)
        Else
            sTxt = Microsoft.VisualBasic.Right(Hex(lCS(1) + &H10000), 4)
        End If
    End Sub

    ''' <summary>
    ''' Same three-way checksum choice as Cal_CheckSum_A, using the profile's flash size and
    ''' checksums. The four hex characters are written into BufferA starting at StrAddr; an
    ''' unmatched size writes nothing.
    ''' </summary>
    Public Sub Update_CS_to_BufferWholeBodyTx_A(ByVal sSize As Single, ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        Dim sTemp As String
        Dim sFS As String
        sFS = Profile.eFlashSize.eSelectFlashSize
        If Single.Parse(sFS) < sSize Then
            sTemp = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H1FE00 + &H10000), 4)
            StringToCharArray(sTemp, StrAddr, BufferA)
        ElseIf Single.Parse(sFS) = sSize Then
            sTemp = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + &H1FE00 + &H10000), 4)
            StringToCharArray(sTemp, StrAddr, BufferA)
        ElseIf Single.Parse(sFS) = (sSize + 0.5) Then
            sTemp = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)
            StringToCharArray(sTemp, StrAddr, BufferA)
        End If
    End Sub
    ''' <summary>
    ''' Same rule as Cal_CheckSum_B for the profile; one of the two branches always writes four
    ''' characters at StrAddr.
    ''' </summary>
    Public Sub Update_CS_to_BufferWholeBodyTx_B(ByVal sSize As Single, ByRef Profile As ProjectProfile, ByRef BufferA() As Byte, ByVal StrAddr As Integer)
        Dim sTemp As String
        Dim sFS As String
        sFS = Profile.eFlashSize.eSelectFlashSize
        If Single.Parse(sFS) < sSize Then
            sTemp = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + Profile.eMVC.eCheckSum(3) + &H10000), 4)
            StringToCharArray(sTemp, StrAddr, BufferA)
        Else
            sTemp = Microsoft.VisualBasic.Right(Hex(Profile.eMVC.eCheckSum(1) + &H10000), 4)
            StringToCharArray(sTemp, StrAddr, BufferA)
        End If
    End Sub

    ''' <summary>
    ''' Global form: takes SelectFlashSize and CheckSum and writes the four characters at index 74
    ''' through the two-argument StringToCharArray overload.
    ''' </summary>
    Public Sub Update_CS_to_BufferWholeBodyTx_A(ByVal sSize As Single)
        Dim sTemp As String
        Dim sFS As String
        sFS = SelectFlashSize
        If Single.Parse(sFS) < sSize Then
            sTemp = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + CheckSum(3) + &H1FE00 + &H10000), 4)
            StringToCharArray(sTemp, 74)
        ElseIf Single.Parse(sFS) = sSize Then
            sTemp = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + &H1FE00 + &H10000), 4)
            StringToCharArray(sTemp, 74)
        ElseIf Single.Parse(sFS) = (sSize + 0.5) Then
            sTemp = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + &H10000), 4)
            StringToCharArray(sTemp, 74)
        End If
    End Sub
    ''' <summary>
    ''' Global form of the B rule; it always writes four characters at index 74.
    ''' </summary>
    Public Sub Update_CS_to_BufferWholeBodyTx_B(ByVal sSize As Single)
        Dim sTemp As String
        Dim sFS As String
        sFS = SelectFlashSize
        If Single.Parse(sFS) < sSize Then
            sTemp = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + CheckSum(3) + &H10000), 4)
            StringToCharArray(sTemp, 74)
        Else
            sTemp = Microsoft.VisualBasic.Right(Hex(CheckSum(1) + &H10000), 4)
            StringToCharArray(sTemp, 74)
        End If
    End Sub

End Module
