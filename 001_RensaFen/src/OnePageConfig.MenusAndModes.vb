Imports System.IO
Imports System.Drawing.Printing

Partial Public Class OnePageConfig
    Inherits System.Windows.Forms.Form


    Private Sub Import_DCMP_File(ByVal sFileName As String, ByVal iMode As Integer)
        Dim RetPath_OnePageConfig As String = ""
        Dim Account As String = frm_login.SelectAccountName()

        ' Any runtime error in extraction or project load lands at ErrHand and shows one generic
        ' message.
        On Error GoTo ErrHand
        ' An empty file name returns before anything on the form changes.
        If sFileName = "" Then Return

        ' Only mode 1 does any work; 2 and every other value fall through.
        Select Case iMode
            Case 1
                If Extract_DCMP_File(sFileName, RetPath_OnePageConfig) Then
                    ' The extract menu item is shown only for these two account names and hidden
                    ' for all others.
                    If Account = "Test version! not MP" Or Account = "Evririx" Then
                        ExtractFirmwareFileTS.Visible = True
                    Else
                        ExtractFirmwareFileTS.Visible = False
                    End If
                    ' Misc_B runs after LoadProject, so its settings reads and the trimming UI
                    ' reset come last.
                    LoadProject(RetPath_OnePageConfig)
                    Misc_B()
                End If
            Case 2
        End Select

        ' Keeps the normal path from falling into the error handler.
        Exit Sub
