' Builds the short command packets for numbered ISP items and sizes the working byte buffers that
' hold program, data, command and whole-body bytes. Two builders exist. CommandCalBufferLock and
' its _w/_r wrappers write the module-level BufferLock and get their signature byte from
' SIGNATURE_ISP. CommandCalBufferB_r/_w set the shared SIGNATURE from SIGNATURE_ISP2, then call
' CommandCalBufferB_x, which fills Profile.eFile.eBufferLock. Each builder reads SIGNATURE, so the
' signature must be set before the builder runs. The write and read wrappers then set or clear bit
' 7 of byte 2. The resize and initial-buffer routines allocate arrays filled with &HFF, and some
' of them save those arrays to files in ProgramDirectoryPath.
Partial Module Public1

#Region "CONSTANT"

#End Region

#Region "Hex to Bin"
    ''' <summary>
    ''' Converts a hex string to a number by adding each digit's value times 16 raised to its
    ''' position from the right. For example, "1f" is upper-cased to "1F", giving 15*16^0 + 1*16^1 =
    ''' 31. An empty string skips the loop and returns 0.
    ''' </summary>
    Public Function Hex2Bin(ByVal TextString As String) As Long
        Dim TextString2 As String
        Dim INN As Integer
        Dim OutPut As Long
        Dim WorkString As Integer

        TextString2 = UCase(TextString)
        WorkString = Len(TextString2)
        For INN = WorkString To 1 Step -1

            ' InStr returns the 1-based position of the character in the digit string, so
            ' subtracting 1 gives the digit value: "A" is at position 11, which gives 10.
            OutPut = OutPut + (InStr(1, "0123456789ABCDEF", Mid(TextString2, INN, 1)) - 1) * 16 ^ (Len(TextString2) - INN)
        Next
        ' The Long total passes through CStr and CInt, so the result must fit in Integer.
        ' "80000000" (2147483648) throws OverflowException here.
        Hex2Bin = CInt(CStr(OutPut))
    End Function
#End Region

#Region " ====== Get_SLPK_value ====== "

    ''' <summary>
    ''' Writes the /SLPK key into k. The key is slot 3 of UI_Mode, parsed with CInt, and is read
    ''' only when slot 0 holds the SLPA or SLPV command. In any other mode, k is 0. A non-numeric
    ''' slot 3 makes CInt throw.
    ''' </summary>
    Public Sub Get_SLPK_value(ByRef k As Integer)

        Dim sSLPKtemp As String

        ' Both accepted commands take the same path. Adding another mode that carries a key means
        ' adding a branch here, otherwise that mode falls through to 0.
        If UI_Mode(0) = SLPA_cmd Then
            sSLPKtemp = UI_Mode(3)
            k = CInt(sSLPKtemp)
        ElseIf UI_Mode(0) = SLPV_cmd Then
            sSLPKtemp = UI_Mode(3)
            k = CInt(sSLPKtemp)
        Else
            k = 0
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fills Profile.eFile.eBufferLock with the packet for item, using whatever value SIGNATURE
    ''' holds on entry, so callers go through CommandCalBufferB_r or _w. The packet length is picked
    ''' first, then the buffer is refilled with &amp;HFF. Next, bytes 0-1 are set to the signature
    ''' and frequency header. Last, the item's payload bytes are written. Bytes not written stay
    ''' &amp;HFF.
    ''' </summary>
    Public Sub CommandCalBufferB_x(ByVal item As Integer, ByRef Profile As ProjectProfile)
        Dim Div8OrPNValue As Integer
        Dim dataA As UInt32
        Dim byteArrayA() As Byte
        Dim i As Long
        Dim SelectWhichFamily As String
        Dim SelectWhichDevice As String
        Dim SelectWhichPartNo2 As String
        Dim SelectWhichFrequency As Single

        SelectWhichFamily = Profile.eSelectWhichFamily
        SelectWhichDevice = Profile.eSelectWhichDevice
        SelectWhichPartNo2 = Profile.eSelectWhichPartNo2
        SelectWhichFrequency = Profile.eSelectWhichFrequency

        ' Packet length per item: 2 bytes for item 3, 12 for items 33 and 34, 8 for the SLP-list,
        ' RedX, trim and 32/35/36 items, and 4 for the rest. An item in none of these branches
        ' keeps the length left by the previous call.
        If (item = 1) Then  'Enable Flash
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 2) Then  'Enable Flash
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf item = 5 Then    'Reset Flash
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 3) Then  'Power Off
            Profile.eFile.eLastBufferLockIndex = 2
        ElseIf (item = 4) Then  'Set Control Pin State
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 6) Then  'Activate Scan Chain
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 9) Then  'Select Flash Bank (Generic)
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 10) Then 'Download Serial Number
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 11) Then 'Download Pin Type (W18x)

            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = FieldSt_DCMPfileSize) Then   'DCMP
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 14) Then 'Clear SRAM
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 21) Then  'Enable Flash
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 22) Then  'Enable Flash
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 25) Then
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 23) Then  'Power Off
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = 24) Then  'Set Control Pin State
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = EC_SLP_P4_Unknown) Then  'Activate Scan Chain
            Profile.eFile.eLastBufferLockIndex = 4
        ElseIf (item = EC_SLP_P1_Unknown) Then  'SLP Program List
            Profile.eFile.eLastBufferLockIndex = 8
        ElseIf (item = EC_SLP_P2_Unknown) Then  'SLP Verify List
            Profile.eFile.eLastBufferLockIndex = 8
        ElseIf (item = EC_SLP_P3_Unknown) Then  'SLP Verify List
            Profile.eFile.eLastBufferLockIndex = 8
        ElseIf (item = EC_RedX) Then  'SLP Verify List
            Profile.eFile.eLastBufferLockIndex = 8
        ElseIf (item = EC_Trim_Corrupt) Then  'SLP Verify List
            Profile.eFile.eLastBufferLockIndex = 8
        ElseIf (item = 32) Then
            Profile.eFile.eLastBufferLockIndex = 8
        ElseIf (item = 33) Then
            Profile.eFile.eLastBufferLockIndex = 12
        ElseIf (item = 34) Then
            Profile.eFile.eLastBufferLockIndex = 12
        ElseIf (item = 35) Then
            Profile.eFile.eLastBufferLockIndex = 8
        ElseIf (item = 36) Then
            Profile.eFile.eLastBufferLockIndex = 8

        End If

        ' Sizes the array to exactly eLastBufferLockIndex bytes, all &HFF. For example, length 8
        ' gives indices 0 to 7.
        ReDim Profile.eFile.eBufferLock(CInt(Profile.eFile.eLastBufferLockIndex - 1))
        For i = 0 To Profile.eFile.eLastBufferLockIndex - 1
            Profile.eFile.eBufferLock(CInt(i)) = &HFF
        Next

        ' Header: byte 1 receives selector 1 of extract_byte_from_integer applied to the
        ' osc_frequency value. Byte 0 receives the signature OR'd with selector 2 of the same
        ' value. The value goes through CShort, so it must lie in -32768 to 32767.
        Select Case item
            Case 1, 2, 3, 4, 5, 6, 9, 10, 11, FieldSt_DCMPfileSize, 14
                Div8OrPNValue = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)

                Profile.eFile.eBufferLock(1) = extract_byte_from_integer(CShort(Div8OrPNValue), 1)
                Profile.eFile.eBufferLock(0) = (SIGNATURE Or extract_byte_from_integer(CShort(Div8OrPNValue), 2))

            Case 21, 22, 23, 24, 25, 26
                Div8OrPNValue = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
                Profile.eFile.eBufferLock(1) = extract_byte_from_integer(CShort(Div8OrPNValue), 1)
                Profile.eFile.eBufferLock(0) = (SIGNATURE Or extract_byte_from_integer(CShort(Div8OrPNValue), 2))

            ' These cases are literal numbers, while the length chain names several items by EC_
            ' constants. Which header an EC_ item gets therefore depends on that constant's
            ' numeric value. These items carry only the bare signature in byte 0, and byte 1 stays
            ' &HFF.
            Case 27, 28, 29, 30, 31, 32, 35, 36
                Profile.eFile.eBufferLock(0) = SIGNATURE

            ' Items 33 and 34 are an 8-byte packet followed by a second 4-byte packet at bytes
            ' 8-11. That second packet repeats the same header pattern with its own signature
            ' taken from the table entry for item 1 or item 5.
            Case 33
                Profile.eFile.eBufferLock(0) = SIGNATURE
                Div8OrPNValue = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
                Profile.eFile.eBufferLock(9) = extract_byte_from_integer(CShort(Div8OrPNValue), 1)
                Profile.eFile.eBufferLock(8) = SIGNATURE_ISP2(1) Or extract_byte_from_integer(CShort(Div8OrPNValue), 2)

            Case 34
                Profile.eFile.eBufferLock(0) = SIGNATURE
                Div8OrPNValue = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
                Profile.eFile.eBufferLock(9) = extract_byte_from_integer(CShort(Div8OrPNValue), 1)
                Profile.eFile.eBufferLock(8) = SIGNATURE_ISP2(5) Or extract_byte_from_integer(CShort(Div8OrPNValue), 2)

        End Select

        ' BitConverter.GetBytes on a UInt32 gives 4 bytes, lowest first on a little-endian host.
        ' With dataA = 0, every payload copied from byteArrayA below is zero until byteArrayA is
        ' reassigned.
        dataA = 0
        byteArrayA = System.BitConverter.GetBytes(dataA)

        ' Payloads go out high byte first: byte 2 takes byteArrayA(1) and byte 3 takes
        ' byteArrayA(0).
        If (item = 1) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf (item = 2) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf item = 5 Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf (item = 3) Then
            ' Item 3's packet is only 2 bytes, so it ends after the header. Writing index 2 here
            ' would be out of range.
            Exit Sub

        ElseIf (item = 4) Then  'Set Control Pin State
            ' Only device DC6088F5 in family DC6088 sets byte 2 to 1. For every other family or
            ' device, bytes 2-3 stay &HFF.
            If SelectWhichFamily = "DC6688" Then



            ElseIf SelectWhichFamily = "DC6088" Then

                If SelectWhichDevice = "DC6088F5" Then
                    Profile.eFile.eBufferLock(2) = 1
                End If
            Else

            End If

        ElseIf (item = 6) Then  'Activate Scan Chain
            ' Byte 2 becomes 0 and byte 3 keeps its &HFF fill.
            Profile.eFile.eBufferLock(2) = &H0
        ElseIf (item = 9) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf (item = 10) Then
            ' Only the low 16 bits of the /SLPK key (Get_SLPK_value) are sent, high byte first. For
            ' example, 300 = &H012C gives byte 2 = &H01 and byte 3 = &H2C. The key must be a
            ' non-negative whole number.
            Get_SLPK_value(dataA)
            byteArrayA = System.BitConverter.GetBytes(dataA)
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf (item = 11) Then
            ' Slot 3 goes through CInt and then CUInt, so a negative or non-numeric value throws.
            ' Only its low 16 bits reach bytes 2-3.
            dataA = CUInt(CInt(UI_Mode(3)))
            byteArrayA = System.BitConverter.GetBytes(dataA)
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf (item = FieldSt_DCMPfileSize) Then
            dataA = CUInt(CInt(UI_Mode(3)))
            byteArrayA = System.BitConverter.GetBytes(dataA)
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf (item = 21) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)


        ElseIf (item = 22) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)

        ElseIf (item = 25) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)


        ElseIf (item = 23) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(1)
            Profile.eFile.eBufferLock(3) = byteArrayA(0)


        ElseIf (item = 24) Then  'Set Control Pin State

            If SelectWhichFamily = "DC6688" Then



            ElseIf SelectWhichFamily = "DC6088" Then

                If SelectWhichDevice = "DC6088F5" Then
                    Profile.eFile.eBufferLock(2) = 1
                End If
            Else

            End If

        ElseIf (item = EC_SLP_P4_Unknown) Then  'Activate Scan Chain
            Profile.eFile.eBufferLock(2) = &H0

        ElseIf (item = EC_SLP_P1_Unknown) Then  'SLP Program List
            ' SLP-style packets carry two 24-bit big-endian fields. The field at bytes 2-4 is
            ' zero, because byteArrayA still holds dataA = 0. The field at bytes 5-7 holds a
            ' per-item count.
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)


            ' Count 5 gives bytes 5-7 = &H00, &H00, &H05. The sibling items below use 3 or 1 in
            ' the same way.
            byteArrayA = System.BitConverter.GetBytes(CUInt(5))
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)

        ElseIf (item = EC_SLP_P2_Unknown) Then  'SLP Verify List
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)


            byteArrayA = System.BitConverter.GetBytes(CUInt(3))
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = EC_SLP_P3_Unknown) Then  'SLP Verify List
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)


            byteArrayA = System.BitConverter.GetBytes(CUInt(1))
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = EC_RedX) Then  'SLP Verify List
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)


            byteArrayA = System.BitConverter.GetBytes(CUInt(3))
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = EC_Trim_Corrupt) Then  'SLP Verify List
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)


            byteArrayA = System.BitConverter.GetBytes(CUInt(3))
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = 32) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)

            byteArrayA = System.BitConverter.GetBytes(CUInt(1))
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = 33) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)

            ' Bytes 10-11 are the second packet's payload, zero here. CommandCalBufferB_w later
            ' sets bit 7 of byte 10.
            Profile.eFile.eBufferLock(10) = byteArrayA(1)
            Profile.eFile.eBufferLock(11) = byteArrayA(0)


            ' The field is 4 plus 16 times eProgSize, computed as a Long so the multiply cannot
            ' overflow Integer. Only the low 24 bits are kept. For example, eProgSize = &H100
            ' gives &H1004, so bytes 5-7 = &H00, &H10, &H04.
            byteArrayA = System.BitConverter.GetBytes(4L + Profile.eFlashSize.eProgSize * &H10L)
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = 34) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)

            Profile.eFile.eBufferLock(10) = byteArrayA(1)
            Profile.eFile.eBufferLock(11) = byteArrayA(0)


            byteArrayA = System.BitConverter.GetBytes(4L + Profile.eFlashSize.eProgSize * &H10L)
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = 35) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)


            ' byteArrayA was not reassigned for this item, so bytes 5-7 also come out zero.
            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        ElseIf (item = 36) Then
            Profile.eFile.eBufferLock(2) = byteArrayA(2)
            Profile.eFile.eBufferLock(3) = byteArrayA(1)
            Profile.eFile.eBufferLock(4) = byteArrayA(0)


            Profile.eFile.eBufferLock(5) = byteArrayA(2)
            Profile.eFile.eBufferLock(6) = byteArrayA(1)
            Profile.eFile.eBufferLock(7) = byteArrayA(0)
        End If

    End Sub

    ''' <summary>
    ''' Read variant: sets SIGNATURE from the ISP2 table before building, because
    ''' CommandCalBufferB_x reads it. The DCMP item borrows table entry 10 (&amp;HA0) instead of its
    ''' own entry (&amp;HB8).
    ''' </summary>
    Public Sub CommandCalBufferB_r(ByVal item As Integer, ByRef Profile As ProjectProfile)

        If (item = FieldSt_DCMPfileSize) Then
            SIGNATURE = SIGNATURE_ISP2(10)
        Else
            SIGNATURE = SIGNATURE_ISP2(item)
        End If

        CommandCalBufferB_x(item, Profile)
    End Sub

    ''' <summary>
    ''' Write variant: takes the item's own signature, builds the packet, then sets bit 7 of byte 2.
    ''' For example, item 1's byte 2 goes from &amp;H00 to &amp;H80.
    ''' </summary>
    Public Sub CommandCalBufferB_w(ByVal item As Integer, ByRef Profile As ProjectProfile)

        SIGNATURE = SIGNATURE_ISP2(item)

        CommandCalBufferB_x(item, Profile)


        ' Item 3's packet is 2 bytes long, so it is excluded to keep index 2 in range.
        If item <> 3 Then Profile.eFile.eBufferLock(2) = Profile.eFile.eBufferLock(2) Or &H80
        ' The 12-byte items also mark the second packet at bytes 8-11 by setting bit 7 of its byte
        ' 2, which is index 10.
        If (item = 33 Or item = 34) Then
            Profile.eFile.eBufferLock(10) = Profile.eFile.eBufferLock(10) Or &H80
        End If

    End Sub

