''' <summary>
''' Saves a project description as a UTF-16 text file of header/value line pairs, and reads such a
''' description back into global selection variables. On save, SaveProjectSettings picks the 5.1.0
''' or the 5.0.0 layout by comparing MeSW_Ver with 7.1.0. It then copies the selected program, data
''' and customer files next to the project file and records their names in FileInfo. On load, the
''' *_PS routines read a file by path through SearchText, while the *_PS2/_PS3 functions search an
''' array of lines already read, through SearchText2. Overwrite_Settings can rewrite value lines in
''' that array before they are parsed.
''' </summary>
Module ProjectSetting

    ''' <summary>
    ''' Used as a plain string prefix when stored file paths are rebased, so it must already end
    ''' with a path separator.
    ''' </summary>
    Public ProjectFilePath As String
    Public ProjectFileName As String
    Public OpenMode As Boolean
    '以下為新版統一為改變格式方程式，可以以關鍵字抓取行號、內容
    Public Function CheckSW_RevValid(ByVal sNow_Rev As String, ByVal sTarget_Rev As String) As Boolean
        ' Each string must have at least three dot-separated integer parts; CInt throws on a
        ' non-numeric part, and a missing part throws on indexing.
        Dim sP1() = Split(sNow_Rev, ".")
        Dim sP2() = Split(sTarget_Rev, ".")
        ' System.Version compares the fields numerically in order, so "10.0.0" >= "7.1.0" is True,
        ' where a string comparison would give False; "7.0.9" against "7.1.0" gives False.
        If New Version(CInt(sP1(0)), CInt(sP1(1)), CInt(sP1(2))) >= New Version(CInt(sP2(0)), CInt(sP2(1)), CInt(sP2(2))) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' FileInfo collects the bare names of every file written or copied, from index 1 upward. Index
    ''' 0 is never set here, and the array's upper bound ends equal to the number of files recorded.
    ''' </summary>
    Public Sub SaveProjectSettings(ByVal FileName As String, ByRef FileInfo() As String)
        Dim i As Integer = 0
        Dim WhichPath As String = GetFilepath(FileName)
        Dim FileIsWhat As String = System.IO.Path.GetFileName(FileName)

        ' At or above 7.1.0 the longer 5.1.0 layout is written, which adds the SLP Version, Total
        ' Devices and Trim Type entries; older versions get the 5.0.0 layout.
        If CheckSW_RevValid(MeSW_Ver, "7.1.0") Then
            SaveP_Rev5_1_0(WhichPath & FileIsWhat)
        Else
            SaveP_Rev5_0_0(WhichPath & FileIsWhat)
        End If
        ' For example, with a program file and a data file selected, i reaches 3, and
        ' FileInfo(1..3) hold the project, program and data names.
        i += 1
        ReDim Preserve FileInfo(i)
        FileInfo(i) = FileIsWhat

        ' An empty selection means no file of that kind is copied or listed. The same rule applies
        ' to the data and customer files below.
        If SelectedFileNameProgram <> "" Then
            '復製檔案
            FileCopy_Renamed(SelectedFileNameProgram, WhichPath)

            i += 1
            ReDim Preserve FileInfo(i)
            FileInfo(i) = System.IO.Path.GetFileName(SelectedFileNameProgram)
        End If

        If SelectedFileNameData <> "" Then
            '復製檔案
            FileCopy_Renamed(SelectedFileNameData, WhichPath)

            i += 1
            ReDim Preserve FileInfo(i)
            FileInfo(i) = System.IO.Path.GetFileName(SelectedFileNameData)
        End If

        If SelectedFileNameCustom <> "" Then
            '復製檔案
            FileCopy_Renamed(SelectedFileNameCustom, WhichPath)

            i += 1
            ReDim Preserve FileInfo(i)
            FileInfo(i) = System.IO.Path.GetFileName(SelectedFileNameCustom)
        End If

        ' Directory.tmp is copied from the application folder in every UI_Mode(0) except "/EMT".
        If UI_Mode(0) <> "/EMT" Then
            FileCopy_Renamed(My.Application.Info.DirectoryPath & "\Directory.tmp", WhichPath)
        End If
        ' Leaves the current drive and directory at the application folder whichever folder the
        ' project was saved to, so later relative paths resolve there.
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
    End Sub
    ''' <summary>
    ''' Returns the line after the first element that starts with sA, because the save routines
    ''' write each value on the line after its header. LineNo receives the index of that value line
    ''' so a caller can overwrite it in place. When nothing matches, LineNo is -1, sB is left
    ''' unchanged and the result is False.
    ''' </summary>
    Public Function SearchText2(ByRef sF() As String, ByVal sA As String, ByRef sB As String, ByRef LineNo As Integer) As Boolean
        LineNo = -1
        Dim nowLine As Integer = -1
        For i As Integer = 0 To sF.Length - 1
            ' This is a prefix match, so a key such as "Unused Bytes Filled Value (Program Flash
            ' Memory):" also matches the saved header, which ends in ": " with a trailing space.
            If sF(i).StartsWith(sA) Then
                nowLine = i
                Exit For
            End If
        Next

        If nowLine <> -1 Then
            nowLine += 1
            sB = sF(nowLine)
            LineNo = nowLine
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' This reader and the similar ones below change their global only when the key is found, so a
    ''' missing entry keeps the value that was there before.
    ''' </summary>
    Public Sub Load_Family_PS(ByVal FileName As String)
        Dim sTemp As String = ""
        If SearchText(FileName, "Family:", sTemp) Then
            NowSelectWhichFamily = sTemp
        End If
    End Sub
    Public Sub Load_Device_PS(ByVal FileName As String)
        Dim sTemp As String = ""
        If SearchText(FileName, "Device:", sTemp) Then
            NowSelectWhichDevice = sTemp
        End If
    End Sub
    Public Sub PartNo_PS(ByVal FileName As String)
        Dim sTemp As String = ""
        If SearchText(FileName, "Part No:", sTemp) Then
            NowSelectWhichPartNo2 = sTemp
        End If
    End Sub
    Public Sub Flash_Size_PS(ByVal FileName As String)
        Dim sTemp As String = ""
        If SearchText(FileName, "Program Flash Size:", sTemp) Then
            NowSelectFlashSize = sTemp
        End If
    End Sub
    Public Sub ISP_Board_PS(ByVal FileName As String)
        Dim sTemp As String = ""
        If SearchText(FileName, "ISP Board:", sTemp) Then
            NowMSG_ISPBoard = sTemp
        End If
    End Sub
    Public Sub SelectOscFrequency_PS(ByVal FileName As String)
        Dim sTemp As String = ""
        If SearchText(FileName, "Input Oscillator Frequency:", sTemp) Then
            ' An empty value line is skipped. Otherwise Single.Parse uses the current culture, as
            ' does the CStr that wrote the value, so a file round-trips only under the same number
            ' format.
            If sTemp <> "" Then
                NowSelectWhichFrequency = Single.Parse(sTemp)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False at the first missing key. Globals assigned before that point keep their new
    ''' values, so a False result can leave a partial load.
    ''' </summary>
    Public Function Select_File_1_PS3(ByRef sF() As String) As Boolean
        Dim sTemp = ""
        Dim LineNo As Integer
        If SearchText2(sF, "Program Flash Memory:", sTemp, LineNo) Then
            NowSelectedFileNameProgram = sTemp
        Else
            Return False
        End If

        ' When SourceFileType is False, only the file name is kept and it is placed under
        ' ProjectFilePath. For example, "C:\old\a.hex" with ProjectFilePath "D:\proj\" becomes
        ' "D:\proj\a.hex", matching the copy SaveProjectSettings puts beside the project file.
        If SourceFileType = False And NowSelectedFileNameProgram <> "" Then
            NowSelectedFileNameProgram = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameProgram)
        End If
        If SearchText2(sF, "Unused Bytes Filled Value (Program Flash Memory):", sTemp, LineNo) Then
            ' CShort throws on a non-numeric value or one outside the Short range; a saved "255"
            ' becomes 255.
            NowFillNotUsedByteProgram = CShort(sTemp)
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same as Select_File_1_PS3, but the Program Lock entry is also required, so a file without it
    ''' makes the whole call return False.
    ''' </summary>
    Public Function Select_File_1_PS2(ByRef sF() As String) As Boolean
        Dim sTemp = ""
        Dim LineNo As Integer
        If SearchText2(sF, "Program Flash Memory:", sTemp, LineNo) Then
            NowSelectedFileNameProgram = sTemp
        Else
            Return False
        End If

        If SourceFileType = False And NowSelectedFileNameProgram <> "" Then
            NowSelectedFileNameProgram = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameProgram)
        End If
        If SearchText2(sF, "Unused Bytes Filled Value (Program Flash Memory):", sTemp, LineNo) Then
            NowFillNotUsedByteProgram = CShort(sTemp)
        Else
            Return False
        End If
        If SearchText2(sF, "Program Lock:", sTemp, LineNo) Then
            ' An empty lock line counts as False. Any other text is assigned unchanged and relies
            ' on implicit conversion to the variable's type.
            If sTemp = "" Then
                NowSelectProgramLock = False
            Else
                NowSelectProgramLock = sTemp
            End If
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reads the same program entries straight from the file through SearchText, and never signals
    ''' a missing key. The fill-value key has no colon, which still matches the saved header as a
    ''' prefix.
    ''' </summary>
    Public Sub Select_File_1_PS(ByVal FileName As String)
        Dim sTemp = ""
        If SearchText(FileName, "Program Flash Memory:", sTemp) Then
            NowSelectedFileNameProgram = sTemp
        End If

        If SourceFileType = False And NowSelectedFileNameProgram <> "" Then
            NowSelectedFileNameProgram = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameProgram)
        End If
        If SearchText(FileName, "Unused Bytes Filled Value (Program Flash Memory)", sTemp) Then
            NowFillNotUsedByteProgram = CShort(sTemp)
        End If
        If SearchText(FileName, "Program Lock:", sTemp) Then
            If sTemp = "" Then
                NowSelectProgramLock = False
            Else
                NowSelectProgramLock = sTemp
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors Select_File_1_PS3 for the data flash file and its fill value, including the path
    ''' rebasing and the early False on a missing key.
    ''' </summary>
    Public Function Select_File_2_PS3(ByRef sF() As String) As Boolean
        Dim sTemp = ""
        Dim LineNo As Integer
        If SearchText2(sF, "Data Flash Memory:", sTemp, LineNo) Then
            NowSelectedFileNameData = sTemp
        Else
            Return False
        End If

        If SourceFileType = False And NowSelectedFileNameData <> "" Then
            NowSelectedFileNameData = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameData)
        End If
        If SearchText2(sF, "Unused Bytes Filled Value (Data Flash Memory):", sTemp, LineNo) Then
            NowFillNotUsedByteData = CShort(sTemp)
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Like Select_File_2_PS3, but a missing Data Lock entry also returns False.
    ''' </summary>
    Public Function Select_File_2_PS2(ByRef sF() As String) As Boolean
        Dim sTemp = ""
        Dim LineNo As Integer
        If SearchText2(sF, "Data Flash Memory:", sTemp, LineNo) Then
            NowSelectedFileNameData = sTemp
        Else
            Return False
        End If

        If SourceFileType = False And NowSelectedFileNameData <> "" Then
            NowSelectedFileNameData = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameData)
        End If
        If SearchText2(sF, "Unused Bytes Filled Value (Data Flash Memory):", sTemp, LineNo) Then
            NowFillNotUsedByteData = CShort(sTemp)
        Else
            Return False
        End If
        If SearchText2(sF, "Data Lock:", sTemp, LineNo) Then
            If sTemp = "" Then
                NowSelectDataLock = False
            Else
                NowSelectDataLock = sTemp
            End If
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' File-based reader for the data entries, matching Select_File_1_PS. The fill-value key again
    ''' omits the colon and relies on the prefix match.
    ''' </summary>
    Public Sub Select_File_2_PS(ByVal FileName As String)
        Dim sTemp = ""
        If SearchText(FileName, "Data Flash Memory:", sTemp) Then
            NowSelectedFileNameData = sTemp
        End If

        If SourceFileType = False And NowSelectedFileNameData <> "" Then
            NowSelectedFileNameData = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameData)
        End If
        If SearchText(FileName, "Unused Bytes Filled Value (Data Flash Memory)", sTemp) Then
            NowFillNotUsedByteData = CShort(sTemp)
        End If
        If SearchText(FileName, "Data Lock:", sTemp) Then
            If sTemp = "" Then
                NowSelectDataLock = False
            Else
                NowSelectDataLock = sTemp
            End If
        End If
    End Sub
    Public Sub LoadCustomInfo_1_PS(ByVal FileName As String)
    End Sub
    ''' <summary>
    ''' Requires only the customer-information entry. An empty value keeps the path empty and skips
    ''' the rebasing.
    ''' </summary>
    Public Function LoadCustomInfo_2_PS2(ByRef sF() As String) As Boolean
        Dim sTemp = ""
        Dim LineNo As Integer
        If SearchText2(sF, "Input Customer Information:", sTemp, LineNo) Then
            NowSelectedFileNameCustom = sTemp
        Else
            Return False
        End If
        If SourceFileType = False And NowSelectedFileNameCustom <> "" Then
            NowSelectedFileNameCustom = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameCustom)
        End If
        Return True
    End Function
    Public Sub LoadCustomInfo_2_PS(ByVal FileName As String)
        Dim sTemp = ""
        If SearchText(FileName, "Input Customer Information:", sTemp) Then
            NowSelectedFileNameCustom = sTemp
        End If
        If SourceFileType = False And NowSelectedFileNameCustom <> "" Then
            NowSelectedFileNameCustom = ProjectFilePath & System.IO.Path.GetFileName(NowSelectedFileNameCustom)
        End If

    End Sub
    Public Sub LoadCustomInfo_3_PS(ByVal FileName As String)
    End Sub
    ''' <summary>
    ''' Files in the 5.0.0 layout have no Trim Type entry, so loading one sets Trim_Method to the
    ''' text "False" and returns False.
    ''' </summary>
    Public Function Select_TrimType_PS2(ByVal sF() As String) As Boolean
        Dim sTemp = ""
        Dim LineNo As Integer
        If SearchText2(sF, "Trim Type:", sTemp, LineNo) Then
            Trim_Method = sTemp
        Else
            Trim_Method = "False"
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Every entry is a header line, then its value on the next line, then a blank separator. The
    ''' readers take the line right after a header, so a value must never be split across lines or
    ''' moved. Writing starts over any existing file, in UTF-16 with a byte-order mark.
    ''' </summary>
    Public Sub SaveP_Rev5_0_0(ByVal FileName As String)
        Dim objWriter As New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Unicode)
        With objWriter
            .WriteLine("Version:5.0.0")
            .WriteLine("")

            .WriteLine("Family:")
            .WriteLine(SelectWhichFamily)
            .WriteLine("")
            .WriteLine("Device:")
            .WriteLine(SelectWhichDevice)
            .WriteLine("")
            .WriteLine("Part No:")
            .WriteLine(SelectWhichPartNo2)
            .WriteLine("")
            .WriteLine("Program Flash Size:")
            .WriteLine(SelectFlashSize)
            .WriteLine("")
            .WriteLine("ISP Board:")
            .WriteLine(MSG_ISPBoard)
            .WriteLine("")
            .WriteLine("Input Oscillator Frequency:")
            .WriteLine(CStr(SelectWhichFrequency))
            .WriteLine("")
            .WriteLine("Program Flash Memory:")
            .WriteLine(SelectedFileNameProgram)
            .WriteLine("")
            .WriteLine("Unused Bytes Filled Value (Program Flash Memory): ")
            ' The "Old" fill values are the ones saved under the fill-value headers, and the
            ' loaders read them back into the Now* fill variables.
            .WriteLine(CStr(FillNotUsedByteProgramOld))
            .WriteLine("")
            .WriteLine("Data Flash Memory:")
            .WriteLine(SelectedFileNameData)
            .WriteLine("")
            .WriteLine("Unused Bytes Filled Value (Data Flash Memory): ")
            .WriteLine(CStr(FillNotUsedByteDataOld))
            .WriteLine("")
            .WriteLine("Input Customer Information:")
            .WriteLine(SelectedFileNameCustom)
            .WriteLine("")
            .WriteLine("Model[Reference only]: ")
            ' Adding &H10000 before Hex and keeping the last four digits pads to four hex digits.
            ' For example, &H1A gives "1001A", which becomes "001A".
            .WriteLine(Right(Hex(CustModel + &H10000), 4))
            .WriteLine("")
            .WriteLine("Version[Reference only]: ")
            .WriteLine(Right(Hex(CustVersion + &H10000), 4))
            .WriteLine("")
            ' The program and data checksum entries are written with empty values; only the
            ' whole-flash checksum takes text, from OnePageConfig.Text4.
            .WriteLine("Check Sum (Program Flash Memory)[Reference only]: ")
            .WriteLine("")
            .WriteLine("")
            .WriteLine("Check Sum (Data Flash Memory)[Reference only]: ")
            .WriteLine("")
            .WriteLine("")
            .WriteLine("Check Sum (Whole Flash Memory)[Reference only]: ")
            .WriteLine(OnePageConfig.Text4.Text)
            .WriteLine("")
            .WriteLine("Program Lock:")
            .WriteLine(SelectProgramLock)
            .WriteLine("")
            .WriteLine("Data Lock:")
            .WriteLine(SelectDataLock)
            .Close()
        End With
    End Sub
    ''' <summary>
    ''' Writes the same layout as SaveP_Rev5_0_0 with a different version line, then three more
    ''' entries at the end of the file.
    ''' </summary>
    Public Sub SaveP_Rev5_1_0(ByVal FileName As String)
        Dim objWriter As New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Unicode)
        With objWriter
            .WriteLine("Version:5.1.0")
            .WriteLine("")

            .WriteLine("Family:")
            .WriteLine(SelectWhichFamily)
            .WriteLine("")
            .WriteLine("Device:")
            .WriteLine(SelectWhichDevice)
            .WriteLine("")
            .WriteLine("Part No:")
            .WriteLine(SelectWhichPartNo2)
            .WriteLine("")
            .WriteLine("Program Flash Size:")
            .WriteLine(SelectFlashSize)
            .WriteLine("")
            .WriteLine("ISP Board:")
            .WriteLine(MSG_ISPBoard)
            .WriteLine("")
            .WriteLine("Input Oscillator Frequency:")
            .WriteLine(CStr(SelectWhichFrequency))
            .WriteLine("")
            .WriteLine("Program Flash Memory:")
            .WriteLine(SelectedFileNameProgram)
            .WriteLine("")
            .WriteLine("Unused Bytes Filled Value (Program Flash Memory): ")
            .WriteLine(CStr(FillNotUsedByteProgramOld))
            .WriteLine("")
            .WriteLine("Data Flash Memory:")
            .WriteLine(SelectedFileNameData)
            .WriteLine("")
            .WriteLine("Unused Bytes Filled Value (Data Flash Memory): ")
            .WriteLine(CStr(FillNotUsedByteDataOld))
            .WriteLine("")
            .WriteLine("Input Customer Information:")
            .WriteLine(SelectedFileNameCustom)
            .WriteLine("")
            .WriteLine("Model[Reference only]: ")
            .WriteLine(Right(Hex(CustModel + &H10000), 4))
            .WriteLine("")
            .WriteLine("Version[Reference only]: ")
            .WriteLine(Right(Hex(CustVersion + &H10000), 4))
            .WriteLine("")
            .WriteLine("Check Sum (Program Flash Memory)[Reference only]: ")
            .WriteLine("")
            .WriteLine("")
            .WriteLine("Check Sum (Data Flash Memory)[Reference only]: ")
            .WriteLine("")
            .WriteLine("")
            .WriteLine("Check Sum (Whole Flash Memory)[Reference only]: ")
            .WriteLine(OnePageConfig.Text4.Text)
            .WriteLine("")
            .WriteLine("Program Lock:")
            .WriteLine(SelectProgramLock)
            .WriteLine("")
            .WriteLine("Data Lock:")
            .WriteLine(SelectDataLock)
            .WriteLine("")
            .WriteLine("SLP Version:")
            ' This literal equals the threshold SaveProjectSettings uses to choose this layout.
            .WriteLine("7.1.0")
            .WriteLine("")
            .WriteLine("Total Devices:")
            .WriteLine(Tot_Dev)
            .WriteLine("")
            .WriteLine("Trim Type:")
            .WriteLine(Trim_Method)
            .Close()
        End With
    End Sub
    ''' <summary>
    ''' Changes the caller's line array in place, before it is parsed, and acts only when UI_Mode(0)
    ''' is "/P" and UI_Mode(2) converts to &amp;H90. The &amp;HA4 and &amp;HA5 branches do nothing.
    ''' </summary>
    Public Sub Overwrite_Settings(ByRef sF() As String)
        Dim LineNo_Dev As Integer
        Dim LineNo_PartNo As Integer
        Dim LineNo_FlashSize As Integer
        Dim sTemp1 As String = ""
        Dim sTemp2 As String = ""
        Dim sTemp3 As String = ""
        If UI_Mode(0) = "/P" Then
            If CInt(UI_Mode(2)) = &H90 Then
                '00822->00823, 00824, 00825, 00826
                If Not SearchText2(sF, "Device:", sTemp1, LineNo_Dev) Then Exit Sub
                If Not SearchText2(sF, "Part No:", sTemp2, LineNo_PartNo) Then Exit Sub
                If Not SearchText2(sF, "Program Flash Size:", sTemp3, LineNo_FlashSize) Then Exit Sub
                ' The LineNo values from SearchText2 point at the value lines, so only the values
                ' change. When the device matches this name, the device, part number and flash
                ' size ("24") are replaced together.
                If sTemp1 = "DC6688FLB" Then
                    sF(LineNo_Dev) = "DC6688FLX"
                    sF(LineNo_PartNo) = "DC6688FL64X/XE"
                    sF(LineNo_FlashSize) = "24"
                End If
            ElseIf CInt(UI_Mode(2)) = &HA4 Then
            ElseIf CInt(UI_Mode(2)) = &HA5 Then
            End If

        End If
    End Sub

End Module
