Imports System.IO
Imports System.Threading
Module Public4

    '---------------BufferA + BufferB--------------------------------------------------
    Public Sub LoadCustomInfo2(ByRef lCurPos As Long, ByRef RTB As RichTextBox, ByVal write_File As String)
        '18
        Dim tmp_MSG As String
        Dim ErrNo As Integer

        ' An empty SLPU_Custom2 makes the whole sub a no-op and leaves AutoResult untouched.
        ' Otherwise the named file must exist and be exactly 640 bytes long. It is then copied to
        ' write_File in the program directory, read back, extended by two bytes and saved again,
        ' so the saved buffer holds 642 bytes (indices 0 to 641). A missing or wrongly sized file
        ' shows an error, prints Failed in red and sets AutoResult to 63.
        If SLPU_Custom2 <> "" Then
            If File.Exists(SLPU_Custom2) = True AndAlso FileLen(SLPU_Custom2) = 640 Then '640 = 160*4
                ' The overwrite flag True replaces any write_File left by an earlier run instead
                ' of throwing IOException.
                File.Copy(SLPU_Custom2, ProgramDirectoryPath & "\" & write_File, True)

                ' ReadBinaryToBuffer gives back the 640 data bytes at indices 0 to 639 plus an
                ' entry at index 640 that the next line treats as a status byte, nonzero meaning
                ' the read failed.
                Dim BufferA() As Byte = ReadBinaryToBuffer(0, 640, write_File, "")
                If BufferA(640) <> 0 Then
                    ShowErrA(ErrNo, MSG_ISPBoard, Err_ShowEn)
                    AutoResult = 63 'Fail,Load prg file
                    Exit Sub
                End If

                ' ReDim Preserve keeps bytes 0 to 639 and grows the array to 642 entries. Index
                ' 640, which held the status byte, is overwritten with 0x80 and index 641 with 0,
                ' so the status flag never reaches the saved file.
                ReDim Preserve BufferA(641)
                BufferA(640) = &H80 'Used length(custom data)<  0x50*4=0x140(320 bytes)
                BufferA(641) = &H0 'Version, (custom data)

                '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
                SaveFile(write_File, ProgramDirectoryPath, BufferA)

            Else
                ' This branch covers both a file that does not exist and one of any size other
                ' than 640 bytes. Unlike the read failure above, it also prints Failed in red
                ' before setting 63.
                ShowErrA(ErrNo, MSG_ISPBoard, Err_ShowEn)
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 63 'Fail,Load prg file
                Exit Sub
            End If
        Else
            'No Customer Image
        End If

    End Sub

    ''' <summary>
    ''' A PPT_Port of 255 means no override. Any other value replaces the target profile's port,
    ''' which Write128B_Only later hands to SelectProgChannel before programming.
    ''' </summary>
    Public Sub Initial_Target_Profile()

        '10/02 Sync message from target profile
        If PPT_Port <> 255 Then
            ProjectProfileTarget.ePort = PPT_Port
        End If

    End Sub

    '============Move from StartForm.vb================================================================
    Public Sub SetLock2(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings, ByVal Lock As Byte)
        '902

        Dim tmp_MSG As String
        ' Writes a lock byte to the device. The write command for Hw.item is built, its byte 2 is
        ' replaced with Lock, the buffer is saved to command.tmp and then sent with
        ' hardware_settings_usb3_01. It differs from WriteLock1 only in using the usb3 call, and
        ' from SetLock only in taking the lock value as a parameter. A device that fails to open
        ' gives AutoResult 3; a failed transfer gives 2.
        Dim ISP_Rtn As Integer
        Dim U_Rtn As Integer

        tmp_MSG = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Black)
        RTB.Refresh()

        '-------A 開啟 EDP 介面，Product+Version+1，15B ------------------------------
        U_Rtn = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        ' Zero from OpenDevice_EDP means the device opened. The else branch reports the nonzero
        ' code through ShowErrA, sets AutoResult 3 and makes no CloseDevice call.
        If U_Rtn = 0 Then
            CommandCalBufferB_w(Hw.item, Profile)
            ' The lock value is patched in after CommandCalBufferB_w has filled eBufferLock and
            ' before the buffer is saved, so command.tmp carries it.
            Profile.eFile.eBufferLock(2) = Lock

            '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile) 'Vsl=Hw8.5

            ' On a failed transfer the device is closed before returning. On success it is closed
            ' after the If block and followed by a 10 ms pause before control goes back to the
            ' caller.
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(U_Rtn, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

    End Sub

    '---------------BufferB------------------------------------------------
    Public Sub SetLock(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)
        '902

        Dim tmp_MSG As String
        ' Follows the same sequence as SetLock2, but the lock value is fixed at 0. That 0 is also
        ' stored in Profile.eMVC.eLock, so a later GetProductInfo1 or GetProductInfo2 on the same
        ' profile expects a read-back lock byte of 0.
        Dim ISP_Rtn As Integer
        Dim U_Rtn As Integer

        tmp_MSG = vbCrLf & vbCrLf & "Locking," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Black)
        RTB.Refresh()

        '-------A 開啟 EDP 介面，Product+Version+1，15B ------------------------------
        U_Rtn = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If U_Rtn = 0 Then
            CommandCalBufferB_w(Hw.item, Profile)
            ' The value is set in the profile first and then copied into command byte 2, keeping
            ' the profile and command.tmp in step.
            Profile.eMVC.eLock = 0
            Profile.eFile.eBufferLock(2) = Profile.eMVC.eLock

            '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile) 'Vsl=Hw8.5

            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(U_Rtn, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

    End Sub

    ''' <summary>
    ''' Reads the stored product info with GetProductInfo4, loads 1024 bytes of Hw.DesFile and
    ''' compares them with the profile. Each text field is four hex characters split into two bytes,
    ''' low pair first: with eModel_Txt "12AB", byte 6 must equal Hex2Bin("AB") and byte 7 must
    ''' equal Hex2Bin("12"). iOption 1 also checks the trim bytes 12 and 13; any other value checks
    ''' only lock (byte 2), model, version and checksum. A mismatch prints Failed and sets
    ''' AutoResult to 1.
    ''' </summary>
    Public Sub GetProductInfo1(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal rByteSize As Integer, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings, ByVal iOption As Integer)

        Dim ii As Integer
        Dim tmp_MSG As String

        ' GetProductInfo4 leaves the reply in Hw.DesFile. Any failure there has already printed
        ' Failed and set AutoResult, so this returns without reading the file.
        GetProductInfo4(RTB, lCurPos, Profile, rByteSize, FTDI_Clk_Div, Hw)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        ' The read is always 1024 bytes, independent of rByteSize, so every index used below (at
        ' most 13) exists. The entry at 1024 is the status byte.
        Dim BufferA() As Byte = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, 1024, Hw.DesFile, "")
        If BufferA(1024) <> 0 Then
            AutoResult = 1 'Fail,Verify
            Exit Sub
        End If

        ' Both branches use And, so every comparison is evaluated. Hex2Bin is called for each
        ' field even after an earlier mismatch.
        If iOption = 1 Then
            If BufferA(2) = Profile.eMVC.eLock And BufferA(6) = Hex2Bin(Right(Profile.eMVC.eModel_Txt, 2)) And
       BufferA(7) = Hex2Bin(Left(Profile.eMVC.eModel_Txt, 2)) And BufferA(8) = Hex2Bin(Right(Profile.eMVC.eVersion_Txt, 2)) And
       BufferA(9) = Hex2Bin(Left(Profile.eMVC.eVersion_Txt, 2)) And BufferA(10) = Hex2Bin(Right(Profile.eMVC.eCheckSum_Txt, 2)) And
       BufferA(11) = Hex2Bin(Left(Profile.eMVC.eCheckSum_Txt, 2)) And BufferA(12) = Hex2Bin(Right(Profile.eMVC.eTrim_Txt, 2)) And
       BufferA(13) = Hex2Bin(Left(Profile.eMVC.eTrim_Txt, 2)) Then
                ii = 0
            Else
                ii = 1
            End If
        Else
            If BufferA(2) = Profile.eMVC.eLock And BufferA(6) = Hex2Bin(Right(Profile.eMVC.eModel_Txt, 2)) And
       BufferA(7) = Hex2Bin(Left(Profile.eMVC.eModel_Txt, 2)) And BufferA(8) = Hex2Bin(Right(Profile.eMVC.eVersion_Txt, 2)) And
       BufferA(9) = Hex2Bin(Left(Profile.eMVC.eVersion_Txt, 2)) And BufferA(10) = Hex2Bin(Right(Profile.eMVC.eCheckSum_Txt, 2)) And
       BufferA(11) = Hex2Bin(Left(Profile.eMVC.eCheckSum_Txt, 2)) Then
                ii = 0
            Else
                ii = 1
            End If
        End If


        ' The outcome text is appended at lCurPos after the caller's heading, and the caret is
        ' moved to the new end so the next message continues there.
        If ii = 0 Then
            tmp_MSG = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Blue)
        Else
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            AutoResult = 1 'Fail,Verify
        End If

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    '4.13
    Public Sub GetProductInfo2(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal rByteSize As Integer, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)

        ' Performs the same readback as GetProductInfo1, but through GetProductInfo3 (the usb2
        ' call) and with every field two bytes later: lock at 4, model at 8–9, version at 10–11,
        ' checksum at 12–13 and trim at 14–15. The trim bytes are always compared. A match prints
        ' Done and leaves AutoResult at 0. A mismatch prints nothing and sets AutoResult to 71,
        ' which UpdateControllerFirmware reads as the cue to reprogram the controller.
        Dim ii As Integer
        Dim tmp_MSG As String

        GetProductInfo3(RTB, lCurPos, Profile, rByteSize, FTDI_Clk_Div, Hw)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        Dim BufferA() As Byte = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, 1024, Hw.DesFile, "")
        ' A failed file read reports 1 rather than 71, so UpdateControllerFirmware stops instead
        ' of reprogramming on unreadable data.
        If BufferA(1024) <> 0 Then
            AutoResult = 1 'Fail,Verify
            Exit Sub
        End If

        If BufferA(4) = Profile.eMVC.eLock And BufferA(8) = Hex2Bin(Right(Profile.eMVC.eModel_Txt, 2)) And
                BufferA(9) = Hex2Bin(Left(Profile.eMVC.eModel_Txt, 2)) And BufferA(10) = Hex2Bin(Right(Profile.eMVC.eVersion_Txt, 2)) And
                BufferA(11) = Hex2Bin(Left(Profile.eMVC.eVersion_Txt, 2)) And BufferA(12) = Hex2Bin(Right(Profile.eMVC.eCheckSum_Txt, 2)) And
                BufferA(13) = Hex2Bin(Left(Profile.eMVC.eCheckSum_Txt, 2)) And BufferA(14) = Hex2Bin(Right(Profile.eMVC.eTrim_Txt, 2)) And
                BufferA(15) = Hex2Bin(Left(Profile.eMVC.eTrim_Txt, 2)) Then
            ii = 0
        Else
            ii = 1
        End If

        If ii = 0 Then
            tmp_MSG = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Blue)
        Else
            AutoResult = 71 'Skip program, verify OK
        End If

        RTB.SelectionStart = lCurPos
        RTB.Refresh()

    End Sub

    '3.00
    Public Sub GetProductInfo3(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal rByteSize As Integer, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)

        ' Issues the read command for Hw.item through hardware_settings_usb2_01. The command goes
        ' to command.tmp, and Hw.DesFile is first saved as rByteSize zero bytes, so the reply file
        ' exists at the expected size before the transfer. It differs from GetProductInfo4 only in
        ' that DLL call.
        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim SL_Rtn As Integer

        '-------A 開啟 SL 介面，Product+Version ------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then

            CommandCalBufferB_r(Hw.item, Profile)
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
            ' New Byte(rByteSize - 1) {} holds rByteSize zeros: the controller readback passes 72
            ' and gets 72 bytes, while 0 gives an empty array and an empty file.
            Dim zeroB() As Byte = New Byte(rByteSize - 1) {}
            SaveFile(Hw.DesFile, ProgramDirectoryPath, zeroB)
            ' The device stays open from OpenDevice_EDP through this call. It is closed in the
            ' failure branch or after the If block, so each success path has exactly one
            ' CloseDevice.
            SL_Rtn = DLL.hardware_settings_usb2_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If SL_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 SL 介面------------------------------------------

        DLL.CloseDevice()
        Thread.Sleep(10)


    End Sub

    ''' <summary>
    ''' Same transfer as GetProductInfo3 except for the hardware_settings_usb3_01 call.
    ''' GetProductInfo1 depends on it for its readback.
    ''' </summary>
    Public Sub GetProductInfo4(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal rByteSize As Integer, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim SL_Rtn As Integer

        '-------A 開啟 SL 介面，Product+Version ------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then

            CommandCalBufferB_r(Hw.item, Profile)
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
            Dim zeroB() As Byte = New Byte(rByteSize - 1) {}
            SaveFile(Hw.DesFile, ProgramDirectoryPath, zeroB)
            SL_Rtn = DLL.hardware_settings_usb3_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If SL_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 SL 介面------------------------------------------

        DLL.CloseDevice()
        Thread.Sleep(10)


    End Sub

    '----------_B---------------------------------------------------------------
    Public Sub GetProductInfo5(ByRef TrV As TreeView, ByRef Profile As ProjectProfile, ByVal rByteSize As Integer, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)

        ' Same read transfer as GetProductInfo3 for callers that show progress in a TreeView. It
        ' writes no text; failures only refresh the tree and set AutoResult to 2 or 3.
        Dim Reply As Integer
        Dim SL_Rtn As Integer

        '-------A 開啟 SL 介面，Product+Version ------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then

            CommandCalBufferB_r(Hw.item, Profile)
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
            Dim zeroB() As Byte = New Byte(rByteSize - 1) {}
            SaveFile(Hw.DesFile, ProgramDirectoryPath, zeroB)
            SL_Rtn = DLL.hardware_settings_usb2_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If SL_Rtn <> 0 Then
                DLL.CloseDevice()
                TrV.Refresh()
                AutoResult = 2 'Fail,Write Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            TrV.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 SL 介面------------------------------------------

        DLL.CloseDevice()
        Thread.Sleep(10)

    End Sub

    ''' <summary>
    ''' Writes customer info with the usb3 call. After the write command is built,
    ''' StoreCustomerInfo4_ISP_bySL is run on the profile. Then both the command buffer (as
    ''' command.tmp) and Profile.eFile.eBufferCustInfo (as Hw.SrcFile) are saved before the
    ''' transfer, so the saved customer buffer is the one left after that store step.
    ''' </summary>
    Public Sub WriteMVC1(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer


        '-------A 開啟 EDP 介面，Product+Version+1，15B ------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then

            CommandCalBufferB_w(Hw.item, Profile)

            ' This step runs after CommandCalBufferB_w and before either SaveFile call, so both
            ' files see whatever it changes in the profile.
            CustomInfo_.StoreCustomerInfo4_ISP_bySL(Profile)

            '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)
            SaveFile(Hw.SrcFile, ProgramDirectoryPath, Profile.eFile.eBufferCustInfo)

            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

    End Sub

    ''' <summary>
    ''' Counterpart of WriteMVC1 using StoreCustomerInfo2_ISP_bySPI and hardware_settings_usb2_01;
    ''' only command.tmp is saved here. Run4_DC6688FL96U_P5 calls it with item 6 after setting the
    ''' lock to 51 and the model, version and trim text to FFFF.
    ''' </summary>
    Public Sub WriteMVC2(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)
        '29

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer


        '-------A 開啟 EDP 介面，Product+Version+1，15B ------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then

            CommandCalBufferB_w(Hw.item, Profile)

            CustomInfo_.StoreCustomerInfo2_ISP_bySPI(Profile)

            '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb2_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

    End Sub

    ''' <summary>
    ''' Same lock write as SetLock2, with byte 2 of the write command replaced by Lock, but sent
    ''' through hardware_settings_usb2_01.
    ''' </summary>
    Public Sub WriteLock1(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings, ByVal Lock As Byte)
        '28

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer


        '-------A 開啟 EDP 介面，Product+Version+1，15B ------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then

            CommandCalBufferB_w(Hw.item, Profile)
            Profile.eFile.eBufferLock(2) = Lock

            '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
            SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb2_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

    End Sub

    ''' <summary>
    ''' Loads the shared Hw1 record that the board-level steps then pass as their hardware settings.
    ''' Each call replaces all six fields, so it has to come directly before the step that uses Hw1,
    ''' and the next call overwrites what an earlier step used.
    ''' </summary>
    Public Sub Hw_SettingsB(ByVal item As Int16, ByVal BoardName As String, ByVal Timeout As Int16, ByVal Flash_Chip As Int16, ByVal SrcFile As String, ByVal DesFile As String)

        Hw1.item = item
        Hw1.BoardName = BoardName
        Hw1.Timeout = Timeout
        Hw1.Flash_Chip = Flash_Chip
        Hw1.SrcFile = SrcFile
        Hw1.DesFile = DesFile

    End Sub


    '10/02 for SP-mode---------------------------------------------------    
    Public Sub ReadIC_Image1(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, ByRef BufferA() As Byte, Hw As hardware_settings)

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_r(Hw.item, Profile)
        ' Reads an image through the usb3 call. The read command for Hw.item is saved to
        ' command2.tmp, while ReadIC_Image2 and ReadIC_Image3 use command.tmp. After the device is
        ' closed, nFileSizeInBytes bytes of Hw.DesFile replace the caller's BufferA, and a nonzero
        ' status byte at index nFileSizeInBytes gives AutoResult 1.
        SaveFile("command2.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        ' The read length is the size of Hw.SrcFile measured before the transfer, so a read after
        ' a write of the same source file loads back exactly as many bytes as were sent. FileLen
        ' throws FileNotFoundException if the file is absent.
        Dim nFileSizeInBytes As Long = FileLen(Hw.SrcFile)
        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer

        '-------A 開啟 EDP 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then
            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile) 'Vsl=Hw8.5

            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

        ' The caller's array is replaced, not filled. Its data occupies indices 0 to
        ' nFileSizeInBytes - 1, with the status byte checked next at index nFileSizeInBytes.
        BufferA = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, nFileSizeInBytes, Hw.DesFile, "")
        If BufferA(nFileSizeInBytes) <> 0 Then
            AutoResult = 1 'Fail,Verify
            Exit Sub
        End If

    End Sub

    '10/02 for SP-mode---------------------------------------------------    
    Public Sub ReadIC_Image2(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, ByRef BufferA() As Byte, Hw As hardware_settings)

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_r(Hw.item, Profile)
        ' Same as ReadIC_Image1 but with command.tmp and hardware_settings_usb2_01. In
        ' Run4_DC6688FL96U_P5, Hw.SrcFile is write4.tmp, so the controller image is read back at
        ' exactly the length that was written.
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)


        Dim nFileSizeInBytes As Long = FileLen(Hw.SrcFile)
        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer

        '-------A 開啟 EDP 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then

            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb2_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

        BufferA = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, nFileSizeInBytes, Hw.DesFile, "")
        If BufferA(nFileSizeInBytes) <> 0 Then
            AutoResult = 1 'Fail,Verify
            Exit Sub
        End If

    End Sub


    '--------_B------------------------------------------------------
    Public Sub ReadIC_Image3(ByRef TrV As TreeView, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, ByRef BufferA() As Byte, Hw As hardware_settings)

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_r(Hw.item, Profile)
        ' TreeView variant of ReadIC_Image2: same command file, usb2 call and length rule, but
        ' without text output, and failures only refresh the tree.
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        Dim nFileSizeInBytes As Long = FileLen(Hw.SrcFile)
        Dim Reply As Integer
        Dim ISP_Rtn As Integer

        '-------A 開啟 EDP 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div)

        If Reply = 0 Then
            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb2_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                TrV.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            TrV.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()
        Thread.Sleep(10)

        BufferA = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, nFileSizeInBytes, Hw.DesFile, "")
        If BufferA(nFileSizeInBytes) <> 0 Then
            AutoResult = 1 'Fail,Verify
            Exit Sub
        End If

    End Sub

    Public Sub EraseWrite_IC1(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)
        '20

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_w(Hw.item, Profile)
        ' Saves the write command for Hw.item to command.tmp and passes Hw.SrcFile and Hw.DesFile
        ' by name to the usb3 call. Nothing is read back here, and the device is closed without
        ' the 10 ms pause the other transfer subs use; checking the result is left to a following
        ' read step.
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        Dim nFileSizeInBytes As Long = FileLen(Hw.SrcFile)
        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer

        '-------A 開啟 EDP-ENHANCE 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div) '1.01 *60 
        If Reply = 0 Then
            '-------A 進行 EDP 介面的動作訂定------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If
        DLL.CloseDevice()

    End Sub

    '*******************************************************************
    Public Sub EraseWrite_IC2(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)
        '10/02

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_w(Hw.item, Profile)
        ' usb2 counterpart of EraseWrite_IC1. Run4_DC6688FL96U_P5 uses it with item 1 and
        ' write4.tmp as the source.
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        Dim nFileSizeInBytes As Long = FileLen(Hw.SrcFile)
        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer

        '-------A 開啟 EDP-ENHANCE 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div) '1.01 *60 
        If Reply = 0 Then
            '-------A 進行 EDP 介面的動作訂定------------------
            ISP_Rtn = DLL.hardware_settings_usb2_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile)
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If
        DLL.CloseDevice()

    End Sub