#Region " CommandCalBufferLock "

    ''' <summary>
    ''' Builds the module-level BufferLock for items 1 to 14. SIGNATURE_ISP sets SIGNATURE first,
    ''' then the length is chosen and the array is filled with &amp;HFF. Bytes 0-1 get the signature
    ''' and frequency header, and bytes 2-3 get the payload from extract_byte_from_integer: selector
    ''' 2 goes to byte 2 and selector 1 to byte 3.
    ''' </summary>
    Public Sub CommandCalBufferLock(ByVal item As Integer)

        Dim DataToDisplay As Integer
        Dim Dataxillinx As Integer
        Dim i As Long
        Dim SelectWhichFamily As String
        Dim SelectWhichDevice As String
        SelectWhichFamily = Public1.SelectWhichFamily
        SelectWhichDevice = Public1.SelectWhichDevice


        'Generate ISP command data
        SIGNATURE_ISP(item)


        ' Item 3 gets 2 bytes and each other listed item gets 4. Any other item reuses the
        ' LastBufferLockIndex left by the previous call.
        If (item = 1) Then  'Enable Flash
            LastBufferLockIndex = 4
        ElseIf (item = 2) Then  'Enable Flash
            LastBufferLockIndex = 4
        ElseIf item = 5 Then    'Reset Flash
            LastBufferLockIndex = 4
        ElseIf (item = 3) Then  'Power Off
            LastBufferLockIndex = 2
        ElseIf (item = 4) Then  'Set Control Pin State
            LastBufferLockIndex = 4
        ElseIf (item = 6) Then  'Activate Scan Chain
            LastBufferLockIndex = 4
        ElseIf (item = 9) Then  'Select Flash Bank (Generic)
            LastBufferLockIndex = 4
        ElseIf (item = 10) Then 'Download Serial Number
            LastBufferLockIndex = 4
        ElseIf (item = 11) Then 'Download Pin Type (W18x)
            LastBufferLockIndex = 4
        ElseIf (item = FieldSt_DCMPfileSize) Then   'DCMP
            LastBufferLockIndex = 4
        ElseIf (item = 14) Then 'Clear SRAM
            LastBufferLockIndex = 4

        End If

        ReDim BufferLock(LastBufferLockIndex - 1)
        For i = 0 To LastBufferLockIndex - 1
            BufferLock(i) = &HFF
        Next


        ' Family and device come from local copies of the module values, while frequency and part
        ' number are read from module-level variables directly. The header is written for every
        ' item, including item 3, before the payload branch.
        Dataxillinx = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)

        BufferLock(1) = extract_byte_from_integer(CShort(Dataxillinx), 1)
        BufferLock(0) = (SIGNATURE Or extract_byte_from_integer(CShort(Dataxillinx), 2))


        ' Items 1, 2, 5 and 9 send this zero as their payload, so bytes 2 and 3 both come from
        ' extract_byte_from_integer of 0.
        DataToDisplay = 0
        If (item = 1) Then
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf (item = 2) Then
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf item = 5 Then
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf (item = 3) Then
            ' Item 3's 2-byte buffer holds only the header, so no payload is written.
            Exit Sub

        ElseIf (item = 4) Then  'Set Control Pin State
            If SelectWhichFamily = "DC6688" Then



            ElseIf SelectWhichFamily = "DC6088" Then

                If SelectWhichDevice = "DC6088F5" Then
                    BufferLock(2) = 1
                End If
            Else

            End If

        ElseIf (item = 6) Then  'Activate Scan Chain
            BufferLock(2) = &H0
        ElseIf (item = 9) Then
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf (item = 10) Then
            ' The /SLPK key (slot 3 of /SLPA and /SLPV; 0 in other modes, where /P holds its
            ' program file there). CShort throws OverflowException when it is outside -32768 to
            ' 32767. Item 14 takes its payload from UI_Mode(3) here.
            Get_SLPK_value(DataToDisplay)
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf (item = 11) Then
            ' Unlike item 10, this reads slot 3 of UI_Mode whatever command slot 0 holds.
            DataToDisplay = CInt(UI_Mode(3))
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf (item = FieldSt_DCMPfileSize Or item = 14) Then
            DataToDisplay = CInt(UI_Mode(3))
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Write wrapper for the module-level buffer: builds the packet, then sets bit 7 of byte 2 for
    ''' every item except 3, whose buffer has no byte 2.
    ''' </summary>
    Public Sub CommandCalBufferLock_w(ByVal item As Integer)
        CommandCalBufferLock(item)
        If item <> 3 Then BufferLock(2) = BufferLock(2) Or &H80
    End Sub

