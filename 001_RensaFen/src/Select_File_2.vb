' Loads a data file into a staging buffer, copies it into the project's data buffer, then places
' it at an offset inside the whole-body transmit buffer and saves each stage to a temp file. The
' offset depends on the family, device, part number and ISP board. The expected order is
' LoadFile2NowBufferData, which calls LoadFileDataSubProcedure2 to fill NowBufferData, then
' StartLoadFile_2 or LoadFileDataSubProcedure3, which copy NowBufferData into the data buffer and
' finish by calling LoadDataToWholeBodyTx. Most procedures come in two overloads: one works on a
' ProjectProfile passed by reference, the other on module-level globals such as BufferData and
' BufferWholeBodyTx. Radio-button state captured by CfgPage_Store_DataFillByte picks the fill
' value for hex files, and SelectFile2_NextStep sets the next wizard page from the selected family
' and device.
Imports System.IO

Module Select_File_2
    ''' <summary>
    ''' Staging copy of the loaded data, sized by LoadFileDataSubProcedure2 and read by both
    ''' LoadFileDataSubProcedure3 overloads. It stays Nothing until a load succeeds, and those
    ''' overloads read its Length, so a successful load has to come first.
    ''' </summary>
    Public NowBufferData() As Byte
    Dim SelectFileCombo1_ListIndex_2 As Integer
    Dim SelectFileCombo1_List_2 As String

    Dim Label1_Visible_2 As Boolean
    Public Label1_Enabled_2 As Boolean

    Dim Option1_Visible_2 As Boolean
    Public Option1_Enabled_2 As Boolean
    ''' <summary>
    ''' The three Option*_value_2 flags choose the fill value for hex files in
    ''' LoadFile2NowBufferData: 0, 1 or 3, tested in that order so the first True wins. Only the
    ''' first two are set by CfgPage_Store_DataFillByte.
    ''' </summary>
    Public Option1_value_2 As Boolean

    Dim Option2_Visible_2 As Boolean
    Public Option2_Enabled_2 As Boolean
    Public Option2_value_2 As Boolean

    Dim Option3_Visible_2 As Boolean
    Public Option3_Enabled_2 As Boolean
    Public Option3_value_2 As Boolean

    Dim Command2_Enable_2 As Boolean

    ''' <summary>
    ''' Builds the profile's whole-body transmit buffer by copying its data buffer to an offset p,
    ''' then writes the whole buffer to write.tmp. p depends on family, device, part number and ISP
    ''' board. The data lands after the program area on EDP-style boards, or after the info, data
    ''' and program areas on SLP boards. For DC6088 or an unmatched family nothing is copied, but
    ''' the file is still written.
    ''' </summary>
    Public Sub LoadDataToWholeBodyTx(ByRef Profile As ProjectProfile)
        ' p is declared per call and starts at 0. A board string that matches no branch therefore
        ' leaves p at 0, and the shifted copy below places the data at the very start of the
        ' transmit buffer.
        Dim i As Long, k As Long, SelectWhichFamily2 As String, SelectWhichDevice2 As String, MSG_ISPBoard2 As String, SelectWhichPartNo2 As String, p As Long

        SelectWhichFamily2 = Profile.eSelectWhichFamily
        SelectWhichDevice2 = Profile.eSelectWhichDevice
        MSG_ISPBoard2 = Profile.eMSG_ISPBoard
        SelectWhichPartNo2 = Profile.eSelectWhichPartNo2

        If SelectWhichFamily2 = "DC6288" Then '六代
            '------------------------六代-----------------------
            If SelectWhichDevice2 = "DC6288FT" Or SelectWhichDevice2 = "DC6288FO" Then '六代
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    ' On SLP boards the info, data and program sizes are summed before being
                    ' passed to CalBufferSize, so the data sits after all three areas.
                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                ' k is the last target index: the data size from CalBufferSize, plus the offset,
                ' minus one. Example: with a data size of 4 and p of 10, k is 13, and the loop
                ' copies eBufferData(3) down to (0) into eBufferWholeBodyTx(13) down to (10).
                ' eBufferWholeBodyTx must hold at least k+1 bytes.
                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                Next i

            End If
        ElseIf SelectWhichFamily2 = "DC6388" Then '六代
            '------------------------六代------------------------
            If SelectWhichDevice2 = "DC6388F30" Then '六代
                '------------------------六代------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    ' For DC6388F30 on the EDP board the data goes to offset 0, so the copy runs
                    ' forward with no shift. The FT2232D and DCT-EDP boards have no branch for
                    ' this device, so nothing is copied for them.
                    p = CalBufferSize(SPIBoardDataSize, 2)

                    For i = 0 To p - 1
                        Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i)
                    Next i

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    ' For this device, only the info area precedes the data on SLP boards, unlike
                    ' the devices that also skip the data and program areas.
                    p = CalBufferSize(SLBoardInfoSize, 2)

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                    Next i

                End If

            ElseIf SelectWhichDevice2 = "DC6388FD" Or SelectWhichDevice2 = "DC6388FL32" Then '六代
                '------------------------六代------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                Next i

            End If
        ElseIf SelectWhichFamily2 = "DC6688" Then '六代
            '-------------------------六代------------------------
            If SelectWhichDevice2 = "DC6688BT" Then '六代
                '-----------------------六代-------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                Next i

            ElseIf SelectWhichDevice2 = "DC6688FLT" Then '六代
                '------------------------六代-------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                Next i

            ElseIf SelectWhichDevice2 = "DC6688FLP" Or SelectWhichDevice2 = "DC6688FLX" Then '六代
                '------------------------六代-------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                Next i

            ElseIf SelectWhichDevice2 = "DC6688FLE" Then '六代
                '-------------------------六代------------------------
                If SelectWhichPartNo2 = "DC6688FL16E/ET" Then '六代

                    ' Both part-number branches of DC6688FLE compute p and copy in the same way.
                    ' Each handles only the EDP and SLP boards, so any other board leaves p at 0.
                    If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SPIBoardProgramSize, 2)


                    ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                    End If

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                    Next i


                Else

                    If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SPIBoardProgramSize, 2)


                    ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                    End If

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                    Next i

                End If

            ElseIf SelectWhichDevice2 = "DC6688F2SPN" Or SelectWhichDevice2 = "DC6688F2STR" Or SelectWhichDevice2 = "DC6688F2SER" Or SelectWhichDevice2 = "DC6688FST" Or SelectWhichDevice2 = "DC6688FSE" Or SelectWhichDevice2 = "DC6688FSB" Or SelectWhichDevice2 = "DC6688FSX" Or SelectWhichDevice2 = "DC6688FLB" Then '六代

                '-------------------------六代------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    ' For the F2S, FS and FLB devices, the EDP, FT2232D and DCT-EDP boards take
                    ' the data at offset 0. SLP boards shift it past the info area only, as for
                    ' DC6388F30.
                    p = CalBufferSize(SPIBoardDataSize, 2)

                    For i = 0 To p - 1
                        Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i)
                    Next i

                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then 'FT2232D TEST Rev1.0由Data組合WholeBodyTx

                    p = CalBufferSize(SPIBoardDataSize, 2)

                    For i = 0 To p - 1
                        Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i)
                    Next i

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize, 2)

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Profile.eFile.eBufferWholeBodyTx(i) = Profile.eFile.eBufferData(i - p)
                    Next i

                End If

            End If
        ElseIf SelectWhichFamily2 = "DC6088" Then '六代

        End If

        ' Runs whatever branch was taken, so write.tmp holds the current transmit buffer,
        ' including any bytes this call did not overwrite.
        SaveFile("write.tmp", ProgramDirectoryPath, Profile.eFile.eBufferWholeBodyTx)

    End Sub


    ''' <summary>
    ''' Global-state twin of the profile overload. It reads the selection from SelectWhichFamily,
    ''' SelectWhichDevice, MSG_ISPBoard and Public1.SelectWhichPartNo2, fills
    ''' Public1.BufferWholeBodyTx from Public1.BufferData with the same offsets, then saves
    ''' BufferWholeBodyTx to write.tmp. Any change to the offset rules has to be made in both
    ''' overloads to keep them in step.
    ''' </summary>
    Public Sub LoadDataToWholeBodyTx()
        Dim i As Long, k As Long, SelectWhichFamily2 As String, SelectWhichDevice2 As String, MSG_ISPBoard2 As String, SelectWhichPartNo2 As String, p As Long

        SelectWhichFamily2 = SelectWhichFamily
        SelectWhichDevice2 = SelectWhichDevice
        MSG_ISPBoard2 = MSG_ISPBoard
        SelectWhichPartNo2 = Public1.SelectWhichPartNo2

        If SelectWhichFamily2 = "DC6288" Then '六代
            '------------------------六代-----------------------
            If SelectWhichDevice2 = "DC6288FT" Or SelectWhichDevice = "DC6288FO" Then '六代
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                ' Same rule as the profile overload: data index j is written to
                ' BufferWholeBodyTx(j + p), for j from 0 to the data size minus one.
                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                Next i

            End If
        ElseIf SelectWhichFamily = "DC6388" Then '六代
            '------------------------六代------------------------
            If SelectWhichDevice = "DC6388F30" Then '六代
                '------------------------六代------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardDataSize, 2)

                    For i = 0 To p - 1
                        Public1.BufferWholeBodyTx(i) = Public1.BufferData(i)
                    Next i

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize, 2)

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                    Next i

                End If

            ElseIf SelectWhichDevice = "DC6388FD" Or SelectWhichDevice = "DC6388FL32" Then '六代
                '------------------------六代------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                Next i

            End If
        ElseIf SelectWhichFamily = "DC6688" Then '六代
            '-------------------------六代------------------------
            If SelectWhichDevice = "DC6688BT" Then '六代
                '-----------------------六代-------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)

                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                Next i

            ElseIf SelectWhichDevice = "DC6688FLT" Then '六代
                '------------------------六代-------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                Next i

            ElseIf SelectWhichDevice = "DC6688FLP" Or SelectWhichDevice = "DC6688FLX" Then '六代
                '------------------------六代-------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardProgramSize, 2)


                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                End If

                k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                For i = k To p Step -1
                    Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                Next i

            ElseIf SelectWhichDevice = "DC6688FLE" Then '六代
                '-------------------------六代------------------------
                If SelectWhichPartNo2 = "DC6688FL16E/ET" Then '六代

                    If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SPIBoardProgramSize, 2)


                    ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                    End If

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                    Next i


                Else

                    If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SPIBoardProgramSize, 2)


                    ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                        p = CalBufferSize(SLBoardInfoSize + SLBoardDataSize + SPIBoardProgramSize, 2)

                    End If

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                    Next i

                End If

            ElseIf SelectWhichDevice = "DC6688F2SPN" Or SelectWhichDevice = "DC6688F2STR" Or SelectWhichDevice = "DC6688F2SER" Or SelectWhichDevice = "DC6688FST" Or SelectWhichDevice = "DC6688FSE" Or SelectWhichDevice = "DC6688FSB" Or SelectWhichDevice = "DC6688FSX" Or SelectWhichDevice = "DC6688FLB" Then '六代

                '-------------------------六代------------------------
                If MSG_ISPBoard2 = "DC6688EDP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SPIBoardDataSize, 2)

                    For i = 0 To p - 1
                        Public1.BufferWholeBodyTx(i) = Public1.BufferData(i)
                    Next i

                ElseIf MSG_ISPBoard2 = "FT2232D TEST Rev1.0" Or MSG_ISPBoard2 = "DCT-EDP Rev3.0" Then 'FT2232D TEST Rev1.0由Data組合WholeBodyTx

                    p = CalBufferSize(SPIBoardDataSize, 2)

                    For i = 0 To p - 1
                        Public1.BufferWholeBodyTx(i) = Public1.BufferData(i)
                    Next i

                ElseIf MSG_ISPBoard2 = "DCT-SLP Rev3.3" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.2" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.1" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev3.0" Or MSG_ISPBoard2 = "DC6688SLP-USB Rev2.0" Then '六代

                    p = CalBufferSize(SLBoardInfoSize, 2)

                    k = CalBufferSize(SPIBoardDataSize, 2) + p - 1
                    For i = k To p Step -1
                        Public1.BufferWholeBodyTx(i) = Public1.BufferData(i - p)
                    Next i

                End If

            End If
        ElseIf SelectWhichFamily = "DC6088" Then '六代

        End If

        ' The transmit buffer is saved regardless of which branch ran, including for DC6088.
        SaveFile("write.tmp", ProgramDirectoryPath, BufferWholeBodyTx)

    End Sub


    ''' <summary>
    ''' Commits a pending load into the profile. With a data file name set, it copies NowBufferData
    ''' in and rebuilds the transmit buffer. With no file, it only takes the current checksum and
    ''' fill value and leaves the profile buffers as they are.
    ''' </summary>
    Public Sub StartLoadFile_2(ByRef Profile As ProjectProfile)
        If Profile.eFile.eSelectedFileNameData <> "" Then
            LoadFileDataSubProcedure3(Profile)
        Else
            ' Checksum slot 3 is refreshed from NowCheckSum(3) on both paths, so the profile's
            ' checksum follows the current value even when no file is loaded.
            Profile.eMVC.eCheckSum(3) = NowCheckSum(3)
            Profile.eFile.eFillNotUsedByteData = NowFillNotUsedByteData
        End If
    End Sub

    ''' <summary>
    ''' Same as the profile overload but on globals. It passes SelectedFileNameData to
    ''' LoadFileDataSubProcedure3, which stores its argument back into SelectedFileNameData, so the
    ''' selected name stays the same.
    ''' </summary>
    Public Sub StartLoadFile_2()

        If SelectedFileNameData <> "" Then
            LoadFileDataSubProcedure3(SelectedFileNameData)
        Else
            CheckSum(3) = NowCheckSum(3)
            FillNotUsedByteDataOld = NowFillNotUsedByteData
        End If
    End Sub

    ''' <summary>
    ''' Chooses the fill value, then loads FileName1 into NowBufferData through
    ''' LoadFileDataSubProcedure2 and returns its result. That result is 0 when loaded, or 1 when
    ''' the read flag is set or no device branch matched. An empty name also returns 0, without
    ''' touching NowBufferData.
    ''' </summary>
    Public Function LoadFile2NowBufferData(ByVal FileName1 As String) As Integer
        Dim i As Integer
        Dim CheckData As String


        ' Path.GetExtension returns the extension with its leading dot. The checks below therefore
        ' compare against ".hex", ".bin" and ".tmp" after lowering the case.
        CheckData = Path.GetExtension(FileName1)
        If FileName1 <> "" Then
            ' Only hex files take the fill value from the option buttons. If no option is
            ' checked, NowFillNotUsedByteData keeps its previous value. For .bin and .tmp the next
            ' call overrides it with 2.
            If CheckData.ToLower = ".hex" Then
                If Option1_value_2 = True Then
                    NowFillNotUsedByteData = 0
                ElseIf Option2_value_2 = True Then
                    NowFillNotUsedByteData = 1
                ElseIf Option3_value_2 = True Then
                    NowFillNotUsedByteData = 3
                End If
            End If
            ' Called for every non-empty name, hex included. The fill value chosen above reaches
            ' ReadBinaryToBuffer unless the extension is .bin or .tmp.
            i = LoadFileDataSubProcedure2(FileName1, "Data")
            Return i
        Else

            Return 0
        End If

    End Function

    ''' <summary>
    ''' Handles a selection change in the data-file combo box. Only while SF_Toggle is True is the
    ''' chosen item text passed to CheckFile as the file to check, under the "Data" tag and with the
    ''' current fill value. When SF_Toggle is False the change is ignored.
    ''' </summary>
    Public Sub Combo1ClickProcess20(ByRef Combo As ComboBox, ByRef CButton As Button, ByRef Label As Label, ByRef OButton1 As RadioButton, ByRef OButton2 As RadioButton, ByRef OButton3 As RadioButton, ByRef BufferA() As String, ByRef IndexA As Integer, ByVal FileSize1 As Integer)
        Dim Dummy As String

        If SF_Toggle = True Then

            Dummy = CStr(Combo.SelectedItem)
            CheckFile(Combo, CButton, Label, OButton1, OButton2, OButton3, BufferA, IndexA, Dummy, "Data", FileSize1, NowFillNotUsedByteData, True, True)

        End If

    End Sub

    Public Sub OpenFile1ClickProcess20(ByVal CommonDialog As OpenFileDialog, ByRef Combo As ComboBox, ByRef CButton As Button, ByRef Label As Label, ByRef OButton1 As RadioButton, ByRef OButton2 As RadioButton, ByRef OButton3 As RadioButton, ByRef BufferA() As String, ByRef IndexA As Integer, ByVal FileSize1 As Integer)
        Dim Dummy As String

        ' Any run-time error from the dialog, CheckFile or AutoSizeBox jumps to Canceled and ends
        ' the procedure without a message.
        On Error GoTo Canceled

        ' The filter is cleared and set again on each call, so the dialog shows only the hex and
        ' bin entries, with hex first.
        CommonDialog.Filter = ""

        CommonDialog.Filter = "Intel hex file (*.hex)|*.hex|Binary File (*.bin)|*.bin"
        'This dialog is used as an open dialog only.
        CommonDialog.CheckFileExists = True

        ' With RestoreDirectory False, the dialog does not put back the process current directory
        ' after closing, so the next dialog starts in the folder last browsed.
        CommonDialog.RestoreDirectory = False

        ' Cancel or close returns before CheckFile, leaving the combo box and buffers as they
        ' were.
        If CommonDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dummy = CommonDialog.FileName
        CheckFile(Combo, CButton, Label, OButton1, OButton2, OButton3, BufferA, IndexA, Dummy, "Data", FileSize1, NowFillNotUsedByteData, True, True)
        ' Reached only after CheckFile has run for the accepted file.
        AutoSizeBox(Combo)

Canceled:
    End Sub

    ''' <summary>
    ''' Returns the fill value from the first two options: 0 for Option1 and 1 for Option2. It also
    ''' returns 0 when neither is checked, since TempValue starts at 0. Option3 is not consulted
    ''' here.
    ''' </summary>
    Public Function NowDataFillBytes() As Integer
        Dim TempValue As Integer
        If Option1_value_2 = True Then
            TempValue = 0
        ElseIf Option2_value_2 = True Then
            TempValue = 1
        End If
        Return TempValue
    End Function

    ''' <summary>
    ''' Reads FileName1 through ReadBinaryToBuffer for the device chosen in NowSelectWhichFamily and
    ''' NowSelectWhichDevice, and copies the result into NowBufferData. The returned array is
    ''' checked at index DummySize, one past the data. A non-zero byte there returns 1 and leaves
    ''' NowBufferData untouched; zero returns 0 after the copy.
    ''' </summary>
    Public Function LoadFileDataSubProcedure2(ByVal FileName1 As String, ByVal Message1 As String) As Byte
        Dim SelectWhichFamily2 As String, SelectWhichDevice2 As String, DummyData() As Byte, DummySize As Long
        Dim index As Long, CheckData As String
        CheckData = Path.GetExtension(FileName1)
        ' DummyData starts as a two-element array with element 1 set to 1. If no family or device
        ' branch runs, DummySize stays 1, the check below reads that 1, and the function returns
        ' 1.
        DummySize = 1
        ReDim DummyData(DummySize)
        DummyData(DummySize) = &H1
        ' Binary and tmp files force fill value 2, overriding any value picked from the options
        ' for hex files.
        If CheckData.ToLower = ".bin" Or CheckData.ToLower = ".tmp" Then
            NowFillNotUsedByteData = 2
        End If

        SelectWhichFamily2 = NowSelectWhichFamily
        SelectWhichDevice2 = NowSelectWhichDevice
        If SelectWhichFamily2 = "DC6288" Then
            '-------------------------六代------------------------
            If SelectWhichDevice2 = "DC6288FT" Or SelectWhichDevice2 = "DC6288FO" Then
                '-------------------------六代------------------------
                DummyData = ReadBinaryToBuffer(NowFillNotUsedByteData, CalBufferSize(NowDataSize, 2), FileName1, Message1)
                ' The buffer size passed in and the index checked below come from the same
                ' CalBufferSize call. With that result n, the flag byte is read at position n,
                ' after the n data bytes at indices 0 to n-1.
                DummySize = CalBufferSize(NowDataSize, 2)

            End If

        ElseIf SelectWhichFamily2 = "DC6388" Then
            '-------------------------六代------------------------
            If SelectWhichDevice2 = "DC6388FD" Or SelectWhichDevice2 = "DC6388F30" Or SelectWhichDevice2 = "DC6388FL32" Then
                '-------------------------六代------------------------

                DummyData = ReadBinaryToBuffer(NowFillNotUsedByteData, CalBufferSize(NowDataSize, 2), FileName1, Message1)
                DummySize = CalBufferSize(NowDataSize, 2)

            End If
        ElseIf SelectWhichFamily2 = "DC6688" Then
            '------------------------六代------------------------
            If SelectWhichDevice2 = "DC6688BT" Or SelectWhichDevice2 = "DC6688F2SPN" Or SelectWhichDevice2 = "DC6688F2STR" Or _
               SelectWhichDevice2 = "DC6688FST" Or SelectWhichDevice2 = "DC6688FLP" Or SelectWhichDevice2 = "DC6688F2SER" Or _
               SelectWhichDevice2 = "DC6688FSE" Or SelectWhichDevice2 = "DC6688FLE" Or SelectWhichDevice2 = "DC6688FLT" Or _
               SelectWhichDevice2 = "DC6688FSB" Or SelectWhichDevice2 = "DC6688FSX" Or SelectWhichDevice2 = "DC6688FLB" Or _
               SelectWhichDevice2 = "DC6688FLX" Then
                '------------------------六代-------------------------
                DummyData = ReadBinaryToBuffer(NowFillNotUsedByteData, CalBufferSize(NowDataSize, 2), FileName1, Message1)
                DummySize = CalBufferSize(NowDataSize, 2)

            End If

        ElseIf SelectWhichFamily2 = "DC6088" Then
            '-------------------------六代------------------------
            If SelectWhichDevice2 = "DC6088" Then
                '-------------------------六代------------------------

            End If

        End If

        If DummyData(DummySize) <> 0 Then
            Return &H1
        Else
            ' With a zero NowDataSize the staging buffer becomes a single element rather than
            ' DummySize bytes, so LoadFileDataSubProcedure3 then sees Length 1.
            If NowDataSize <> 0 Then

                ' ReDim without Preserve drops the old contents. Indices 0 to DummySize-1 are then
                ' filled from DummyData, leaving out the flag byte.
                ReDim NowBufferData(DummySize - 1)
                For index = 0 To DummySize - 1
                    NowBufferData(index) = DummyData(index)
                Next index

            Else
                ReDim NowBufferData(0)
            End If
            Return &H0
        End If

    End Function

    ''' <summary>
    ''' Copies NowBufferData into the profile's data buffer, saves it to data.tmp, refreshes
    ''' checksum slot 3, rebuilds the transmit buffer and records the fill value. The copy must come
    ''' before LoadDataToWholeBodyTx, which reads eBufferData. eBufferData must be at least as long
    ''' as NowBufferData, and bytes past that length keep their previous values.
    ''' </summary>
    Public Sub LoadFileDataSubProcedure3(ByRef Profile As ProjectProfile)
        Dim index As Long

        ' eLastBufferDataIndex receives the element count, not the highest index. For a 4-byte
        ' staging buffer it becomes 4, and the loop copies indices 0 to 3.
        Profile.eFile.eLastBufferDataIndex = NowBufferData.Length

        For index = 0 To Profile.eFile.eLastBufferDataIndex - 1
            Profile.eFile.eBufferData(index) = NowBufferData(index)
        Next index

        SaveFile("data.tmp", ProgramDirectoryPath, Profile.eFile.eBufferData)

        Profile.eMVC.eCheckSum(3) = NowCheckSum(3)

        LoadDataToWholeBodyTx(Profile)

        ' UpdateFileNameData is a global flag, set from whether the profile names a data file.
        If Profile.eFile.eSelectedFileNameData <> "" Then
            UpdateFileNameData = True
        Else
            UpdateFileNameData = False
        End If

        ' Stored last, after the rebuild, so the profile keeps the fill value current at the end
        ' of this load.
        Profile.eFile.eFillNotUsedByteData = NowFillNotUsedByteData


    End Sub

    ''' <summary>
    ''' Global-state counterpart of the profile overload. It fills BufferData, saves data.tmp, sets
    ''' CheckSum(3) and rebuilds the transmit buffer. It then stores FileName1 as the selected data
    ''' file, sets UpdateFileNameData from it, and records the fill value in FillNotUsedByteDataOld.
    ''' </summary>
    Public Sub LoadFileDataSubProcedure3(ByVal FileName1 As String)
        Dim index As Long

        LastBufferDataIndex = NowBufferData.Length

        For index = 0 To LastBufferDataIndex - 1
            BufferData(index) = NowBufferData(index)
        Next index

        SaveFile("data.tmp", ProgramDirectoryPath, BufferData)

        CheckSum(3) = NowCheckSum(3) 'PID_CheckSum

        LoadDataToWholeBodyTx()

        ' Assigned after the rebuild. An empty FileName1 clears the selection and sets
        ' UpdateFileNameData to False.
        SelectedFileNameData = FileName1

        If SelectedFileNameData <> "" Then
            UpdateFileNameData = True
        Else
            UpdateFileNameData = False
        End If

        FillNotUsedByteDataOld = NowFillNotUsedByteData


    End Sub

    ''' <summary>
    ''' Captures the visibility, enabled state and checked state of the two fill-value radio buttons
    ''' into module fields, which LoadFile2NowBufferData and NowDataFillBytes read later. The
    ''' Option3 fields are not touched here, so they keep earlier values.
    ''' </summary>
    Public Sub CfgPage_Store_DataFillByte(ByVal radioBtn0 As RadioButton, ByVal radioBtn1 As RadioButton)
        Option1_Visible_2 = radioBtn0.Visible
        Option1_Enabled_2 = radioBtn0.Enabled
        Option1_value_2 = radioBtn0.Checked

        Option2_Visible_2 = radioBtn1.Visible
        Option2_Enabled_2 = radioBtn1.Enabled
        Option2_value_2 = radioBtn1.Checked

    End Sub

    ''' <summary>
    ''' Picks the next wizard page from the current selection: "9" for every listed DC6288, DC6388
    ''' and DC6688 device, and "6" for DC6688FSB alone. Any other family or device, DC6088 included,
    ''' leaves WizardIndex unchanged.
    ''' </summary>
    Public Sub SelectFile2_NextStep()
        Dim SelectWhichFamily2 As String
        Dim SelectWhichDevice2 As String
        Dim SelectWhichPartNo2 As String
        SelectWhichFamily2 = NowSelectWhichFamily
        SelectWhichDevice2 = NowSelectWhichDevice
        SelectWhichPartNo2 = NowSelectWhichPartNo2

        If SelectWhichFamily2 = "DC6288" Then
            '六代-------------------------------------------------------------------------------
            If SelectWhichDevice2 = "DC6288FT" Or SelectWhichDevice2 = "DC6288FO" Then
                WizardIndex = "9"
            End If
        ElseIf SelectWhichFamily2 = "DC6388" Then
            '六代-------------------------------------------------------------------------------
            If SelectWhichDevice2 = "DC6388FD" Or SelectWhichDevice2 = "DC6388F30" Or SelectWhichDevice2 = "DC6388FL32" Then

                WizardIndex = "9"
            End If
        ElseIf SelectWhichFamily2 = "DC6688" Then
            '六代-------------------------------------------------------------------------------
            If SelectWhichDevice2 = "DC6688BT" Or SelectWhichDevice2 = "DC6688F2SPN" Or SelectWhichDevice2 = "DC6688F2STR" Or _
               SelectWhichDevice2 = "DC6688FST" Or SelectWhichDevice2 = "DC6688FLP" Or SelectWhichDevice2 = "DC6688F2SER" Or _
               SelectWhichDevice2 = "DC6688FSE" Or SelectWhichDevice2 = "DC6688FLE" Or SelectWhichDevice2 = "DC6688FLT" Or _
               SelectWhichDevice2 = "DC6688FLB" Or SelectWhichDevice2 = "DC6688FLX" Or SelectWhichDevice2 = "DC6688FSX" Then
                WizardIndex = "9"
            ElseIf SelectWhichDevice2 = "DC6688FSB" Then

                WizardIndex = "6"
            End If
        ElseIf SelectWhichFamily2 = "DC6088" Then
            '六代-------------------------------------------------------------------------------

        End If

    End Sub

End Module