#Region "STMP-handle files"

    '---------------BufferA--------------------------------------------------
    Public Sub ResizeFile(ByVal FileName As String, ByVal FileSize As Long)
        '29

        Dim ZeroBuffer(FileSize - 1) As Byte

        ' Replaces FileName in the program directory with FileSize zero bytes. FileSize 0 gives an
        ' array with upper bound -1, so callers use ResizeFile(name, 0) to empty a reply file
        ' before a write-only transfer.
        SaveFile(FileName, ProgramDirectoryPath, ZeroBuffer)

    End Sub

#End Region

#Region "STMP-handle IO hub"

    ''' <summary>
    ''' Fills a 9-byte request (indices 0 to 8), discarding whatever the caller's array held. Run7
    ''' sends it with item 36 and a 4-byte reply buffer.
    ''' </summary>
    Public Sub ConfigIOexpanderC(ByRef BufferA() As Byte)

        Dim ByteAddress() As Byte = BitConverter.GetBytes(6)

        ReDim BufferA(8)

        BufferA(0) = &H8

        ' BitConverter.GetBytes(6) returns the Int32 in machine byte order, {6, 0, 0, 0} on
        ' little-endian hardware. Taking indices 1 then 0 stores the value high byte first: bytes
        ' 1 and 2 become 0x00 and 0x06.
        BufferA(1) = ByteAddress(1)
        BufferA(2) = ByteAddress(0)
        BufferA(3) = &H4E 'Chip Address

        BufferA(4) = &H3 'Read

        BufferA(5) = &HA3
        BufferA(6) = &HA4
        BufferA(7) = &HAC
        BufferA(8) = &HAD

    End Sub

    '---------------Buffer A --------------------------------------
    Public Sub ConfigIOexpanderB(ByRef BufferA() As Byte)

        ' Replaces the caller's array with a fixed 29-byte request (indices 0 to 28). Run7 sends
        ' it with item 35 through WriteSlave_A, which takes the length for command bytes 5 to 7
        ' from the saved file.
        ReDim BufferA(28)

        '   Start ISP

        BufferA(0) = &H8

        BufferA(1) = &H0 '0x00
        BufferA(2) = &H0
        BufferA(3) = &H4E

        BufferA(4) = &H89 'Config

        BufferA(5) = &H80
        BufferA(6) = &H0

        BufferA(7) = &HA3
        BufferA(8) = &HAA
        BufferA(9) = &HA4
        BufferA(10) = &HAA
        BufferA(11) = &H90
        BufferA(12) = &H30
        BufferA(13) = &HAC
        BufferA(14) = &HAA
        BufferA(15) = &HAD
        BufferA(16) = &HA5
        BufferA(17) = &HA0
        BufferA(18) = &H0
        BufferA(19) = &H9E
        BufferA(20) = &HA0
        BufferA(21) = &H9F
        BufferA(22) = &H2A
        BufferA(23) = &HB0
        BufferA(24) = &H7F
        BufferA(25) = &HB1
        BufferA(26) = &HAA
        BufferA(27) = &HB2
        BufferA(28) = &HAA

    End Sub

    ''' <summary>
    ''' Runs one usb3 transfer using whatever command.tmp and source and destination files the
    ''' caller has already prepared; it writes no files itself. ReadSlave_A and WriteSlave_A set
    ''' those files up first. A failed open gives AutoResult 3 and a failed transfer 2; on success
    ''' it closes the device and pauses 10 ms.
    ''' </summary>
    Public Sub AccessEDP30_A(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings)
        '07/01

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer

        '-------A 開啟 EDP-ENHANCE 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, FTDI_Clk_Div) '1.01 *60 
        If Reply = 0 Then
            '-------A 進行 EDP 介面的動作訂定------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(Hw.item, Hw.BoardName, Hw.Timeout, Hw.Flash_Chip, Hw.SrcFile, Hw.DesFile) 'EDP V3.0

            '-------A 失敗時顯示訊息並結束------------------
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Hw.BoardName, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If
        DLL.CloseDevice()
        Thread.Sleep(10)


    End Sub

    ''' <summary>
    ''' Sends TxBuf and reads RxBuf.Length bytes back. TxBuf becomes Hw.SrcFile, and Hw.DesFile is
    ''' filled with that many zeros. The read command then gets the 24-bit length in bytes 5, 6 and
    ''' 7, high byte first, and is saved as command.tmp. After the transfer, RxBuf is replaced by
    ''' the loaded reply, whose status byte sits at index ByteCounter, one past the data.
    ''' </summary>
    Public Sub ReadSlave_A(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings, ByRef TxBuf() As Byte, ByRef RxBuf() As Byte)

        SaveFile(Hw.SrcFile, ProgramDirectoryPath, TxBuf)
        ResizeFile(Hw.DesFile, RxBuf.Length)
        Dim ByteCounter As Long = RxBuf.Length

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_r(Hw.item, Profile)

        ' With a 4-byte RxBuf, GetBytes(4L) gives {4, 0, 0, 0, 0, 0, 0, 0} on little-endian
        ' hardware, so bytes 5 to 7 become 0, 0, 4. Length bits above 24 are dropped.
        Dim ByteAddress() As Byte = BitConverter.GetBytes(ByteCounter)
        Profile.eFile.eBufferLock(5) = ByteAddress(2)
        Profile.eFile.eBufferLock(6) = ByteAddress(1)
        Profile.eFile.eBufferLock(7) = ByteAddress(0)

        '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        AccessEDP30_A(RTB, lCurPos, Profile, FTDI_Clk_Div, Hw)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        If ByteCounter <> 0 Then
            ' This step is skipped for a zero-length RxBuf, which then stays as the caller passed
            ' it.
            RxBuf = ReadBinaryToBuffer(Profile.eFile.eFillNotUsedByteProgram, ByteCounter, Hw.DesFile, "")
            If RxBuf(ByteCounter) <> 0 Then
                AutoResult = 1 'Fail,Verify
                Exit Sub
            End If

        End If

    End Sub

    '--------- byte slave buffer
    Public Sub WriteSlave_A(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef Profile As ProjectProfile, ByVal FTDI_Clk_Div As UInt32, Hw As hardware_settings, ByRef TxBuf() As Byte)

        ' Writes TxBuf to Hw.SrcFile and sends it with a write command whose bytes 5 to 7 hold the
        ' saved file's length, high byte first; a 3-byte payload gives 0, 0, 3. Nothing is read
        ' back, so Hw.DesFile is emptied. The command buffer is saved only after the length patch,
        ' so command.tmp carries it.
        SaveFile(Hw.SrcFile, ProgramDirectoryPath, TxBuf)

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_w(Hw.item, Profile)
        Dim nFileSizeInBytes As Long = FileLen(Hw.SrcFile)

        ' The length comes from FileLen of the file just saved, not from TxBuf.Length, so the
        ' command describes what is on disk.
        Dim ByteAddress() As Byte = BitConverter.GetBytes(nFileSizeInBytes)
        Profile.eFile.eBufferLock(5) = ByteAddress(2)
        Profile.eFile.eBufferLock(6) = ByteAddress(1)
        Profile.eFile.eBufferLock(7) = ByteAddress(0)

        '-------A 回傳的 Buffer 資料儲存檔案-----------------------------
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        ' Emptying the destination file is done after command.tmp is saved and before the
        ' transfer, so no stale reply from an earlier read sits in it.
        ResizeFile(Hw.DesFile, 0)

        AccessEDP30_A(RTB, lCurPos, Profile, FTDI_Clk_Div, Hw)
        If AutoResult <> 0 Then
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Sends a 3-byte payload for item 31 directly through the usb3 call at divider 94, without the
    ''' length patch that WriteSlave_A adds. Byte 0 is 0x02. Bytes 1 and 2 together read, high byte
    ''' first, as the value v from LoadProgramVoltageB shifted left by 6: v = 0xB5 gives 0x2D and
    ''' 0x40, which is 0x2D40.
    ''' </summary>
    Public Sub SetBoard_Vadj_old(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal Voltage As Single)
        '06/06
        '-------_B 開啟 SLPU-PE 通道，訂定後續 EDP 動作------------------
        CommandCalBufferB_w(31, ProjectProfileController)
        SaveFile("command.tmp", ProgramDirectoryPath, ProjectProfileController.eFile.eBufferLock)

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer
        Dim BufferA(2) As Byte

        BufferA(0) = &H2
        ' Shift operators bind tighter than And in Visual Basic, so each mask applies to the
        ' shifted value: (0xB5 >> 2) And 0x3F is 0x2D, and (0xB5 << 6) And 0xC0 is 0x40.
        BufferA(1) = &H3F And LoadProgramVoltageB(Voltage) >> 2
        BufferA(2) = &HC0 And LoadProgramVoltageB(Voltage) << 6
        SaveFile("write4.tmp", ProgramDirectoryPath, BufferA)
        ' read4.tmp is emptied because this item sends data only.
        ResizeFile("read4.tmp", 0)

        '-------B 開啟 EDP，設定I2C總速率，並開啟bus1的I2C控制器------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, 94)

        If Reply = 0 Then
            ISP_Rtn = DLL.hardware_settings_usb3_01(31, ProjectProfileController.eMSG_ISPBoard, 0, 4, "write4.tmp", "read4.tmp")
            If ISP_Rtn <> 0 Then
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, ProjectProfileController.eMSG_ISPBoard, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If
        DLL.CloseDevice()

    End Sub

    ''' <summary>
    ''' Builds the same 3-byte payload as SetBoard_Vadj_old and sends it as item 31 on the
    ''' controller profile through Hw1 and WriteSlave_A at divider 94. The command therefore also
    ''' carries length 3 in bytes 5 to 7.
    ''' </summary>
    Public Sub SetBoard_Vadj(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal Voltage As Single)
        '12/18

        Dim BufferA() As Byte
        ReDim BufferA(1)

        ReDim BufferA(2)
        BufferA(0) = &H2
        BufferA(1) = &H3F And LoadProgramVoltageB(Voltage) >> 2
        BufferA(2) = &HC0 And LoadProgramVoltageB(Voltage) << 6

        Hw_SettingsB(31, ProjectProfileController.eMSG_ISPBoard, 0, 4, "write4.tmp", "read4.tmp")

        WriteSlave_A(RTB, lCurPos, ProjectProfileController, 94, Hw1, BufferA)
    End Sub


    ''' <summary>
    ''' Takes the payload length from command bytes 5 to 7, as set by CommandCalBufferB_w for item
    ''' 28, and allocates that many bytes. The first three entries are filled, so a length below 3
    ''' throws IndexOutOfRangeException. Bytes 0 and 1 get the low 16 bits of iTimeout, high byte
    ''' first, and byte 2 gets pProgState. After closing, the thread sleeps iTimeout milliseconds.
    ''' </summary>
    Public Sub PowerOffOnIC_old(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal iTimeout As Integer, ByVal pProgState As Byte, ByRef Profile As ProjectProfile)

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------

        CommandCalBufferB_w(28, Profile) 'new 
        SaveFile("command.tmp", ProgramDirectoryPath, Profile.eFile.eBufferLock)

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer
        Dim BufferB(3) As Byte

        BufferB(3) = &H0
        BufferB(2) = Profile.eFile.eBufferLock(5)
        BufferB(1) = Profile.eFile.eBufferLock(6)
        BufferB(0) = Profile.eFile.eBufferLock(7)

        ' Bytes 7, 6 and 5 were placed at indices 0, 1 and 2 with index 3 zero, so ToInt32 reads
        ' the high-first 24-bit field as a plain number: 0x00, 0x00, 0x03 gives 3.
        Dim BufferA(BitConverter.ToInt32(BufferB, 0) - 1) As Byte

        ' BufferB is reused for the timeout's bytes. With iTimeout 1, GetBytes gives {1, 0, 0, 0},
        ' so bytes 0 and 1 of the payload become 0x00 and 0x01.
        BufferB = BitConverter.GetBytes(iTimeout)
        BufferA(0) = BufferB(1)
        BufferA(1) = BufferB(0)
        BufferA(2) = pProgState
        SaveFile("write4.tmp", ProgramDirectoryPath, BufferA)


        '------- 開啟 EDP 介面------------------------------
        ResizeFile("read4.tmp", 0)

        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, 94) 'i2c_rate = 94*5kHz=470kHz

        If Reply = 0 Then

            '-------A 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(28, Profile.eMSG_ISPBoard, Convert.ToInt16(iTimeout), 4, "write4.tmp", "read4.tmp")
            If ISP_Rtn <> 0 Then
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, Profile.eMSG_ISPBoard, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If
        DLL.CloseDevice()
        Thread.Sleep(iTimeout)

    End Sub

    ''' <summary>
    ''' Sends a fixed 3-byte payload through WriteSlave_A as item 28 on ProjectProfileController:
    ''' bytes 0 and 1 are the low 16 bits of iTimeout, high byte first, and byte 2 is pProgState.
    ''' Write128B_Only calls it with timeout 1 and state 3 before programming and with 0 and 7 at
    ''' the end. No pause follows the transfer.
    ''' </summary>
    Public Sub PowerOffOnIC(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal iTimeout As Integer, ByVal pProgState As Byte, ByRef Profile As ProjectProfile)

        Dim BufferA() As Byte
        ReDim BufferA(1)

        ReDim BufferA(2)
        Dim BufferB() As Byte = BitConverter.GetBytes(iTimeout)
        BufferA(0) = BufferB(1)
        BufferA(1) = BufferB(0)
        BufferA(2) = pProgState

        ' iTimeout also becomes Hw1.Timeout. Convert.ToInt16 throws OverflowException for values
        ' above 32767 or below -32768.
        Hw_SettingsB(28, ProjectProfileController.eMSG_ISPBoard, Convert.ToInt16(iTimeout), 4, "write4.tmp", "read4.tmp")

        WriteSlave_A(RTB, lCurPos, ProjectProfileController, 94, Hw1, BufferA)

    End Sub

    '---------------Buffer B--------------------------------------------------
    Public Sub SelectProgChannel_old(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal iPort As Byte)

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        CommandCalBufferB_w(29, ProjectProfileController)
        ' Sends the one-byte port number for item 29 by a direct usb3 call at divider 94.
        ' read4.tmp is emptied first because nothing comes back.
        SaveFile("command.tmp", ProgramDirectoryPath, ProjectProfileController.eFile.eBufferLock)

        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer
        Dim BufferA(0) As Byte

        BufferA(0) = iPort
        SaveFile("write4.tmp", ProgramDirectoryPath, BufferA)
        ResizeFile("read4.tmp", 0)

        '-------A 開啟 EDP 介面------------------------------
        '-------Buffer B 開啟 EDP 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, 94) 'i = 94*5kHz
        If Reply = 0 Then
            '-------B 進行 EDP 介面的動作訂定-----------------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(29, ProjectProfileController.eMSG_ISPBoard, 0, 4, "write4.tmp", "read4.tmp")
            If ISP_Rtn <> 0 Then
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, ProjectProfileController.eMSG_ISPBoard, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If

        '-------A 關閉 EDP-----------------------------
        DLL.CloseDevice()

    End Sub

    ''' <summary>
    ''' Sends iPort as a one-byte payload for item 29 through WriteSlave_A at divider 94, so command
    ''' bytes 5 to 7 become 0, 0, 1. Write128B_Only passes the target's port before programming and
    ''' 0 in its Finish block.
    ''' </summary>
    Public Sub SelectProgChannel(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal iPort As Byte)
        '12/18

        Dim BufferA() As Byte
        ReDim BufferA(1)

        ReDim BufferA(0)
        BufferA(0) = iPort

        Hw_SettingsB(29, ProjectProfileController.eMSG_ISPBoard, 0, 4, "write4.tmp", "read4.tmp")

        WriteSlave_A(RTB, lCurPos, ProjectProfileController, 94, Hw1, BufferA)
    End Sub

    ''' <summary>
    ''' Same one-byte send as SelectProgChannel, but for item 32.
    ''' </summary>
    Public Sub SetBUSY(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal iPort As Byte)

        Dim BufferA() As Byte
        ReDim BufferA(1)

        ReDim BufferA(0)
        BufferA(0) = iPort

        Hw_SettingsB(32, ProjectProfileController.eMSG_ISPBoard, 0, 4, "write4.tmp", "read4.tmp")

        WriteSlave_A(RTB, lCurPos, ProjectProfileController, 94, Hw1, BufferA)

    End Sub

    ''' <summary>
    ''' Builds both the write and the read command for item 30 into the same eBufferLock. Each is
    ''' saved (command.tmp, then command2.tmp) before the next build overwrites it, so the length
    ''' taken from bytes 5 to 7 is the read command's. read4.tmp is filled with that many zeros, the
    ''' usb3 transfer runs, and the file is loaded into the caller's BufferA with its status byte at
    ''' index TrimSize.
    ''' </summary>
    Public Sub DoTrimmingTargetIC(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal iTimeout As Integer, ByRef BufferA() As Byte)

        '-------B 開啟 SPI-SHARE 通道(首地址+長度)------------------
        Dim Reply As Integer
        Dim tmp_MSG As String
        Dim ISP_Rtn As Integer
        Dim BufferB(4) As Byte
        Dim nFileSizeInBytes As Long
        Dim TrimSize As Long

        CommandCalBufferB_w(30, ProjectProfileController) 'Ver.5.1, NOT in use
        SaveFile("command.tmp", ProgramDirectoryPath, ProjectProfileController.eFile.eBufferLock)
        CommandCalBufferB_r(30, ProjectProfileController)
        SaveFile("command2.tmp", ProgramDirectoryPath, ProjectProfileController.eFile.eBufferLock)

        ' Bytes 7, 6 and 5 go to indices 0, 1 and 2 so ToInt32 yields the high-first field as a
        ' number: bytes 5 to 7 of 0x00, 0x01, 0x20 give 0x000120, which is 288.
        BufferB(3) = &H0
        BufferB(2) = ProjectProfileController.eFile.eBufferLock(5)
        BufferB(1) = ProjectProfileController.eFile.eBufferLock(6)
        BufferB(0) = ProjectProfileController.eFile.eBufferLock(7)
        TrimSize = BitConverter.ToInt32(BufferB, 0)
        ReDim BufferB(TrimSize - 1)
        SaveFile("read4.tmp", ProgramDirectoryPath, BufferB)

        '-------A 開啟 EDP-ENHANCE 介面------------------------------
        Reply = DLL.OpenDevice_EDP(B_Description, B_Serial, 94) '1.01 *60
        If Reply = 0 Then
            '-------A 進行 EDP 介面的動作訂定------------------
            ISP_Rtn = DLL.hardware_settings_usb3_01(30, ProjectProfileController.eMSG_ISPBoard, Convert.ToInt16(iTimeout), 3, "write4.tmp", "read4.tmp")
            If ISP_Rtn <> 0 Then
                DLL.CloseDevice()
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                RTB.Refresh()
                AutoResult = 2 'Fail,Write Board Information
                Exit Sub
            End If
        Else
            ShowErrA(Reply, ProjectProfileController.eMSG_ISPBoard, True) '09/14
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            RTB.Refresh()
            AutoResult = 3 'Fail,Open Device
            Exit Sub
        End If
        DLL.CloseDevice()
        ' The read uses the controller profile's fill byte and the length from the read command,
        ' not the size of read4.tmp on disk.
        BufferA = ReadBinaryToBuffer(ProjectProfileController.eFile.eFillNotUsedByteProgram, TrimSize, "read4.tmp", "")
        nFileSizeInBytes = TrimSize
        If BufferA(nFileSizeInBytes) <> 0 Then
            AutoResult = 1 'Fail,Verify
            Exit Sub
        End If

    End Sub