#Region " CommandCalBufferLock_r "

    ''' <summary>
    ''' Read wrapper for the module-level buffer. It matches CommandCalBufferLock except that the
    ''' DCMP item takes signature entry 10 (&amp;HA0), and bit 7 of byte 2 is cleared at the end.
    ''' </summary>
    Public Sub CommandCalBufferLock_r(ByVal item As Integer)

        Dim DataToDisplay As Integer
        Dim Dataxillinx As Integer
        Dim i As Long

        Dim SelectWhichFamily As String
        Dim SelectWhichDevice As String

        SelectWhichFamily = Public1.SelectWhichFamily
        SelectWhichDevice = Public1.SelectWhichDevice

        'Generate ISP command data
        If (item = FieldSt_DCMPfileSize) Then
            ' SIGNATURE_ISP(10) sets SIGNATURE to &HA0 rather than the &HB8 assigned to the DCMP
            ' item itself.
            SIGNATURE_ISP(10)
        Else
            SIGNATURE_ISP(item)

        End If


        If (item = 1) Then  'Enable Flash
            LastBufferLockIndex = 4
        ElseIf (item = 2) Then  'Enable Flash
            LastBufferLockIndex = 4
        ElseIf item = 5 Then    'Reset Flash
            LastBufferLockIndex = 4
        ElseIf (item = 3) Then  'Power Off
            LastBufferLockIndex = 2
        ElseIf (item = 4) Then  'Set Control Pin State
            LastBufferLockIndex = 4
        ElseIf (item = 6) Then  'Activate Scan Chain
            LastBufferLockIndex = 4
        ElseIf (item = 9) Then  'Select Flash Bank (Generic)
            LastBufferLockIndex = 4
        ElseIf (item = 10) Then 'Download Serial Number
            LastBufferLockIndex = 4
        ElseIf (item = 11) Then 'Download Pin Type (W18x)
            LastBufferLockIndex = 4
        ElseIf (item = FieldSt_DCMPfileSize) Then   'DCMP
            LastBufferLockIndex = 4
        ElseIf (item = 14) Then 'Clear SRAM
            LastBufferLockIndex = 4
        End If

        ReDim BufferLock(LastBufferLockIndex - 1)
        For i = 0 To LastBufferLockIndex - 1
            BufferLock(i) = &HFF
        Next

        Dataxillinx = osc_frequency(SelectWhichFrequency, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2)
        BufferLock(1) = extract_byte_from_integer(CShort(Dataxillinx), 1)
        BufferLock(0) = (SIGNATURE Or extract_byte_from_integer(CShort(Dataxillinx), 2))

        DataToDisplay = 0
        If (item = &H1) Then  'Enable Flash
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf (item = &H2) Then  'Enable Flash
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf item = &H5 Then    'Reset Flash
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf item = 3 Then
            Exit Sub

        ElseIf (item = &H4) Then  'Set Control Pin State
            If SelectWhichFamily = "DC6688" Then

            ElseIf SelectWhichFamily = "DC6088" Then

                If SelectWhichDevice = "DC6088F5" Then
                    BufferLock(2) = 1
                End If
            Else

            End If

        ElseIf (item = 6) Then  'Activate Scan Chain
            BufferLock(2) = &H0
        ElseIf (item = 9) Then
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf (item = &HA) Then 'DownoadSN
            Get_SLPK_value(DataToDisplay)
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)

        ElseIf item = &HB Then  'DownloadPinType (W18X)
            DataToDisplay = CInt(UI_Mode(3))
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)
        ElseIf (item = FieldSt_DCMPfileSize Or item = 14) Then  'DCMP
            DataToDisplay = CInt(UI_Mode(3))
            BufferLock(2) = extract_byte_from_integer(CShort(DataToDisplay), 2)
            BufferLock(3) = extract_byte_from_integer(CShort(DataToDisplay), 1)
        Else

        End If

        ' Clearing bit 7 also affects &HFF filler. For example, item 4 on a device other than
        ' DC6088F5 leaves byte 2 as &HFF, which becomes &H7F. Item 3 never reaches this line
        ' because of its early exit.
        BufferLock(2) = BufferLock(2) And &H7F

    End Sub

