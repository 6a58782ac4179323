' Loads a program file chosen by the user, checks it, and places its bytes into the buffers used
' for the selected chip and board, then picks the next wizard page. The file dialog and the
' history combo both go through CheckFile. CheckFile checks the file size, sets the fill-byte
' radio buttons and rebuilds the combo under the SF_Toggle guard. LoadFileProgramSubProcedure2
' reads the file into NowBufferProgram. LoadFileProgramSubProcedure3 then copies it into the
' program buffer, writes program.tmp and calls LoadProgramToWholeBodyTx, which places the bytes at
' a board-dependent offset and writes write.tmp. Each loader has one overload working on a
' ProjectProfile and one working on the Public1 globals.
Imports System.IO

Module Select_File_1
    ''' <summary>
    ''' Staging buffer for the file just read. LoadFileProgramSubProcedure2 resizes and fills it,
    ''' and both LoadFileProgramSubProcedure3 overloads copy every element of it into the program
    ''' buffer, so it must be filled before they run.
    ''' </summary>
    Public NowBufferProgram() As Byte

    ''' <summary>
    ''' Re-entry guard for the history combo. Combo1ClickProcess1 acts only while it is True, and
    ''' CheckFile sets it False around each of its own SelectedIndex changes, then back to True
    ''' afterwards.
    ''' </summary>
    Public SF_Toggle As Boolean
    Private SelectFileCombo1_ListIndex_1 As Integer
    Private SelectFileCombo1_List_1 As String
    Private Label1_Visible_1 As Boolean
    Public Label1_Enabled_1 As Boolean
    Private Option1_Visible_1 As Boolean
    Public Option1_Enabled_1 As Boolean
    ''' <summary>
    ''' Checked states of the fill-byte radio buttons. CfgPage_Store_ProgFillByte writes the first
    ''' two, and LoadFile2NowBufferProgram and NowProgramFillBytes map them to fill modes 0, 1 and
    ''' 3.
    ''' </summary>
    Public Option1_value_1 As Boolean
    Private Option2_Visible_1 As Boolean
    Public Option2_Enabled_1 As Boolean
    Public Option2_value_1 As Boolean
    Private Option3_Visible_1 As Boolean
    Public Option3_Enabled_1 As Boolean
    Public Option3_value_1 As Boolean
    Private Command2_Enable_1 As Boolean



    ''' <summary>
    ''' Copies the profile's program buffer into its whole-body buffer and writes the result to
    ''' write.tmp. The family, device and eMSG_ISPBoard strings pick a start offset Diff1: zero, the
    ''' rounded SPIBoardDataSize, or the rounded sum of SLBoardDataSize and SLBoardInfoSize. Then
    ''' CalBufferSize(SPIBoardProgramSize) bytes are copied so that program byte k lands at index k
    ''' + Diff1. eBufferProgram must already be filled, as LoadFileProgramSubProcedure3 does before
    ''' calling here.
    ''' </summary>
    Public Sub LoadProgramToWholeBodyTx(ByRef Profile As Public1.ProjectProfile)
        Dim Buf1 As String
        Dim Buf2 As String
        Dim Buf3 As String
        Dim j As Long
        Dim EndIndex As Long
        Dim Diff1 As Long

        Buf1 = Profile.eSelectWhichFamily
        Buf2 = Profile.eSelectWhichDevice
        Buf3 = Profile.eSelectWhichPartNo2
        ' Assigning Nothing to a Long gives zero, so a board string that no branch below matches
        ' leaves the copy unshifted.
        Diff1 = Nothing

        ' A family or device that no branch matches copies nothing, yet write.tmp is still saved
        ' with whatever the whole-body buffer already held.
        If Profile.eSelectWhichFamily = "DC6288" Then
            If Profile.eSelectWhichDevice = "DC6288FT" Or Profile.eSelectWhichDevice = "DC6288FO" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or Profile.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" _
                          Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                          Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                          Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                          Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                          Then
                    ' For the listed SLP board strings, the program is shifted past a region sized
                    ' for SL board data plus info, rounded with CalBufferSize in Base mode.
                    Diff1 = Public1.CalBufferSize(SLBoardDataSize + SLBoardInfoSize, EraseSizeEnum.Base)
                End If

                ' EndIndex is the last destination index. Worked example: if CalBufferSize returns
                ' 4 for the program size and Diff1 is 2, EndIndex is 4 + 2 - 1 = 5, and the loop
                ' writes indices 5, 4, 3, 2 from program bytes 3, 2, 1, 0.
                EndIndex = Public1.CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                ' The loop runs from the top index down to Diff1 and reads eBufferProgram(j -
                ' Diff1). The destination must hold at least EndIndex + 1 elements and the source
                ' at least the rounded program size, or indexing throws.
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            End If
            'For 6388
        ElseIf Profile.eSelectWhichFamily = "DC6388" Then
            If Profile.eSelectWhichDevice = "DC6388F30" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    ' Unlike the other devices of this family, this one shifts by the rounded
                    ' SPIBoardDataSize on the first board string instead of starting at zero. The
                    ' middle pair of board strings is not listed here, so it leaves Diff1 at zero.
                    Diff1 = CalBufferSize(SPIBoardDataSize, EraseSizeEnum.Base)
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                      Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(SPIBoardProgramSize, EraseSizeEnum.Base) + Diff1 - 1

                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6388FD" Or Profile.eSelectWhichDevice = "DC6388FL32" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(SLBoardDataSize + SLBoardInfoSize, EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(SPIBoardProgramSize, EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j


                'For 6688
            End If
        ElseIf Profile.eSelectWhichFamily = "DC6688" Then
            If Profile.eSelectWhichDevice = "DC6688BT" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or Profile.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                      Then
                    Diff1 = Public1.CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = Public1.CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688F2SPN" Or Profile.eSelectWhichDevice = "DC6688F2STR" Or Profile.eSelectWhichDevice = "DC6688F2SER" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(SPIBoardDataSize, EraseSizeEnum.Base)
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                      Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688F2T" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688FLT" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or Profile.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688FLP" Or Profile.eSelectWhichDevice = "DC6688FLE" Or Profile.eSelectWhichDevice = "DC6688FLX" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688F4SE" Then
                ' This device has no branch for the first board string or the middle pair, so only
                ' the SLP strings give a nonzero Diff1.
                If Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688FSE" Or Profile.eSelectWhichDevice = "DC6688FSB" Or Profile.eSelectWhichDevice = "DC6688FSX" Then
                ' Here the first board string and the middle pair both shift by the rounded
                ' SPIBoardDataSize. The next device branch uses the same rule.
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Profile.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or Profile.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If


                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688FST" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Profile.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or Profile.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If


                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688F2SEN" Or Profile.eSelectWhichDevice = "DC6688F2SCN" Then
                ' Only the middle pair and the SLP strings are listed. The first board string
                ' falls through with Diff1 at zero, which gives the same result as the middle
                ' pair.
                If Profile.eMSG_ISPBoard = "FT2232D TEST Rev1.0" Or Profile.eMSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j
            ElseIf Profile.eSelectWhichDevice = "DC6688FLB" Then
                If Profile.eMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j

            ElseIf Profile.eSelectWhichDevice = "DC6688F05S" Then
                ' As with the earlier device that has no first-board check, only the SLP strings
                ' move the copy away from index zero.
                If Profile.eMSG_ISPBoard = "DCT-SLP Rev3.3" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                     Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                     Or Profile.eMSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1

                For j = EndIndex To Diff1 Step -1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j - Diff1)
                Next j


            End If
        ElseIf Profile.eSelectWhichFamily = "DC6088" Then
            If Profile.eSelectWhichDevice = "DC6088F5" Then
                ' Here the copy has no offset, and its length is the global
                ' Public1.LastBufferProgramIndex rather than the profile's
                ' eLastBufferProgramIndex. Since the loop ends at that count minus one, a count of
                ' N copies bytes 0 to N - 1.
                For j = 0 To Public1.LastBufferProgramIndex - 1
                    Profile.eFile.eBufferWholeBodyTx(j) = Profile.eFile.eBufferProgram(j)
                Next j
            End If
        End If

        ' SaveFile receives the whole array, not just the copied range, and is called whichever
        ' branch ran.
        Public1.SaveFile("write.tmp", Public1.ProgramDirectoryPath, Profile.eFile.eBufferWholeBodyTx)

    End Sub
    ''' <summary>
    ''' Global-state twin of the profile overload. It applies the same family, device and board
    ''' table to Public1.SelectWhichFamily, SelectWhichDevice and MSG_ISPBoard, copies
    ''' Public1.BufferProgram into Public1.BufferWholeBodyTx, then saves write.tmp. A change to the
    ''' offset rules has to be made in both overloads to keep them giving the same layout.
    ''' </summary>
    Public Sub LoadProgramToWholeBodyTx()
        Dim Buf1 As String
        Dim Buf2 As String
        Dim Buf3 As String
        Dim j As Long
        Dim EndIndex As Long
        Dim Diff1 As Long

        Buf1 = Public1.SelectWhichFamily
        Buf2 = Public1.SelectWhichDevice
        Buf3 = Public1.SelectWhichPartNo2
        Diff1 = Nothing

        If Public1.SelectWhichFamily = "DC6288" Then
            If Public1.SelectWhichDevice = "DC6288FT" Or Public1.SelectWhichDevice = "DC6288FO" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "FT2232D TEST Rev1.0" Or Public1.MSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" _
                          Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                          Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                          Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                          Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                          Then
                    Diff1 = Public1.CalBufferSize(SLBoardDataSize + SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If

                EndIndex = Public1.CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                ' Same downward copy as the profile overload: destination index j takes program
                ' byte j - Diff1.
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            End If
            'For 6388
        ElseIf Public1.SelectWhichFamily = "DC6388" Then
            If Public1.SelectWhichDevice = "DC6388F30" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(SPIBoardDataSize, EraseSizeEnum.Base)
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                      Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(SPIBoardProgramSize, EraseSizeEnum.Base) + Diff1 - 1

                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6388FD" Or Public1.SelectWhichDevice = "DC6388FL32" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(SLBoardDataSize + SLBoardInfoSize, EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(SPIBoardProgramSize, EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j


                'For 6688
            End If
        ElseIf Public1.SelectWhichFamily = "DC6688" Then
            If Public1.SelectWhichDevice = "DC6688BT" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "FT2232D TEST Rev1.0" Or Public1.MSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                      Then
                    Diff1 = Public1.CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = Public1.CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688F2SPN" Or Public1.SelectWhichDevice = "DC6688F2STR" Or Public1.SelectWhichDevice = "DC6688F2SER" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(SPIBoardDataSize, EraseSizeEnum.Base)
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" _
                      Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688F2T" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688FLT" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "FT2232D TEST Rev1.0" Or Public1.MSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688FLP" Or Public1.SelectWhichDevice = "DC6688FLE" Or Public1.SelectWhichDevice = "DC6688FLX" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688F4SE" Then
                If Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688FSE" Or Public1.SelectWhichDevice = "DC6688FSB" Or Public1.SelectWhichDevice = "DC6688FSX" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Public1.MSG_ISPBoard = "FT2232D TEST Rev1.0" Or Public1.MSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If


                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688FST" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Public1.MSG_ISPBoard = "FT2232D TEST Rev1.0" Or Public1.MSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If


                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688F2SEN" Or Public1.SelectWhichDevice = "DC6688F2SCN" Then
                If Public1.MSG_ISPBoard = "FT2232D TEST Rev1.0" Or Public1.MSG_ISPBoard = "DCT-EDP Rev3.0" Then
                    Diff1 = 0
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j
            ElseIf Public1.SelectWhichDevice = "DC6688FLB" Then
                If Public1.MSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SPIBoardDataSize, Public1.EraseSizeEnum.Base)
                ElseIf Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                      Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1
                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j

            ElseIf Public1.SelectWhichDevice = "DC6688F05S" Then
                ' Only the SLP board strings shift this device; any other board copies from index
                ' zero.
                If Public1.MSG_ISPBoard = "DCT-SLP Rev3.3" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.2" _
                     Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.1" Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev3.0" _
                     Or Public1.MSG_ISPBoard = "DC6688SLP-USB Rev2.0" Then
                    Diff1 = CalBufferSize(Public2.SLBoardDataSize + Public2.SLBoardInfoSize, Public1.EraseSizeEnum.Base)
                End If
                EndIndex = CalBufferSize(Public2.SPIBoardProgramSize, Public1.EraseSizeEnum.Base) + Diff1 - 1

                For j = EndIndex To Diff1 Step -1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j - Diff1)
                Next j


            End If
        ElseIf Public1.SelectWhichFamily = "DC6088" Then
            ' Copies Public1.LastBufferProgramIndex bytes with no offset. The string overload of
            ' LoadFileProgramSubProcedure3 sets that count to the staged length just before
            ' calling here.
            If Public1.SelectWhichDevice = "DC6088F5" Then
                For j = 0 To Public1.LastBufferProgramIndex - 1
                    Public1.BufferWholeBodyTx(j) = Public1.BufferProgram(j)
                Next j
            End If
        End If

        ' Writes the global whole-body buffer; a family or device that no branch matches still
        ' produces the file.
        Public1.SaveFile("write.tmp", Public1.ProgramDirectoryPath, Public1.BufferWholeBodyTx)

    End Sub

    ''' <summary>
    ''' Loads only when the profile names a program file; an empty name leaves every buffer
    ''' untouched. The bytes already staged in NowBufferProgram, not the named file, are what gets
    ''' copied.
    ''' </summary>
    Public Sub StartLoadFile_1(ByRef Profile As ProjectProfile)
        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            LoadFileProgramSubProcedure3(Profile)
        End If

    End Sub
    ''' <summary>
    ''' Global version. The current SelectedFileNameProgram is passed through, and
    ''' LoadFileProgramSubProcedure3 writes it back unchanged.
    ''' </summary>
    Public Sub StartLoadFile_1()
        If Public1.SelectedFileNameProgram <> "" Then
            LoadFileProgramSubProcedure3(Public1.SelectedFileNameProgram)
        End If

    End Sub
    ''' <summary>
    ''' Reads a program file into NowBufferProgram. Returns 0 on success, or 1 when the flag byte
    ''' past the data is set, converted from the Byte result of LoadFileProgramSubProcedure2. For
    ''' .hex files the fill mode is first taken from the stored radio states: option 1 gives 0,
    ''' option 2 gives 1, option 3 gives 3, and none checked keeps the previous mode. An empty name
    ''' reads nothing and returns the Integer default 0.
    ''' </summary>
    Public Function LoadFile2NowBufferProgram(ByVal FileName1 As String) As Integer
        Dim Extension As String
        Dim OutputLoadFile2 As Integer

        ' Computed before the empty-name test. Path.GetExtension returns an empty string for an
        ' empty name, so the .hex test simply fails.
        Extension = Path.GetExtension(FileName1)
        If FileName1 <> "" Then

            If Extension.ToLower = ".hex" Then
                'But .tmp and .bin are two formats only for program
                If Option1_value_1 = True Then
                    Launch_Wizard.NowFillNotUsedByteProgram = 0
                ElseIf Option2_value_1 = True Then
                    Launch_Wizard.NowFillNotUsedByteProgram = 1
                ElseIf Option3_value_1 = True Then
                    Launch_Wizard.NowFillNotUsedByteProgram = 3
                End If
            End If
            ' Extensions other than .hex keep whatever mode was set before;
            ' LoadFileProgramSubProcedure2 then overrides it with 2 for .bin and .tmp.
            OutputLoadFile2 = LoadFileProgramSubProcedure2(FileName1, "Program")
        End If
        Return OutputLoadFile2

    End Function
    ''' <summary>
    ''' Rebuilds the combo from the first IndexA + 1 history entries; for example, IndexA 2 adds
    ''' BufferA(0), BufferA(1) and BufferA(2) in that order. A negative IndexA leaves the combo
    ''' empty and returns before the style is set.
    ''' </summary>
    Public Sub UpdateFileHistoryInComboBox(ByRef Combo As System.Windows.Forms.ComboBox, ByRef BufferA() As String, ByVal IndexA As Integer)
        Dim i As Integer
        Combo.Items.Clear()


        i = 0
        If IndexA < 0 Then
            Exit Sub
        End If


        Do While i <= IndexA
            Combo.Items.Add(BufferA(i))
            i = i + 1
        Loop
        ' Editable drop-down, unlike the single-entry list built by UpdateFileHistoryInComboBoxB.
        Combo.DropDownStyle = ComboBoxStyle.DropDown

    End Sub
    ''' <summary>
    ''' Replaces the list with one entry and makes the combo non-editable. CheckFile passes just the
    ''' file name without its folder.
    ''' </summary>
    Public Sub UpdateFileHistoryInComboBoxB(ByRef Combo As System.Windows.Forms.ComboBox, ByRef BufferA As String)
        Combo.Items.Clear()
        Combo.Items.Add(BufferA)
        Combo.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub
    ''' <summary>
    ''' Handles a pick from the history combo. The selected text becomes the file name and goes
    ''' through CheckFile with the program fill mode, Button_Enable False so a failure disables
    ''' CButton, and history update on. CheckFile changes SelectedIndex only while SF_Toggle is
    ''' False, so a call that reaches here from those changes does nothing.
    ''' </summary>
    Public Sub Combo1ClickProcess1(ByRef Combo As System.Windows.Forms.ComboBox, ByRef CButton As System.Windows.Forms.Button, ByRef Label As System.Windows.Forms.Label, ByRef OButton1 As System.Windows.Forms.RadioButton, ByRef OButton2 As System.Windows.Forms.RadioButton, ByRef OButton3 As System.Windows.Forms.RadioButton, ByRef BufferA() As String, ByRef IndexA As Integer, ByVal FileSize1 As Integer)
        Dim FileName1 As String

        If SF_Toggle = True Then
            FileName1 = CStr(Combo.SelectedItem)
            CheckFile(Combo, CButton, Label, OButton1, OButton2, OButton3, BufferA, IndexA, FileName1, "Program", FileSize1, Launch_Wizard.NowFillNotUsedByteProgram, False, True)
        End If
    End Sub
    ''' <summary>
    ''' Lets the user browse for a .hex or .bin program file and runs it through the same CheckFile
    ''' path as a combo pick, then sizes the combo with AutoSizeBox. Cancelling the dialog returns
    ''' with nothing changed.
    ''' </summary>
    Public Sub OpenFile1ClickProcess1(ByVal CommonDialog As OpenFileDialog, ByRef Combo As System.Windows.Forms.ComboBox, ByRef CButton As System.Windows.Forms.Button, ByRef Label As System.Windows.Forms.Label, ByRef OButton1 As System.Windows.Forms.RadioButton, ByRef OButton2 As System.Windows.Forms.RadioButton, ByRef OButton3 As System.Windows.Forms.RadioButton, ByRef BufferA() As String, ByRef IndexA As Integer, ByVal FileSize1 As Integer)
        Dim FileName1 As String


        ' A runtime error in any step below jumps to the label at the end, so the method returns
        ' without reporting it.
        On Error GoTo OpenFile1ClickProcess1NextCode
        CommonDialog.Filter = ""
        ' Two filter entries, hex first; with the default FilterIndex of 1 the dialog opens on hex
        ' files.
        CommonDialog.Filter = "Intel hex file (*.hex)|*.hex|Binary File (*.bin)|*.bin"

        ' The dialog refuses names of files that do not exist, and CheckFile checks again with
        ' Dir.
        CommonDialog.CheckFileExists = True
        CommonDialog.RestoreDirectory = False
        If CommonDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        FileName1 = CommonDialog.FileName
        CheckFile(Combo, CButton, Label, OButton1, OButton2, OButton3, BufferA, IndexA, FileName1, "Program", FileSize1, Launch_Wizard.NowFillNotUsedByteProgram, False, True)
        AutoSizeBox(Combo)

        Exit Sub
OpenFile1ClickProcess1NextCode:

    End Sub
    ''' <summary>
    ''' Checks a chosen file and updates the selection controls. Returns 1 when Dir finds no file
    ''' (after showing an error message), 2 for an empty name, 3 when CheckFile2 flags the size, and
    ''' 0 on success. On failure the combo selection is cleared and CButton takes Button_Enable. On
    ''' success the fill-byte radio buttons follow the extension, the combo is rebuilt and selected,
    ''' and CButton is enabled.
    ''' </summary>
    Public Function CheckFile(ByRef Combo As System.Windows.Forms.ComboBox, ByRef CButton As System.Windows.Forms.Button, ByRef Label As System.Windows.Forms.Label, ByRef OButton1 As System.Windows.Forms.RadioButton, ByRef OButton2 As System.Windows.Forms.RadioButton, ByRef OButton3 As System.Windows.Forms.RadioButton, ByRef BufferA() As String, ByRef IndexA As Integer, ByVal FileName As String, ByVal Message1 As String, ByVal FileSize As Integer, ByVal FillNotUsedByte As Integer, ByVal Button_Enable As Boolean, ByVal UpdateCombo As Boolean) As Integer
        Dim OutputCheckFile2 As Integer
        Dim Extension As String
        Dim ErrOption As Integer
        Dim ErrNumber As Integer

        On Error GoTo CheckFileErr
        ' Dir returns an empty string when nothing matches the path; this is how a missing file is
        ' detected here.
        If Dir(FileName) = "" Then
            Call DisplayErrMessage(ShowMsgMode, Message1 & " File not found !! ", sFile_SYS, ErrLineNo, 48, " Error ")
            ' SF_Toggle is lowered while the selection is cleared, so Combo1ClickProcess1 does
            ' nothing if this change reaches it, then raised again.
            SF_Toggle = False
            Combo.SelectedIndex = -1

            SF_Toggle = True
            CButton.Enabled = Button_Enable
            CheckFile = 1
            Exit Function
        End If
        If FileName = "" Then
            CheckFile = 2
            Exit Function
        End If
        ' CheckFile2 reads the file up to the rounded FileSize and returns 1 when the flag byte
        ' just past that size is set.
        OutputCheckFile2 = CheckFile2(FileName, Message1, FileSize)

        If OutputCheckFile2 = 1 Then
            SF_Toggle = False
            Combo.SelectedIndex = -1

            SF_Toggle = True
            CButton.Enabled = Button_Enable
            CheckFile = 3
            Exit Function
        End If


        Extension = Path.GetExtension(FileName)


        ' Only hex files enable the label and the three fill radio buttons. FillNotUsedByte 0
        ' checks the first, 1 the second and 3 the third. Any other value, such as the 2 set for
        ' .bin and .tmp files, falls back to the second.
        If Extension.ToLower = ".hex" Then
            Label.Enabled = True
            OButton1.Enabled = True
            OButton2.Enabled = True
            OButton3.Enabled = True
            If FillNotUsedByte = 0 Then
                OButton1.Checked = True
            Else
                If FillNotUsedByte = 1 Then
                    OButton2.Checked = True
                Else
                    If FillNotUsedByte = 3 Then
                        OButton3.Checked = True
                    Else
                        OButton2.Checked = True
                    End If
                End If
            End If

        Else
            ' Other extensions disable the fill controls; their checked state is left as it was.
            Label.Enabled = False
            OButton1.Enabled = False
            OButton2.Enabled = False
            OButton3.Enabled = False

        End If


        If UpdateCombo = True Then
            Dim OutputSearch As Integer


            ' The history array is searched for the name and reordered by ReorderArray, whose
            ' returned position is selected once the combo is rebuilt. BufferA and IndexA are
            ' passed by reference to both helpers, so the history shown comes from their state
            ' after reordering.
            OutputSearch = SearchStringArray(BufferA, IndexA, FileName)
            OutputSearch = ReorderArray(OutputSearch, BufferA, IndexA, FileName)
            UpdateFileHistoryInComboBox(Combo, BufferA, IndexA)
            ' Guard lowered so the programmatic selection does not run Combo1ClickProcess1's check
            ' again; it is raised again after both branches.
            SF_Toggle = False
            Combo.SelectedIndex = OutputSearch
        Else

            ' Without history update, the combo shows only the bare file name as its single entry,
            ' selected at index 0.
            UpdateFileHistoryInComboBoxB(Combo, Path.GetFileName(FileName))
            SF_Toggle = False
            Combo.SelectedIndex = 0
        End If


        SF_Toggle = True
        ' Success always enables CButton, whatever Button_Enable says; that flag applies only on
        ' the failure paths.
        CButton.Enabled = True
        CheckFile = 0
        Exit Function