#End Region




    '-----Change Target to Slave------------------------------
    Public Sub Initial_Slave_Profile()    'STMP-5 8-pin
        '04/25


        '6.00
        ProjectProfileSlave.eMVC.eCheckSum = New Long(6) {}
        ' Fills ProjectProfileSlave with a fixed family, device and part selection and the flash
        ' size string "95", and copies the board message from the target profile. Program and data
        ' sizes are then taken from SelectSize's result at indices 1 and 2. eCheckSum was just
        ' reset to seven zeroed slots, indices 0 to 6.
        ProjectProfileSlave.eSelectWhichFamily = "DC6688"
        ProjectProfileSlave.eSelectWhichDevice = "DC6688FLT"
        ProjectProfileSlave.eSelectWhichPartNo2 = "DC6688FL96TT/TH"
        ProjectProfileSlave.eMSG_ISPBoard = ProjectProfileTarget.eMSG_ISPBoard
        ProjectProfileSlave.eFlashSize.eSelectFlashSize = "95"
        ' SelectSize must return at least three entries, since index 2 is read; index 0 is not
        ' used here.
        Dim FlashSizeA() As Integer = SelectSize(ProjectProfileSlave.eSelectWhichFamily, ProjectProfileSlave.eSelectWhichDevice, ProjectProfileSlave.eSelectWhichPartNo2, ProjectProfileSlave.eFlashSize.eSelectFlashSize)
        ProjectProfileSlave.eFlashSize.eProgSize = FlashSizeA(1)
        ProjectProfileSlave.eFlashSize.eDataSize = FlashSizeA(2)
        ProjectProfileSlave.eSelectWhichFrequency = 6
        ProjectProfileSlave.eFile.eSelectedFileNameProgram = ProgramDirectoryPath & "\" & "ctrlr_prog_r2_9.hex"
        ProjectProfileSlave.eFile.eFillNotUsedByteProgram = &H1 '03/27 fill ff
        '7.80

    End Sub
    ''' <summary>
    ''' Sets up ProjectProfileController in the same way with flash size "16". That makes
    ''' Run4_DC6688FL96U_P5 skip its data-flash checks, since 16 &lt; 16 is false.
    ''' ProjectProfileTarget has to be filled first, because its family, device, part and board
    ''' message are read here.
    ''' </summary>
    Public Sub Initial_Controller_Profile()  'NEW  用Flash 共用pin去寫(多數為RESET)
        '04/25

        '6.00
        Dim ProjectProfileTargeteSelectWhichFamily As String
        Dim ProjectProfileTargeteSelectWhichDevice As String
        Dim ProjectProfileTargeteSelectWhichPartNo2 As String

        ProjectProfileTargeteSelectWhichFamily = ProjectProfileTarget.eSelectWhichFamily
        ProjectProfileTargeteSelectWhichDevice = ProjectProfileTarget.eSelectWhichDevice
        ProjectProfileTargeteSelectWhichPartNo2 = ProjectProfileTarget.eSelectWhichPartNo2

        ProjectProfileController.eMVC.eCheckSum = New Long(6) {}
        ProjectProfileController.eSelectWhichFamily = "DC6688"
        ProjectProfileController.eSelectWhichDevice = "DC6688FLT"
        ProjectProfileController.eSelectWhichPartNo2 = "DC6688FL16TT"
        ProjectProfileController.eMSG_ISPBoard = ProjectProfileTarget.eMSG_ISPBoard
        ProjectProfileController.eFlashSize.eSelectFlashSize = "16"
        Dim FlashSizeA() As Integer = SelectSize(ProjectProfileController.eSelectWhichFamily, ProjectProfileController.eSelectWhichDevice, ProjectProfileController.eSelectWhichPartNo2, ProjectProfileController.eFlashSize.eSelectFlashSize)
        ProjectProfileController.eFlashSize.eProgSize = FlashSizeA(1)
        ProjectProfileController.eFlashSize.eDataSize = FlashSizeA(2)
        ProjectProfileController.eSelectWhichFrequency = 6
        Dim cSelectedFileNameProgram As String = "ctrlr_prog_r2_9.hex"
        ' The target's family, device and part select the controller firmware file name; any
        ' combination not matched keeps the default set just above.
        If ProjectProfileTargeteSelectWhichFamily = "DC6288" Then
            If ProjectProfileTargeteSelectWhichDevice = "DC6288FT" Then
                cSelectedFileNameProgram = "ctrlr_prog_r2_9.hex"
            End If
        ElseIf ProjectProfileTargeteSelectWhichFamily = "DC6688" Then
            If ProjectProfileTargeteSelectWhichDevice = "DC6688FLT" Then
                Select Case ProjectProfileTargeteSelectWhichPartNo2
                    Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL48TT/TH"
                        cSelectedFileNameProgram = "ctrlr_prog_r2_9.hex"
                    Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                        cSelectedFileNameProgram = "ctrlr_prog_r2_9.hex"
                    Case "DC6688FL16TT", "DC6688FL16TK/TV"
                        cSelectedFileNameProgram = "ctrlr_prog_r2_9.hex"

                End Select
            ElseIf ProjectProfileTargeteSelectWhichDevice = "DC6688FSX" Then
                cSelectedFileNameProgram = "ctrlr_prog_r2_9.hex"
            ElseIf ProjectProfileTargeteSelectWhichDevice = "DC6688F2SCN" Then
                cSelectedFileNameProgram = "ctrlr_prog_r2_9.hex"
            End If

        End If
        ' A non-empty ControllerFWDebug replaces the whole path and is used as given, without the
        ' program directory prefix.
        If ControllerFWDebug = "" Then
            ProjectProfileController.eFile.eSelectedFileNameProgram = ProgramDirectoryPath & "\" & cSelectedFileNameProgram
        Else
            ProjectProfileController.eFile.eSelectedFileNameProgram = ControllerFWDebug
        End If
        ProjectProfileController.eFile.eFillNotUsedByteProgram = &H1 '03/27 fill ff
        '7.80

    End Sub


    ''' <summary>
    ''' Sizes the controller buffers for program plus data flash, then loads the selected hex file
    ''' into eBufferWholeBodyTx.
    ''' </summary>
    Public Sub Prepare_EDP_ControllerImage()

        Dim Ctrl_rtr As Integer

        InitialControllerBufferAndFile(ProjectProfileController.eFlashSize.eProgSize,
                                       ProjectProfileController.eFlashSize.eDataSize,
                                       ProjectProfileController.eFlashSize.eProgSize + ProjectProfileController.eFlashSize.eDataSize, 1)

        ' A nonzero load result only ends this sub; AutoResult is not changed here, so the caller
        ' decides what follows.
        Ctrl_rtr = LoadControllerProgramToWholeBodyTx(ProjectProfileController.eFile.eSelectedFileNameProgram, ProjectProfileController.eFile.eBufferWholeBodyTx, 0)
        If Ctrl_rtr <> 0 Then
            Exit Sub
        End If

    End Sub


    '8.05
    Public Sub Run4_DC6688FL96U_P5(ByRef RTB As RichTextBox, ByRef lCurPos As Long)
        '09/14

        Dim V_Result As Integer
        ' Programs and checks the controller in sequence: erase-write of write4.tmp (item 1),
        ' read-back into BufferF (item 5), checksums, file comparison, then a customer-info write
        ' (item 6) and its readback (item 3). Hw1 is reloaded before each step because each needs
        ' different settings. A verify failure sets AutoResult to 1 but still lets WriteMVC2 run
        ' once; the check after it then stops before the readback.
        Dim VerifyA1 As Integer
        Dim VerifyA2 As Integer
        Dim tmp_MSG As String
        Dim U_Color As Color = Color.Black

        Dim tmp_index As Long
        Dim tmp_index2 As Long

        Dim BufferF(1) As Byte
        Dim lKey As Byte = &HFF

        '---------- COMMAND 7 -- Configure IO Expander 1-----------------          

        InsertvbCrLf(RTB, lCurPos)
        tmp_MSG = "+++++++++++++++++++++++" & vbCrLf & "Configure Controller" & vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, U_Color)
        RTB.Refresh()


        ' Flash_Chip 2 and the files write4.tmp and read4.tmp are shared by every controller step
        ' in this sub, so the written image, the read-back and the comparison all use the same
        ' pair of files.
        Hw_SettingsB(1, ProjectProfileController.eMSG_ISPBoard, 0, 2, "write4.tmp", "read4.tmp")

        '---------- COMMAND 15 -- Erase Write -----------------------
        EraseWrite_IC2(RTB, lCurPos, ProjectProfileController, 94, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If


        '---------- COMMAND 3 -- Read -------------------------------

        Hw_SettingsB(5, ProjectProfileController.eMSG_ISPBoard, 0, 2, "write4.tmp", "read4.tmp")

        ' Divider 37 is used for this read, while the other controller steps use 94. BufferF is
        ' replaced by the read data, whose length is that of write4.tmp.
        ReadIC_Image2(RTB, lCurPos, ProjectProfileController, 37, BufferF, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        '5.1-10.33
        CalculateCheckSum(ProjectProfileController.eMVC.eCheckSum(2), BufferF, 0,
                          CalBufferSize(ProjectProfileController.eFlashSize.eProgSize, 2))
        ' The program checksum in eCheckSum(2) uses the bounds 0 and CalBufferSize(eProgSize, 2).
        ' The data checksum in eCheckSum(4) starts at that same value and uses CalBufferSize of
        ' program plus data size as its second bound.
        CalculateCheckSum(ProjectProfileController.eMVC.eCheckSum(4), BufferF,
                          CalBufferSize(ProjectProfileController.eFlashSize.eProgSize, 2),
                          CalBufferSize(ProjectProfileController.eFlashSize.eProgSize + ProjectProfileController.eFlashSize.eDataSize, 2))

        ' DC_Verify compares write4.tmp with read4.tmp. The program range ends one before the data
        ' start; the data range ends at eLastBufferProgramIndex + eLastBufferDataIndex - 1.
        V_Result = DC_Verify(ProjectProfileController.eFlashSize.eProgSize + ProjectProfileController.eFlashSize.eDataSize, "write4.tmp", "read4.tmp", 0,
                         CalBufferSize(ProjectProfileController.eFlashSize.eProgSize, 2) - 1, 1)
        VerifyA2 = DC_Verify(ProjectProfileController.eFlashSize.eProgSize + ProjectProfileController.eFlashSize.eDataSize, "write4.tmp", "read4.tmp", CalBufferSize(ProjectProfileController.eFlashSize.eProgSize, 2),
                         ProjectProfileController.eFile.eLastBufferProgramIndex + ProjectProfileController.eFile.eLastBufferDataIndex - 1, 1)

        tmp_MSG = vbCrLf & vbCrLf & "Verifying Program Flash Memory. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, U_Color)

        If V_Result = 0 Then
            tmp_MSG = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Blue)
        Else
            tmp_MSG = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
            AutoResult = 1 'Fail,Verify
        End If

        ' The controller profile's size string is "16", so this data-flash block is skipped and
        ' VerifyA2 does not affect AutoResult. A non-numeric string would make Single.Parse throw
        ' FormatException.
        If Single.Parse(ProjectProfileController.eFlashSize.eSelectFlashSize) < 16 Then
            tmp_MSG = vbCrLf & vbCrLf & "Verifying Data Flash Memory. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, U_Color)
            If VerifyA2 = 0 Then
                tmp_MSG = "Done !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Blue)
            Else
                tmp_MSG = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Red)
                AutoResult = 1 'Fail,Verify
            End If
        End If


        ' Adding 0x10000 before Hex and keeping the last four characters pads to four digits: a
        ' checksum of 0x3A gives "1003A", then "003A". Larger sums show only their low 16 bits.
        tmp_MSG = vbCrLf & vbCrLf & "Check Sum for Program Flash Memory: 0x" &
            Right(Hex(ProjectProfileController.eMVC.eCheckSum(2) + &H10000), 4)
        If Single.Parse(ProjectProfileController.eFlashSize.eSelectFlashSize) < 16 Then
            tmp_MSG = tmp_MSG & vbCrLf & vbCrLf & "Check Sum for Data Flash Memory: 0x" &
            Right(Hex(ProjectProfileController.eMVC.eCheckSum(4) + &H10000), 4)
        End If

        lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, U_Color)
        RTB.SelectionStart = lCurPos
        RTB.Refresh()

        '-------B ----------------5.1---------------------

        tmp_MSG = vbCrLf & vbCrLf & "Verifying Customer Info" & vbCrLf & ". . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, U_Color)
        RTB.Refresh()

        ' These values are what GetProductInfo2 compares below. The readback therefore expects
        ' lock 51, FFFF for model, version and trim, and the checksum text set earlier by
        ' UpdateControllerFirmware.
        ProjectProfileController.eMVC.eLock = 51
        ProjectProfileController.eMVC.eModel_Txt = "FFFF"
        ProjectProfileController.eMVC.eVersion_Txt = "FFFF"
        ProjectProfileController.eMVC.eTrim_Txt = "FFFF"
        Hw_SettingsB(6, ProjectProfileController.eMSG_ISPBoard, 0, 2, "write4.tmp", "read4.tmp")
        WriteMVC2(RTB, lCurPos, ProjectProfileController, 94, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If

        Hw_SettingsB(3, ProjectProfileController.eMSG_ISPBoard, 0, 2, "write4.tmp", "read4.tmp")
        ' Success prints Done. A mismatch leaves AutoResult at 71, which Write128B_Only treats as
        ' a failure and sends to Finish.
        GetProductInfo2(RTB, lCurPos, ProjectProfileController, 72, 94, Hw1)
        If AutoResult <> 0 Then
            Exit Sub
        End If

    End Sub

    '4.10
    Public Function Run4_TargetIC_P1(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef UI As UI_A) As Boolean
        '02/15
        Run4_TargetIC_P1 = False

        ' Dispatches to a device-specific P1 routine, chosen by the target's family, device and
        ' part number, passing the UI text boxes and both profiles, and returns that routine's
        ' result. Any combination without a match keeps the initial False, which
        ' UpdateControllerFirmware turns into AutoResult 1.
        Dim TargeteSelectWhichFamily As String
        Dim TargeteSelectWhichDevice As String
        Dim TargeteSelectWhichPartNo2 As String
        TargeteSelectWhichFamily = ProjectProfileTarget.eSelectWhichFamily
        TargeteSelectWhichDevice = ProjectProfileTarget.eSelectWhichDevice
        TargeteSelectWhichPartNo2 = ProjectProfileTarget.eSelectWhichPartNo2

        If TargeteSelectWhichFamily = "DC6688" Then
            If TargeteSelectWhichDevice = "DC6688BT" Then
                If TargeteSelectWhichPartNo2 = "DC6688BT96UZ" Then
                    Run4_TargetIC_P1 = AutoDC6688BT96U.Run4_DC6688BT96U_P1(UI.VOLT_TB, UI.TMPCO_TB, ProjectProfileTarget, ProjectProfileController)
                ElseIf TargeteSelectWhichPartNo2 = "DC6688BT32UL" Then
                    Run4_TargetIC_P1 = AutoDC6688BT32T.Run4_DC6688BT32T_P1(UI.VOLT_TB, UI.TMPCO_TB, ProjectProfileTarget, ProjectProfileController)
                End If
            ElseIf TargeteSelectWhichDevice = "DC6688FLT" Then
                Select Case TargeteSelectWhichPartNo2
                    Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL48TT/TH"
                        Run4_TargetIC_P1 = AutoDC6688FL96U.Run4_DC6688FL96U_P1(UI.VOLT_TB, UI.TMPCO_TB, ProjectProfileTarget, ProjectProfileController)
                    Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                        Run4_TargetIC_P1 = AutoDC6688FL32T.Run4_DC6688FL32T_P1(UI.VOLT_TB, UI.TMPCO_TB, ProjectProfileTarget, ProjectProfileController)
                End Select

            ElseIf TargeteSelectWhichDevice = "DC6688FST" Then
                ' One part number of this device is excluded, so it falls through and returns
                ' False.
                If TargeteSelectWhichPartNo2 <> "DC6688F4STY" Then
                    Run4_TargetIC_P1 = AutoDC6688FST.Run4_DC6688FST_P1(UI.VOLT_TB, UI.TMPCO_TB, ProjectProfileTarget, ProjectProfileController)
                End If
            ElseIf TargeteSelectWhichDevice = "DC6688FSX" Then
                Run4_TargetIC_P1 = AutoDC6688FSX.Run4_DC6688FSX_P1(UI.VOLT_TB, ProjectProfileTarget, ProjectProfileController)
            ElseIf TargeteSelectWhichDevice = "DC6688F2SEN" Then
                Run4_TargetIC_P1 = AutoDC6688F2SEN.Run4_DC6688F2SEN_P1(UI.VOLT_TB, ProjectProfileTarget, ProjectProfileController)
            ElseIf TargeteSelectWhichDevice = "DC6688F2SCN" Then
                Run4_TargetIC_P1 = AutoDC6688F2SCN.Run4_DC6688F2SCN_P1(UI.VOLT_TB, ProjectProfileTarget, ProjectProfileController)
            End If

        ElseIf TargeteSelectWhichFamily = "DC6288" Then
            If TargeteSelectWhichDevice = "DC6288FT" Then
                Run4_TargetIC_P1 = AutoDC6288FT32.Run4_DC6288FT32_P1(UI.VOLT_TB, UI.TMPCO_TB, ProjectProfileTarget, ProjectProfileController)
            End If
        End If

    End Function

    '4.60
    Public Sub UpdateControllerFirmware(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByRef UI As UI_A)
        '09/14

        Prepare_EDP_ControllerImage()
        ' Prepares the controller image, then applies ClrSLInfoB to it with 0x3A00, 0x200 and 0xFF
        ' before any checksum is taken, so both the checksum and the saved write4.tmp reflect that
        ' change. Only when the device-specific P1 step returns True are the expected info fields
        ' set and the image saved. Unless ControllerUseEmulator1TS is set, the controller's stored
        ' info is then read. Code 71 (mismatch) is cleared and the controller reprogrammed, any
        ' other nonzero code stops, and 0 means it already matches.
        ClrSLInfoB(ProjectProfileController.eFile.eBufferWholeBodyTx, &H3A00, &H200, &HFF)

        If (Run4_TargetIC_P1(RTB, lCurPos, UI) = True) Then
            ' eCheckSum(5) is cleared before CalculateCheckSum receives it. The result, formatted
            ' as four hex digits in eCheckSum_Txt, is what GetProductInfo2 compares with checksum
            ' bytes 12 and 13.
            ProjectProfileController.eMVC.eCheckSum(5) = 0
            CalculateCheckSum(ProjectProfileController.eMVC.eCheckSum(5), ProjectProfileController.eFile.eBufferWholeBodyTx, 0, _
                              CalBufferSize(ProjectProfileController.eFlashSize.eProgSize, 2))
            ProjectProfileController.eMVC.eCheckSum_Txt = Right(Hex(ProjectProfileController.eMVC.eCheckSum(5) + &H10000), 4)

            ProjectProfileController.eMVC.eLock = 51
            ProjectProfileController.eMVC.eModel_Txt = "FFFF"
            ProjectProfileController.eMVC.eVersion_Txt = "FFFF"
            ProjectProfileController.eMVC.eTrim_Txt = "FFFF"
            ' write4.tmp now holds the full image that EraseWrite_IC2 sends and that DC_Verify
            ' compares with read4.tmp.
            SaveFile("write4.tmp", ProgramDirectoryPath, ProjectProfileController.eFile.eBufferWholeBodyTx)
        Else
            AutoResult = 1
            Exit Sub
        End If

        Dim tmp_MSG As String
        ' With the emulator flag set, neither the readback nor the programming runs, and
        ' AutoResult stays as the P1 branch left it.
        If ControllerUseEmulator1TS = True Then
            tmp_MSG = "+++++++++++++++++++++++" & vbCrLf & "Skip Controller Firmware update"
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Black)
            RTB.Refresh()
        Else
            tmp_MSG = "+++++++++++++++++++++++" & vbCrLf & "Check Controller. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Black)
            RTB.Refresh()

            Hw_SettingsB(3, ProjectProfileController.eMSG_ISPBoard, 0, 2, "write4.tmp", "read4.tmp")
            GetProductInfo2(RTB, lCurPos, ProjectProfileController, 72, 94, Hw1)
            ' Code 71 is converted to 0 before programming, so Run4_DC6688FL96U_P5 starts from a
            ' clean status and its own early exits are not triggered by the old mismatch.
            If AutoResult = 71 Then
                AutoResult = 0
                If ControllerFWDebug <> "" Then
                    tmp_MSG = vbCrLf & ProjectProfileController.eFile.eSelectedFileNameProgram
                    lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Black)
                    RTB.Refresh()
                End If


                Run4_DC6688FL96U_P5(RTB, lCurPos)
            ElseIf AutoResult <> 0 Then
                Exit Sub
            End If
        End If

    End Sub


    '--------------8.5-----------------------------------------------------
    Public Sub Run8(ByRef RTB As RichTextBox, ByRef UI As UI_A)
        '10/02

        Dim NowYYYYMMDDHHMMSS As String
        ' Clears the log box and starts the cursor at 0. It then refreshes the target port and the
        ' controller profile, in that order because the controller profile copies target fields,
        ' and runs the controller check and update. The outcome is left in AutoResult.
        Dim lCurPos As Long

        Dim tmp_MSG As String
        Dim BufferA(4) As Byte

        tmp_MSG = ""
        RTB.Text = tmp_MSG

        lCurPos = 0

        Initial_Target_Profile()

        Initial_Controller_Profile()

        '-------B 首先，讀取Product + Version ------------------------------

        UpdateControllerFirmware(RTB, lCurPos, UI)

    End Sub


    ''' <summary>
    ''' Updates the controller first; code 3 ends the sub at once, skipping the power-down in
    ''' Finish. Any other failure jumps to Finish. On success it sets the board voltage, selects the
    ''' target port, powers the IC with timeout 1 and state 3, then erase-writes write6-test.tmp to
    ''' the target (item 21) and reads it back (item 25) into BufferB.
    ''' </summary>
    Public Sub Write128B_Only(ByRef RTB As RichTextBox, TB As TextBox, PLK_CKB As CheckBox, CBB As ComboBox, QTY_TB As TextBox, MSK_TB As TextBox, ID_CKB As CheckBox, QTY_CKB As CheckBox, BUZ_CKB As CheckBox, ByVal TMPCO_TB As TextBox)
        '29

        Dim NowYYYYMMDDHHMMSS As String
        Dim lCurPos As Long

        Dim tmp_MSG As String
        Dim BufferA(4) As Byte

        tmp_MSG = ""
        RTB.Text = tmp_MSG

        lCurPos = 0

        Dim BufferB(1) As Byte
        Dim lKey As Byte = &HFF

        Initial_Target_Profile()

        Initial_Controller_Profile()

        ' Stores the two text boxes in OnePageConfig_UI, which is then passed to
        ' UpdateControllerFirmware and on to the device-specific P1 routine.
        UI_SettingsA(TB, TMPCO_TB)

        '-------B 首先，讀取Product + Version ------------------------------

        UpdateControllerFirmware(RTB, lCurPos, OnePageConfig_UI)


        ' Only the open-device failure skips Finish. Codes such as 1 or 71 still reach the channel
        ' reset and power-off below.
        If AutoResult = 3 Then
            Exit Sub
        End If

        If AutoResult = 0 Then
            '------BUFFER_A 開啟 EDP 介面，設定i2c_rate，並關閉USB通道---------------
            SetBoard_Vadj(RTB, lCurPos, ProjectProfileTarget.eVoltage)  '06/06
            If AutoResult <> 0 Then
                GoTo Finish
            End If

            ' The port comes from ProjectProfileTarget.ePort, which Initial_Target_Profile may
            ' have replaced from PPT_Port.
            SelectProgChannel(RTB, lCurPos, ProjectProfileTarget.ePort)
            If AutoResult <> 0 Then
                GoTo Finish
            End If

            '-------B 首先，Reset IC ------------------------------
            PowerOffOnIC(RTB, lCurPos, 1, 3, ProjectProfileController)  'default to 3V
            If AutoResult <> 0 Then
                GoTo Finish
            End If


            tmp_MSG = vbCrLf & "Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Black)
            RTB.Refresh()

            ' This write uses Timeout 9, divider 85 and no destination file. The following read
            ' (item 25) takes its length from write6-test.tmp, since that is its Hw.SrcFile, and
            ' its reply goes to read.tmp.
            Hw_SettingsB(21, ProjectProfileTarget.eMSG_ISPBoard, 9, 4, "write6-test.tmp", "") '09/15   'Vsl=Hw4.1,note
            EraseWrite_IC1(RTB, lCurPos, ProjectProfileTarget, 85, Hw1)


            Hw_SettingsB(25, ProjectProfileTarget.eMSG_ISPBoard, 0, 4, "write6-test.tmp", "read.tmp") '09/15
            ' Divider 77 is used for the read. BufferB is replaced with the read data plus the
            ' status byte.
            ReadIC_Image1(RTB, lCurPos, ProjectProfileTarget, 77, BufferB, Hw1)

        End If

