' Gathers the shared data shapes for a device-programming tool and one routine that writes and
' checks a USB board identity. The structures group form controls, trim bytes, flash sizes,
' program/data/lock/trim byte buffers and checksum and version values, and ProjectProfile nests
' several of them into one value. ProgramFTDI_EEPROM logs progress into a RichTextBox while it
' writes an identity string through DLL, closes the device, waits, reopens it and compares the
' value read back. Each failing stage stops the routine and reports its own code through Result.
Partial Module Public1

#Region "Structres_Public"
    'Structures with UI
    Public Structure UI_A
        Public VOLT_TB As TextBox
        Public PLK_CKB As CheckBox
        Public DEV_CBB As ComboBox
        Public QTY_TB As TextBox
        Public MSK_TB As TextBox
        Public ID_CKB As CheckBox
        Public QTY_CKB As CheckBox
        Public BUZ_CKB As CheckBox
        Public TMPCO_TB As TextBox
    End Structure

#End Region

#Region "Structures"
    Public Structure TrimICA
        Dim eTrimmedValue As Byte
        Dim eTempCoef As Byte
    End Structure

#End Region

#Region "FTDI_EEPROM"

    ''' <summary>
    ''' Carries the identity fields passed to the programming routine; eOthr is rebuilt from eSubID
    ''' there, so any value a caller puts in it is not used.
    ''' </summary>
    Public Structure Board_USB_ID
        Public eDescription As String
        Public eSerial As String
        Public eSubID As String
        Public eOthr As String
        Public eSLP As String
    End Structure

    ''' <summary>
    ''' lCurPos is the insertion offset in RTB and moves forward with each message. Result gets 7 if
    ''' writing fails, 8 if the read-back differs and 9 if the device cannot be reopened.
    ''' </summary>
    Public Sub ProgramFTDI_EEPROM(ByRef RTB As RichTextBox, ByRef lCurPos As Long, ByVal BoardID As Board_USB_ID, ByRef Result As Integer)
        Dim TextBuffer As String
        Dim sResult As String = ""

        ' The offset is reset together with clearing the box, so the first message is placed at
        ' the start of the empty text.
        lCurPos = 0 'Update current position as 0
        RTB.Clear()
        Dim sLogFilePath As String
        sLogFilePath = My.Application.Info.DirectoryPath & "\Log.txt"
        If (FileManage.FExists(sLogFilePath)) Then
            Kill(sLogFilePath)
        End If

        'Program USB ID
        BoardID.eOthr = "/S:" & BoardID.eSubID

        '1) Program ID
        TextBuffer = "0) Program ID. . ."
        ' InsertTextInRTB returns the offset after the inserted text, and storing it back makes
        ' the next message follow this one.
        lCurPos = InsertTextInRTB(RTB, lCurPos, TextBuffer, Color.Black)
        RTB.Refresh()
        ' Lets the form repaint before the blocking DLL call, so the user sees the step text while
        ' the device is written.
        System.Windows.Forms.Application.DoEvents()

        ' Any nonzero return counts as failure.
        If (DLL.ProgramDevice(BoardID.eDescription, BoardID.eSerial, BoardID.eOthr) <> 0) Then
            TextBuffer = "Failed !!" & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, TextBuffer, Color.Red)
            Result = 7
            Exit Sub
        Else
            TextBuffer = "Done !!" & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, TextBuffer, Color.Blue)
            RTB.Refresh()

            ' The device is closed and given 1.5 seconds before it is opened again for
            ' verification.
            DLL.CloseDevice2()
            System.Threading.Thread.Sleep(1500)
        End If

        '2) Verify
        TextBuffer = "1) Verifying. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, TextBuffer, Color.Black)
        RTB.Refresh()

        ' A zero return means the device opened, and the value read from it is placed in sResult.
        If (DLL.OpenDevice_EDP2(BoardID.eDescription, BoardID.eSerial, 37, sResult) = 0) Then
            ' The read-back must match the built string exactly. For example, eSubID "12" expects
            ' "/S:12".
            If (BoardID.eOthr = sResult) Then
                TextBuffer = "Done !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, TextBuffer, Color.Blue)
            Else
                TextBuffer = "Failed !!" & vbCrLf
                lCurPos = InsertTextInRTB(RTB, lCurPos, TextBuffer, Color.Red)
                Result = 8
                DLL.CloseDevice()
                Exit Sub
            End If
        Else
            TextBuffer = "Failed !!" & vbCrLf
            lCurPos = InsertTextInRTB(RTB, lCurPos, TextBuffer, Color.Red)
            ' Here the reopen itself failed, so no read-back value was compared.
            Result = 9
            Exit Sub
        End If

        DLL.CloseDevice()
        System.Threading.Thread.Sleep(10)

    End Sub

#End Region

#Region "Buffer Bin File"
    Public Structure FlashSizeA
        Public eSelectFlashSize As String
        Public eProgSize As Integer
        Public eDataSize As Integer
    End Structure

    ''' <summary>
    ''' Each byte buffer is paired with a Long that records the last index used in it.
    ''' </summary>
    Public Structure BufferBinFile
        'Program memory buffer
        Public eSelectedFileNameProgram As String
        Public eFillNotUsedByteProgram As Integer
        Public eBufferProgram() As Byte
        Public eLastBufferProgramIndex As Long 'Records last buffer-index
        Public eUpdateFileNameProgram As Boolean
        Public eSelectProgramLock As String

        'Data memory buffer
        Public eSelectedFileNameData As String
        Public eFillNotUsedByteData As Integer
        Public eBufferData() As Byte
        Public eLastBufferDataIndex As Long 'Records last buffer-index
        Public eUpdateFileNameData As Boolean
        Public eSelectDataLock As String

        'Lock memory buffer
        Public eSelectedFileNameCustom As String
        Public eBufferCustInfo() As Byte
        Public eBufferLock() As Byte
        Public eLastBufferLockIndex As Long 'Records last buffer-index

        'Trim memory buffer
        Public eBufferTrimProgram() As Byte
        Public eLastBufferTrimProgramIndex As Long 'Records last buffer-index

        Public eBufferWholeBodyTx() As Byte
        Public eLastBufferWholeBodyTxIndex As Long
    End Structure

#End Region

#Region "Multiple verified code"
    Public Structure MVC
        Dim eCustModel As Long
        Dim eCustVersion As Long
        Dim eCheckSum() As Long
        Dim eFacTrim As Long

        Dim eModel_Txt As String
        Dim eVersion_Txt As String
        Dim eCheckSum_Txt As String
        Dim eTrim_Txt As String
        Dim eLock As Byte
    End Structure
#End Region

    Public Structure hardware_settings
        Dim item As Short
        Dim BoardName As String

        Dim Timeout As Short
        Dim Flash_Chip As Short
        Dim SrcFile As String
        Dim DesFile As String

    End Structure


    ''' <summary>
    ''' Assigning a ProjectProfile copies its nested structures field by field, but the array fields
    ''' inside them still refer to the same arrays.
    ''' </summary>
    Public Structure ProjectProfile
        Dim eSelectWhichFamily As String
        Dim eSelectWhichDevice As String
        Dim eSelectWhichPartNo2 As String
        Dim eMSG_ISPBoard As String
        Dim eSelectWhichFrequency As Single
        Dim eFlashSize As FlashSizeA
        Dim eFile As BufferBinFile
        Dim eMVC As MVC
        Dim eTrimIC As TrimICA
        Dim eVoltage As Single
        Dim ePort As Byte
    End Structure

End Module