#End Region

    ''' <summary>
    ''' Returns the signature byte for an item without touching SIGNATURE. The branches are tested
    ''' in order and the first match wins. An item with no branch returns 0, the default of the Byte
    ''' local.
    ''' </summary>
    Public Function SIGNATURE_ISP2(ByVal item As Integer) As Byte

        Dim SIGNATURE_ISP As Byte

        If item = 1 Then
            SIGNATURE_ISP = &HA8
        ElseIf item = 2 Then
            SIGNATURE_ISP = &HA8
        ElseIf item = 3 Then
            SIGNATURE_ISP = &H0
        ElseIf item = 4 Then
            SIGNATURE_ISP = &HB0
        ElseIf item = 5 Then
            SIGNATURE_ISP = &HA8
        ElseIf item = 6 Then
            SIGNATURE_ISP = &HD0
        ElseIf item = 9 Then
            SIGNATURE_ISP = &H8
        ElseIf item = 10 Then
            SIGNATURE_ISP = &HA0
        ElseIf item = 11 Then
            SIGNATURE_ISP = &H98
        ElseIf item = FieldSt_DCMPfileSize Then
            SIGNATURE_ISP = &HB8
        ElseIf item = 14 Then
            SIGNATURE_ISP = &HB8

        ElseIf item = 21 Then
            SIGNATURE_ISP = &HA8
        ElseIf item = 22 Then
            SIGNATURE_ISP = &HA8
        ElseIf item = 23 Then
            SIGNATURE_ISP = &H0
        ElseIf item = 24 Then
            SIGNATURE_ISP = &HB0
        ElseIf item = 25 Then
            SIGNATURE_ISP = &HA8
        ElseIf item = EC_SLP_P4_Unknown Then
            SIGNATURE_ISP = &HD0

        ElseIf item = EC_SLP_P1_Unknown Then
            SIGNATURE_ISP = &H9
        ElseIf item = EC_SLP_P2_Unknown Then
            SIGNATURE_ISP = &HA
        ElseIf item = EC_SLP_P3_Unknown Then
            SIGNATURE_ISP = &HB
        ElseIf item = EC_RedX Then
            SIGNATURE_ISP = &HC
        ElseIf item = EC_Trim_Corrupt Then
            SIGNATURE_ISP = &HD
        ElseIf item = 32 Then
            SIGNATURE_ISP = &HE
        ElseIf item = 33 Then
            SIGNATURE_ISP = &HF
        ElseIf item = 34 Then
            SIGNATURE_ISP = &HF
        ElseIf item = 35 Then
            SIGNATURE_ISP = &H8
        ElseIf item = 36 Then
            SIGNATURE_ISP = &H8

        End If
        ' Items 33 and 34 share &HF, and items 35 and 36 share &H8.
        Return (SIGNATURE_ISP)
    End Function

#Region " SIGNATURE_ISP "
    ''' <summary>
    ''' Sets the module-level SIGNATURE for an item. An item with no branch, such as 35 or 36,
    ''' leaves SIGNATURE at whatever the previous call set.
    ''' </summary>
    Public Sub SIGNATURE_ISP(ByVal item As Integer)

        If item = &H1 Then  'Enable Flash
            SIGNATURE = &HA8
        ElseIf item = &H2 Then  'Enable Flash
            SIGNATURE = &HA8
        ElseIf item = &H3 Then
            SIGNATURE = &H0
        ElseIf item = &H4 Then  'Set Control Pin State
            SIGNATURE = &HB0
        ElseIf item = &H5 Then    'Reset Flash
            SIGNATURE = &HA8
        ElseIf item = &H6 Then  'Activate Scan Chain
            SIGNATURE = &HD0
        ElseIf item = &H9 Then  'Select Flash Bank (Generic)
            SIGNATURE = &H8
        ElseIf item = &HA Then 'Download Serial Number
            SIGNATURE = &HA0
        ElseIf item = &HB Then  'Download Pin Type (W18x)
            SIGNATURE = &H98
        ElseIf item = FieldSt_DCMPfileSize Then 'DCMP (.dat filename length)
            SIGNATURE = &HB8
        ElseIf item = &HE Then 'Clear SRAM
            SIGNATURE = &HB8

        ElseIf item = 21 Then  'Enable Flash
            SIGNATURE = &HA8
        ElseIf item = 22 Then  'Enable Flash
            SIGNATURE = &HA8
        ElseIf item = 23 Then
            SIGNATURE = &H0
        ElseIf item = 24 Then  'Set Control Pin State
            SIGNATURE = &HB0
        ElseIf item = 25 Then    'Reset Flash
            SIGNATURE = &HA8
        ElseIf item = EC_SLP_P4_Unknown Then  'Activate Scan Chain
            SIGNATURE = &HD0

        ElseIf item = EC_SLP_P1_Unknown Then  'SLP Program List
            SIGNATURE = &H9
        ElseIf item = EC_SLP_P2_Unknown Then  'SLP Verify List
            SIGNATURE = &HA

        ElseIf item = EC_SLP_P3_Unknown Then  'SLP Verify List
            SIGNATURE = &HB
        ElseIf item = EC_RedX Then 'RedX
            SIGNATURE = &HC
        ElseIf item = EC_Trim_Corrupt Then   'Trim_Corrupt
            SIGNATURE = &HD
        ElseIf item = &H20 Then
            SIGNATURE = &HE
        ElseIf item = &H21 Then
            SIGNATURE = &HF
        ElseIf item = &H22 Then
            SIGNATURE = &HF

        End If
    End Sub
#End Region


#Region " ResizeBufferWholeBodyTx "

    ''' <summary>
    ''' Sets the whole-body transmit buffer to the byte count from CalBufferSize(SIZE, 2), filled
    ''' with &amp;HFF. LastBufferWholeBodyTxIndex holds that count, not the last index.
    ''' </summary>
    Public Sub ResizeBufferWholeBodyTx(ByRef SIZE As Integer)
        Dim index As Long
        LastBufferWholeBodyTxIndex = CalBufferSize(SIZE, 2)
        ReDim BufferWholeBodyTx(LastBufferWholeBodyTxIndex - 1)
        For index = 0 To LastBufferWholeBodyTxIndex - 1
            BufferWholeBodyTx(index) = &HFF
        Next
    End Sub

#End Region

#Region " ResizeBufferK "

    ''' <summary>
    ''' Generic resize: stores CalBufferSize(SIZE, 2) in iLast and replaces the caller's array
    ''' through ByRef with iLast bytes of &amp;HFF.
    ''' </summary>
    Public Sub ResizeBufferK(ByRef SIZE As Integer, ByRef BufA() As Byte, ByRef iLast As Long)
        Dim index As Long
        iLast = CalBufferSize(SIZE, 2)
        ' A zero SIZE skips the count-based allocation.
        If SIZE <> 0 Then
            ReDim BufA(iLast - 1)
            For index = 0 To iLast - 1
                BufA(index) = &HFF
            Next
        Else
            ' With SIZE 0 the array becomes one byte of value 0, while iLast still holds
            ' CalBufferSize(0, 2).
            ReDim BufA(0)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ResizeBufferK, bound to the module-level program buffer and its count.
    ''' ResizeBufferData below does the same for the data buffer.
    ''' </summary>
    Public Sub ResizeBufferProgram(ByRef SIZE As Integer)
        Dim index As Long
        LastBufferProgramIndex = CalBufferSize(SIZE, 2)
        If SIZE <> 0 Then
            ReDim BufferProgram(LastBufferProgramIndex - 1)
            For index = 0 To LastBufferProgramIndex - 1
                BufferProgram(index) = &HFF
            Next
        Else
            ReDim BufferProgram(0)
        End If
    End Sub

    Public Sub ResizeBufferData(ByRef SIZE As Integer)
        Dim index As Long
        LastBufferDataIndex = CalBufferSize(SIZE, 2)
        If SIZE <> 0 Then
            ReDim BufferData(LastBufferDataIndex - 1)
            For index = 0 To LastBufferDataIndex - 1
                BufferData(index) = &HFF
            Next
        Else
            ReDim BufferData(0)
        End If
    End Sub

    ''' <summary>
    ''' Same as ResizeBufferWholeBodyTx but for BufferLock. This routine has no zero-size branch.
    ''' </summary>
    Public Sub ResizeBufferCommand(ByRef SIZE As Integer)
        Dim index As Long
        LastBufferLockIndex = CalBufferSize(SIZE, 2)
        ReDim BufferLock(LastBufferLockIndex - 1)
        For index = 0 To LastBufferLockIndex - 1
            BufferLock(index) = &HFF
        Next
    End Sub

