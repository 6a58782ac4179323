' Keeps the program's settings file and its recent-file lists in step, and reads a calibration
' flag from a small binary file. SaveSettingsA writes the whole settings file as label lines, each
' followed by a value, plus four recent-file sections. Each section holds a label, a top index and
' ten entries. GetSettingsA, GetSettingsB, GetSettingsC and GetSettings_OperatingMode read parts
' of that file back into shared module state, while SaveSettingsB rewrites only four values in an
' existing file. SearchStringArray and ReorderArray work as a pair: the first finds where a file
' name sits in a ten-slot list, and the second moves it to slot 0.
Partial Module Public1



    ''' <summary>
    ''' Returns 1 when the third byte of the file is nonzero and 0 otherwise, so a missing file or
    ''' one shorter than three bytes counts as 0.
    ''' </summary>
    Public Function CheckCalibrateStatus(ByVal FileName As String) As Integer
        Dim FileBytes(2) As Byte
        Dim Index As Long
        For Index = 0 To 2
            FileBytes(Index) = 0
        Next
        If System.IO.File.Exists(FileName) Then FileBytes = My.Computer.FileSystem.ReadAllBytes(FileName)
        ' ReadAllBytes returns exactly the file's length, so for a one-byte file FileBytes(2)
        ' would be out of range; ReDim Preserve pads the array to three bytes with zeros, which
        ' read as status 0.
        If FileBytes.Length < 3 Then ReDim Preserve FileBytes(2)
        If FileBytes(2) = 0 Then
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Moves FileName, or the entry already at Index, to slot 0 of a ten-slot list and shifts slots
    ''' 0 to Index-1 down by one. Index is the position SearchStringArray returned, and
    ''' RecentFileIndex is the highest filled slot, which grows here when a new name is added.
    ''' Returns 0 for any non-negative Index, because the loop counts it down to 0.
    ''' </summary>
    Public Function ReorderArray(ByVal Index As Integer, ByRef RecentFileBuffer() As String, ByRef RecentFileIndex As Integer, ByVal FileName As String) As Integer
        Dim FirstEntry As String
        ' Index 10 means the name was not found in a full list; the shift overwrites slot 9, so
        ' the oldest entry drops out.
        If Index > 9 Then
            Index = 9
            FirstEntry = FileName
        ElseIf Index > RecentFileIndex Then
            RecentFileIndex = Index
            FirstEntry = FileName
        Else
            FirstEntry = RecentFileBuffer(Index)
        End If
        Do While Index > 0
            RecentFileBuffer(Index) = RecentFileBuffer(Index - 1)
            Index = Index - 1
        Loop
        RecentFileBuffer(0) = FirstEntry
        Return Index
    End Function

    ''' <summary>
    ''' Searches slots 0 through RecentFileIndex, capped at 9, for an entry equal to FileName.
    ''' Returns the match position, or RecentFileIndex+1 when there is no match, which is 10 for a
    ''' full list; ReorderArray tells these cases apart by comparing the result with 9 and with
    ''' RecentFileIndex.
    ''' </summary>
    Public Function SearchStringArray(ByRef RecentFileBuffer() As String, ByVal RecentFileIndex As Integer, ByVal FileName As String) As Integer
        Dim Index As Integer = 0
        ' RecentFileIndex is ByVal, so raising it here only turns the inclusive top slot into a
        ' loop bound and leaves the caller's value unchanged. With -1 the loop does not run and 0
        ' is returned.
        RecentFileIndex = RecentFileIndex + 1
        Do While Index <= 9 And Index < RecentFileIndex
            If FileName = RecentFileBuffer(Index) Then
                Exit Do
            End If
            Index = Index + 1
        Loop
        Return Index
    End Function

    Public Sub SaveSettingsA(ByVal FileName As String)
        ' Every file routine here switches the current drive and folder to the application folder
        ' first, so a relative FileName resolves there.
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        ' Writes the whole file in UTF-16 and replaces any existing file; SaveSettingsB writes
        ' back with the same encoding. The recent-file sections must keep the layout of label,
        ' index, then exactly ten entries, because GetSettingsA reads the ten lines after the
        ' index by position rather than by label.
        Dim Writer As New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Unicode)
        With Writer
            .WriteLine("Recent Project File:")
            .WriteLine(RecentProjectIndex)
            .WriteLine(RecentProjectBuffer(0))
            .WriteLine(RecentProjectBuffer(1))
            .WriteLine(RecentProjectBuffer(2))
            .WriteLine(RecentProjectBuffer(3))
            .WriteLine(RecentProjectBuffer(4))
            .WriteLine(RecentProjectBuffer(5))
            .WriteLine(RecentProjectBuffer(6))
            .WriteLine(RecentProjectBuffer(7))
            .WriteLine(RecentProjectBuffer(8))
            .WriteLine(RecentProjectBuffer(9))
            .WriteLine("")
            .WriteLine("Recent Program File:")
            .WriteLine(RecentProgramFileIndex)
            .WriteLine(RecentProgramFileBuffer(0))
            .WriteLine(RecentProgramFileBuffer(1))
            .WriteLine(RecentProgramFileBuffer(2))
            .WriteLine(RecentProgramFileBuffer(3))
            .WriteLine(RecentProgramFileBuffer(4))
            .WriteLine(RecentProgramFileBuffer(5))
            .WriteLine(RecentProgramFileBuffer(6))
            .WriteLine(RecentProgramFileBuffer(7))
            .WriteLine(RecentProgramFileBuffer(8))
            .WriteLine(RecentProgramFileBuffer(9))
            .WriteLine("")
            .WriteLine("Recent Data File:")
            .WriteLine(RecentDataFileIndex)
            .WriteLine(RecentDataFileBuffer(0))
            .WriteLine(RecentDataFileBuffer(1))
            .WriteLine(RecentDataFileBuffer(2))
            .WriteLine(RecentDataFileBuffer(3))
            .WriteLine(RecentDataFileBuffer(4))
            .WriteLine(RecentDataFileBuffer(5))
            .WriteLine(RecentDataFileBuffer(6))
            .WriteLine(RecentDataFileBuffer(7))
            .WriteLine(RecentDataFileBuffer(8))
            .WriteLine(RecentDataFileBuffer(9))
            .WriteLine("")
            .WriteLine("Recent Customer Info File:")
            .WriteLine(RecentCustomFileIndex)
            .WriteLine(RecentCustomFileBuffer(0))
            .WriteLine(RecentCustomFileBuffer(1))
            .WriteLine(RecentCustomFileBuffer(2))
            .WriteLine(RecentCustomFileBuffer(3))
            .WriteLine(RecentCustomFileBuffer(4))
            .WriteLine(RecentCustomFileBuffer(5))
            .WriteLine(RecentCustomFileBuffer(6))
            .WriteLine(RecentCustomFileBuffer(7))
            .WriteLine(RecentCustomFileBuffer(8))
            .WriteLine(RecentCustomFileBuffer(9))
            .WriteLine("")
            ' Selection 3 writes two empty lines in place of the LPT label and address. A later
            ' GetSettingsB then finds no address label and stops before reading the buzzer, IC
            ' program and trim values.
            If SelectWhichLPT <> 3 Then
                .WriteLine(SettingLPTAddress)
                .WriteLine(Hex(LPTAddr(SelectWhichLPT)))
            Else
                .WriteLine("")
                .WriteLine("")
            End If
            .WriteLine("")
            .WriteLine(SETTINGS_Buzzer)
            .WriteLine(Buzzer_Val)
            .WriteLine("")
            .WriteLine(SETTINGS_ICProg)
            .WriteLine(IC_Program)
            .WriteLine("")
            .WriteLine(SETTINGS_NumDevice)
            .WriteLine(Tot_Dev)
            .WriteLine("")
            .WriteLine(SETTINGS_OM)
            .WriteLine(CStr(iOperatingMode))
            .WriteLine("")
            .WriteLine(SETTINGS_Family)
            .WriteLine(Launch_Wizard.NowSelectWhichFamily)
            .WriteLine("")
            .WriteLine(SETTINGS_Device)
            .WriteLine(Launch_Wizard.NowSelectWhichDevice)
            .WriteLine("")
            .WriteLine(SETTINGS_PartNo)
            .WriteLine(Launch_Wizard.NowSelectWhichPartNo2)
            .WriteLine("")
            .WriteLine(SETTINGS_ProgramFlashSize)
            .WriteLine(Launch_Wizard.NowSelectFlashSize)
            .WriteLine("")
            .WriteLine(SETTINGS_ISPBoard)
            .WriteLine(Launch_Wizard.NowMSG_ISPBoard)
            .WriteLine("")
            .WriteLine(SETTINGS_CLK)
            .WriteLine(Launch_Wizard.NowSelectWhichFrequency)
            .WriteLine("")
            .WriteLine(SETTINGS_ProgramMemory)
            .WriteLine(Launch_Wizard.NowSelectedFileNameProgram)
            .WriteLine("")
            .WriteLine(SETTINGS_ProgramUnused)
            .WriteLine(Launch_Wizard.NowFillNotUsedByteProgram)
            .WriteLine("")
            .WriteLine(SETTINGS_DataMemory)
            .WriteLine(Launch_Wizard.NowSelectedFileNameData)
            .WriteLine("")
            .WriteLine(SETTINGS_DataUnused)
            .WriteLine(Launch_Wizard.NowFillNotUsedByteData)
            .WriteLine("")
            .WriteLine(SETTINGS_CustomInfo)
            .WriteLine(Launch_Wizard.NowSelectedFileNameCustom)
            .WriteLine("")
            .WriteLine(SETTINGS_ProgramLock)
            .WriteLine(Launch_Wizard.NowSelectProgramLock)
            .WriteLine("")
            .WriteLine(SETTINGS_DataLock)
            .WriteLine(Launch_Wizard.NowSelectDataLock)
            .WriteLine("")
            .WriteLine(SETTINGS_TrimType)
            .WriteLine(Trim_Method)
            .Close()
        End With
    End Sub

    ''' <summary>
    ''' Updates only the buzzer, IC program, device count and trim type values in an existing
    ''' settings file and keeps every other line. The file is rewritten only when all four labels
    ''' are found, so a file missing any of them is left untouched.
    ''' </summary>
    Public Sub SaveSettingsB(ByVal FileName As String)
        Dim Lines(1) As String
        Dim LineIndex As Integer
        Dim BuzzerText As String = ""
        Dim ICProgText As String = ""
        Dim TotDevText As String = ""
        Dim TrimText As String = ""
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        Lines = System.IO.File.ReadAllLines(FileName)
        If Not ProjectSetting.SearchText2(Lines, SETTINGS_Buzzer, BuzzerText, LineIndex) Then Exit Sub
        ' Assigning to Lines(LineIndex) replaces only the value line found for the label, so the
        ' label and the lines around it stay in place.
        Lines(LineIndex) = Buzzer_Val
        If Not ProjectSetting.SearchText2(Lines, SETTINGS_ICProg, ICProgText, LineIndex) Then Exit Sub
        Lines(LineIndex) = IC_Program
        If Not ProjectSetting.SearchText2(Lines, SETTINGS_NumDevice, TotDevText, LineIndex) Then Exit Sub
        Lines(LineIndex) = Tot_Dev
        If Not ProjectSetting.SearchText2(Lines, SETTINGS_TrimType, TrimText, LineIndex) Then Exit Sub
        Lines(LineIndex) = Trim_Method
        System.IO.File.WriteAllLines(FileName, Lines, System.Text.Encoding.Unicode)
    End Sub

    Public Sub GetSettings_OperatingMode(ByVal FileName As String)
        Dim Lines(1) As String
        Dim LineIndex As Integer
        Dim ModeText As String = ""
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        Lines = System.IO.File.ReadAllLines(FileName)
        ' A missing label sets operating mode 1; a value that is not a whole number makes CInt
        ' throw.
        If Not ProjectSetting.SearchText2(Lines, SETTINGS_OM, ModeText, LineIndex) Then
            iOperatingMode = 1
        Else
            iOperatingMode = CInt(ModeText)
        End If
    End Sub

    ''' <summary>
    ''' Loads the four recent-file lists: each label search fills that section's top index, and the
    ''' following ten lines fill the slots in order. A missing label stops loading there, so the
    ''' later lists are not read.
    ''' </summary>
    Public Sub GetSettingsA(ByVal FileName As String)
        Dim Lines(1) As String
        Dim LineIndex, Index As Integer
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        Lines = System.IO.File.ReadAllLines(FileName)
        If Not ProjectSetting.SearchText2(Lines, "Recent Project File:", RecentProjectIndex, LineIndex) Then Exit Sub
        For Index = 0 To 9
            ' Incrementing before reading relies on LineIndex being the index line, so slot 0 gets
            ' the first line after it.
            LineIndex = LineIndex + 1
            RecentProjectBuffer(Index) = Lines(LineIndex)
        Next
        If Not ProjectSetting.SearchText2(Lines, "Recent Program File:", RecentProgramFileIndex, LineIndex) Then Exit Sub
        For Index = 0 To 9
            LineIndex = LineIndex + 1
            RecentProgramFileBuffer(Index) = Lines(LineIndex)
        Next
        If Not ProjectSetting.SearchText2(Lines, "Recent Data File:", RecentDataFileIndex, LineIndex) Then Exit Sub
        For Index = 0 To 9
            LineIndex = LineIndex + 1
            RecentDataFileBuffer(Index) = Lines(LineIndex)
        Next
        If Not ProjectSetting.SearchText2(Lines, "Recent Customer Info File:", RecentCustomFileIndex, LineIndex) Then Exit Sub
        For Index = 0 To 9
            LineIndex = LineIndex + 1
            RecentCustomFileBuffer(Index) = Lines(LineIndex)
        Next
    End Sub

    ''' <summary>
    ''' Reads the LPT address, buzzer and IC program values, then the trim type through
    ''' ProjectSetting when bEnable is True. Each step runs only if the label before it was found,
    ''' so a file without the LPT address label loads none of them.
    ''' </summary>
    Public Sub GetSettingsB(ByVal FileName As String, ByVal bEnable As Boolean)
        Dim AddressText As String = ""
        Dim Lines(1) As String
        Dim LineIndex As Integer
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        Lines = System.IO.File.ReadAllLines(FileName)
        If Not ProjectSetting.SearchText2(Lines, SettingLPTAddress, AddressText, LineIndex) Then Exit Sub
        ' Whatever port was selected before, the loaded address always goes into slot 0, and slot
        ' 0 becomes the selection.
        SelectWhichLPT = 0
        LPTAddr(SelectWhichLPT) = Hex2Bin(AddressText)
        If Not ProjectSetting.SearchText2(Lines, SETTINGS_Buzzer, Buzzer_Val, LineIndex) Then Exit Sub
        If Not ProjectSetting.SearchText2(Lines, SETTINGS_ICProg, IC_Program, LineIndex) Then Exit Sub
        If bEnable Then ProjectSetting.Select_TrimType_PS2(Lines)
    End Sub

    ''' <summary>
    ''' Reads the device count straight into Tot_Dev and ignores the search result, so unlike
    ''' GetSettings_OperatingMode there is no early exit and no default.
    ''' </summary>
    Public Sub GetSettingsC(ByVal FileName As String)
        Dim Lines(1) As String
        Dim LineIndex As Integer
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        Lines = System.IO.File.ReadAllLines(FileName)
        ProjectSetting.SearchText2(Lines, SETTINGS_NumDevice, Tot_Dev, LineIndex)
    End Sub

End Module