' Reached both after the target steps and by GoTo on failure. It runs its steps regardless of
' AutoResult and prints Done in either case.
Finish:

        '----------------ISP PowerOff-------------------------
        SelectProgChannel(RTB, lCurPos, 0)
        ' Timeout 0 here, so the power payload's first two bytes are 0x00, 0x00 and the state byte
        ' is 7.
        PowerOffOnIC(RTB, lCurPos, 0, 7, ProjectProfileController)  'need to power off for sl mode.

        tmp_MSG = vbCrLf & "Done !!(write6-test.tmp)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, tmp_MSG, Color.Blue)
        RTB.Refresh()

    End Sub

    ''' <summary>
    ''' Configures the IO expander with the 29-byte request (item 35), then sends the 9-byte request
    ''' from ConfigIOexpanderC (item 36, timeout 1) and expects 4 bytes back in BufferB. lCurPos is
    ''' never assigned, so it starts at the default 0.
    ''' </summary>
    Public Sub Run7(ByRef RTB As RichTextBox)
        '02/15   'Vsl=Hw8.5,note

        Dim lCurPos As Long
        Dim BufferA() As Byte
        ReDim BufferA(1)
        Dim BufferB(-1) As Byte

        '---------- COMMAND 10 -- Config IO Expander ------------------------------
        Dim iSleepInMs As Integer

        ' ConfigIOexpanderB replaces BufferA entirely, so the ReDim to 2 entries above has no
        ' effect on what is sent.
        ConfigIOexpanderB(BufferA)
        Hw_SettingsB(35, ProjectProfileController.eMSG_ISPBoard, 0, 4, "write4.tmp", "read4.tmp")
        WriteSlave_A(RTB, lCurPos, ProjectProfileController, 94, Hw1, BufferA)

        '*******************  TEST  ************************************************************************
        ReDim BufferB(3)
        '----- Commad-3 -----

        ConfigIOexpanderC(BufferA)
        ' Timeout 1 is set for this read, while the write before it used 0. ReadSlave_A sizes
        ' read4.tmp to BufferB's 4 bytes.
        Hw_SettingsB(36, ProjectProfileController.eMSG_ISPBoard, 1, 4, "write4.tmp", "read4.tmp")
        ReadSlave_A(RTB, lCurPos, ProjectProfileController, 94, Hw1, BufferA, BufferB)

    End Sub


    ''' <summary>
    ''' Stores both text boxes in the shared OnePageConfig_UI, which UpdateControllerFirmware later
    ''' hands to the device-specific routines.
    ''' </summary>
    Public Sub UI_SettingsA(ByVal VOLT_TB As TextBox, ByVal TMPCO_TB As TextBox)

        OnePageConfig_UI.VOLT_TB = VOLT_TB
        OnePageConfig_UI.TMPCO_TB = TMPCO_TB

    End Sub

    ''' <summary>
    ''' Only VOLT_TB is replaced; a TMPCO_TB stored by an earlier UI_SettingsA call stays in place.
    ''' </summary>
    Public Sub UI_SettingsB(ByVal VOLT_TB As TextBox)

        OnePageConfig_UI.VOLT_TB = VOLT_TB

    End Sub


    ''' <summary>
    ''' The sentinel text "File Not Specified." and a missing folder each only raise a message box;
    ''' nothing is returned and the caller is not told. An empty name passes silently. Because And
    ''' does not short-circuit, GetFilepath is still called with it.
    ''' </summary>
    Public Sub CheckFolderExists(ByVal FileName As String)
        '06/10
        'The following behants:Not specify file -> Err message, and stop. Sub end                 

        If FileName = "File Not Specified." Then
            MsgBox("File not specified in command line." & vbCrLf & "Program closed!")
        Else
            If FileName <> "" And System.IO.Directory.Exists(FileManage.GetFilepath(FileName)) = False Then
                MsgBox("Folder not exist with this file: " & FileName & vbCrLf & vbCrLf & "Program closed!")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when FileName is empty or its folder exists, and False after logging ErrMessage
    ''' otherwise. For the sentinel text "File Not Specified." the error is logged, and the
    ''' unassigned function result gives False.
    ''' </summary>
    Public Function CheckFolderExistsAndLog(ByVal FileName As String, ByVal ErrMessage As String) As Boolean
        '06/10
        'The following behants:Not specify file -> Err message, and stop. Sub end                 
        'Folder not exists -> Err message, return False

        If FileName = "File Not Specified." Then
            Call DisplayErrMessage(ShowMsgMode, "File not specified in command line.", sFile_SYS, ErrLineNo, 0, Nothing)
        Else
            If FileName <> "" And System.IO.Directory.Exists(FileManage.GetFilepath(FileName)) = False Then
                Call DisplayErrMessage(ShowMsgMode, ErrMessage, sFile_SYS, ErrLineNo, 0, Nothing)
                CheckFolderExistsAndLog = False
            Else
                CheckFolderExistsAndLog = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Same rules as CheckFolderExistsAndLog but testing the file itself: an empty name gives True,
    ''' a missing file gives False after logging, and the sentinel text logs and gives False.
    ''' </summary>
    Public Function CheckFileExistsAndLog(ByVal FileName As String, ByVal ErrMessage As String) As Boolean
        '06/10
        'The following behants:Not specify file -> Err message, and stop. Sub end                 
        'Folder not exists -> Err message, return False

        If FileName = "File Not Specified." Then
            Call DisplayErrMessage(ShowMsgMode, "File not specified in command line.", sFile_SYS, ErrLineNo, 0, Nothing)
        Else
            If FileName <> "" And System.IO.File.Exists(FileName) = False Then
                Call DisplayErrMessage(ShowMsgMode, ErrMessage, sFile_SYS, ErrLineNo, 0, Nothing)
                CheckFileExistsAndLog = False
            Else
                CheckFileExistsAndLog = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Removes this build's SoftwareSLP entry. It then points the parent key's Path at the newest
    ''' remaining installation, or deletes the parent key when none is left with RensaFen.exe.
    ''' </summary>
    Public Sub UpdateRegistry()
        ' SLP_Key depends on GetBitVer: 1 picks the plain vendor key, while both 2 and 0 (no CPU
        ' identifier) pick the WOW6432Node key. GetSLP_Dir scans versions under the plain key but
        ' opens the chosen one under SLP_Key. Any exception, including DeleteSubKey's refusal to
        ' remove a key that still has subkeys, ends in the message box.
        Try
            Dim ProductVer As String = ""
            Dim SLPath As String = ""
            SLP_Path = ProgramDirectoryPath + "\"
            ProductVer = GetProductVersion(SLP_Path + "RensaFen.exe")
            If GetBitVer() = 1 Then
                SLP_Key = "SOFTWARE\Evririx"
            Else
                SLP_Key = "SOFTWARE\WOW6432Node\Evririx"
            End If
            '------------------------------------------------------------------------
            Call DelRegistry(SLP_Key + "\" + "SoftwareSLP " + ExtractVersion2(ProductVer))
            If GetSLP_Dir(SLPath) = True Then
                ' A path found in the registry is written back only if the program's executable is
                ' still there; otherwise the whole parent key is removed.
                If SLPath <> "" And System.IO.File.Exists(SLPath + "\RensaFen.exe") = True Then
                    Call SetRegistry(SLP_Key, "Path", SLPath)
                Else
                    Call DelRegistry(SLP_Key)
                End If
            Else
                Call DelRegistry(SLP_Key)
            End If
        Catch ex As Exception
            MsgBox("Unintall Fail")
        End Try
    End Sub

    Public Function ExtractVersion2(sK As String) As String
        Dim sSubKey() As String
        sSubKey = sK.Split(".")
        If sSubKey.Length = 4 Then
            Return sSubKey(0) + "." + sSubKey(1) + "." + sSubKey(2)
        Else
            Return sK
        End If
    End Function

    ''' <summary>
    ''' Scans subkeys named "SoftwareSLP &lt;version&gt;" with exactly one space and returns the
    ''' PATH value of the highest version through sPath. sPath is cleared first, so it is empty
    ''' whenever the result is False. OpenSubKey returns Nothing when the key is absent, and the
    ''' loop then throws.
    ''' </summary>
    Public Function GetSLP_Dir(ByRef sPath As String) As Boolean
        Dim KeyHandle As Microsoft.Win32.RegistryKey
        Dim sSubKey() As String
        Dim sMax As String
        Dim sTmp As String
        Dim iIntVer As Integer
        sMax = ""
        sPath = ""
        KeyHandle = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Evririx", True) 'SOftwareSLP
        ' "SoftwareSLP 1.2.3" qualifies. "SoftwareSLP 1 2" (three parts) and "Other 1.2.3" do not.
        For Each tmp_SK As String In KeyHandle.GetSubKeyNames
            sSubKey = tmp_SK.Split(" ")
            If sSubKey.Length = 2 And sSubKey(0) = "SoftwareSLP" Then
                ' Versions compare part by part, so "9.0.0" beats "8.10.0". A remainder that is
                ' not numeric throws InvalidCastException.
                sTmp = sSubKey(1).Replace(".", "")
                iIntVer = sTmp
                ' A version made only of zeros is never chosen.
                If iIntVer > 0 AndAlso (sMax = "" OrElse New Version(sSubKey(1)) > New Version(sMax)) Then
                    sMax = sSubKey(1)
                End If
            End If
        Next
        ' With no qualifying version, False is returned and sPath stays empty, which makes
        ' UpdateRegistry delete the parent key.
        If sMax <> "" Then
            KeyHandle.Close()
            KeyHandle = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(SLP_Key + "\SoftwareSLP " + sMax, True)
            sPath = KeyHandle.GetValue("PATH")
        Else
            KeyHandle.Close()
            Return False
        End If
        KeyHandle.Close()
        Return True
    End Function

    ''' <summary>
    ''' FileVersionInfo.GetVersionInfo throws FileNotFoundException for a missing file.
    ''' </summary>
    Public Function GetProductVersion(ByVal sFile As String) As String
        Dim result As System.Diagnostics.FileVersionInfo
        result = System.Diagnostics.FileVersionInfo.GetVersionInfo(sFile)
        Return result.ProductVersion
    End Function

    ''' <summary>
    ''' CreateSubKey opens the key or creates it, and the value is stored as a string. True is
    ''' returned whenever no exception occurs.
    ''' </summary>
    Public Function SetRegistry(ByVal sKeyName As String, ByVal sKey As String, ByVal sValue As String) As Boolean
        Dim KeyHandle As Microsoft.Win32.RegistryKey
        KeyHandle = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(sKeyName)
        KeyHandle.SetValue(sKey, sValue)
        KeyHandle.Close()
        Return True
    End Function

    ''' <summary>
    ''' An absent key counts as success. DeleteSubKey removes only a key without subkeys and throws
    ''' InvalidOperationException otherwise.
    ''' </summary>
    Public Function DelRegistry(ByVal sKeyName As String) As Boolean
        Dim KeyHandle As Microsoft.Win32.RegistryKey
        KeyHandle = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKeyName)
        If KeyHandle Is Nothing Then
            Return True
        End If
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKey(sKeyName)
        KeyHandle.Close()
        Return True
    End Function

    ''' <summary>
    ''' Reads the Identifier of the first processor. An identifier containing "x86" gives 1 and any
    ''' other non-empty one gives 2. A missing value comes back as Nothing, which equals "" in
    ''' Visual Basic, so it gives 0.
    ''' </summary>
    Private Function GetBitVer() As Integer
        Dim CPUKey As Microsoft.Win32.RegistryKey
        Dim sIdentifier As String
        CPUKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0", True)
        sIdentifier = CPUKey.GetValue("Identifier")
        If sIdentifier = "" Then
            Return 0 'Unknow
        Else
            CPUKey.Close()
        End If
        If sIdentifier.Contains("x86") Then
            Return 1 '32bit
        Else
            Return 2 '64bit
        End If
    End Function

End Module
