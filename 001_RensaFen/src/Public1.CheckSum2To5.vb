' Computes two checksum slots over an image buffer whose layout depends on the ISP board name:
' index 2 covers the program region and index 4 covers the data region. Each of CalculateCheckSum2
' to CalculateCheckSum5 comes as a pair of overloads that use the same offsets. One overload reads
' the board, file name, sizes and checksum array from a ProjectProfile. The other reads the
' module-level MSG_ISPBoard, SelectedFileNameProgram, ProgSize, DataSize and CheckSum. The four
' variants differ in where the data region sits relative to the program, so the buffer passed in
' has to follow the layout of the variant called. A board name that matches no Case leaves both
' slots untouched.
Partial Module Public1

    ''' <summary>
    ''' This layout puts the data region after two program-sized spans: its bounds start from
    ''' eProgSize * 2, not eProgSize as in CalculateCheckSum3.
    ''' </summary>
    Public Sub CalculateCheckSum5(ByRef BufferA() As Byte, ByRef Profile As ProjectProfile)
        Select Case Profile.eMSG_ISPBoard
            Case "DC6688EDP-USB Rev2.0"
                ' With no program file selected, the program slot is set to zero instead of
                ' summed, so a value from an earlier run does not survive. The data slot below is
                ' computed in both cases.
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, 0, CalBufferSize(Profile.eFlashSize.eProgSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                ' Worked example: with eProgSize = &H1000 and eDataSize = &H200, the bounds passed
                ' are CalBufferSize(&H2000, 2) and CalBufferSize(&H2200, 2). The data span
                ' therefore starts at twice the program size and is eDataSize long before sizing.
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(Profile.eFlashSize.eProgSize * 2, 2), CalBufferSize((Profile.eFlashSize.eProgSize * 2) + Profile.eFlashSize.eDataSize, 2))
            ' For these SLP boards every offset is shifted by SLBoardDataSize + SLBoardInfoSize,
            ' so the program region begins after that header block rather than at 0.
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                ' The data region follows the header block plus the doubled program span. With
                ' eProgSize = &H1000 and a header total of H, the bounds are CalBufferSize(&H2000
                ' + H, 2) and CalBufferSize(&H2000 + eDataSize + H, 2).
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize((Profile.eFlashSize.eProgSize * 2) + SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize((Profile.eFlashSize.eProgSize * 2) + Profile.eFlashSize.eDataSize + SLBoardDataSize + SLBoardInfoSize, 2))
        End Select
    End Sub

    ''' <summary>
    ''' Matches the Profile overload case by case, but works on module-level state, so results land
    ''' in the shared CheckSum array rather than in a profile.
    ''' </summary>
    Public Sub CalculateCheckSum5(ByRef BufferA() As Byte)
        Select Case MSG_ISPBoard
            Case "DC6688EDP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, 0, CalBufferSize(ProgSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(ProgSize * 2, 2), CalBufferSize((ProgSize * 2) + DataSize, 2))
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize((ProgSize * 2) + SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize((ProgSize * 2) + DataSize + SLBoardDataSize + SLBoardInfoSize, 2))
        End Select
    End Sub


    ''' <summary>
    ''' In this variant the data region sits near the start of the buffer instead of after the
    ''' program. FT2232D TEST and DCT-EDP boards have no Case here, so their slots keep whatever
    ''' they held before the call.
    ''' </summary>
    Public Sub CalculateCheckSum4(ByRef BufferA() As Byte, ByRef Profile As ProjectProfile)
        Select Case Profile.eMSG_ISPBoard
            '==== LONG PAGE ====
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                ' The program span is the same as in the other SLP variants; only the data span
                ' below differs.
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                ' The data span starts right after the info block, and its upper bound is that
                ' start plus the sized data length minus 2. For example, if
                ' CalBufferSize(SLBoardInfoSize, 2) gives 16 and CalBufferSize(eDataSize, 2) gives
                ' 256, the bounds are 16 and 270.
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize, 2) + CalBufferSize(Profile.eFlashSize.eDataSize, 2) - 2)
            Case "DC6688EDP-USB Rev2.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    ' The program region starts at the fixed offset 64, and its upper bound adds 4
                    ' to eProgSize before sizing.
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, 64, CalBufferSize(4 + Profile.eFlashSize.eProgSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                ' The data range is the fixed span 0 to 62. That upper bound is two below the &H40
                ' used for the same board in CalculateCheckSum2.
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, 0, 62)
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same ranges as the Profile overload above, driven by the module-level board name,
    ''' sizes and CheckSum array.
    ''' </summary>
    Public Sub CalculateCheckSum4(ByRef BufferA() As Byte)
        Select Case MSG_ISPBoard
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                ' The minus 2 is applied after both sizes have passed through CalBufferSize, not
                ' inside it, so it trims the summed bound directly.
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize, 2) + CalBufferSize(DataSize, 2) - 2)
            Case "DC6688EDP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, 64, CalBufferSize(4 + ProgSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, 0, 62)
        End Select
    End Sub

    ''' <summary>
    ''' Here the data region directly follows a single program span, so its lower bound equals the
    ''' program's upper bound. For example, eProgSize = &amp;H800 and eDataSize = &amp;H100 give the
    ''' bounds CalBufferSize(&amp;H800, 2) and CalBufferSize(&amp;H900, 2).
    ''' </summary>
    Public Sub CalculateCheckSum3(ByRef BufferA() As Byte, ByRef Profile As ProjectProfile) '計算 CheckSum 應該在驗證 Program 成功之前
        Select Case Profile.eMSG_ISPBoard
            Case "DC6688EDP-USB Rev2.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, 0, CalBufferSize(Profile.eFlashSize.eProgSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(Profile.eFlashSize.eProgSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + Profile.eFlashSize.eDataSize, 2))
            ' FT2232D TEST and DCT-EDP use exactly the same ranges as DC6688EDP-USB in this
            ' variant, only listed as a separate Case.
            Case "FT2232D TEST Rev1.0", _
                 "DCT-EDP Rev3.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, 0, CalBufferSize(Profile.eFlashSize.eProgSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(Profile.eFlashSize.eProgSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + Profile.eFlashSize.eDataSize, 2))

                '==== LONG PAGE ====
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                ' The data region sits after the header block plus the program. Changing
                ' SLBoardDataSize, SLBoardInfoSize or eProgSize therefore moves both of its bounds
                ' together.
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + Profile.eFlashSize.eDataSize + SLBoardDataSize + SLBoardInfoSize, 2))
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same ranges as the Profile overload above, but reads and writes module-level state.
    ''' </summary>
    Public Sub CalculateCheckSum3(ByRef BufferA() As Byte)
        Select Case MSG_ISPBoard
            Case "DC6688EDP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, 0, CalBufferSize(ProgSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(ProgSize, 2), CalBufferSize(ProgSize + DataSize, 2))
            Case "FT2232D TEST Rev1.0", _
                 "DCT-EDP Rev3.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, 0, CalBufferSize(ProgSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(ProgSize, 2), CalBufferSize(ProgSize + DataSize, 2))
                '==== LONG PAGE ====
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + DataSize + SLBoardDataSize + SLBoardInfoSize, 2))
        End Select
    End Sub

    ''' <summary>
    ''' This layout keeps the data region in the first &amp;H40 bytes for the EDP-style boards and
    ''' right after the info block for SLP boards, with the program after it.
    ''' </summary>
    Public Sub CalculateCheckSum2(ByRef BufferA() As Byte, ByRef Profile As ProjectProfile)
        Select Case Profile.eMSG_ISPBoard
            Case "DC6688EDP-USB Rev2.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    ' &H40 is both the program start here and the data upper bound at the end of
                    ' this Case, so the two ranges share the boundary value 64.
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, &H40, CalBufferSize(4 + Profile.eFlashSize.eProgSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, 0, &H40)
            Case "FT2232D TEST Rev1.0", _
                 "DCT-EDP Rev3.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, &H40, CalBufferSize(4 + Profile.eFlashSize.eProgSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, 0, &H40)

                '==== LONG PAGE ====
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                If Profile.eFile.eSelectedFileNameProgram <> "" Then
                    CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    Profile.eMVC.eCheckSum(2) = &H0
                End If
                ' Unlike CalculateCheckSum4, this upper bound is CalBufferSize of the summed sizes
                ' with no minus 2. The two variants can therefore pass different spans for the
                ' same buffer.
                CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eDataSize + SLBoardInfoSize, 2))
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same ranges as the Profile overload above, with the module-level board name, sizes
    ''' and CheckSum array.
    ''' </summary>
    Public Sub CalculateCheckSum2(ByRef BufferA() As Byte)
        Select Case MSG_ISPBoard
            Case "DC6688EDP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, &H40, CalBufferSize(4 + ProgSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, 0, &H40)
            Case "FT2232D TEST Rev1.0", _
                 "DCT-EDP Rev3.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, &H40, CalBufferSize(4 + ProgSize, 2))
                Else
                    CheckSum(2) = &H0
                End If
                CalculateCheckSum(CheckSum(4), BufferA, 0, &H40)
                '==== LONG PAGE ====
            Case "DCT-SLP Rev3.3", _
                 "DC6688SLP-USB Rev3.2", _
                 "DC6688SLP-USB Rev3.1", _
                 "DC6688SLP-USB Rev3.0", _
                 "DC6688SLP-USB Rev2.0"
                If SelectedFileNameProgram <> "" Then
                    CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                Else
                    CheckSum(2) = &H0
                End If

                ' The data span is sized from the combined DataSize + SLBoardInfoSize in a single
                ' CalBufferSize call, not from two sized parts added together.
                CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(DataSize + SLBoardInfoSize, 2))
        End Select
    End Sub

End Module
