' Works out two layout sizes for a chosen chip model and computes byte-sum checksums over regions
' of a flash image buffer. SelectSize matches a chip type, family and model string, plus a package
' size given as text, and returns an Integer array whose elements 1 and 2 carry the results.
' CalculateCheckSum adds up bytes over a half-open index range into a Long. The two
' CalculateCheckSum6 overloads choose region bounds by board name through CalBufferSize and store
' a program sum in slot 2 and a data sum in slot 4. One overload reads a ProjectProfile; the other
' reads shared names such as MSG_ISPBoard, ProgSize, DataSize and CheckSum.
Imports System.IO.Ports
Partial Module Public1


    ''' <summary>
    ''' Matching is exact and case-sensitive at all three levels, and a combination with no match
    ''' returns the array still all zero. Elements 0 and 3 are never assigned. Most branches set
    ''' Size(1) to the package size times 64 (1024/16) and Size(2) to a fixed total minus that, so
    ''' the two add up to the total. Other branches use a size taken from the model string, or fixed
    ''' constants.
    ''' </summary>
    Function SelectSize(ByVal ChipType As String, ByVal ChipString As String, ByVal ChipNumber As String, ByVal PackageSize As String) As Integer()
        ' tempSize starts at 0, so a model string missing from an inner Select that uses it leaves
        ' Size(1) = 0.
        Dim tempSize As Single
        ' Size(3) declares four elements, indexes 0 to 3.
        Dim Size(3) As Integer
        If ChipType = "DC6288" Then
            If ChipString = "DC6288FT" Then
                Select Case ChipNumber
                    Case "DC6288FT32"
                        ' Single.Parse follows the current culture and throws on an empty or
                        ' non-numeric PackageSize. CInt rounds to nearest with ties to even, so
                        ' "0.5" gives 32 and "0.01" gives CInt(0.64) = 1.
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        ' At 31 or above, Size(2) is forced to 0; below that it is the remainder
                        ' of 1984 (31*64). For example, "16" gives Size(1) = 1024 and Size(2) =
                        ' 960, while "31" gives 1984 and 0.
                        If (Single.Parse(PackageSize)) < 31 Then
                            Size(2) = 1984 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6288FT16"
                        Size(1) = CInt(1024 * (Single.Parse(PackageSize)) / 16)
                        ' There is no threshold in this case: Size(2) is 1024 minus Size(1) for
                        ' any package size, so "8" gives 512 and 512.
                        Size(2) = 1024 - Size(1)
                    Case "DC6288FT8"
                        Size(1) = CInt(1024 * (Single.Parse(PackageSize)) / 16)
                        Size(2) = 512 - Size(1)
                End Select
            ElseIf ChipString = "DC6288FO" Then
                Select Case ChipNumber
                    Case "DC6288FO32(TC_12)"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 31 Then
                            Size(2) = 1984 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                End Select
            End If
        ElseIf ChipType = "DC6388" Then
            If ChipString = "DC6388F30" Then
                Select Case ChipNumber
                    Case "DC6388F30A"
                        tempSize = 29.5
                End Select
                ' This runs after the Select whether or not a model matched, and PackageSize is
                ' not read: 29.5 gives CInt(1888.0) = 1888, and an unmatched model gives 0.
                ' Size(2) is the fixed value 4.
                Size(1) = (CInt(tempSize * 1024 / 16))
                Size(2) = &H4

            ElseIf ChipString = "DC6388FL32" Then
                Select Case ChipNumber
                    Case "DC6388FL32A"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        ' The threshold 31.5 pairs with the total 2016 = 31.5*64, so "31.5" gives
                        ' Size(1) = 2016 and Size(2) = 0, and "16" gives 1024 and 992.
                        If (Single.Parse(PackageSize)) < 31.5 Then
                            Size(2) = 2016 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                End Select
            ElseIf ChipString = "DC6388FD" Then
                Select Case ChipNumber
                    Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        ' The same pattern applies with total 6080 = 95*64: "32" gives 2048 and
                        ' 4032, and "95" gives 6080 and 0.
                        If (Single.Parse(PackageSize)) < 95 Then
                            Size(2) = 6080 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6388FD32A4", "DC6388FD32D4"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 31 Then
                            Size(2) = 1984 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6388FD16T4/A4", "DC6388FD16D4"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        Size(2) = 1024 - Size(1)
                    Case "DC6388FD8T4/A4"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        Size(2) = 512 - Size(1)
                End Select

            End If
        ElseIf ChipType = "DC6688" Then
            If ChipString = "DC6688BT" Then
                Select Case ChipNumber
                    Case "DC6688BT96UZ"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 95 Then
                            Size(2) = 6080 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688BT32UL"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 31 Then
                            Size(2) = 1984 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                End Select
            ElseIf ChipString = "DC6688F2SPN" Then
                ' These are fixed values; neither ChipNumber nor PackageSize is read in this
                ' branch.
                Size(1) = 125
                Size(2) = 1
            ElseIf ChipString = "DC6688F2STR" Then
                Size(1) = 125
                Size(2) = 1
            ElseIf ChipString = "DC6688FST" Then
                Select Case ChipNumber
                    Case "DC6688F30ST/STT/STE"
                        tempSize = 29.5
                    Case "DC6688F16ST/STT", "DC6688F16ETK/TV"
                        tempSize = 16
                    Case "DC6688F4STY"
                        tempSize = 4

                End Select
                Size(1) = (CInt(tempSize * 1024 / 16))
                ' A second Select chooses Size(2) by model: 4 for three models and 1 for one. A
                ' model found in neither Select gets Size(1) = 0 and Size(2) = 0.
                Select Case ChipNumber
                    Case "DC6688F30ST/STT/STE", "DC6688F16ST/STT", "DC6688F4STY"
                        Size(2) = &H4
                    Case "DC6688F16ETK/TV"
                        Size(2) = &H1
                End Select
            ElseIf ChipString = "DC6688FLP" Then

                Select Case ChipNumber
                    Case "DC6688FL96P(TC_A4)"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 95 Then
                            Size(2) = 6080 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL64P"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        ' The total 4064 is 63.5*64, so "63.5" gives 4064 and 0, and "48" gives
                        ' 3072 and 992.
                        If (Single.Parse(PackageSize)) < 63.5 Then
                            Size(2) = 4064 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL48P"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        Size(2) = 3072 - Size(1)
                End Select

            ElseIf ChipString = "DC6688F2SER" Then
                Size(1) = 125
                Size(2) = 1
            ElseIf ChipString = "DC6688F2T" Then
                Size(1) = 125
                Size(2) = 0
            ElseIf ChipString = "DC6688FSE" Then
                Select Case ChipNumber
                    Case "DC6688F62SE/SER/SEE"
                        tempSize = 62
                    Case "DC6688F30SE/SET/SEE"
                        tempSize = 30
                    Case "DC6688F24SE/SET"
                        tempSize = 24
                    Case "DC6688F16SEEE"
                        tempSize = 16
                    Case "DC6688F16SE/SET"
                        tempSize = 16
                    Case "DC6688F8SE/SET"
                        tempSize = 8
                    Case "DC6688F4SE/SET"
                        tempSize = 4
                    Case "DC6688F2SE/SET"
                        tempSize = 2
                End Select
                Size(1) = (CInt(tempSize * 1024 / 16))
                Size(2) = 4

            ElseIf ChipString = "DC6688FLT" Then
                Select Case ChipNumber
                    Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL96TE/TET"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 95 Then
                            Size(2) = 6080 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL64TT/TH", "DC6688FL64TE/TET"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 63.5 Then
                            Size(2) = 4064 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL48T/TT"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        Size(2) = 3072 - Size(1)
                    Case "DC6688FL32TH6(ES_B6)", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 31 Then
                            Size(2) = 1984 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL16TT", "DC6688FL16TK/TV"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        Size(2) = 1024 - Size(1)
                End Select

            ElseIf ChipString = "DC6688FLE" Then
                Select Case ChipNumber
                    Case "DC6688FL96E/ET"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 95 Then
                            Size(2) = 6080 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL64E/ET/EE/EET"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 63.5 Then
                            Size(2) = 4064 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL48E/ET"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        Size(2) = 3072 - Size(1)
                    Case "DC6688FL32E/ET"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 31.5 Then
                            Size(2) = 2016 - Size(1)
                        Else
                            Size(2) = 0
                        End If

                    Case "DC6688FL16E/ET"
                        ' Size(2) comes from Setting_BLK, so the result depends on that value at
                        ' the time of the call rather than only on the arguments.
                        Size(1) = 768
                        Size(2) = Setting_BLK
                End Select

            ElseIf ChipString = "DC6688F4SE" Then
                tempSize = 4
                Size(1) = (CInt(tempSize * 1024 / 16))
                Size(2) = 0

            ElseIf ChipString = "DC6688F2SEN" Or ChipString = "DC6688F2SCN" Then
                tempSize = 2
                Size(1) = (CInt(tempSize * 1024 / 16))
                Size(2) = 0

            ElseIf ChipString = "DC6688FLX" Then

                Select Case ChipNumber
                    Case "DC6688FL64X/XE"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        If (Single.Parse(PackageSize)) < 63.5 Then
                            Size(2) = 4064 - Size(1)
                        Else
                            Size(2) = 0
                        End If
                    Case "DC6688FL48X"
                        Size(1) = (CInt(1024 * (Single.Parse(PackageSize)) / 16))
                        Size(2) = 3072 - Size(1)

                End Select

            ElseIf ChipString = "DC6688FSX" Then

                Select Case ChipNumber
                    Case "DC6688F62SX/SXR/SXE"
                        tempSize = 62
                End Select

                Size(1) = (CInt(tempSize * 1024 / 16))
                Size(2) = &H4
            ElseIf ChipString = "DC6688FLB" Then

                Select Case ChipNumber
                    Case "DC6688FL32B"
                        ' Both values are fixed, and the package size is ignored for this model.
                        Size(1) = 1536
                        Size(2) = 512
                    Case "DC6688FL16B/FL16BT"
                        Size(1) = 768
                        Size(2) = Setting_BLK
                End Select
            ElseIf ChipString = "DC6688FSB" Then

                Select Case ChipNumber
                    Case "DC6688F30SB/SBT/SBE"
                        tempSize = 30
                    Case "DC6688F24SB/SBT"
                        tempSize = 24
                    Case "DC6688F16SB/SBT"
                        tempSize = 16
                    Case "DC6688F8SB/SBT"
                        tempSize = 8
                    Case "DC6688F4SB/SBT"
                        tempSize = 4
                    Case "DC6688F2SB/SBT"
                        tempSize = 2
                End Select

                Size(1) = (CInt(tempSize * 1024 / 16))
                Size(2) = &H4
            ElseIf ChipString = "DC6688F05S" Then

                tempSize = 0.5
                ' 0.5 + 1.5 = 2, so Size(1) = CInt(2 * 64) = 128.
                Size(1) = (CInt((tempSize + 1.5) * 1024 / 16))
                Size(2) = 0

            End If
        ElseIf ChipType = "DC6088" Then
            If ChipString = "DC6088F5" Then

                Select Case ChipNumber
                    Case "DC6088F5 (32KB)"
                        tempSize = 32
                    Case "DC6088F5 (16KB)"
                        tempSize = 16
                End Select
                ' "32" gives 2048 and "16" gives 1024; an unmatched model gives 0.
                Size(1) = (CInt((tempSize) * 1024 / 16))

                Size(2) = 0
            End If
        End If

        ' Callers read only elements 1 and 2; 0 and 3 are always zero.
        Return Size

    End Function
    ''' <summary>
    ''' Sums bytes from StartBufferAIndex up to but not including BufferASize, so BufferASize is an
    ''' end index, not a length. The result goes out through ByRef k, so passing an array element
    ''' such as CheckSum(2) writes the sum straight into that element.
    ''' </summary>
    Sub CalculateCheckSum(ByRef k As Long, ByRef BufferA() As Byte, ByVal StartBufferAIndex As Long, ByVal BufferASize As Long)
        ' The reset makes an empty range (start >= end) yield 0 instead of adding onto whatever k
        ' held before.
        k = 0

        ' An index beyond the array raises IndexOutOfRangeException. Each byte adds at most 255,
        ' so the Long cannot overflow within any array size .NET allows.
        For i As Long = StartBufferAIndex To BufferASize - 1
            k = k + BufferA(i)
        Next
    End Sub
    ''' <summary>
    ''' Slot 2 of Profile.eMVC.eCheckSum receives the program-region sum and slot 4 the data-region
    ''' sum. A board name outside both Case lists leaves both slots holding their earlier values.
    ''' </summary>
    Sub CalculateCheckSum6(ByRef BufferA() As Byte, ByRef Profile As ProjectProfile)

        Select Case Profile.eMSG_ISPBoard
            Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1", "DC6688SLP-USB Rev3.0", "DC6688SLP-USB Rev2.0"

                ' With no program file chosen, slot 2 is set to 0 and the program region is not
                ' summed.
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    ' In this layout the program bytes follow the info and data areas. The range
                    ' runs from CalBufferSize(data + info) to CalBufferSize(program + data +
                    ' info), each size converted as one total.
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = 0
                End If
                ' The data region starts after the info area. Its end is the sum of the two sizes
                ' converted separately, unlike the single converted total used for the program
                ' start.
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize, 2) + CalBufferSize(Profile.eFlashSize.eDataSize, 2))
                '最重要的是BufferA 需要一個局部baseIndex 把Mvc.Checksum(2)的偏移(CalBufferSize(SLBoardInfoSize, 2))，BufferA起始端給加進來即可運算，而非BufferA起始端一定=0
                '如此Checksum(2)及(4)才能返回Caller正確的結果


            Case "DC6688EDP-USB Rev2.0"
                ' For this board the data area comes first in the buffer and the program follows
                ' it.
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    ' The program range starts where the converted data size ends and stops at the
                    ' converted data-plus-program total.
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(Profile.eFlashSize.eDataSize, 2), CalBufferSize(Profile.eFlashSize.eDataSize + Profile.eFlashSize.eProgSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = 0
                End If
                ' The data sum is always taken from index 0, whether or not a program file is
                ' selected.
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, 0, CalBufferSize(Profile.eFlashSize.eDataSize, 2))


        End Select

    End Sub
    ''' <summary>
    ''' The logic matches the profile overload, but it reads MSG_ISPBoard, SelectedFileNameProgram,
    ''' ProgSize and DataSize and writes into CheckSum. Region bounds have to be changed in both
    ''' overloads to keep their results in agreement.
    ''' </summary>
    Sub CalculateCheckSum6(ByRef BufferA() As Byte)

        Select Case MSG_ISPBoard
            Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1", "DC6688SLP-USB Rev3.0", "DC6688SLP-USB Rev2.0"

                ' An empty program file name sets CheckSum(2) to 0 instead of summing the program
                ' region.
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    CheckSum(2) = 0
                End If
                ' The data region begins after the info area, with the end built as in the profile
                ' overload.
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize, 2) + CalBufferSize(DataSize, 2))


            Case "DC6688EDP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(DataSize, 2), CalBufferSize(DataSize + ProgSize, 2))
                Else
                    CheckSum(2) = 0
                End If
                ' The data sum starts at index 0 because this board places the data area first.
                CalculateCheckSum(CheckSum(4), BufferA, 0, CalBufferSize(DataSize, 2))

        End Select

    End Sub


End Module