ErrHand:
        MsgBox("Unexpected Error! (0x8000)")
    End Sub

    'Link to Message File
    Private Sub DownloadRecord_Click(sender As Object, e As EventArgs) Handles DownloadRecord.Click
        Dim Path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Path = System.IO.Path.Combine(Path, "Evririx")
        Path = System.IO.Path.Combine(Path, "SLP")
        Path = System.IO.Path.Combine(Path, "Log")
        Dim CurrentYear As String = CStr(System.DateTime.Today.Year)
        ' The last folder is the four-digit current year. explorer's /select highlights that
        ' folder inside Log.
        Path = System.IO.Path.Combine(Path, CurrentYear)
        Run_Process("explorer.exe", " /select," & Path, False)
    End Sub

    Private Sub UserManualA_Click(sender As Object, e As EventArgs) Handles UserManualA.Click
        Run_Process("https://www.evririx.example/TechDoc/RedirectLink/SLP_Manual.htm", "", False)
    End Sub

    Private Sub SupplementA_Click(sender As Object, e As EventArgs) Handles SupplementA.Click
        Run_Process("https://www.evririx.example/TechDoc/RedirectLink/SLP_Manual_Supplementary.htm", "", False)
    End Sub

    Private Sub FirmwareFileInformationTS_Click(sender As Object, e As EventArgs) Handles FirmwareFileInformationTS.Click
        File_Inform.ShowDialog()
    End Sub

    Private Sub ExtractFirmwareFileTS_Click(sender As Object, e As EventArgs) Handles ExtractFirmwareFileTS.Click
        Dim Ext As String = "*.dcx"
        Dim Path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Path = System.IO.Path.Combine(Path, "Evririx")
        Path = System.IO.Path.Combine(Path, "SLP")
        Path = System.IO.Path.Combine(Path, "TempC")

        ' GetFiles throws DirectoryNotFoundException if TempC does not exist.
        Dim MyFiles As String() = IO.Directory.GetFiles(Path, Ext)
        ' With no .dcx file nothing opens. Otherwise only the first match is selected, and
        ' GetFiles does not guarantee order.
        If MyFiles.Length = 0 Then Return
        Run_Process("explorer.exe", " /select," & MyFiles(0), False)
    End Sub

    Private Sub ProductionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProductionToolStripMenuItem.Click
        ' The mode is set first so ExitProgram and ProductionMode_Init run with iOperatingMode 2
        ' and the production title.
        OperatingMode(2)
        ExitProgram(2)
        ProductionMode_Init()
    End Sub

    Private Sub ProductionMode_Init()
        SourceFileType = True

        ' The template from the program folder is loaded before SETTINGS.TXT, so the settings
        ' reads come after the template values.
        Dim InternalTemplateFin As String = Path.Combine(My.Application.Info.DirectoryPath, "SETTINGS-TEMPLATE.TXT")
        ImportPrjStatus = LoadP2_Rev5_0_0(InternalTemplateFin)

        GetSettingsB("SETTINGS.TXT", True)
        GetSettingsC("SETTINGS.TXT")
        Tot_Dev = FindSelectOrClear(NumSLPortCombo, Tot_Dev, "-Please Select-")

        Set_Trimming_UI(Me.FactTrimRadio, Me.OnSiteTrimRadio, Me.TrimOWCheck, 0)

    End Sub

    ''' <summary>
    ''' Values other than 1 or 2 change nothing. Mode 2 leaves the extract item's visibility as
    ''' Import_DCMP_File last set it.
    ''' </summary>
    Private Sub OperatingMode(ByVal iMode As Integer)
        Dim Temp3 As String = ""

        If iMode = 1 Then
            'Software Development Mode
            iOperatingMode = 1
            SaveButton2.Enabled = True
            SelectDeviceBox.Enabled = True
            SelectFreqBox.Enabled = True
            SoftwareDevelopmentToolStripMenuItem.Checked = True
            ProductionToolStripMenuItem.Checked = False
            Title_OperatingMode = " [Software Development]"
            ExtractFirmwareFileTS.Visible = False
            Clean_TempC(Temp3)
        ElseIf iMode = 2 Then
            'Production Mode
            iOperatingMode = 2
            SaveButton2.Enabled = False
            SelectDeviceBox.Enabled = False
            SelectFreqBox.Enabled = False
            SoftwareDevelopmentToolStripMenuItem.Checked = False
            ProductionToolStripMenuItem.Checked = True
            Title_OperatingMode = " [Production]"
        End If

    End Sub

    ''' <summary>
    ''' Only mode 2 disables; Mode_Flash_Size2 re-enables unconditionally. The other Mode_ pairs
    ''' below follow the same rule.
    ''' </summary>
    Private Sub Mode_Flash_Size(ByVal iMode As Integer)
        If iMode = 2 Then
            SelectProgSizeCombo.Enabled = False
            ProgSizeLabel.Enabled = False
        End If
    End Sub

    Private Sub Mode_Flash_Size2()
        SelectProgSizeCombo.Enabled = True
        ProgSizeLabel.Enabled = True
    End Sub

    Private Sub Mode_ProgramFile(ByVal iMode As Integer)

        If iMode = 2 Then
            ProgFileLabel.Enabled = False
            SelectProgFileCombo.Enabled = False
            ProgBrowseButton.Enabled = False
            ProgFillLabel.Enabled = False
            ProgFill00Radio.Enabled = False
            ProgFillFFRadio.Enabled = False
            ProgFillRstRadio.Enabled = False
        End If

    End Sub

    Private Sub Mode_ProgramFile2()
        ProgFileLabel.Enabled = True
        SelectProgFileCombo.Enabled = True
        ProgBrowseButton.Enabled = True
        ProgFillLabel.Enabled = True
        ProgFill00Radio.Enabled = True
        ProgFillFFRadio.Enabled = True
        ProgFillRstRadio.Enabled = True
    End Sub

    Private Sub Mode_DataFile(ByVal iMode As Integer)

        If iMode = 2 Then
            DataFileLabel.Enabled = False
            SelectDataFileCombo.Enabled = False
            DataBrowseButton.Enabled = False
            DataFillLabel.Enabled = False
            DataFill00Radio.Enabled = False
            DataFillFFRadio.Enabled = False
            DataFillRstRadio.Enabled = False
        End If

    End Sub

    Private Sub Mode_DataFile2()
        DataFileLabel.Enabled = True
        SelectDataFileCombo.Enabled = True
        DataBrowseButton.Enabled = True
        DataFillLabel.Enabled = True
        DataFill00Radio.Enabled = True
        DataFillFFRadio.Enabled = True
        DataFillRstRadio.Enabled = True
    End Sub


    Private Sub Mode_CustFile(ByVal iMode As Integer)

        If iMode = 2 Then
            CustInfoPanel.Enabled = False
        End If

    End Sub

    Private Sub Mode_CustFile2()
        CustInfoPanel.Enabled = True
    End Sub

    ''' <summary>
    ''' Enables the file panels that apply to the chosen part and flash size, by the same next-step
    ''' rule the old wizard used: a data file page ("8") and then a custom info page ("9"). Nothing
    ''' applies until the part and, when it has a list, the flash size are chosen.
    ''' </summary>
    Private Sub RstFileBox()
        If NowSelectWhichPartNo2 = "" Or (SelectProgSizeCombo.Enabled And SelectProgSizeCombo.Text = "-Please Select-") Then
            ProgFilePanel.Enabled = False
            DataFilePanel.Enabled = False
            CustInfoPanel.Enabled = False
            Exit Sub
        End If

        Mode_ProgramFile2()
        ProgFilePanel.Enabled = True

        WizardIndex = ""
        SelectProgNextStep()
        If WizardIndex = Ct_SelectFile_2 Then
            Mode_DataFile2()
            DataFilePanel.Enabled = True
            DataLockCheckBox.Enabled = Array.IndexOf(DataLockSupportDev, NowSelectWhichDevice) <> -1
            SelectFile2_NextStep()
        Else
            DataFilePanel.Enabled = False
        End If
        If WizardIndex = Ct_SelectCustomInfo_2 Then
            Mode_CustFile2()
        Else
            CustInfoPanel.Enabled = False
        End If

        ' Mode_ProgramFile2 and Mode_DataFile2 enable every fill option; the restart fill is
        ' offered only where the device has it.
        ResetSatatusC()
    End Sub

    Private Sub SoftwareDevelopmentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SoftwareDevelopmentToolStripMenuItem.Click
        OperatingMode(1)
        EnableReadOM = False
        OnePageConfig_Load1()
    End Sub


    Private Sub SelectFamilyCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectFamilyCombo.SelectedIndexChanged
        ' Selections made by code (the project loaders, the Rst routines) come with the flag False
        ' and are left to the code that made them.
        If SelectFamilyCombo_Event = False Then
            Exit Sub
        End If

        ' While the placeholder stays selected, the family keeps the "" the reset gave it. The
        ' levels below are still reset.
        If SelectFamilyCombo.SelectedItem <> "-Please Select-" Then
            ' Mono raises SelectedIndexChanged again from inside Remove; the flag keeps that
            ' nested call from removing another entry.
            SelectFamilyCombo_Event = False
            SelectFamilyCombo.Items.Remove("-Please Select-")
            SelectFamilyCombo_Event = True
            NowSelectWhichFamily = SelectFamilyCombo.SelectedItem
            LoadFamily_Confirm2()
        End If

        ' The Rst routines do not call each other, so every level below is reset here in turn.
        Call RstDeviceCombo()
        Call RstBelowDevice()
        ResetStatusA()
    End Sub

    Private Sub SelectDeviceCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectDeviceCombo.SelectedIndexChanged
        If SelectDeviceCombo_Event = False Then
            Exit Sub
        End If

        If SelectDeviceCombo.SelectedItem <> "-Please Select-" Then
            SelectDeviceCombo_Event = False
            SelectDeviceCombo.Items.Remove("-Please Select-")
            SelectDeviceCombo_Event = True
            LoadDevice_SettingSave(SelectDeviceCombo)
            LoadDevice_Confirm2()
        End If

        Call RstBelowDevice()
        ResetStatusA()
    End Sub

    Private Sub SelectPartNoCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectPartNoCombo.SelectedIndexChanged
        If SelectPartNoCombo_Event = False Then
            Exit Sub
        End If

        If SelectPartNoCombo.SelectedItem <> "-Please Select-" Then
            SelectPartNoCombo_Event = False
            SelectPartNoCombo.Items.Remove("-Please Select-")
            SelectPartNoCombo_Event = True
            PartNo_SettingSave(SelectPartNoCombo)
            PartNo_Confirm2()
        End If

        Call RstBelowPartNo()
        ResetStatusA()
    End Sub

    Private Sub SelectSLBoardCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectSLBoardCombo.SelectedIndexChanged
        If SelectSLBoardCombo_Event = False Then
            Exit Sub
        End If

        If SelectSLBoardCombo.SelectedItem <> "-Please Select-" Then
            SelectSLBoardCombo_Event = False
            SelectSLBoardCombo.Items.Remove("-Please Select-")
            SelectSLBoardCombo_Event = True
            ' A new board also takes the device's default frequency (InitialOscFrequency).
            ISPBoard_SettingSave(SelectSLBoardCombo)
        End If

        Call RstBelowSLBoard()
        ResetStatusA()
    End Sub

    Private Sub SelectFreqCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectFreqCombo.SelectedIndexChanged
        ' OscFrequency_SettingSave parses the selected entry, so an empty selection is skipped.
        If SelectFreqCombo_Event = False Or SelectFreqCombo.SelectedIndex = -1 Then
            Exit Sub
        End If

        If OscFrequency_SettingSave(Me, SelectFreqTextBox, SelectFreqCombo) = 1 Then
            OscFrequency_Confirm2()
        End If
        ResetStatusA()
    End Sub

    ''' <summary>
    ''' The typed frequency (the text box replaces the list where the part takes any frequency):
    ''' only digits, the period and the editing keys get through.
    ''' </summary>
    Private Sub SelectFreqTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles SelectFreqTextBox.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)

        OscFrequencyKeyPress(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter takes the typed frequency. OscFrequency_SettingSave refuses an empty, non-numeric or
    ''' out-of-specification value with its message and keeps the frequency held before.
    ''' </summary>
    Private Sub SelectFreqTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles SelectFreqTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            If OscFrequency_SettingSave(Me, SelectFreqTextBox, SelectFreqCombo) = 1 Then
                OscFrequency_Confirm2()
                ResetStatusA()
            End If
        End If
    End Sub

    Private Sub SelectProgSizeCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectProgSizeCombo.SelectedIndexChanged
        If SelectProgSizeCombo_Event = False Then
            Exit Sub
        End If

        If SelectProgSizeCombo.SelectedItem <> "-Please Select-" Then
            SelectProgSizeCombo_Event = False
            SelectProgSizeCombo.Items.Remove("-Please Select-")
            SelectProgSizeCombo_Event = True
            FlashSize_SettingSave(SelectProgSizeCombo)
        End If

        Call RstBelowProgSize()
        ResetStatusA()
    End Sub

    ''' <summary>
    ''' Everything below the device, in the order the project loaders reset it: the part list, then
    ''' what the part decides.
    ''' </summary>
    Private Sub RstBelowDevice()
        Call RstPartNoCombo()
        Call RstBelowPartNo()
    End Sub

    ''' <summary>
    ''' What the part number decides: the voltage, the board list, the flash size list and the
    ''' device count, then the levels below the board and the size. The frequency goes back to the
    ''' device's default, since the part decides the frequency list too.
    ''' </summary>
    Private Sub RstBelowPartNo()
        Call InitialOscFrequency()
        Call RstProgVoltage()
        Call RstSLBoardBox()
        Call RstProgSizeBox()
        Call RstDeviceNo()
        Call RstBelowSLBoard()
        Call RstBelowProgSize()
    End Sub

    Private Sub RstBelowSLBoard()
        Call RstFreqBox()
        Call RstMiscBox()
        Set_Trimming_UI(Me.FactTrimRadio, Me.OnSiteTrimRadio, Me.TrimOWCheck, 1)
    End Sub

    ''' <summary>
    ''' Once the size is known (chosen from the list, or fixed for a part without one), sets the
    ''' program and data sizes and checksums the files are checked against, and shows the firmware
    ''' ID for them. Then the file boxes that apply are opened.
    ''' </summary>
    Private Sub RstBelowProgSize()
        If NowSelectWhichPartNo2 <> "" And Not (SelectProgSizeCombo.Enabled And SelectProgSizeCombo.Text = "-Please Select-") Then
            Call InitialOtherSteps3()
            Call FlashSize_Confirm2()
            Call RstChecksumLabel()
        End If
        Call RstFileBox()
    End Sub

    Private Sub ProgBrowseButton_Click(sender As Object, e As EventArgs) Handles ProgBrowseButton.Click
        OpenFile1ClickProcess1(OpenFileDialog1, SelectProgFileCombo, WizardNextButton, ProgFillLabel, ProgFill00Radio, ProgFillFFRadio, ProgFillRstRadio, RecentProgramFileBuffer, RecentProgramFileIndex, NowProgSize)
        Call TakeProgFile()
    End Sub

    Private Sub SelectProgFileCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectProgFileCombo.SelectedIndexChanged
        ' CheckFile clears SF_Toggle while it sets the selection itself, and a cleared box has
        ' nothing to load.
        If SF_Toggle = False Or SelectProgFileCombo.SelectedIndex = -1 Then
            Exit Sub
        End If

        Combo1ClickProcess1(SelectProgFileCombo, WizardNextButton, ProgFillLabel, ProgFill00Radio, ProgFillFFRadio, ProgFillRstRadio, RecentProgramFileBuffer, RecentProgramFileIndex, NowProgSize)
        Call TakeProgFile()
    End Sub

    ''' <summary>
    ''' Enter loads the path typed into the box, as a project names it.
    ''' </summary>
    Private Sub SelectProgFileCombo_KeyDown(sender As Object, e As KeyEventArgs) Handles SelectProgFileCombo.KeyDown
        If e.KeyCode = Keys.Enter Then
            NowSelectedFileNameProgram = SelectProgFileCombo.Text
            Call OpenProgFile(NowSelectedFileNameProgram)
            ResetStatusA()
        End If
    End Sub

    ''' <summary>
    ''' After CheckFile has put a file into the box as its selected entry, loads that file into
    ''' NowBufferProgram with the fill shown and makes it the program file. A file CheckFile
    ''' refused leaves the box cleared, and the program file is cleared with it.
    ''' </summary>
    Private Sub TakeProgFile()
        If SelectProgFileCombo.SelectedIndex = -1 Then
            NowSelectedFileNameProgram = ""
        ElseIf LoadFile2NowBufferProgram(CStr(SelectProgFileCombo.SelectedItem)) = 0 Then
            NowSelectedFileNameProgram = CStr(SelectProgFileCombo.SelectedItem)
        Else
            NowSelectedFileNameProgram = ""
        End If
        Call RstChecksumLabel()
        ResetStatusA()
    End Sub

    Private Sub DataBrowseButton_Click(sender As Object, e As EventArgs) Handles DataBrowseButton.Click
        OpenFile1ClickProcess20(OpenFileDialog1, SelectDataFileCombo, WizardNextButton, DataFillLabel, DataFill00Radio, DataFillFFRadio, DataFillRstRadio, RecentDataFileBuffer, RecentDataFileIndex, NowDataSize)
        Call TakeDataFile()
    End Sub

    Private Sub SelectDataFileCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectDataFileCombo.SelectedIndexChanged
        If SF_Toggle = False Or SelectDataFileCombo.SelectedIndex = -1 Then
            Exit Sub
        End If

        Combo1ClickProcess20(SelectDataFileCombo, WizardNextButton, DataFillLabel, DataFill00Radio, DataFillFFRadio, DataFillRstRadio, RecentDataFileBuffer, RecentDataFileIndex, NowDataSize)
        Call TakeDataFile()
    End Sub

    Private Sub SelectDataFileCombo_KeyDown(sender As Object, e As KeyEventArgs) Handles SelectDataFileCombo.KeyDown
        If e.KeyCode = Keys.Enter Then
            NowSelectedFileNameData = SelectDataFileCombo.Text
            Call OpenDataFile(NowSelectedFileNameData)
            ResetStatusA()
        End If
    End Sub

    ''' <summary>
    ''' The data flash counterpart of TakeProgFile, loading NowBufferData.
    ''' </summary>
    Private Sub TakeDataFile()
        If SelectDataFileCombo.SelectedIndex = -1 Then
            NowSelectedFileNameData = ""
        ElseIf LoadFile2NowBufferData(CStr(SelectDataFileCombo.SelectedItem)) = 0 Then
            NowSelectedFileNameData = CStr(SelectDataFileCombo.SelectedItem)
        Else
            NowSelectedFileNameData = ""
        End If
        Call RstChecksumLabel()
        ResetStatusA()
    End Sub

    ''' <summary>
    ''' No browse routine exists for the custom info file, so the dialog is used as
    ''' OpenFile1ClickProcess1 uses it for the program file: the name it holds afterwards is
    ''' loaded, and a cancelled dialog or an empty name loads nothing.
    ''' </summary>
    Private Sub CustBrowseButton_Click(sender As Object, e As EventArgs) Handles CustBrowseButton.Click
        OpenFileDialog1.Filter = "Intel hex file (*.hex)|*.hex|Binary File (*.bin)|*.bin"
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.RestoreDirectory = False
        If OpenFileDialog1.ShowDialog() = DialogResult.OK AndAlso OpenFileDialog1.FileName <> "" Then
            Call TakeCustFile(OpenFileDialog1.FileName)
        End If
    End Sub

    Private Sub SelectCustInfoCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectCustInfoCombo.SelectedIndexChanged
        ' CheckFile3 clears LC_Toggle while it sets the selection itself.
        If LC_Toggle = False Or SelectCustInfoCombo.SelectedIndex = -1 Then
            Exit Sub
        End If

        Call TakeCustFile(CStr(SelectCustInfoCombo.SelectedItem))
    End Sub

    Private Sub SelectCustInfoCombo_KeyDown(sender As Object, e As KeyEventArgs) Handles SelectCustInfoCombo.KeyDown
        If e.KeyCode = Keys.Enter Then
            Call TakeCustFile(SelectCustInfoCombo.Text)
        End If
    End Sub

    ''' <summary>
    ''' Loads the custom info file through OpenCustFile, which takes model, version and trimming from
    ''' it and shows the firmware ID they give.
    ''' </summary>
    Private Sub TakeCustFile(ByVal FileName As String)
        NowSelectedFileNameCustom = FileName
        Call OpenCustFile(NowSelectedFileNameCustom)
        ResetStatusA()
    End Sub

    ''' <summary>
    ''' Shows the firmware ID, model:version:checksum, for the files now chosen. InitialChecksum
    ''' gives the sums of the areas no file fills; the program and data files are then summed as
    ''' the run sums them (CheckFile4, CheckFile6). A file they refuse (larger than a new size) is
    ''' dropped as the empty name drops it, and the sums start again without it.
    ''' </summary>
    Private Sub RstChecksumLabel()
        Call InitialChecksum()
        If NowSelectedFileNameProgram <> "" Then
            If CheckFile4(NowSelectedFileNameProgram, "Program", NowProgSize, NowFillNotUsedByteProgram, NowCheckSum(1)) <> 0 Then
                NowSelectedFileNameProgram = ""
                Call OpenProgFile("")
                Exit Sub
            End If
        End If
        If NowSelectedFileNameData <> "" Then
            If CheckFile6(NowSelectedFileNameData, "Data", NowDataSize, NowFillNotUsedByteData, NowCheckSum(3)) <> 0 Then
                NowSelectedFileNameData = ""
                Call OpenDataFile("")
                Exit Sub
            End If
        End If

        ' The plain display first, for the devices that have no display routine of their own
        ' (UpdateCustomInfoDisplayA leaves the boxes as they are for those).
        Call UpdateCustomInfoDisplay(Text2, Text3, Text4)
        Call UpdateCustomInfoDisplayA(Text2, Text3, Text4)
        ChecksumLabel.Text = Text2.Text & ":" & Text3.Text & ":" & Text4.Text
    End Sub

    Private Sub ProgFill00Radio_CheckedChanged(sender As Object, e As EventArgs) Handles ProgFill00Radio.CheckedChanged
        ' Each change raises the event twice, for the radio cleared and the one checked; only the
        ' second counts.
        If ProgFill00Radio.Checked = True Then ProgFillChanged(0)
    End Sub

    Private Sub ProgFillFFRadio_CheckedChanged(sender As Object, e As EventArgs) Handles ProgFillFFRadio.CheckedChanged
        If ProgFillFFRadio.Checked = True Then ProgFillChanged(1)
    End Sub

    Private Sub ProgFillRstRadio_CheckedChanged(sender As Object, e As EventArgs) Handles ProgFillRstRadio.CheckedChanged
        If ProgFillRstRadio.Checked = True Then ProgFillChanged(3)
    End Sub

    ''' <summary>
    ''' FillCode is the NowFillNotUsedByteProgram code of the radio checked: 0 for 0x00, 1 for 0xFF,
    ''' 3 for the restart pattern. CheckFile checks the radio of the code already in use, which
    ''' changes nothing here; a new choice reloads the program file with it.
    ''' </summary>
    Private Sub ProgFillChanged(ByVal FillCode As Integer)
        CfgPage_Store_ProgFillByte(ProgFill00Radio, ProgFillFFRadio)
        ' CfgPage_Store_ProgFillByte keeps only the first two options.
        Option3_value_1 = ProgFillRstRadio.Checked
        If FillCode = NowFillNotUsedByteProgram Then Exit Sub

        NowFillNotUsedByteProgram = FillCode
        If NowSelectedFileNameProgram <> "" Then
            If LoadFile2NowBufferProgram(NowSelectedFileNameProgram) <> 0 Then NowSelectedFileNameProgram = ""
            Call RstChecksumLabel()
        End If
        ResetStatusA()
    End Sub

    Private Sub DataFill00Radio_CheckedChanged(sender As Object, e As EventArgs) Handles DataFill00Radio.CheckedChanged
        If DataFill00Radio.Checked = True Then DataFillChanged(0)
    End Sub

    Private Sub DataFillFFRadio_CheckedChanged(sender As Object, e As EventArgs) Handles DataFillFFRadio.CheckedChanged
        If DataFillFFRadio.Checked = True Then DataFillChanged(1)
    End Sub

    Private Sub DataFillRstRadio_CheckedChanged(sender As Object, e As EventArgs) Handles DataFillRstRadio.CheckedChanged
        If DataFillRstRadio.Checked = True Then DataFillChanged(3)
    End Sub

    ''' <summary>
    ''' The data flash counterpart of ProgFillChanged.
    ''' </summary>
    Private Sub DataFillChanged(ByVal FillCode As Integer)
        CfgPage_Store_DataFillByte(DataFill00Radio, DataFillFFRadio)
        Option3_value_2 = DataFillRstRadio.Checked
        If FillCode = NowFillNotUsedByteData Then Exit Sub

        NowFillNotUsedByteData = FillCode
        If NowSelectedFileNameData <> "" Then
            If LoadFile2NowBufferData(NowSelectedFileNameData) <> 0 Then NowSelectedFileNameData = ""
            Call RstChecksumLabel()
        End If
        ResetStatusA()
    End Sub

    ''' <summary>
    ''' Stored as the string "True" or "False", as the settings and project files keep it. The run
    ''' takes it from here (SaveParameter_LaunchWizard2) and reads the box itself.
    ''' </summary>
    Private Sub ProgLockCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ProgLockCheckBox.CheckedChanged
        NowSelectProgramLock = CStr(ProgLockCheckBox.Checked)
        ResetStatusA()
    End Sub

    Private Sub DataLockCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles DataLockCheckBox.CheckedChanged
        NowSelectDataLock = CStr(DataLockCheckBox.Checked)
        ResetStatusA()
    End Sub

    ''' <summary>
    ''' The run reads the check box and, while it is checked, the programming quantity in QtyText.
    ''' </summary>
    Private Sub QtyCheck_CheckedChanged(sender As Object, e As EventArgs) Handles QtyCheck.CheckedChanged
        QtyText.Enabled = QtyCheck.Checked
        ResetStatusA()
    End Sub

    ''' <summary>
    ''' The run reads the check box and, while it is checked, the customer ID mask in MaskText.
    ''' </summary>
    Private Sub IDCheck_CheckedChanged(sender As Object, e As EventArgs) Handles IDCheck.CheckedChanged
        MaskText.Enabled = IDCheck.Checked
        ResetStatusA()
    End Sub

    Private Sub NumSLPortCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles NumSLPortCombo.SelectedIndexChanged
        ' Changes raised while SelectFamilyCombo_Event is False leave Tot_Dev and the status
        ' untouched.
        If SelectFamilyCombo_Event = True Then
            Tot_Dev = CStr(NumSLPortCombo.SelectedItem)
            ResetStatusA()
        End If
    End Sub


    Private Sub OnePageConfig_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' SetAccount runs only when frm_login_closed is 1 after the dialog.
        If e.Control AndAlso e.KeyCode = Keys.L Then
            frmLogin.ShowDialog()
            If frm_login.frm_login_closed = 1 Then
                SetAccount()
            End If
        End If

        ' Ctrl+T and Ctrl+Y are exact inverses. One shows and checks GenTmpCheckBox alone, the
        ' other the remaining two. Action5 reads all three.
        If e.Control AndAlso e.KeyCode = Keys.T Then
            GenTmpCheckBox.Visible = True
            GenTmpCheckBox.Checked = True
            OwTmpCheckBox.Visible = False
            OwTmpCheckBox.Checked = False
            UFFFFFFFF_CheckBox.Visible = False
            UFFFFFFFF_CheckBox.Checked = False
        End If

        If e.Control AndAlso e.KeyCode = Keys.Y Then
            GenTmpCheckBox.Visible = False
            GenTmpCheckBox.Checked = False
            OwTmpCheckBox.Visible = True
            OwTmpCheckBox.Checked = True
            UFFFFFFFF_CheckBox.Visible = True
            UFFFFFFFF_CheckBox.Checked = True
        End If

        If e.Control AndAlso e.KeyCode = Keys.K Then
        End If
    End Sub

    Private Sub BuzzerCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles BuzzerCheckBox.CheckedChanged
        ' Stored as the string "True" or "False".
        Buzzer_Val = CStr(BuzzerCheckBox.Checked)
        ResetStatusA()
    End Sub

    Private Sub ProgramICCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ProgramICCheckBox.CheckedChanged
        IC_Program = CStr(ProgramICCheckBox.Checked)
        ResetStatusA()
    End Sub

    Private Sub TrimOWCheck_CheckedChanged(sender As Object, e As EventArgs) Handles TrimOWCheck.CheckedChanged
        If Me.TrimOWCheck.Checked = True Then
            TrimOE_Enable = True
        Else
            TrimOE_Enable = False
        End If
    End Sub

    Private Sub FactTrimRadio_CheckedChanged(sender As Object, e As EventArgs) Handles FactTrimRadio.CheckedChanged
        ' CheckedChanged fires on both check and uncheck, so Trim_Method tracks FactTrimRadio
        ' whichever radio is clicked.
        Trim_Method = CStr(Me.FactTrimRadio.Checked)
    End Sub

    Private Sub AboutButton_Click(sender As Object, e As EventArgs) Handles AboutButton.Click
        frmAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same as ResetStatusB but also rebuilds the window title from its three parts.
    ''' </summary>
    Private Sub ResetStatusA()
        AutoRichTextBox1.Clear()
        ProgressBar.ForeColor = Color.Blue
        ProgressBar.Value = 0
        StatusLabel.Text = "Ready"
        Me.Text = MainTitle & Title_OperatingMode & SubTitle
    End Sub


    Private Sub ResetStatusB()
        AutoRichTextBox1.Clear()
        ProgressBar.ForeColor = Color.Blue
        ProgressBar.Value = 0
        StatusLabel.Text = "Ready"
    End Sub

    ''' <summary>
    ''' Device families not listed here keep the radios' current enabled state.
    ''' </summary>
    Private Sub ResetSatatusC()
        'Declare Family
        Dim TempDeviceFamily As String = Launch_Wizard.NowSelectWhichFamily
        Dim TempDevice As String = Launch_Wizard.NowSelectWhichDevice
        Dim TempPartNo As String = Launch_Wizard.NowSelectWhichPartNo2


        If TempDeviceFamily = "DC6288" Then

            If TempDevice = "DC6288FT" Or TempDevice = "DC6288FO" Then
                ProgFillRstRadio.Enabled = True
                DataFillRstRadio.Enabled = True
            Else
                ProgFillRstRadio.Enabled = False
                DataFillRstRadio.Enabled = False
            End If
        ElseIf TempDeviceFamily = "DC6388" Then

            If TempDevice = "DC6388FD" Then
                ProgFillRstRadio.Enabled = True
                DataFillRstRadio.Enabled = True
            Else
                ProgFillRstRadio.Enabled = False
                DataFillRstRadio.Enabled = False
            End If

        ElseIf TempDeviceFamily = "DC6688" Then
            If TempDevice = "DC6688BT" Then
                ProgFillRstRadio.Enabled = True
                DataFillRstRadio.Enabled = True
            ElseIf TempDevice = "DC6688FLT" Then
                ProgFillRstRadio.Enabled = True
                DataFillRstRadio.Enabled = True
            ElseIf TempDevice = "DC6688FST" Or TempDevice = "DC6688F2SPN" Or TempDevice = "DC6688F2STR" Or TempDevice = "DC6688F2SER" Then
                ProgFillRstRadio.Enabled = True
                DataFillRstRadio.Enabled = False

            Else
                ProgFillRstRadio.Enabled = False
                DataFillRstRadio.Enabled = False
            End If


        End If

    End Sub

    ''' <summary>
    ''' Watches the whole folder for every file with the same extension, so DetectFile_Changed must
    ''' compare full paths. Each call adds another Changed handler, so calling this twice on one
    ''' watcher shows every message twice.
    ''' </summary>
    Private Sub DetectFileChangeA(ByRef fwatcher As FileSystemWatcher, ByVal FileName As String)

        fwatcher.Path = GetFilepath(FileName)
        fwatcher.Filter = "*" & GetFileExt(FileName)

        fwatcher.NotifyFilter = (NotifyFilters.FileName Or NotifyFilters.LastWrite)
        AddHandler fwatcher.Changed, AddressOf DetectFile_Changed
        fwatcher.EnableRaisingEvents = True


    End Sub


    ''' <summary>
    ''' A single save can raise Changed more than once, so the same message may appear repeatedly.
    ''' </summary>
    Private Sub DetectFile_Changed(sender As Object, e As FileSystemEventArgs)
        '-------------- Program
        If e.FullPath = Launch_Wizard.NowSelectedFileNameProgram Then
            DisplayErrMessage(ShowMsgMode, "Program File is changed!", sFile_SYS, ErrLineNo, 0, "Checking Config...")
        End If
        '-------------- Data
        If e.FullPath = Launch_Wizard.NowSelectedFileNameData Then
            DisplayErrMessage(ShowMsgMode, "Data File is changed!", sFile_SYS, ErrLineNo, 0, "Checking Config...")
        End If
        '-------------- CustomInfo
        If e.FullPath = Launch_Wizard.NowSelectedFileNameCustom Then
            DisplayErrMessage(ShowMsgMode, "Custom Info is changed!", sFile_SYS, ErrLineNo, 0, "Checking Config...")
        End If

    End Sub

    ''' <summary>
    ''' Unknown codes give empty Device and PartNo. Two codes map to the same device with different
    ''' part numbers.
    ''' </summary>
    Private Sub MapDS_Device_PartNo2(ByRef bA As Byte, ByRef Device As String, ByRef PartNo As String)

        Select Case bA
            Case &H25
                Device = "DC6288FT"
                PartNo = "DC6288FT32"
            Case &H22
                Device = "DC6688BT"
                PartNo = "DC6688BT96UZ"
            Case &H1D
                Device = "DC6688BT"
                PartNo = "DC6688BT32UL"
            Case &H20
                Device = "DC6688F2SPN"
                PartNo = "DC6688F2SPN/K"
            Case &H1F
                Device = "DC6688FST"
                PartNo = "DC6688F30ST/STT/STE"
            Case Else
                Device = ""
                PartNo = ""
        End Select


    End Sub

    Private Sub Misc_B()
        GetSettingsB("SETTINGS.TXT", False)
        GetSettingsC("SETTINGS.TXT")
        RstDeviceNo()
        Set_Trimming_UI(Me.FactTrimRadio, Me.OnSiteTrimRadio, Me.TrimOWCheck, 1)
    End Sub

    ''' <summary>
    ''' Lists the programmer boards offered for the chosen part (none while the USB driver is not
    ''' loaded) and keeps NowMSG_ISPBoard when it is still offered.
    ''' </summary>
    Private Sub RstSLBoardBox()
        SelectSLBoardCombo_Event = False
        SelectSLBoardCombo.Items.Clear()

        EnableISP_BOARD()
        If NowSelectWhichPartNo2 <> "" Then
            ISPBoard_FormLoad(NowSelectWhichFamily, NowSelectWhichDevice, NowSelectWhichPartNo2, SelectSLBoardCombo)
        End If

        If SelectSLBoardCombo.Items.Count = 0 Then
            NowMSG_ISPBoard = ""
            SelectSLBoardCombo.Enabled = False
        Else
            NowMSG_ISPBoard = FindSelectOrClear(SelectSLBoardCombo, NowMSG_ISPBoard, "-Please Select-")
            SelectSLBoardCombo.Enabled = True
        End If

        SelectSLBoardCombo_Event = True
    End Sub

    ''' <summary>
    ''' Lists the program flash sizes of the chosen part. A part with no list leaves the box
    ''' disabled, which the project loaders take as a size already chosen.
    ''' </summary>
    Private Sub RstProgSizeBox()
        SelectProgSizeCombo_Event = False
        SelectProgSizeCombo.Items.Clear()

        If NowSelectWhichPartNo2 <> "" Then
            FlashSize_FormLoad(SelectProgSizeCombo, WizardNextButton)
        End If

        If SelectProgSizeCombo.Items.Count = 0 Then
            SelectProgSizeCombo.Enabled = False
            ProgSizeLabel.Enabled = False
        Else
            NowSelectFlashSize = FindSelectOrClear(SelectProgSizeCombo, NowSelectFlashSize, "-Please Select-")
            Mode_Flash_Size2()
        End If

        SelectProgSizeCombo_Event = True
    End Sub

    ''' <summary>
    ''' Sets up the frequency combo or text box for the chosen part and board and shows
    ''' NowSelectWhichFrequency in it. With no board the list stays empty.
    ''' </summary>
    Private Sub RstFreqBox()
        SelectFreqCombo_Event = False
        SelectFreqCombo.Items.Clear()

        If NowMSG_ISPBoard <> "" Then
            OscFrequency_FormLoad(NowSelectWhichFamily, NowSelectWhichDevice, NowSelectWhichPartNo2, NowMSG_ISPBoard, NowSelectWhichFrequency, Me, SelectFreqBox, SelectFreqTextBox, UnitLabel, WizardFreqLabel2, SelectFreqCombo)
        End If

        SelectFreqCombo_Event = True
    End Sub

    ''' <summary>
    ''' A voltage given with /SLPG replaces the programming voltage; otherwise the box keeps its
    ''' text.
    ''' </summary>
    Private Sub RstProgVoltage()
        If SLPG_Voltage <> "" Then
            VoltageTextBox.Text = SLPG_Voltage
        End If
    End Sub

    ''' <summary>
    ''' Lists 1 to 10 programming ports (settings bytes 16 to 25) and selects Tot_Dev, which /SLPD
    ''' overrides. An unlisted Tot_Dev leaves nothing selected.
    ''' </summary>
    Private Sub RstDeviceNo()
        Dim i As Integer
        ' Clearing the list raises NumSLPortCombo_SelectedIndexChanged, which would empty Tot_Dev.
        Dim sTotDev As String = Tot_Dev

        NumSLPortCombo.Items.Clear()
        For i = 1 To 10
            NumSLPortCombo.Items.Add(CStr(i))
        Next
        Tot_Dev = sTotDev

        SLPX_RstDeviceNo()
        LoadDeviceNo(NumSLPortCombo)
    End Sub

    ''' <summary>
    ''' The SL board options (ports, buzzer, IC programming) apply to the SLP boards only. The run
    ''' frames disable them during a run and call this instead of re-enabling them. In the Test
    ''' layout Option 2 shows the jobs of the chosen board: the SLP image jobs (set 1) and Custom
    ''' Info on an SLP board, Device Info and Erase on an EDP board, Debug (set 5) on the EDP3 one.
    ''' </summary>
    Private Sub RstMiscBox()
        Select Case NowMSG_ISPBoard
            Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1", "DC6688SLP-USB Rev3.0", "DC6688SLP-USB Rev2.0"
                SLBoardOption.Enabled = True
                If TestLayout Then CtrlSet_1()
            Case "DCT-EDP Rev3.0", "FT2232D TEST Rev1.0"
                SLBoardOption.Enabled = False
                If TestLayout Then CtrlSet_5()
            Case Else
                SLBoardOption.Enabled = False
                If TestLayout Then CtrlSet_4()
        End Select
        CustomerInfoButton.Visible = TestLayout And InStr(NowMSG_ISPBoard, "SLP") > 0
        Dim EdpJobs As Boolean = TestLayout And (InStr(NowMSG_ISPBoard, "EDP") > 0 Or NowMSG_ISPBoard = "FT2232D TEST Rev1.0")
        ProductInfoButton.Visible = EdpJobs
        EraseButton.Visible = EdpJobs
    End Sub

    Private Sub LoadProgQty_Cmd()
        Dim gv As String = SLPQ_Qty

        ' An empty quantity leaves QtyCheck and QtyText unchanged.
        If gv = "" Then Return

        QtyCheck.Checked = True
        QtyText.Text = SLPQ_Qty

    End Sub

    Private Sub SetAccount()
        Dim Account As String = frm_login.SelectAccountName()

        ' OnePageConfig_Load2 runs before the title and layout are set, so the account-specific
        ' settings below come after it; the Test layout's board jobs go until Environment_DC.
        ' "OK" saves the project named by /EMT; the other modes show "Download to SLP" beneath it.
        TestLayout = False
        RstMiscBox()
        OnePageConfig_Load2()
        Config2_Button.Visible = (UI_Mode(0) = EMT_cmd)

        ' /P ignores the account and shows only the progress of its download. /EMT only appends
        ' it to the title. Other modes pick the layout from the account, and unknown names get
        ' the default layout.
        If UI_Mode(0) = "/P" Then
            MainTitle = ""
            Title_OperatingMode = ""
            SubTitle = "Download to Emulator"
            Me.Text = MainTitle & Title_OperatingMode & SubTitle
            Environment_DN()
        ElseIf UI_Mode(0) = "/EMT" Then
            MainTitle = ""
            Title_OperatingMode = ""
            SubTitle = "Programming Settings"

            If Account = "" Then
            Else
                SubTitle = SubTitle & " - " & Account
            End If

            Me.Text = MainTitle & Title_OperatingMode & SubTitle
            Environment_Default()
        Else
            If Account = "" Then
                ' With no account selected, only login account "develop" gets the test subtitle.
                If frm_login.Account = "develop" Then
                    SubTitle = " - Test version! not MP"
                Else
                    SubTitle = ""
                End If

                Me.Text = MainTitle & Title_OperatingMode & SubTitle
                Environment_Default()
            Else
                SubTitle = " - " & Account
                Me.Text = MainTitle & Title_OperatingMode & SubTitle
                If Account = "Test version! not MP" Or Account = "Evririx" Then
                    Environment_DC()
                ElseIf Account = "Dalrodex" Then
                    Environment_DALRODEX()
                ElseIf Account = "Macro" Then
                    Environment_MACRO()
                ElseIf Account = "Factory Test" Then
                    Environment_TB()
                ElseIf Account = "Ixnonia" Then
                    Environment_EDP_Verify()
                Else
                    Environment_Default()
                End If

            End If
        End If

    End Sub

    Private Sub Environment_DC()
        Dim MySize As New Point(900, 424)
        ' Width is GroupBox1's right edge plus SelectDeviceBox's left offset, giving equal side
        ' margins; height is kept. Example: GroupBox1 at X 400 with width 450 and SelectDeviceBox
        ' at X 12 gives 862.
        MySize.X = GroupBox1.Location.X + GroupBox1.Size.Width + SelectDeviceBox.Location.X
        MySize.Y = Me.Height

        ' /SLPX keeps the current window size.
        If UI_Mode(0) = "/SLPX" Then
        Else
            Me.Size = MySize
        End If


        SLP_USB_PI.Visible = True
        SLP_USB_FT.Visible = True

        GenTmpCheckBox.Visible = True
        GenTmpCheckBox.Checked = False

        VerifyButton.Visible = True
        ReadButton.Visible = True
        Product_Additional_OptionB()


        TestLayout = True
        RstMiscBox()

    End Sub

    Private Sub Environment_SLP_API()
        Dim MySize As New Point(900, 424)

        ' Equal minimum and maximum size fix the window at 900 x 424.
        Me.MaximumSize = MySize
        Me.MinimumSize = MySize
        MenuBar.Enabled = False


    End Sub

    Private Sub Environment_EDP_Verify()
        Dim MySize As New Point(900, 424)
        MySize.X = GroupBox1.Location.X + GroupBox1.Size.Width + SelectDeviceBox.Location.X
        MySize.Y = Me.Height
        Me.Size = MySize

        SLP_USB_PI.Visible = False
        SLP_USB_FT.Visible = False


        GenTmpCheckBox.Visible = False
        GenTmpCheckBox.Checked = False

        VerifyButton.Visible = True
        CtrlSet_4()

    End Sub
    Private Sub Environment_TB()
        Dim MySize As New Point(900, 424)
        MySize.X = GroupBox1.Location.X + GroupBox1.Size.Width + SelectDeviceBox.Location.X
        MySize.Y = Me.Height
        Me.Size = MySize

        SLP_USB_PI.Visible = False
        SLP_USB_FT.Visible = True


        GenTmpCheckBox.Visible = False
        GenTmpCheckBox.Checked = False

        VerifyButton.Visible = False
        CtrlSet_4()
    End Sub

    Private Sub Environment_DALRODEX()
        Dim MySize As New Point(900, 424)
        MySize.X = GroupBox1.Location.X + GroupBox1.Size.Width + SelectDeviceBox.Location.X
        MySize.Y = Me.Height
        Me.Size = MySize


        SLP_USB_PI.Visible = True
        SLP_USB_FT.Visible = False

        GenTmpCheckBox.Visible = False
        GenTmpCheckBox.Checked = False

        VerifyButton.Visible = True
        CtrlSet_2()


    End Sub


    Private Sub Environment_MACRO()
        Dim MySize As New Point(900, 424)
        MySize.X = GroupBox1.Location.X + GroupBox1.Size.Width + SelectDeviceBox.Location.X
        MySize.Y = Me.Height
        Me.Size = MySize


        SLP_USB_PI.Visible = False
        SLP_USB_FT.Visible = False

        GenTmpCheckBox.Visible = False
        GenTmpCheckBox.Checked = False

        VerifyButton.Visible = False

        CtrlSet_3()

    End Sub


    Private Sub Environment_Default()

        SLP_USB_PI.Visible = False
        SLP_USB_FT.Visible = False
        GenTmpCheckBox.Visible = False
        GenTmpCheckBox.Checked = False
        VerifyButton.Visible = False
        CtrlSet_4()

    End Sub

    Private Sub Product_Additional_OptionB()
        Dim TempDevice As String = Launch_Wizard.NowSelectWhichDevice
        Dim TempPartNo As String = Launch_Wizard.NowSelectWhichPartNo2

        ' Button3 is shown only when all four checks pass; every other path hides it.
        If frm_login.Account = "dcmango" Then
            If TempDevice = "DC6688FLT" Then
                If TempPartNo = "DC6688FL32TH" Or TempPartNo = "DC6688FL32TT" Or TempPartNo = "DC6688FL32TC" Then
                    'Check Production Checking Board Type
                    If Launch_Wizard.NowMSG_ISPBoard = "DC6688EDP-USB Rev2.0" Then
                        Button3.Visible = True
                    Else
                        Button3.Visible = False
                    End If
                Else
                    Button3.Visible = False
                End If
            Else
                Button3.Visible = False
            End If
        Else
            Button3.Visible = False
        End If

    End Sub

    Private Sub CtrlSet_1()
        OutFileButton.Visible = True
        QtyCheck.Visible = True
        QtyText.Visible = True
        IDCheck.Visible = True
        MaskText.Visible = True
        VoltageLabel.Visible = True
        VoltageTextBox.Visible = True
        VerifyProgImage.Visible = True
        DebugButton.Visible = False
        Set_Text5Box(Text5, Label1)
    End Sub

    ''' <summary>
    ''' Unlike sets 1, 4 and 5, sets 2 and 3 do not call Set_Text5Box.
    ''' </summary>
    Private Sub CtrlSet_2()
        OutFileButton.Visible = True
        QtyCheck.Visible = False
        QtyText.Visible = False
        IDCheck.Visible = False
        MaskText.Visible = False
        VoltageLabel.Visible = False
        VoltageTextBox.Visible = False
        VerifyProgImage.Visible = False
        DebugButton.Visible = False

    End Sub

    Private Sub CtrlSet_3()
        OutFileButton.Visible = False
        QtyCheck.Visible = True
        QtyText.Visible = True
        IDCheck.Visible = False
        MaskText.Visible = False
        VoltageLabel.Visible = False
        VoltageTextBox.Visible = False
        VerifyProgImage.Visible = False
        DebugButton.Visible = False

    End Sub

    Private Sub CtrlSet_4()
        OutFileButton.Visible = False
        QtyCheck.Visible = False
        QtyText.Visible = False
        IDCheck.Visible = False
        MaskText.Visible = False
        VoltageLabel.Visible = False
        VoltageTextBox.Visible = False
        VerifyProgImage.Visible = False
        DebugButton.Visible = False
        Set_Text5Box(Text5, Label1)
    End Sub


    Private Sub CtrlSet_5()

        OutFileButton.Visible = False
        QtyCheck.Visible = False
        QtyText.Visible = False
        IDCheck.Visible = False
        MaskText.Visible = False
        VoltageLabel.Visible = True
        VoltageTextBox.Visible = True
        VerifyProgImage.Visible = False
        DebugButton.Visible = True
        Set_Text5Box(Text5, Label1)
    End Sub
    ''' <summary>
    ''' A compact progress-only window that stays on top.
    ''' </summary>
    Private Sub Environment_DN()
        Dim MySize As New Point(185, 57)
        MenuBar.Visible = False
        SelectDeviceBox.Visible = False
        ISPBoardBox.Visible = False
        SelectFreqBox.Visible = False
        SLBoardOption.Visible = False
        FileBox.Visible = False
        FirmwareInfoBox.Visible = False
        MessagePanel.Visible = False
        Config2_Button.Visible = False
        ConfigButton.Visible = False
        GroupBox1.Visible = False
        Me.TopMost = True
        MySize.X = 200
        MySize.Y = 22
        ProgressBar.Size = MySize

        ProgressBar.Step = 20

        ' Width is the bar plus the label plus 100; height is 32 plus the menu and status bar
        ' heights.
        MySize.X = ProgressBar.Width + StatusLabel.Width + 100
        MySize.Y = 32 + MenuBar.Height + StatusBar.Height
        Me.Size = MySize

        ' Centres on the working area. Example: 1920 wide with a 500-wide form gives Left 710.
        Me.Left = CInt((My.Computer.Screen.WorkingArea.Width - Me.Width) / 2)
        Me.Top = CInt((My.Computer.Screen.WorkingArea.Height - Me.Height) / 2)

    End Sub

    Private Sub SLP_USB_PI_Click(sender As Object, e As EventArgs) Handles SLP_USB_PI.Click
        MiscCtrlA.ShowDialog()
    End Sub

    Private Sub SLP_USB_FT_Click(sender As Object, e As EventArgs) Handles SLP_USB_FT.Click
        Factory_Test.ShowDialog()
    End Sub


    ''' <summary>
    ''' The timer is switched off first so it fires once. A zero DN_Result closes the program; any
    ''' other value leaves the window open with the error shown.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Action1(ConfigButton)
        AllowCloseApp = True
        If DN_Result = 0 Then
            Application.Exit()
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Action_TEST()
    End Sub

    ''' <summary>
    ''' The job of ConfigButton ("Download to SLP"), also run by Timer1 in the command-line modes.
    ''' It shares the Action5 frame, which picks the worker by the button caption and, for that
    ''' button, by the mode; a command-line mode then writes its result file.
    ''' </summary>
    Private Sub Action1(ByVal WhichAction As Button)
        Dim SLP_ID As Board_USB_ID

        ' A run stopped by Check_SettingsA never sets DN_Result, and Timer1_Tick exits on 0.
        DN_Result = EC_Unkown
        ' /SLPX downloads to the SLP board found on the USB (B_SLP), whatever board the project
        ' names, and programs no IC.
        If UI_Mode(0) = SLPX_cmd Then
            ProgramICCheckBox.Checked = False
            If Chk_DC6688SLP_Ver2(SLP_ID) = EC_OK Then
                B_SLP = SLP_ID.eSLP
            Else
                DN_Result = EC_No_SLP_Board_NG
            End If
        End If
        If DN_Result = EC_Unkown Then Action5(WhichAction)

        ' The command-line modes report to the result file of /SLPR, which must exist already.
        ' read.tmp holds the board's answer to the last command: the port flags of items 10 and
        ' 11, the records of item 9.
        Select Case UI_Mode(0)
            Case SLPA_cmd, SLPV_cmd, SLPC_cmd, SLPDI_cmd
                AppendTxt2(AutoRichTextBox1, File_T, UI_Mode(2), DN_Result)
            Case SLPL_cmd
                AppendTxt3(File_T, UI_Mode(2), DN_Result, SLP_Block)
            Case SLPX_cmd, SLPA2R_cmd
                AppendTxt4(AutoRichTextBox1, UI_Mode(2), DN_Result)
        End Select
    End Sub

    ''' <summary>
    ''' /SLPL: reads the 128-byte settings block of the SLP board into SLP_Block. Its bytes 48 to 79
    ''' hold the two LCD lines.
    ''' </summary>
    Private Sub readSLP_Block()
        AutoResult = EC_OK
        Read_AT29LV_128byte(0, AutoRichTextBox1, SLP_Block)
        DN_Result = AutoResult
    End Sub

    ''' <summary>
    ''' /SLPA2R: the slave-mode read after an AUTO v2 run, of the same 128 bytes.
    ''' </summary>
    Private Sub readSLP_Auto2()
        AutoResult = EC_OK
        Auto2_Read_CmdA(0, AutoRichTextBox1, SLP_Block, 128)
        DN_Result = AutoResult
    End Sub

    ''' <summary>
    ''' /SLDI: writes the programmer ID given after the result file (/SLPK or /ID, slot 3) into byte
    ''' 31 of the block of the SLP board found on the USB.
    ''' </summary>
    Private Sub writeSLP_UserID()
        Dim SLP_ID As Board_USB_ID

        AutoResult = Chk_DC6688SLP_Ver2(SLP_ID)
        If AutoResult = EC_OK Then Write_UserID(0, CByte(UI_Mode(3)), AutoRichTextBox1, SLP_ID)
        DN_Result = AutoResult
    End Sub

    ''' <summary>
    ''' Reloads the program and data files from disk, then commits the form's choices (the Now*
    ''' values) to the settings the Auto and Verify modules read. A file that no longer loads
    ''' keeps its last image here and is reported by the module's own reload.
    ''' </summary>
    Private Sub LoadFile1()
        Call LoadFile2NowBufferProgram(NowSelectedFileNameProgram)
        Call LoadFile2NowBufferData(NowSelectedFileNameData)
        Call SaveParameter_LaunchWizard2()
    End Sub

    ''' <summary>
    ''' Only development mode (iOperatingMode 1) locks the setup controls for the run and unlocks
    ''' them afterwards. Production mode leaves them as they are. AllowCloseApp stays False until
    ''' the end.
    ''' </summary>
    Private Sub Action5(ByVal WhichAction As Button)

        If iOperatingMode = 1 Then
            SelectDeviceBox.Enabled = False
            ISPBoardBox.Enabled = False
            SelectFreqBox.Enabled = False
            FileBox.Enabled = False
            SLBoardOption.Enabled = False
            FirmwareInfoBox.Enabled = False
            ConfigButton.Enabled = False
            GroupBox1.Enabled = False

        End If
        AllowCloseApp = False
        StatusLabel.Text = "Checking"

        Dim TempForm As New Form
        Dim TempTextBox As New TextBox
        Dim SubButton As New Button

        If Check_SettingsA(0) Then

            ' In /SLPX mode the board name is replaced by B_SLP before the files are reloaded.
            If UI_Mode(0) = "/SLPX" Then
                Launch_Wizard.NowMSG_ISPBoard = B_SLP
            End If
            ResetStatusB()

            '-------------------------- Run Project
            StatusLabel.Text = "Reloading Files. . ."
            ' DoEvents lets the new status text paint before the blocking reload starts.
            Application.DoEvents()

            LoadFile1()
            ' The checkbox states are stored as the strings "True"/"False", read after LoadFile1.
            GenTmp = CStr(GenTmpCheckBox.Checked)
            OwTmp = CStr(OwTmpCheckBox.Checked)
            Test_Xilinx_File = CStr(UFFFFFFFF_CheckBox.Checked)

            ResetStatusB()
            '-------------------------- Doing Run Project

            StatusLabel.Text = "Running. . ."
            Application.DoEvents()

            ' Dispatch is on the button caption, so the text must be exactly "Verify" or
            ' "Download to SLP" for anything to run.
            Select Case WhichAction.Text
                Case "Verify"

                    Action_Verify2()
                Case "Download to SLP"
                    ' A command-line mode runs its own job; a plain start, /SLPA, /SLPC and /SLPX
                    ' run the download, which takes the board item of the mode.
                    Select Case UI_Mode(0)
                        Case SLPV_cmd
                            Action_Verify2()
                        Case SLPS_cmd
                            Action_Run(AddressOf readSLP_Setting)
                        Case SLPL_cmd
                            Action_Run(AddressOf readSLP_Block)
                        Case SLPA2R_cmd
                            Action_Run(AddressOf readSLP_Auto2)
                        Case SLPDI_cmd
                            Action_Run(AddressOf writeSLP_UserID)
                        Case Else
                            Action_Run(AddressOf writeISP)
                    End Select
                Case "Read"
                    Action_Run(AddressOf readSLP_Setting)
                Case "Erase"
                    Action_Run(AddressOf eraseISP)
                Case "Verify Progr"
                    Action_Run(AddressOf verifyImageISP)
                Case "Debug"
                    Action_Run(AddressOf debugISP)
            End Select
            ' Setting Value to 15000 requires ProgressBar.Maximum to be at least 15000; a lower
            ' maximum throws ArgumentOutOfRangeException.
            ProgressBar.Value = 15000
        End If

        '-------------------------------- Checking Result
        If DN_Result = 0 Then
            ProgressBar.ForeColor = Color.GreenYellow
            StatusLabel.Text = "OK!"
        Else
            ProgressBar.ForeColor = Color.Red
            StatusLabel.Text = "Error!"
        End If





        If iOperatingMode = 1 Then
            SelectDeviceBox.Enabled = True
            ISPBoardBox.Enabled = True
            SelectFreqBox.Enabled = True
            FileBox.Enabled = True
            RstMiscBox()

            FirmwareInfoBox.Enabled = True
            ConfigButton.Enabled = True
            GroupBox1.Enabled = True
            Set_Trimming_UI(Me.FactTrimRadio, Me.OnSiteTrimRadio, Me.TrimOWCheck, 0)

        End If
        AllowCloseApp = True
        Application.DoEvents()
    End Sub

    Private Sub Action_Verify2()
        Action_Run(AddressOf readISP)
    End Sub

    ''' <summary>
    ''' Job (readISP for Verify, writeISP for Download) runs on a worker thread while this thread
    ''' steps the bar every 100 ms. Join(100) returns True once the thread has ended. The loop has
    ''' no timeout, so this returns only when Job finishes.
    ''' </summary>
    Private Sub Action_Run(ByVal Job As Threading.ThreadStart)

        Control.CheckForIllegalCrossThreadCalls = False
        Dim t As New Threading.Thread(Job)

        t.Start()

        Do
            ' PerformStep stops at Maximum, so a long read leaves the bar full rather than
            ' overflowing.
            ProgressBar.PerformStep()
            If t.Join(100) Then
                Exit Sub
            End If
        Loop



    End Sub

End Class