#End Region

#Region " Initial Buffer And File"
    ''' <summary>
    ''' Allocates the four module-level buffers from their sizes, then saves each one in
    ''' ProgramDirectoryPath. The program and data buffers go to fixed .tmp names, and the command
    ''' and whole-body buffers go to File_N and File_E.
    ''' </summary>
    Public Sub InitialBufferAndFile(ByRef ProgSize As Integer, ByRef DataSize As Integer, ByRef WholeSize As Integer, ByRef ComSize As Integer)
        ResizeBufferK(ProgSize, BufferProgram, LastBufferProgramIndex)
        ResizeBufferK(DataSize, BufferData, LastBufferDataIndex)
        ResizeBufferK(ComSize, BufferLock, LastBufferLockIndex)
        ResizeBufferK(WholeSize, BufferWholeBodyTx, LastBufferWholeBodyTxIndex)

        ' The saves run after every resize, so each file receives the freshly filled &HFF
        ' contents.
        SaveFile("program.tmp", ProgramDirectoryPath, BufferProgram)
        SaveFile("data.tmp", ProgramDirectoryPath, BufferData)
        SaveFile(File_N, ProgramDirectoryPath, BufferLock)
        SaveFile(File_E, ProgramDirectoryPath, BufferWholeBodyTx)
    End Sub

    ''' <summary>
    ''' Profile overload: sizes the profile's four buffers in the same way but saves no files.
    ''' </summary>
    Public Sub InitialBufferAndFile(ByRef ProgSize As Integer, ByRef DataSize As Integer, ByRef WholeSize As Integer, ByRef ComSize As Integer, ByRef Profile As ProjectProfile)
        ResizeBufferK(ProgSize, Profile.eFile.eBufferProgram, Profile.eFile.eLastBufferProgramIndex)
        ResizeBufferK(DataSize, Profile.eFile.eBufferData, Profile.eFile.eLastBufferDataIndex)
        ResizeBufferK(ComSize, Profile.eFile.eBufferLock, Profile.eFile.eLastBufferLockIndex)
        ResizeBufferK(WholeSize, Profile.eFile.eBufferWholeBodyTx, Profile.eFile.eLastBufferWholeBodyTxIndex)
    End Sub

    ''' <summary>
    ''' Sizes the controller profile's buffers and saves them to File_U, File_1E, File_1B and
    ''' File_1A in ProgramDirectoryPath.
    ''' </summary>
    Public Sub InitialControllerBufferAndFile(ByRef ProgSize As Integer, ByRef DataSize As Integer, ByRef WholeSize As Integer, ByRef ComSize As Integer)
        ' The program byte count is stored in eLastBufferTrimProgramIndex, so
        ' eLastBufferProgramIndex is not updated here.
        ResizeBufferK(ProgSize, ProjectProfileController.eFile.eBufferProgram, ProjectProfileController.eFile.eLastBufferTrimProgramIndex)
        ResizeBufferK(DataSize, ProjectProfileController.eFile.eBufferData, ProjectProfileController.eFile.eLastBufferDataIndex)
        ResizeBufferK(ComSize, ProjectProfileController.eFile.eBufferLock, ProjectProfileController.eFile.eLastBufferLockIndex)
        ResizeBufferK(WholeSize, ProjectProfileController.eFile.eBufferWholeBodyTx, ProjectProfileController.eFile.eLastBufferWholeBodyTxIndex)
        SaveFile(File_U, ProgramDirectoryPath, ProjectProfileController.eFile.eBufferProgram)
        SaveFile(File_1E, ProgramDirectoryPath, ProjectProfileController.eFile.eBufferData)
        SaveFile(File_1B, ProgramDirectoryPath, ProjectProfileController.eFile.eBufferLock)
        SaveFile(File_1A, ProgramDirectoryPath, ProjectProfileController.eFile.eBufferWholeBodyTx)
    End Sub
#End Region

#Region " ClrSLInfoB "

    ''' <summary>
    ''' Fills bufferA from index StrAddr through iSize - 1 with iValue, which defaults to &amp;HFF.
    ''' iSize is an end bound, not a length: StrAddr 4 and iSize 8 fill indices 4 to 7.
    ''' </summary>
    Public Sub ClrSLInfoB(ByRef bufferA() As Byte, ByVal StrAddr As Integer, ByVal iSize As Integer, Optional ByVal iValue As Byte = &HFF)
        Dim loop1 As Long
        ' When iSize is at most StrAddr the loop does not run. An index past the array's end
        ' throws IndexOutOfRangeException.
        For loop1 = StrAddr To iSize - 1
            bufferA(loop1) = iValue
        Next loop1
    End Sub

#End Region

End Module
