' Restores the configuration page from a saved project file and exports a production file. The two
' loaders read the file's lines once, then walk the page in a fixed order: family, device, part
' number, total devices, board, oscillator frequency and flash size. Each step sets a combo from a
' keyed line and then runs the Rst calls that depend on it. After that they load the program file,
' the data file and, for listed devices, the custom info file through the Open*File helpers. Each
' combo's event flag is cleared around its programmatic selection. The loaders return 40 plus a
' count of failures, or 0 when they leave through Exit Function.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Interaction
Imports System.IO.Ports
Imports System.IO

Partial Public Class OnePageConfig
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Config_File"

    ''' <summary>
    ''' Loader for the older layout. A missing required key ends the load with a return of 0, and
    ''' the trim method is not read from the file but fixed to "False".
    ''' </summary>
    Private Function LoadP2_Rev5_0_0(ByVal FileName As String) As Integer
        Dim temp As Integer
        Dim i As Integer
        Dim NowSelectWhichFamily_Temp As String
        Dim NowSelectWhichDevice_Temp As String
        Dim NowSelectWhichPartNo_Temp As String
        Dim error_number As Integer = 0
        Dim temp_arr(1) As String
        Dim temp_str As String = ""
        ' Runs before the file is read, so the values applied below land on a freshly initialised
        ' wizard.
        Call Launch_Wizard.InitialParameter2_LaunchWizard()

        ' ReadAllLines throws if the file is missing or unreadable, and nothing in this method
        ' catches it. The same line array is searched for every key below.
        temp_arr = System.IO.File.ReadAllLines(FileName)
        Call Overwrite_Settings(temp_arr)
        ' Each section follows the same order: clear the combo's event flag, select from the file
        ' value, run the dependent Rst calls, then set the flag again. The _Temp copies keep the
        ' chosen family and device for the custom info branch at the end.
        SelectFamilyCombo_Event = False
        ' A missing key leaves through Exit Function before the result is assigned, so the
        ' function returns 0, not 40.
        If SearchText2(temp_arr, "Family:", NowSelectWhichFamily, temp) = False Then Exit Function
        ' The name is reassigned from FindSelectOrClear's result, with "-Please Select-" passed as
        ' the placeholder text.
        NowSelectWhichFamily = FindSelectOrClear(SelectFamilyCombo, NowSelectWhichFamily, "-Please Select-")
        NowSelectWhichFamily_Temp = NowSelectWhichFamily
        ' The device combo is reset only after the family is chosen, and before the Device line is
        ' applied to it.
        Call RstDeviceCombo()
        SelectFamilyCombo_Event = True

        SelectDeviceCombo_Event = False
        If SearchText2(temp_arr, "Device:", NowSelectWhichDevice, temp) = False Then Exit Function
        NowSelectWhichDevice = FindSelectOrClear(SelectDeviceCombo, NowSelectWhichDevice, "-Please Select-")
        NowSelectWhichDevice_Temp = NowSelectWhichDevice
        Call RstPartNoCombo()
        SelectDeviceCombo_Event = True

        SelectPartNoCombo_Event = False
        If SearchText2(temp_arr, "Part No:", NowSelectWhichPartNo2, temp) = False Then Exit Function
        NowSelectWhichPartNo2 = FindSelectOrClear(SelectPartNoCombo, NowSelectWhichPartNo2, "-Please Select-")
        NowSelectWhichPartNo_Temp = NowSelectWhichPartNo2
        ' The follow-on step and the voltage, board, size and device-count resets run while the
        ' part combo's flag is still False.
        Call SelectPartNextStep()
        Call RstProgVoltage()
        Call RstSLBoardBox()
        Call RstProgSizeBox()

        Call RstDeviceNo()
        SelectPartNoCombo_Event = True
        ' /EMT and /P modes skip the Total Devices line entirely. In other modes the search result
        ' is ignored, so a missing line does not stop the load.
        If UI_Mode(0) = "/EMT" Or UI_Mode(0) = "/P" Then
        Else
            SelectDeviceNo_Event = False
            SearchText2(temp_arr, "Total Devices:", Tot_Dev, temp)
            Tot_Dev = FindSelectOrClear(NumSLPortCombo, Tot_Dev, "-Please Select-")
            Call RstDeviceNo()
            SelectDeviceNo_Event = True
        End If

        SelectSLBoardCombo_Event = False
        If SearchText2(temp_arr, "ISP Board:", NowMSG_ISPBoard, temp) = False Then Exit Function
        NowMSG_ISPBoard = FindSelectOrClear(SelectSLBoardCombo, NowMSG_ISPBoard, "-Please Select-")
        Call RstFreqBox()
        Call RstMiscBox()
        SelectSLBoardCombo_Event = True

        SelectFreqCombo_Event = False
        If SearchText2(temp_arr, "Input Oscillator Frequency:", temp_str, temp) = False Then Exit Function
        ' Only a non-empty numeric value replaces NowSelectWhichFrequency. An empty or text value
        ' keeps the previous frequency, because the line's presence alone satisfied the check
        ' above.
        If temp_str <> "" And IsNumeric(temp_str) Then
            NowSelectWhichFrequency = Single.Parse(CSng(temp_str))
        End If

        ' The frequency goes to whichever control is visible. The combo takes it only when the
        ' value is among its items, and index -1 leaves the selection alone. Otherwise the text
        ' box takes it, and if neither is visible nothing is shown.
        Dim temp_ind As Integer = SearchStringInCombo(SelectFreqCombo, NowSelectWhichFrequency)
        If SelectFreqCombo.Visible Then
            If temp_ind <> -1 Then
                SelectFreqCombo.SelectedIndex = temp_ind
            End If
        ElseIf SelectFreqTextBox.Visible Then
            ' Assigning the Single to Text relies on implicit conversion to its string form.
            SelectFreqTextBox.Text = NowSelectWhichFrequency
        End If
        SelectFreqCombo_Event = True

        SelectProgSizeCombo_Event = False
        If SearchText2(temp_arr, "Program Flash Size:", NowSelectFlashSize, temp) = False Then Exit Function
        NowSelectFlashSize = FindSelectOrClear(SelectProgSizeCombo, NowSelectFlashSize, "-Please Select-")
        ' When the size combo is enabled but still shows the placeholder, InitialOtherSteps3 is
        ' skipped, and so are all file sections below. A disabled combo is treated as a made
        ' choice.
        If SelectProgSizeCombo.Enabled = True And SelectProgSizeCombo.Text = "-Please Select-" Then
        Else
            Call InitialOtherSteps3()
        End If
        Call RstFileBox()
        SelectProgSizeCombo_Event = True

        ' Same test as above, checked again after RstFileBox. The file sections run only when a
        ' size is in place or the combo is disabled.
        If SelectProgSizeCombo.Enabled = True And SelectProgSizeCombo.Text = "-Please Select-" Then
        Else
            Call Mode_Flash_Size(iOperatingMode)
            SF_Toggle = False
            ' A False result here exits with 0, discarding any count so far.
            If Select_File_1_PS2(temp_arr) = False Then Exit Function
            ' With a name on file, each mode handles it differently. /P swaps in UI_Mode(3) and
            ' opens it, /EMT shows SPFC_DefaultText without opening anything, and other modes open
            ' the stored name. Each non-zero open result adds one, so a failed program file and a
            ' failed data file give 42.
            If NowSelectedFileNameProgram <> "" Then
                If UI_Mode(0) = "/P" Then
                    NowSelectedFileNameProgram = UI_Mode(3)
                    temp = OpenProgFile(NowSelectedFileNameProgram)
                    If temp <> 0 Then error_number = error_number + 1
                ElseIf UI_Mode(0) = "/EMT" Then
                    NowSelectedFileNameProgram = SPFC_DefaultText
                Else
                    temp = OpenProgFile(NowSelectedFileNameProgram)
                    If temp <> 0 Then error_number = error_number + 1
                End If

                ' Mode_ProgramFile runs for any non-empty name, including the /EMT case where
                ' nothing was opened.
                Call Mode_ProgramFile(iOperatingMode)
            Else
                If UI_Mode(0) = "/P" Then
                    NowSelectedFileNameProgram = UI_Mode(3)
                Else
                    Call OpenProgFile(NowSelectedFileNameProgram)
                End If
            End If
            ' The lock check box takes NowSelectProgramLock only after the file step.
            ProgLockCheckBox.Checked = NowSelectProgramLock
            SF_Toggle = True


            SF_Toggle = False
            If Select_File_2_PS2(temp_arr) = False Then Exit Function
            ' In /P and /EMT modes a data file name from the file is prefixed with GetFilepath of
            ' UI_Mode(1); in other modes it is used as stored.
            If NowSelectedFileNameData <> "" Then
                If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                    NowSelectedFileNameData = GetFilepath(UI_Mode(1)) & NowSelectedFileNameData
                Else
                End If
                temp = OpenDataFile(NowSelectedFileNameData)
                If temp <> 0 Then error_number = error_number + 1
            Else
                Call OpenDataFile(NowSelectedFileNameData)
            End If
            ' Mode_DataFile runs whether or not a name was on file, unlike Mode_ProgramFile.
            Call Mode_DataFile(iOperatingMode)
            DataLockCheckBox.Checked = NowSelectDataLock
            SF_Toggle = True

            LC_Toggle = False
            ' Custom info is loaded only for the listed families and devices, chosen from the
            ' family and device saved above. These branches read it from the lines with the same
            ' name and path handling as the data file. DC6088, and any device not listed, loads
            ' none.
            If NowSelectWhichFamily_Temp = "DC6288" Then
                If NowSelectWhichDevice_Temp = "DC6288FT" Or NowSelectWhichDevice_Temp = "DC6288FO" Then
                    If LoadCustomInfo_2_PS2(temp_arr) = False Then Exit Function
                    If NowSelectedFileNameCustom <> "" Then
                        If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                            NowSelectedFileNameCustom = GetFilepath(UI_Mode(1)) & NowSelectedFileNameCustom
                        Else
                        End If
                        temp = OpenCustFile(NowSelectedFileNameCustom)
                        If temp <> 0 Then error_number = error_number + 1
                    Else
                        Call OpenCustFile(NowSelectedFileNameCustom)
                    End If
                    Call Mode_CustFile(iOperatingMode)
                End If
            ElseIf NowSelectWhichFamily_Temp = "DC6388" Then
                If NowSelectWhichDevice_Temp = "DC6388FD" Or NowSelectWhichDevice_Temp = "DC6388F30" Or NowSelectWhichDevice_Temp = "DC6388FL32" Then
                    If LoadCustomInfo_2_PS2(temp_arr) = False Then Exit Function
                    If NowSelectedFileNameCustom <> "" Then
                        If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                            NowSelectedFileNameCustom = GetFilepath(UI_Mode(1)) & NowSelectedFileNameCustom
                        Else
                        End If
                        temp = OpenCustFile(NowSelectedFileNameCustom)
                        If temp <> 0 Then error_number = error_number + 1
                    Else
                        Call OpenCustFile(NowSelectedFileNameCustom)
                    End If
                    Call Mode_CustFile(iOperatingMode)
                End If
            ElseIf NowSelectWhichFamily_Temp = "DC6688" Then
                If NowSelectWhichDevice_Temp = "DC6688BT" Or NowSelectWhichDevice_Temp = "DC6688F2SPN" Or NowSelectWhichDevice_Temp = "DC6688F2STR" _
                        Or NowSelectWhichDevice_Temp = "DC6688F2SEN" Or NowSelectWhichDevice_Temp = "DC6688FST" Or NowSelectWhichDevice_Temp = "DC6688FLP" _
                        Or NowSelectWhichDevice_Temp = "DC6688F2SER" Or NowSelectWhichDevice_Temp = "DC6688F2T" Or NowSelectWhichDevice_Temp = "DC6688FSE" _
                        Or NowSelectWhichDevice_Temp = "DC6688FLE" Or NowSelectWhichDevice_Temp = "DC6688FLT" Or NowSelectWhichDevice_Temp = "DC6688FLB" _
                        Or NowSelectWhichDevice_Temp = "DC6688FLX" Or NowSelectWhichDevice_Temp = "DC6688FSX" Or NowSelectWhichDevice_Temp = "DC6688F2SCN" Or NowSelectWhichDevice_Temp = "DC6688F05S" Then
                    If LoadCustomInfo_2_PS2(temp_arr) = False Then Exit Function
                    If NowSelectedFileNameCustom <> "" Then
                        If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                            NowSelectedFileNameCustom = GetFilepath(UI_Mode(1)) & NowSelectedFileNameCustom
                        Else
                        End If
                        temp = OpenCustFile(NowSelectedFileNameCustom)
                        If temp <> 0 Then error_number = error_number + 1
                    Else
                        Call OpenCustFile(NowSelectedFileNameCustom)
                    End If
                    Call Mode_CustFile(iOperatingMode)
                ElseIf NowSelectWhichDevice_Temp = "DC6688FSB" Then
                    ' DC6688FSB reads custom info by file name rather than from the lines. It
                    ' makes no Open or Mode call, and nothing is counted.
                    Call LoadCustomInfo_1_PS(FileName)
                End If
            ElseIf NowSelectWhichFamily_Temp = "DC6088" Then
                'nothing

            End If
            LC_Toggle = True

        End If
        ' This layout has no trim line, so the trim method is fixed to the string "False".
        DCX_Trim_Method = "False"

        ' Sets the current drive and directory to the application's folder. This happens on the
        ' normal path only; an Exit Function above skips it.
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        ' A clean load yields 40, and each failed program, data or custom file open adds one.
        LoadP2_Rev5_0_0 = 40 + error_number
    End Function

    ''' <summary>
    ''' Same walk as LoadP2_Rev5_0_0, with two differences. A missing required key sets error_number
    ''' to 1 and jumps to Final_Step, while a False from the file-name readers still exits with 0.
    ''' It also reads the trim method from the Trim Type line.
    ''' </summary>
    Private Function LoadP2_Rev5_1_0(ByVal FileName As String) As Integer
        Dim temp As Integer
        Dim temp2 As Integer
        Dim error_number As Integer = 0
        Dim NowSelectWhichFamily_Temp As String
        Dim NowSelectWhichDevice_Temp As String
        Dim NowSelectWhichPartNo_Temp As String
        Dim temp_arr(1) As String
        Dim temp_str As String = ""
        Call Launch_Wizard.InitialParameter2_LaunchWizard()
        temp_arr = System.IO.File.ReadAllLines(FileName)
        Call Overwrite_Settings(temp_arr)
        SelectFamilyCombo_Event = False
        ' A missing Family line skips the whole load, including the trim read and the directory
        ' reset, and returns 41.
        If SearchText2(temp_arr, "Family:", NowSelectWhichFamily, temp2) = False Then
            error_number = 1
        Else

            NowSelectWhichFamily = FindSelectOrClear(SelectFamilyCombo, NowSelectWhichFamily, "-Please Select-")
            NowSelectWhichFamily_Temp = NowSelectWhichFamily
            Call RstDeviceCombo()
            SelectFamilyCombo_Event = True

            SelectDeviceCombo_Event = False
            If SearchText2(temp_arr, "Device:", NowSelectWhichDevice, temp2) = False Then
                error_number = 1
                ' Every jump to Final_Step happens before any file is opened, and error_number is
                ' assigned rather than incremented, so these paths return exactly 41.
                GoTo Final_Step
            End If

            NowSelectWhichDevice = FindSelectOrClear(SelectDeviceCombo, NowSelectWhichDevice, "-Please Select-")
            NowSelectWhichDevice_Temp = NowSelectWhichDevice

            Call RstPartNoCombo()
            SelectDeviceCombo_Event = True

            SelectPartNoCombo_Event = False
            If SearchText2(temp_arr, "Part No:", NowSelectWhichPartNo2, temp2) = False Then
                error_number = 1
                GoTo Final_Step
            End If

            NowSelectWhichPartNo2 = FindSelectOrClear(SelectPartNoCombo, NowSelectWhichPartNo2, "-Please Select-")
            NowSelectWhichPartNo_Temp = NowSelectWhichPartNo2
            Call SelectPartNextStep()
            Call RstProgVoltage()
            Call RstSLBoardBox()
            Call RstProgSizeBox()
            Call RstDeviceNo()

            SelectPartNoCombo_Event = True

            If UI_Mode(0) = "/EMT" Or UI_Mode(0) = "/P" Then
            Else
                SelectDeviceNo_Event = False
                SearchText2(temp_arr, "Total Devices:", Tot_Dev, temp2)
                Tot_Dev = FindSelectOrClear(NumSLPortCombo, Tot_Dev, "-Please Select-")
                Call RstDeviceNo()
                SelectDeviceNo_Event = True
            End If
            SelectSLBoardCombo_Event = False

            If SearchText2(temp_arr, "ISP Board:", NowMSG_ISPBoard, temp2) = False Then
                error_number = 1
                GoTo Final_Step
            End If

            NowMSG_ISPBoard = FindSelectOrClear(SelectSLBoardCombo, NowMSG_ISPBoard, "-Please Select-")
            Call RstFreqBox()
            Call RstMiscBox()
            SelectSLBoardCombo_Event = True

            SelectFreqCombo_Event = False
            If SearchText2(temp_arr, "Input Oscillator Frequency:", temp_str, temp2) = False Then
                error_number = 1
                GoTo Final_Step
            End If

            If temp_str <> "" And IsNumeric(temp_str) Then
                NowSelectWhichFrequency = Single.Parse(CSng(temp_str))
            End If

            Dim temp_ind As Integer = SearchStringInCombo(SelectFreqCombo, NowSelectWhichFrequency)
            If SelectFreqCombo.Visible Then
                If temp_ind <> -1 Then
                    SelectFreqCombo.SelectedIndex = temp_ind
                End If
            ElseIf SelectFreqTextBox.Visible Then
                SelectFreqTextBox.Text = NowSelectWhichFrequency
            End If
            SelectFreqCombo_Event = True

            SelectProgSizeCombo_Event = False
            If SearchText2(temp_arr, "Program Flash Size:", NowSelectFlashSize, temp2) = False Then
                error_number = 1
                GoTo Final_Step
            End If

            NowSelectFlashSize = FindSelectOrClear(SelectProgSizeCombo, NowSelectFlashSize, "-Please Select-")

            If SelectProgSizeCombo.Enabled = True And SelectProgSizeCombo.Text = "-Please Select-" Then
            Else
                Call InitialOtherSteps3()
            End If

            Call RstFileBox()
            SelectProgSizeCombo_Event = True

            If SelectProgSizeCombo.Enabled = True And SelectProgSizeCombo.Text = "-Please Select-" Then
            Else
                Call Mode_Flash_Size(iOperatingMode)
                SF_Toggle = False
                ' Unlike a missing key, a False here leaves through Exit Function and returns 0.
                If Select_File_1_PS2(temp_arr) = False Then Exit Function

                If NowSelectedFileNameProgram <> "" Then
                    If UI_Mode(0) = "/P" Then
                        NowSelectedFileNameProgram = UI_Mode(3)
                        temp = OpenProgFile(NowSelectedFileNameProgram)
                        If temp <> 0 Then error_number = error_number + 1
                    ElseIf UI_Mode(0) = "/EMT" Then
                        NowSelectedFileNameProgram = SPFC_DefaultText
                    Else
                        temp = OpenProgFile(NowSelectedFileNameProgram)
                        If temp <> 0 Then error_number = error_number + 1
                    End If
                    Call Mode_ProgramFile(iOperatingMode)
                Else
                    If UI_Mode(0) = "/P" Then
                        NowSelectedFileNameProgram = UI_Mode(3)
                    Else
                        Call OpenProgFile(NowSelectedFileNameProgram)
                    End If
                End If
                ProgLockCheckBox.Checked = NowSelectProgramLock
                SF_Toggle = True

                SF_Toggle = False
                If Select_File_2_PS2(temp_arr) = False Then Exit Function
                If NowSelectedFileNameData <> "" Then
                    If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                        NowSelectedFileNameData = GetFilepath(UI_Mode(1)) & NowSelectedFileNameData
                    Else
                    End If
                    temp = OpenDataFile(NowSelectedFileNameData)
                    If temp <> 0 Then error_number = error_number + 1
                Else
                    Call OpenDataFile(NowSelectedFileNameData)
                End If
                Call Mode_DataFile(iOperatingMode)
                DataLockCheckBox.Checked = NowSelectDataLock
                SF_Toggle = True

                LC_Toggle = False
                If NowSelectWhichFamily_Temp = "DC6288" Then
                    If NowSelectWhichDevice_Temp = "DC6288FT" Or NowSelectWhichDevice_Temp = "DC6288FO" Then
                        If LoadCustomInfo_2_PS2(temp_arr) = False Then Exit Function
                        If NowSelectedFileNameCustom <> "" Then
                            If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                                NowSelectedFileNameCustom = GetFilepath(UI_Mode(1)) & NowSelectedFileNameCustom
                            Else
                            End If
                            temp = OpenCustFile(NowSelectedFileNameCustom)
                            If temp <> 0 Then error_number = error_number + 1
                        Else
                            Call OpenCustFile(NowSelectedFileNameCustom)
                        End If
                        Call Mode_CustFile(iOperatingMode)
                    End If
                ElseIf NowSelectWhichFamily_Temp = "DC6388" Then
                    If NowSelectWhichDevice_Temp = "DC6388FD" Or NowSelectWhichDevice_Temp = "DC6388F30" Or NowSelectWhichDevice_Temp = "DC6388FL32" Then
                        If LoadCustomInfo_2_PS2(temp_arr) = False Then Exit Function
                        If NowSelectedFileNameCustom <> "" Then
                            If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                                NowSelectedFileNameCustom = GetFilepath(UI_Mode(1)) & NowSelectedFileNameCustom
                            Else
                            End If
                            temp = OpenCustFile(NowSelectedFileNameCustom)
                            If temp <> 0 Then error_number = error_number + 1
                        Else
                            Call OpenCustFile(NowSelectedFileNameCustom)
                        End If
                        Call Mode_CustFile(iOperatingMode)
                    End If
                ElseIf NowSelectWhichFamily_Temp = "DC6688" Then
                    If NowSelectWhichDevice_Temp = "DC6688BT" Or NowSelectWhichDevice_Temp = "DC6688F2SPN" Or NowSelectWhichDevice_Temp = "DC6688F2STR" _
                        Or NowSelectWhichDevice_Temp = "DC6688F2SEN" Or NowSelectWhichDevice_Temp = "DC6688FST" Or NowSelectWhichDevice_Temp = "DC6688FLP" _
                        Or NowSelectWhichDevice_Temp = "DC6688F2SER" Or NowSelectWhichDevice_Temp = "DC6688F2T" Or NowSelectWhichDevice_Temp = "DC6688FSE" Or NowSelectWhichDevice_Temp = "DC6688FLE" _
                        Or NowSelectWhichDevice_Temp = "DC6688FLT" Or NowSelectWhichDevice_Temp = "DC6688FLB" Or NowSelectWhichDevice_Temp = "DC6688FLX" Or NowSelectWhichDevice_Temp = "DC6688FSX" _
                        Or NowSelectWhichDevice_Temp = "DC6688F2SCN" Or NowSelectWhichDevice_Temp = "DC6688F05S" Then
                        If LoadCustomInfo_2_PS2(temp_arr) = False Then Exit Function
                        If NowSelectedFileNameCustom <> "" Then
                            If UI_Mode(0) = "/P" Or UI_Mode(0) = "/EMT" Then
                                NowSelectedFileNameCustom = GetFilepath(UI_Mode(1)) & NowSelectedFileNameCustom
                            Else
                            End If
                            temp = OpenCustFile(NowSelectedFileNameCustom)
                            If temp <> 0 Then error_number = error_number + 1
                        Else
                            Call OpenCustFile(NowSelectedFileNameCustom)
                        End If
                        Call Mode_CustFile(iOperatingMode)
                    ElseIf NowSelectWhichDevice_Temp = "DC6688FSB" Then
                        Call LoadCustomInfo_1_PS(FileName)
                    End If
                ElseIf NowSelectWhichFamily_Temp = "DC6088" Then
                    'nothing

                End If
                LC_Toggle = True

            End If


            ' The trim line is read even when the flash size section was skipped. A missing line
            ' counts as one more error on top of any file failures.
            If SearchText2(temp_arr, "Trim Type:", DCX_Trim_Method, temp) = False Then error_number = error_number + 1

            ChDrive(My.Application.Info.DirectoryPath)
            ChDir(My.Application.Info.DirectoryPath)
        End If

Final_Step:
        ' Reached on every path except the Exit Function ones. The result is 40 for a clean load,
        ' 41 for a missing key, or 40 plus the failed opens and a missing trim line.
        LoadP2_Rev5_1_0 = 40 + error_number
    End Function

    ''' <summary>
    ''' Shows FileName in the program file box (with history in mode 1, by name only otherwise),
    ''' sets the fill options from NowFillNotUsedByteProgram and loads the image into
    ''' NowBufferProgram. Returns 0 when the file is taken; an empty name clears the selection and
    ''' also returns 0. On failure NowSelectedFileNameProgram is cleared, as the box is. Either way
    ''' the firmware ID label follows.
    ''' </summary>
    Private Function OpenProgFile(ByVal FileName As String) As Integer
        Dim Result As Integer

        ' An empty name never reaches CheckFile, so it cannot fail.
        If FileName = "" Then
            SelectProgFileCombo.SelectedIndex = -1
            SelectProgFileCombo.Text = ""
            Call RstChecksumLabel()
            Return 0
        End If

        ' CheckFile gets the program-side controls, history buffer and size. The False before the
        ' mode flag is where OpenDataFile passes True.
        Result = CheckFile(SelectProgFileCombo, WizardNextButton, ProgFillLabel, ProgFill00Radio, ProgFillFFRadio, ProgFillRstRadio, RecentProgramFileBuffer, RecentProgramFileIndex, FileName, "Program", NowProgSize, NowFillNotUsedByteProgram, False, iOperatingMode = 1)
        If Result = 0 Then
            ' LoadFile2NowBufferProgram takes the fill from the stored radio states, which CheckFile
            ' has just set.
            CfgPage_Store_ProgFillByte(ProgFill00Radio, ProgFillFFRadio)
            Result = LoadFile2NowBufferProgram(FileName)
        End If
        If Result <> 0 Then
            NowSelectedFileNameProgram = ""
        End If
        ' The checksum label is refreshed on every path, after either the buffer load or the
        ' clearing of the name.
        Call RstChecksumLabel()
        Return Result
    End Function

    ''' <summary>
    ''' The data flash counterpart of OpenProgFile, loading NowBufferData.
    ''' </summary>
    Private Function OpenDataFile(ByVal FileName As String) As Integer
        Dim Result As Integer

        If FileName = "" Then
            SelectDataFileCombo.SelectedIndex = -1
            SelectDataFileCombo.Text = ""
            Call RstChecksumLabel()
            Return 0
        End If

        ' Same call as OpenProgFile, but with the data controls, NowDataSize, the data fill byte,
        ' and True in place of the program's False.
        Result = CheckFile(SelectDataFileCombo, WizardNextButton, DataFillLabel, DataFill00Radio, DataFillFFRadio, DataFillRstRadio, RecentDataFileBuffer, RecentDataFileIndex, FileName, "Data", NowDataSize, NowFillNotUsedByteData, True, iOperatingMode = 1)
        If Result = 0 Then
            CfgPage_Store_DataFillByte(DataFill00Radio, DataFillFFRadio)
            Result = LoadFile2NowBufferData(FileName)
        End If
        If Result <> 0 Then
            NowSelectedFileNameData = ""
        End If
        Call RstChecksumLabel()
        Return Result
    End Function

    ''' <summary>
    ''' Loads the custom info file through CheckFile3, which also shows model, version and checksum
    ''' in Text2 to Text4. Returns 0 when loaded; an empty name clears the selection and returns 0.
    ''' A refused name is cleared, and CheckFile5 gives the empty name's model and version, FFFF.
    ''' </summary>
    Private Function OpenCustFile(ByVal FileName As String) As Integer
        Dim Result As Integer

        If FileName = "" Then
            SelectCustInfoCombo.SelectedIndex = -1
            SelectCustInfoCombo.Text = ""
            Call RstChecksumLabel()
            Return 0
        End If

        ' No fill or buffer step follows, so CheckFile3's result is the whole outcome.
        Result = CheckFile3(SelectCustInfoCombo, RecentCustomFileBuffer, RecentCustomFileIndex, FileName, Text2, Text3, Text4, iOperatingMode = 1)
        If Result <> 0 Then
            NowSelectedFileNameCustom = ""
            CheckFile5(NowSelectedFileNameCustom, "Customer Information", 0, 0)
        End If
        Call RstChecksumLabel()
        Return Result
    End Function

    ''' <summary>
    ''' Resets the wizard through InitialParameter_LaunchWizard3, reads the file's lines and returns
    ''' whatever ReadDCX_A returns for them. A missing file makes ReadAllLines throw, and nothing
    ''' here catches it.
    ''' </summary>
    Private Function LoadSettingB(ByVal FileName As String) As Integer
        Dim temp_arr(1) As String
        Call Launch_Wizard.InitialParameter_LaunchWizard3()
        temp_arr = System.IO.File.ReadAllLines(FileName)
        LoadSettingB = ReadDCX_A(temp_arr)
    End Function

    ''' <summary>
    ''' Checks the settings, saves the wizard parameters, then asks for a .dcmp path and writes the
    ''' production file there.
    ''' </summary>
    Private Sub Export_DCMP_File()

        ' When Check_SettingsA(0) is False, nothing is saved or written, and no message is shown
        ' from here.
        If Check_SettingsA(0) = False Then

        Else
            ' The parameters are saved before the handler is set, so an error while saving is not
            ' routed to ErrorHandler.
            Call Launch_Wizard.SaveParameter_LaunchWizard2()

            ' Any runtime error in the dialog or in Create_DCMP_File ends the sub and its
            ' description is shown in a message box.
            On Error GoTo ErrorHandler
            ' Clearing the filter first and then setting a single one leaves only the production
            ' file type in the dialog.
            SaveFileDialog1.Filter = ""
            SaveFileDialog1.Filter = "Production file (*.dcmp)|*.dcmp"
            SaveFileDialog1.RestoreDirectory = True

            ' A cancelled dialog or an empty name means no file was chosen, and nothing is written.
            If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso SaveFileDialog1.FileName <> "" Then
                Dim file_name As String = SaveFileDialog1.FileName
                Call Create_DCMP_File(file_name)
            End If
        End If
        ' Keeps the normal path from falling into ErrorHandler.
        Exit Sub
ErrorHandler:
        ' Shows Err.Description through DisplayErrMessage with the current ShowMsgMode, sFile_SYS
        ' and ErrLineNo.
        Call DisplayErrMessage(ShowMsgMode, Err.Description, sFile_SYS, ErrLineNo, 48, " Error ")
    End Sub


#End Region

End Class
