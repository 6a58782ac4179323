' Works out the checksums written to a device image from the chip family, device, part number and
' programming board. Both entry points make the same family/device decisions, and both act only
' when Option_1 is 2. The ProjectProfile version reads its settings from the profile and stores
' results in Profile.eMVC.eCheckSum. The other reads and writes module-level globals such as
' CheckSum, ProgSize and DataSize. Some devices are handed to the CalculateCheckSum2–6 routines.
' Others get inline range sums through CalculateCheckSum, with offsets from CalBufferSize(..., 2).
Partial Module Public1


    ''' <summary>
    ''' Chooses the checksum rule for the device in Profile and fills checksum slots 2 and/or 4 of
    ''' Profile.eMVC.eCheckSum. Nothing happens for an unlisted family, an unlisted DC6288/DC6388
    ''' device, or any Option_1 other than 2. A slot whose branch does not run is left as it was.
    ''' </summary>
    Public Sub CalculateCheckSumByDevice(ByVal Option_1 As Integer, ByRef BufferA() As Byte, ByRef Profile As ProjectProfile)
        ' Copies the selection strings out of the profile once so the long comparison chains below
        ' read locals. SelectFlashSize is read but not used by any branch.
        Dim Family As String = Profile.eSelectWhichFamily
        Dim Device As String = Profile.eSelectWhichDevice
        Dim PartNo As String = Profile.eSelectWhichPartNo2
        Dim SelectFlashSize As String = Profile.eFlashSize.eSelectFlashSize
        Dim MSG_ISPBoard As String = Profile.eMSG_ISPBoard

        ' Only the three families below are handled. Any other family string falls through the
        ' Select and leaves every checksum untouched.
        Select Case Family
            Case "DC6288"
                ' Only these two DC6288 devices have a rule; other DC6288 devices compute nothing.
                If (Device = "DC6288FT" Or _
                    Device = "DC6288FO") Then
                    ' Option_1 = 2 gates every computation in this method. Other values make the
                    ' call a no-op regardless of device.
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA, ProjectProfileTarget)
                End If
            Case "DC6388"
                If Device = "DC6388F30" Then
                    ' Within DC6388, F30 uses the CalculateCheckSum2 routine while FD and FL32
                    ' share CalculateCheckSum3.
                    If Option_1 = 2 Then CalculateCheckSum2(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6388FD" Or Device = "DC6388FL32" Then 'DC6388FL32與DC6388FD運作方式一樣 2007/2/3
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA, ProjectProfileTarget)
                End If
            ' DC6688 devices are matched in order by an If/ElseIf chain. A device that matches no
            ' named branch reaches the final Else. That Else sums slot 2 from offset 0 to
            ' CalBufferSize(SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 2), so every
            ' unnamed DC6688 device still gets a checksum.
            Case "DC6688"
                If Device = "DC6688BT" Then
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6688F2SPN" Then
                    ' F2SPN, F2STR and F2SER are separate branches but all use CalculateCheckSum6.
                    If Option_1 = 2 Then CalculateCheckSum6(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6688F2STR" Then
                    If Option_1 = 2 Then CalculateCheckSum6(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6688FST" Then
                    If Option_1 = 2 Then CalculateCheckSum2(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6688F2SER" Then
                    If Option_1 = 2 Then CalculateCheckSum6(BufferA, ProjectProfileTarget) 'DC6688F2SER	'(Last-Modify: 2013/10/15)
                ElseIf Device = "DC6688F2T" Then
                    '20041013
                    '第2個程式
                    If Option_1 = 2 Then
                        ' For F2T the board decides where the program bytes sit in BufferA. On the
                        ' EDP board the program starts at offset 0. A board in neither list leaves
                        ' slot 2 unchanged.
                        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                            ' With no program file selected, slot 2 is forced to 0 instead of
                            ' summing whatever the buffer holds in that range.
                            If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, 0, CalBufferSize(Profile.eFlashSize.eProgSize, 2))
                            Else
                                Profile.eMVC.eCheckSum(2) = 0
                            End If
                        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                ' On SLP boards the buffer holds info and data ahead of the
                                ' program. The sum therefore starts after both and covers ProgSize
                                ' more. With info 100, data 200 and program 1000, the arguments
                                ' are CalBufferSize(300, 2) and CalBufferSize(1300, 2).
                                CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(SLBoardDataSize + SLBoardInfoSize + Profile.eFlashSize.eProgSize, 2))
                            Else
                                Profile.eMVC.eCheckSum(2) = 0
                            End If
                        End If
                    End If
                ElseIf Device = "DC6688FLE" Then
                    If Option_1 = 2 Then
                        ' FLE is split by part number: FL16E/ET uses CalculateCheckSum5 and every
                        ' other FLE part uses CalculateCheckSum3.
                        If PartNo = "DC6688FL16E/ET" Then
                            CalculateCheckSum5(BufferA, ProjectProfileTarget)
                        Else
                            CalculateCheckSum3(BufferA, ProjectProfileTarget)
                        End If
                    End If
                ElseIf Device = "DC6688FLP" Or Device = "DC6688FLT" Or Device = "DC6688FLX" Then
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6688F4SE" Then 'DC6688F4SE 適用Type 8 (Last-Modify: 2013/07/25)
                    If Option_1 = 2 Then
                        ' F4SE has a rule only for SLP boards, using the same info-plus-data
                        ' offset as F2T. On any other board slot 2 is not written.
                        If MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(SLBoardDataSize + SLBoardInfoSize + Profile.eFlashSize.eProgSize, 2))
                            Else
                                Profile.eMVC.eCheckSum(2) = 0
                            End If
                        End If
                    End If
                ElseIf Device = "DC6688FSE" Or Device = "DC6688FSB" Then 'DC6688FSB與DC6688FSE運作方式一樣'(Last-Modify: 2013/07/25)
                    ' FSE and FSB are caught here, so they never reach the DC6688 fallback Else
                    ' further down.
                    If Option_1 = 2 Then CalculateCheckSum4(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6688F2SEN" Or Device = "DC6688F2SCN" Then
                    If Option_1 = 2 Then
                        If MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            ' F2SEN and F2SCN on SLP boards skip the info and data regions, as for
                            ' F2T.
                            If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(SLBoardDataSize + SLBoardInfoSize + Profile.eFlashSize.eProgSize, 2))
                            Else
                                Profile.eMVC.eCheckSum(2) = 0
                            End If
                        ElseIf MSG_ISPBoard = "FT2232D TEST Rev1.0" Or _
                        MSG_ISPBoard = "DCT-EDP Rev3.0" Then
                            ' On the FT2232D test board and the EDP Rev3.0 board there is no
                            ' info/data prefix, so the program sum starts at offset 0.
                            If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, 0, CalBufferSize(Profile.eFlashSize.eProgSize, 2))
                            Else
                                Profile.eMVC.eCheckSum(2) = 0
                            End If
                        End If
                    End If

                ElseIf Device = "DC6688FSX" Then
                    If Option_1 = 2 Then CalculateCheckSum2(BufferA, ProjectProfileTarget)
                ElseIf Device = "DC6688FLB" Then
                    ' FLB is resolved by part number. A part string other than the two cases
                    ' leaves both slots untouched.
                    Select Case PartNo
                        Case "DC6688FL16B/FL16BT"
                            If Option_1 = 2 Then
                                If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                                    If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                        ' On the EDP board the FL16B image holds two copies of the
                                        ' data area before the program. Slot 2 therefore starts at
                                        ' CalBufferSize(eDataSize * 2, 2). Its end is the sum of
                                        ' two separate CalBufferSize results rather than one call
                                        ' on the combined size.
                                        CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(Profile.eFlashSize.eDataSize * 2, 2), CalBufferSize(Profile.eFlashSize.eDataSize * 2, 2) + CalBufferSize(Profile.eFlashSize.eProgSize, 2))
                                    Else
                                        Profile.eMVC.eCheckSum(2) = 0
                                    End If
                                    ' Slot 4 covers only the first data copy, from offset 0.
                                    ' Unlike slot 2, it is computed whether or not a program file
                                    ' is selected.
                                    CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, 0, CalBufferSize(Profile.eFlashSize.eDataSize, 2))
                                ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

                                    If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                        ' On SLP boards the FL16B program range uses the same
                                        ' info-plus-data offset as the other SLP devices. The
                                        ' terms are simply added in a different order.
                                        CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                                    Else
                                        Profile.eMVC.eCheckSum(2) = 0
                                    End If

                                    ' Slot 4 on SLP boards is the data region, which sits right
                                    ' after the info block. With info 100 and data 200, it runs
                                    ' from CalBufferSize(100, 2) to CalBufferSize(300, 2).
                                    CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize + Profile.eFlashSize.eDataSize, 2))
                                End If
                            End If
                        Case "DC6688FL32B"
                            'DC6688FL16B/FL16BT for Type7 
                            'DC6688FL32B for Type8
                            'For Type8, 1986h trim code有特別處理, 放在 Check Sum#2,
                            'For Type7, CheckSum#2都算Data區, data兩份, 放在 Check Sum#2 內
                            If Option_1 = 2 Then
                                If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                                    'CheckSum(2) 放 0xD0000-0xD7FFF area
                                    'CheckSum(4) 放 trim code (Last-Modify: 2013/07/25)
                                    If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                        ' For FL32B on the EDP board only one data copy precedes
                                        ' the program. Slot 2 therefore starts at
                                        ' CalBufferSize(eDataSize, 2) instead of twice that.
                                        CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(Profile.eFlashSize.eDataSize, 2), CalBufferSize(Profile.eFlashSize.eDataSize + Profile.eFlashSize.eProgSize, 2))
                                    Else
                                        Profile.eMVC.eCheckSum(2) = 0
                                    End If
                                    ' Slot 4 again covers the data area from offset 0 and does not
                                    ' depend on the program file.
                                    CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, 0, CalBufferSize(Profile.eFlashSize.eDataSize, 2))
                                ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

                                    If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                        CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(Profile.eFlashSize.eProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                                    Else
                                        Profile.eMVC.eCheckSum(2) = 0
                                    End If

                                    ' The SLP layout for FL32B is the same as for FL16B. Slot 4 is
                                    ' the data block after the info block.
                                    CalculateCheckSum(Profile.eMVC.eCheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize + Profile.eFlashSize.eDataSize, 2))
                                End If
                            End If

                    End Select

                ElseIf Device = "DC6688F05S" Then
                    If Option_1 = 2 Then
                        If MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            If Profile.eFile.eSelectedFileNameProgram <> "" Then
                                ' F05S sums a fixed 32 units after the info and data regions,
                                ' independent of eProgSize. Only SLP boards are handled.
                                CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(32 + SLBoardDataSize + SLBoardInfoSize, 2))
                            Else
                                Profile.eMVC.eCheckSum(2) = 0
                            End If
                        End If

                    End If
                Else 'DC6688為End Else,以防有漏的ROM,所以若有在不能被前面if call時,就用此call,以免game over 2005/5/31
                    '適用DC6688FLD/DC6688FLD2B/DC6688FLD4B/DC6688F55N/DC6688F2SES/DC6688FSS/DC6688FSB/DC6688FSE/DC6688F2SEN/DC6688FSX
                    If Option_1 = 2 Then CalculateCheckSum(Profile.eMVC.eCheckSum(2), BufferA, 0, CalBufferSize(SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 2))
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Overload without a profile: it forwards the global selection variables to
    ''' CalculateCheckSumByDevice2, so results land in the global CheckSum array.
    ''' </summary>
    Public Sub CalculateCheckSumByDevice(ByVal Option_1 As Integer, ByRef BufferA() As Byte)
        CalculateCheckSumByDevice2(Option_1, BufferA, SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo2, SelectFlashSize, MSG_ISPBoard)
    End Sub
    ''' <summary>
    ''' Applies the same family/device decisions as the profile overload, but takes the selection as
    ''' plain strings. It reads SelectedFileNameProgram, ProgSize and DataSize from module state and
    ''' writes into the global CheckSum array. The numbered CalculateCheckSum routines are called
    ''' without a profile argument.
    ''' </summary>
    Public Sub CalculateCheckSumByDevice2(ByVal Option_1 As Integer, ByRef BufferA() As Byte, _
                                          ByVal Family As String, ByVal Device As String,
                                          ByVal PartNo As String, ByVal SelectFlashSize As String,
                                          ByVal MSG_ISPBoard As String)
        ' As above, an unlisted family, an unlisted DC6288/DC6388 device or Option_1 other than 2
        ' leaves every checksum untouched.
        Select Case Family
            Case "DC6288"
                If (Device = "DC6288FT" Or _
                    Device = "DC6288FO") Then
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA)
                End If
            Case "DC6388"
                If Device = "DC6388F30" Then
                    If Option_1 = 2 Then CalculateCheckSum2(BufferA)
                ElseIf Device = "DC6388FD" Or Device = "DC6388FL32" Then 'DC6388FL32與DC6388FD運作方式一樣 2007/2/3
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA)
                End If
            ' The DC6688 chain mirrors the profile version, including the final Else. That Else
            ' sums CheckSum(2) from offset 0 over CalBufferSize(SLBoardProgramSize +
            ' SLBoardDataSize + SLBoardInfoSize, 2) for any unnamed device.
            Case "DC6688"
                If Device = "DC6688BT" Then
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA)
                ElseIf Device = "DC6688F2SPN" Then
                    If Option_1 = 2 Then CalculateCheckSum6(BufferA)
                ElseIf Device = "DC6688F2STR" Then
                    If Option_1 = 2 Then CalculateCheckSum6(BufferA)
                ElseIf Device = "DC6688FST" Then
                    If Option_1 = 2 Then CalculateCheckSum2(BufferA)
                ElseIf Device = "DC6688F2SER" Then
                    If Option_1 = 2 Then CalculateCheckSum6(BufferA) 'DC6688F2SER	'(Last-Modify: 2013/10/15)
                ElseIf Device = "DC6688F2T" Then
                    '20041013
                    '第2個程式
                    If Option_1 = 2 Then
                        ' EDP board: the F2T program is summed from offset 0 over
                        ' CalBufferSize(ProgSize, 2) of the global program size.
                        If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                            ' The global SelectedFileNameProgram decides between summing and
                            ' zeroing CheckSum(2).
                            If SelectedFileNameProgram <> "" Then
                                CalculateCheckSum(CheckSum(2), BufferA, 0, CalBufferSize(ProgSize, 2))
                            Else
                                CheckSum(2) = 0
                            End If
                        ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            If SelectedFileNameProgram <> "" Then
                                ' SLP boards: the program range begins after the info and data
                                ' regions, as in the profile version.
                                CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(SLBoardDataSize + SLBoardInfoSize + ProgSize, 2))
                            Else
                                CheckSum(2) = 0
                            End If
                        End If
                    End If

                ElseIf Device = "DC6688FLE" Then
                    If Option_1 = 2 Then
                        If PartNo = "DC6688FL16E/ET" Then
                            ' The FL16E/ET part uses CalculateCheckSum5; any other FLE part uses
                            ' CalculateCheckSum3.
                            CalculateCheckSum5(BufferA)
                        Else
                            CalculateCheckSum3(BufferA)
                        End If
                    End If
                ElseIf Device = "DC6688FLP" Or _
                Device = "DC6688FLT" Or _
                Device = "DC6688FLX" Then
                    If Option_1 = 2 Then CalculateCheckSum3(BufferA)
                ElseIf Device = "DC6688F4SE" Then 'DC6688F4SE 適用Type 8 (Last-Modify: 2013/07/25)
                    If Option_1 = 2 Then
                        ' F4SE is handled only on SLP boards; any other board leaves CheckSum(2)
                        ' unchanged.
                        If MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                           MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                           MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                           MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                           MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            If SelectedFileNameProgram <> "" Then
                                CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(SLBoardDataSize + SLBoardInfoSize + ProgSize, 2))
                            Else
                                CheckSum(2) = 0
                            End If
                        End If
                    End If
                ElseIf Device = "DC6688FSE" Or Device = "DC6688FSB" Then 'DC6688FSB與DC6688FSE運作方式一樣'(Last-Modify: 2013/07/25)
                    ' FSE and FSB share CalculateCheckSum4 and so never reach the fallback Else.
                    If Option_1 = 2 Then CalculateCheckSum4(BufferA)
                ElseIf Device = "DC6688F2SEN" Or _
                Device = "DC6688F2SCN" Then
                    ' Here F2SEN/F2SCN have only the SLP branch. The FT2232D and DCT-EDP Rev3.0
                    ' boards handled by the profile overload match nothing, so CheckSum(2) keeps
                    ' its previous value on those boards.
                    If Option_1 = 2 Then
                        If MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            If SelectedFileNameProgram <> "" Then
                                CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(SLBoardDataSize + SLBoardInfoSize + ProgSize, 2))
                            Else
                                CheckSum(2) = 0
                            End If
                        End If
                    End If
                ElseIf Device = "DC6688FSX" Then
                    If Option_1 = 2 Then CalculateCheckSum2(BufferA)

                ElseIf Device = "DC6688FLB" Then
                    ' FLB needs its part number; a part other than the two cases writes nothing.
                    Select Case PartNo
                        Case "DC6688FL16B/FL16BT"
                            If Option_1 = 2 Then
                                If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                                    If SelectedFileNameProgram <> "" Then
                                        ' The FL16B EDP image has two data copies before the
                                        ' program, so CheckSum(2) starts at CalBufferSize(DataSize
                                        ' * 2, 2).
                                        CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(DataSize * 2, 2), CalBufferSize(DataSize * 2, 2) + CalBufferSize(ProgSize, 2))
                                    Else
                                        CheckSum(2) = 0
                                    End If
                                    ' CheckSum(4) covers the first data copy from offset 0 and is
                                    ' computed even when no program file is selected.
                                    CalculateCheckSum(CheckSum(4), BufferA, 0, CalBufferSize(DataSize, 2))
                                ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

                                    If SelectedFileNameProgram <> "" Then
                                        CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                                    Else
                                        CheckSum(2) = 0
                                    End If

                                    ' On SLP boards CheckSum(4) is the data block that follows the
                                    ' info block.
                                    CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize + DataSize, 2))
                                End If
                            End If
                        Case "DC6688FL32B"
                            'DC6688FL16B/FL16BT for Type7 
                            'DC6688FL32B for Type8
                            'For Type8, 1986h trim code有特別處理, 放在 Check Sum#2,
                            'For Type7, CheckSum#2都算Data區, data兩份, 放在 Check Sum#2 內
                            If Option_1 = 2 Then
                                If MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                                    'CheckSum(2) 放 0xD0000-0xD7FFF area
                                    'CheckSum(4) 放 trim code (Last-Modify: 2013/07/25)
                                    If SelectedFileNameProgram <> "" Then
                                        ' FL32B on EDP keeps a single data copy, so the program
                                        ' range starts at CalBufferSize(DataSize, 2).
                                        CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(DataSize, 2), CalBufferSize(DataSize + ProgSize, 2))
                                    Else
                                        CheckSum(2) = 0
                                    End If
                                    ' CheckSum(4) for FL32B on EDP spans the data area from offset
                                    ' 0, independent of the program file.
                                    CalculateCheckSum(CheckSum(4), BufferA, 0, CalBufferSize(DataSize, 2))
                                ElseIf MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                                MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then

                                    If SelectedFileNameProgram <> "" Then
                                        CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(ProgSize + SLBoardDataSize + SLBoardInfoSize, 2))
                                    Else
                                        CheckSum(2) = 0
                                    End If

                                    ' SLP layout for FL32B matches FL16B: CheckSum(4) runs from
                                    ' CalBufferSize(SLBoardInfoSize, 2) to
                                    ' CalBufferSize(SLBoardInfoSize + DataSize, 2).
                                    CalculateCheckSum(CheckSum(4), BufferA, CalBufferSize(SLBoardInfoSize, 2), CalBufferSize(SLBoardInfoSize + DataSize, 2))
                                End If
                            End If
                    End Select
                ElseIf Device = "DC6688F05S" Then
                    If Option_1 = 2 Then
                        If MSG_ISPBoard = "DCT-SLP Rev3.3" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.2" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev3.0" Or _
                        MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                            If SelectedFileNameProgram <> "" Then
                                ' F05S on SLP boards sums a fixed 32 units past the info and data
                                ' regions, ignoring ProgSize.
                                CalculateCheckSum(CheckSum(2), BufferA, CalBufferSize(SLBoardDataSize + SLBoardInfoSize, 2), CalBufferSize(32 + SLBoardDataSize + SLBoardInfoSize, 2))
                            Else
                                CheckSum(2) = 0
                            End If
                        End If
                    End If
                Else 'DC6688為End Else,以防有漏的ROM,所以若有在不能被前面if call時,就用此call,以免game over 2005/5/31
                    '適用DC6688FLD/DC6688FLD2B/DC6688FLD4B/DC6688F55N/DC6688F2SES/DC6688FSS/DC6688FSB/DC6688FSE/DC6688F2SEN/DC6688FSX
                    If Option_1 = 2 Then CalculateCheckSum(CheckSum(2), BufferA, 0, CalBufferSize(SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 2))
                End If

        End Select
    End Sub

End Module