CheckFileErr:
        ' FileErrors chooses the recovery. 0 retries the failing statement, 1 continues after it,
        ' 2 does nothing, and any other value keeps Err.Number locally and clears the error.
        ErrOption = FileErrors()
        Select Case ErrOption
            Case Is = 0
                Resume
            Case Is = 1
                Resume Next
            Case Is = 2

            Case Else
                ErrNumber = Err.Number
                Err.Clear()
        End Select

    End Function
    ''' <summary>
    ''' Size check made before loading. It reads the file with fill argument 0 into a buffer of
    ''' CalBufferSize(FileSize, 2) bytes and looks at the element at exactly that index, one past
    ''' the data. A nonzero value there returns 1, the same condition LoadFileProgramSubProcedure2
    ''' treats as a program file smaller than its spec size; otherwise it returns 0.
    ''' </summary>
    Public Function CheckFile2(ByVal FileName As String, ByVal Message1 As String, ByVal FileSize As Integer) As Integer

        Dim ReadBufferTmp() As Byte
        Dim FileSize1 As Long
        Dim OutputCheckFile2 As Integer

        ReadBufferTmp = ReadBinaryToBuffer(0, CalBufferSize(FileSize, 2), FileName, Message1)
        FileSize1 = CalBufferSize(FileSize, 2)
        If ReadBufferTmp(FileSize1) <> 0 Then
            OutputCheckFile2 = 1
        Else
            OutputCheckFile2 = 0
        End If

        Return OutputCheckFile2

    End Function
    ''' <summary>
    ''' Same check as CheckFile2, but FileSize is used as-is instead of being rounded by
    ''' CalBufferSize, so the flag is read at index FileSize.
    ''' </summary>
    Public Function CheckFile8(ByVal FileName As String, ByVal Message1 As String, ByVal FileSize As Integer) As Integer

        Dim ReadBufferTmp() As Byte
        Dim FileSize1 As Long
        Dim OutputCheckFile8 As Integer

        ReadBufferTmp = ReadBinaryToBuffer(0, FileSize, FileName, Message1)
        FileSize1 = FileSize
        If ReadBufferTmp(FileSize1) <> 0 Then
            OutputCheckFile8 = 1
        Else
            OutputCheckFile8 = 0
        End If

        Return OutputCheckFile8

    End Function
    ''' <summary>
    ''' Maps the stored radio states to a fill mode: option 1 gives 0, option 2 gives 1, option 3
    ''' gives 3. They are tested in that order, so the first True wins. With none set, the function
    ''' reaches its end and returns the Integer default 0.
    ''' </summary>
    Public Function NowProgramFillBytes() As Integer


        If Option1_value_1 = True Then

            Return 0

        ElseIf Option2_value_1 = True Then

            Return 1

        ElseIf Option3_value_1 = True Then


            Return 3

        End If

    End Function
    ''' <summary>
    ''' Reads a program file into NowBufferProgram. The fill mode in
    ''' Launch_Wizard.NowFillNotUsedByteProgram is passed to ReadBinaryToBuffer, and .bin and .tmp
    ''' files force it to 2, a change that stays after the call. Returns 1 and leaves
    ''' NowBufferProgram unchanged when the flag byte past the rounded program size is set;
    ''' otherwise returns 0. Message1 is only passed through to the reader.
    ''' </summary>
    Public Function LoadFileProgramSubProcedure2(ByVal FileName1 As String, ByVal Message1 As String) As Byte
        Dim k As Long
        Dim BufferTmp() As Byte
        Dim NTCrc1 As Long
        Dim Extension As String

        Extension = Path.GetExtension(FileName1)
        If Extension.ToLower = ".bin" Or Extension.ToLower = ".tmp" Then
            Launch_Wizard.NowFillNotUsedByteProgram = 2
        End If

        ' The read size and the flag index both come from CalBufferSize(NowProgSize, 2), so the
        ' returned buffer must reach one element beyond the data.
        BufferTmp = ReadBinaryToBuffer(Launch_Wizard.NowFillNotUsedByteProgram, CalBufferSize(Launch_Wizard.NowProgSize, 2), FileName1, Message1)
        NTCrc1 = CalBufferSize(Launch_Wizard.NowProgSize, 2)

        'PA2SS1- Program File Size is less than Spec Size
        If BufferTmp(NTCrc1) <> 0 Then
            Return 1
        End If

        ' A nonzero spec size stages exactly NTCrc1 bytes; for example, a rounded size of 8 gives
        ' a NowBufferProgram with indices 0 to 7. A zero spec size stages a single-element array,
        ' so the later copies move one byte.
        If Launch_Wizard.NowProgSize <> 0 Then
            ReDim NowBufferProgram(NTCrc1 - 1)
            For k = 0 To NTCrc1 - 1 Step 1
                NowBufferProgram(k) = BufferTmp(k)
            Next k
        Else
            ReDim NowBufferProgram(0)

        End If

        Return 0

    End Function
    ''' <summary>
    ''' Commits the staged bytes to the profile. eBufferProgram must be filled and program.tmp
    ''' written before LoadProgramToWholeBodyTx runs, because that method reads this buffer.
    ''' eLastBufferProgramIndex holds the element count, not the last index, and the loop stops at
    ''' count minus one, so eBufferProgram must be at least that long. The checksum, the
    ''' UpdateFileNameProgram flag and the fill mode used for the read are recorded afterwards.
    ''' </summary>
    Public Sub LoadFileProgramSubProcedure3(ByRef Profile As Public1.ProjectProfile)

        Dim i As Long
        ' Length on an array that was never staged (Nothing) throws, so
        ' LoadFileProgramSubProcedure2 must have succeeded at least once before this runs.
        Profile.eFile.eLastBufferProgramIndex = NowBufferProgram.Length
        For i = 0 To Profile.eFile.eLastBufferProgramIndex - 1
            Profile.eFile.eBufferProgram(i) = NowBufferProgram(i)

        Next i

        'Write data from BufferProgram to file "program.tmp"
        Public1.SaveFile("program.tmp", Public1.ProgramDirectoryPath, Profile.eFile.eBufferProgram)

        ' Only element 1 of the checksum array is taken from the wizard.
        Profile.eMVC.eCheckSum(1) = Launch_Wizard.NowCheckSum(1)

        LoadProgramToWholeBodyTx(Profile)

        ' The flag records only whether the profile names a file; StartLoadFile_1 calls here only
        ' when it does, so on that path it becomes True.
        If Profile.eFile.eSelectedFileNameProgram <> "" Then
            UpdateFileNameProgram = True
        Else
            UpdateFileNameProgram = False
        End If

        ' Stores the fill mode that was in effect during the read, which is 2 if the file was .bin
        ' or .tmp.
        Profile.eFile.eFillNotUsedByteProgram = Launch_Wizard.NowFillNotUsedByteProgram
    End Sub
    ''' <summary>
    ''' Global twin of the profile overload with one addition: after the copy it stores FileName1 as
    ''' Public1.SelectedFileNameProgram, so UpdateFileNameProgram follows the name passed in. The
    ''' fill mode is stored in FillNotUsedByteProgramOld.
    ''' </summary>
    Public Sub LoadFileProgramSubProcedure3(ByVal FileName1 As String)
        Dim i As Long
        Public1.LastBufferProgramIndex = NowBufferProgram.Length
        For i = 0 To Public1.LastBufferProgramIndex - 1
            Public1.BufferProgram(i) = NowBufferProgram(i)

        Next i
        'Write data from BufferProgram to file "program.tmp"

        Public1.SaveFile("program.tmp", Public1.ProgramDirectoryPath, Public1.BufferProgram)

        Public1.CheckSum(1) = Launch_Wizard.NowCheckSum(1)

        ' Must come after the copy into Public1.BufferProgram, since that is the buffer
        ' LoadProgramToWholeBodyTx reads.
        LoadProgramToWholeBodyTx()

        Public1.SelectedFileNameProgram = FileName1
        If Public1.SelectedFileNameProgram <> "" Then

            UpdateFileNameProgram = True

        Else

            UpdateFileNameProgram = False

        End If

        Public1.FillNotUsedByteProgramOld = Launch_Wizard.NowFillNotUsedByteProgram
    End Sub
    ''' <summary>
    ''' Copies the visibility, enabled state and checked state of two fill-byte radio buttons into
    ''' the module fields that NowProgramFillBytes and LoadFile2NowBufferProgram read. The third
    ''' option's fields are not touched, so Option3_value_1 keeps its earlier value. If it was True
    ''' and both captured buttons are unchecked, mode 3 is still chosen.
    ''' </summary>
    Public Sub CfgPage_Store_ProgFillByte(ByVal radioBtn0 As System.Windows.Forms.RadioButton, ByVal radioBtn1 As System.Windows.Forms.RadioButton)

        Option1_Visible_1 = radioBtn0.Visible
        Option1_Enabled_1 = radioBtn0.Enabled
        Option1_value_1 = radioBtn0.Checked

        Option2_Visible_1 = radioBtn1.Visible
        Option2_Enabled_1 = radioBtn1.Enabled
        Option2_value_1 = radioBtn1.Checked

    End Sub
    ''' <summary>
    ''' Chooses the next wizard page from the family, device, part and flash-size strings held by
    ''' Launch_Wizard. For parts with a size check, each part lists one or two flash-size strings
    ''' that send it to "9" and clear NowSelectedFileNameData; any other size sends it to "8" and
    ''' keeps the data file name. Some devices always go to "8" or always to "9", and the last
    ''' family goes to "10". A combination that no branch matches leaves WizardIndex as it was.
    ''' </summary>
    Public Sub SelectProgNextStep()
        ' $KC=Wizard Next 1->2 Programming

        Dim Label9Caption As String
        Dim Label9Caption_Family As String

        Label9Caption_Family = Launch_Wizard.NowSelectWhichFamily
        Label9Caption = Launch_Wizard.NowSelectWhichDevice
        Dim DeviceNType As String
        DeviceNType = Launch_Wizard.NowSelectWhichPartNo2
        Dim FlashSize As String
        FlashSize = Launch_Wizard.NowSelectFlashSize

        If Label9Caption_Family = "DC6288" Then
            If Label9Caption = "DC6288FT" Then
                If DeviceNType = "DC6288FT32" Then
                    ' Example of the size rule: with FlashSize "31" or "31.5" this part goes to
                    ' "9" with the data file name cleared; with "16" it goes to "8" and the data
                    ' file name is kept.
                    If FlashSize = "31.5" Or FlashSize = "31" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                ElseIf DeviceNType = "DC6288FT16" Then
                    If FlashSize = "16" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                ElseIf DeviceNType = "DC6288FT8" Then
                    If FlashSize = "8" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                End If

            ElseIf Label9Caption = "DC6288FO" Then
                If DeviceNType = "DC6288FO32(TC_12)" Then
                    If FlashSize = "31.5" Or FlashSize = "31" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                End If
            End If
        ElseIf Label9Caption_Family = "DC6388" Then
            If Label9Caption = "DC6388F30" Then
                ' This device goes to "8" for every part and size.
                Launch_Wizard.WizardIndex = "8"
            ElseIf Label9Caption = "DC6388FL32" Then
                If DeviceNType = "DC6388FL32A" Then
                    If FlashSize = "32" Or FlashSize = "31.5" Then

                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"

                    End If
                End If
            ElseIf Label9Caption = "DC6388FD" Then
                ' Case labels must match the part strings exactly, including the slash and
                ' parenthesis suffixes; a part that no label matches sets no index.
                Select Case DeviceNType
                    Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                        If FlashSize = "95.5" Or FlashSize = "95" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6388FD32A4", "DC6388FD32D4"
                        If FlashSize = "31.5" Or FlashSize = "31" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6388FD16T4/A4", "DC6388FD16D4"
                        If FlashSize = "16" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6388FD8T4/A4"

                        If FlashSize = "8" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                End Select
            End If

        ElseIf Label9Caption_Family = "DC6688" Then

            If Label9Caption = "DC6688BT" Then
                If DeviceNType = "DC6688BT96UZ" Then
                    If FlashSize = "95.5" Or FlashSize = "95" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                ElseIf DeviceNType = "DC6688BT32UL" Then
                    If FlashSize = "31.5" Or FlashSize = "31" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"

                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                End If


            ElseIf Label9Caption = "DC6688FLP" Then
                If DeviceNType = "DC6688FL96P(TC_A4)" Then
                    If FlashSize = "95.5" Or FlashSize = "95" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                ElseIf DeviceNType = "DC6688FL64P" Then
                    If FlashSize = "64" Or FlashSize = "63.5" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                ElseIf DeviceNType = "DC6688FL48P" Then
                    If FlashSize = "48" Then
                        Launch_Wizard.NowSelectedFileNameData = ""
                        Launch_Wizard.WizardIndex = "9"
                    Else
                        Launch_Wizard.WizardIndex = "8"
                    End If
                End If

            ElseIf Label9Caption = "DC6688F2SPN" Or Label9Caption = "DC6688F2STR" Or Label9Caption = "DC6688F2SER" Then
                Launch_Wizard.WizardIndex = "8"
            ElseIf Label9Caption = "DC6688FLT" Then
                Select Case DeviceNType
                    Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL96TE/TET"
                        If FlashSize = "95.5" Or FlashSize = "95" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL64TT/TH", "DC6688FL64TE/TET"
                        If FlashSize = "64" Or FlashSize = "63.5" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL48T/TT"
                        If FlashSize = "48" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL32TH6(ES_B6)", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                        If FlashSize = "31.5" Or FlashSize = "31" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL16TT", "DC6688FL16TK/TV"
                        If FlashSize = "16" Then

                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                End Select

            ElseIf Label9Caption = "DC6688FLE" Then
                Select Case DeviceNType
                    Case "DC6688FL96E/ET"
                        If FlashSize = "95.5" Or FlashSize = "95" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL64E/ET/EE/EET"
                        If FlashSize = "64" Or FlashSize = "63.5" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL48E/ET"
                        If FlashSize = "48" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL32E/ET"
                        ' This part accepts "32" and "31.5", while other parts of this size accept
                        ' "31.5" and "31", so FlashSize "31" sends this one to "8".
                        If FlashSize = "32" Or FlashSize = "31.5" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If
                    ' This part has no size test and always goes to "8".
                    Case "DC6688FL16E/ET"
                        Launch_Wizard.WizardIndex = "8"
                End Select

            ElseIf Label9Caption = "DC6688F4SE" Then
                ' Always "9": the data file name is cleared without looking at part or size.
                Launch_Wizard.NowSelectedFileNameData = ""
                Launch_Wizard.WizardIndex = "9"
            ElseIf Label9Caption = "DC6688F2SEN" Or Label9Caption = "DC6688F2T" Or Label9Caption = "DC6688F2SCN" _
                            Or Label9Caption = "DC6688F05S" Then
                Launch_Wizard.NowSelectedFileNameData = ""
                Launch_Wizard.WizardIndex = "9"
            ElseIf Label9Caption = "DC6688FST" Or Label9Caption = "DC6688FLB" Or Label9Caption = "DC6688FSX" _
                            Or Label9Caption = "DC6688FSB" Or Label9Caption = "DC6688FSE" Then
                ' These five devices always go to "8", keeping the data file name.
                Launch_Wizard.WizardIndex = "8"

            ElseIf Label9Caption = "DC6688FLX" Then
                ' Only two parts are listed; any other part of this device leaves WizardIndex
                ' unchanged.
                Select Case DeviceNType
                    Case "DC6688FL64X/XE"

                        If FlashSize = "64" Or FlashSize = "63.5" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                    Case "DC6688FL48X"
                        If FlashSize = "48" Then
                            Launch_Wizard.NowSelectedFileNameData = ""
                            Launch_Wizard.WizardIndex = "9"
                        Else
                            Launch_Wizard.WizardIndex = "8"
                        End If

                End Select

            End If
        ElseIf Label9Caption_Family = "DC6088" Then
            If Label9Caption = "DC6088F5" Then
                ' This family goes straight to "10" and also clears the data file name; other
                ' devices of this family set nothing.
                Launch_Wizard.NowSelectedFileNameData = ""
                Launch_Wizard.WizardIndex = "10"
            End If

        End If

    End Sub
End Module
