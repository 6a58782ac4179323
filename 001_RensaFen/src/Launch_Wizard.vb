''' <summary>
''' Holds the launch wizard's step counter, its step codes and a working copy (the Now* fields) of
''' the device, board, frequency, file and lock choices. Each of three start routines sets StepNo to
''' 1. One then copies the current shared settings into the working copy, one blanks the working
''' copy, and one blanks the shared settings and ProjectProfileTarget themselves. On finish,
''' SaveParameter_LaunchWizard2 confirms the working copy into both the shared settings and
''' ProjectProfileTarget, loads the program and data files, and copies the buffers into the profile.
''' SaveParameter_LaunchWizard3 writes only the shared settings and loads only the data file.
''' </summary>
Module Launch_Wizard

    ''' <summary>
    ''' Step codes are kept as strings, numbered "1" to "14".
    ''' </summary>
    Public Const Ct_SelectDevice = "1"
    Public Const Ct_SelectFlashSize = "2"
    Public Const Ct_SelectISPBoard = "3"
    Public Const Ct_SelectFrequency = "4"
    Public Const Ct_SelectFile_1 = "5"
    Public Const Ct_SelectCustomInfo_1 = "6"
    Public Const Ct_Ending = "7"

    Public Const Ct_SelectFile_2 = "8"
    Public Const Ct_SelectCustomInfo_2 = "9"
    Public Const Ct_SelectCustomInfo_3 = "10"
    Public Const Ct_SelectCustomInfo_4 = "11"
    Public Const Ct_Ohsung_ChkFile = "12"
    Public Const Ct_SelectPartNo = "13"
    Public Const Ct_SelectFamily = "14"

    Public WizardIndex As String
    Public StepNo As Integer
    Public WizardCancel As Boolean
    Public NowSelectWhichFamily As String
    Public NowSelectWhichDevice As String
    Public NowSelectWhichPartNo2 As String
    Public NowProgSize As Integer
    Public NowDataSize As Integer
    Public NowSelectFlashSize As String
    Public NowMSG_ISPBoard As String
    Public NowSelectWhichFrequency As Single
    Public NowSelectedFileNameProgram As String
    Public NowSelectedFileNameData As String
    Public NowFillNotUsedByteProgram As Integer
    Public NowFillNotUsedByteData As Integer
    ''' <summary>
    ''' Five checksum slots, 0 to 4; below, three trim bytes and eight OTP control bytes, by the
    ''' array bounds.
    ''' </summary>
    Public NowCheckSum(4) As Long
    Public NowSelectProgramLock As String
    Public NowSelectDataLock As String

    Public NowTriming(2) As Byte
    Public NowOTP_Ctrl(7) As Byte
    Public NowCustModel As Long
    Public NowCustVersion As Long
    Public NowChecksum_FromCustomFile As Long
    Public NowSelectedFileNameCustom As String

    ''' <summary>
    ''' StepNo moves by one with no range check here; each of the three start routines puts it back
    ''' at 1.
    ''' </summary>
    Public Sub IncStepNo()
        StepNo = StepNo + 1
    End Sub
    Public Sub DecStepNo()
        StepNo = StepNo - 1
    End Sub
    ''' <summary>
    ''' Fill bytes come from the *Old fields, but the data and custom file names start empty, and
    ''' model and version start at &amp;HFFFF (65535) instead of taking the shared values.
    ''' </summary>
    Public Sub InitialParameter_LaunchWizard()
        StepNo = 1
        NowSelectWhichFamily = SelectWhichFamily
        NowSelectWhichDevice = SelectWhichDevice
        NowSelectWhichPartNo2 = SelectWhichPartNo2
        NowSelectFlashSize = SelectFlashSize
        NowMSG_ISPBoard = MSG_ISPBoard
        NowSelectWhichFrequency = SelectWhichFrequency
        NowSelectedFileNameProgram = SelectedFileNameProgram
        NowFillNotUsedByteProgram = FillNotUsedByteProgramOld
        NowSelectedFileNameData = ""
        NowFillNotUsedByteData = FillNotUsedByteDataOld
        NowSelectedFileNameCustom = ""
        NowCustModel = &HFFFF
        NowCustVersion = &HFFFF
    End Sub
    ''' <summary>
    ''' Sets the same blanks and defaults that InitialParameter_LaunchWizard3 puts into the shared
    ''' settings: frequency 1, program fill 2, data fill 1, and model and version &amp;HFFFF.
    ''' </summary>
    Public Sub InitialParameter2_LaunchWizard()
        StepNo = 1

        NowSelectWhichFamily = ""
        NowSelectWhichDevice = ""
        NowSelectWhichPartNo2 = ""
        NowSelectFlashSize = ""
        NowMSG_ISPBoard = ""
        NowSelectWhichFrequency = 1
        NowSelectedFileNameProgram = ""
        NowFillNotUsedByteProgram = 2
        NowSelectedFileNameData = ""
        NowFillNotUsedByteData = 1
        NowSelectedFileNameCustom = ""
        NowCustModel = &HFFFF
        NowCustVersion = &HFFFF
    End Sub
    ''' <summary>
    ''' Works on the shared settings and ProjectProfileTarget directly, giving each pair the same
    ''' default so the two agree, and clears both update flags.
    ''' </summary>
    Public Sub InitialParameter_LaunchWizard3()
        StepNo = 1
        SelectWhichFamily = ""
        ProjectProfileTarget.eSelectWhichFamily = ""
        SelectWhichDevice = ""
        ProjectProfileTarget.eSelectWhichDevice = ""
        SelectWhichPartNo2 = ""
        ProjectProfileTarget.eSelectWhichPartNo2 = ""
        SelectFlashSize = ""
        ProjectProfileTarget.eFlashSize.eSelectFlashSize = ""
        MSG_ISPBoard = ""
        ProjectProfileTarget.eMSG_ISPBoard = ""
        SelectWhichFrequency = 1
        ProjectProfileTarget.eSelectWhichFrequency = 1
        SelectedFileNameProgram = ""
        FillNotUsedByteProgramOld = 2
        ProjectProfileTarget.eFile.eSelectedFileNameProgram = ""
        ProjectProfileTarget.eFile.eFillNotUsedByteProgram = 2
        SelectedFileNameData = ""
        FillNotUsedByteDataOld = 1
        ProjectProfileTarget.eFile.eSelectedFileNameData = ""
        ProjectProfileTarget.eFile.eFillNotUsedByteData = 1
        SelectedFileNameCustom = ""
        CustModel = &HFFFF
        CustVersion = &HFFFF
        ProjectProfileTarget.eFile.eSelectedFileNameCustom = ""
        ProjectProfileTarget.eMVC.eCustModel = &HFFFF
        ProjectProfileTarget.eMVC.eCustVersion = &HFFFF
        UpdateFileNameProgram = False
        UpdateFileNameData = False
        ProjectProfileTarget.eFile.eUpdateFileNameProgram = False
        ProjectProfileTarget.eFile.eUpdateFileNameData = False
    End Sub
    ''' <summary>
    ''' Each confirm routine runs twice, once for the shared settings and once with
    ''' ProjectProfileTarget, in the order family, device, part number, flash size, board,
    ''' frequency.
    ''' </summary>
    Public Sub SaveParameter_LaunchWizard2()

        LoadFamily_Confirm2()
        LoadFamily_Confirm2(ProjectProfileTarget)
        LoadDevice_Confirm2()
        LoadDevice_Confirm2(ProjectProfileTarget)
        PartNo_Confirm2()
        PartNo_Confirm2(ProjectProfileTarget)
        FlashSize_Confirm2()
        FlashSize_Confirm2(ProjectProfileTarget)
        ISPBoard_Confirm3()
        ISPBoard_Confirm3(ProjectProfileTarget)
        OscFrequency_Confirm2()
        OscFrequency_Confirm2(ProjectProfileTarget)
        ' File names and fill bytes are written to both places before the loads below.
        SelectedFileNameProgram = NowSelectedFileNameProgram
        SelectedFileNameData = NowSelectedFileNameData
        FillNotUsedByteProgramOld = NowFillNotUsedByteProgram
        FillNotUsedByteDataOld = NowFillNotUsedByteData
        ProjectProfileTarget.eFile.eSelectedFileNameProgram = NowSelectedFileNameProgram
        ProjectProfileTarget.eFile.eSelectedFileNameData = NowSelectedFileNameData
        ProjectProfileTarget.eFile.eFillNotUsedByteProgram = NowFillNotUsedByteProgram
        ProjectProfileTarget.eFile.eFillNotUsedByteData = NowFillNotUsedByteData

        ' Both files are loaded for the shared settings and then again for the profile.
        StartLoadFile_1()
        StartLoadFile_2()
        StartLoadFile_1(ProjectProfileTarget)
        StartLoadFile_2(ProjectProfileTarget)

        ' These copies come after the loads, so the profile takes the buffers as they stand once
        ' the loads return.
        ProjectProfileTarget.eFile.eBufferProgram = BufferProgram
        ProjectProfileTarget.eFile.eBufferData = BufferData
        ProjectProfileTarget.eFile.eBufferWholeBodyTx = BufferWholeBodyTx

        ' Lock choices go to both places without a confirm routine.
        SelectProgramLock = NowSelectProgramLock
        SelectDataLock = NowSelectDataLock
        ProjectProfileTarget.eFile.eSelectProgramLock = NowSelectProgramLock
        ProjectProfileTarget.eFile.eSelectDataLock = NowSelectDataLock

        LoadCusInfo_Confirm2()
        LoadCusInfo_Confirm2(ProjectProfileTarget)


    End Sub

    ''' <summary>
    ''' Same commit, but for the shared settings only; ProjectProfileTarget is not written here.
    ''' </summary>
    Public Sub SaveParameter_LaunchWizard3()
        LoadFamily_Confirm2()
        LoadDevice_Confirm2()
        PartNo_Confirm2()
        FlashSize_Confirm2()
        ISPBoard_Confirm3()
        OscFrequency_Confirm2()
        SelectedFileNameProgram = NowSelectedFileNameProgram
        FillNotUsedByteProgramOld = NowFillNotUsedByteProgram
        ' A data file under the project's folder, GetFilepath(UI_Mode(1)), is kept by the rest of its
        ' path: "C:\Proj\" turns "C:\Proj\d.hex" into "d.hex". One elsewhere keeps its full path.
        If NowSelectedFileNameData <> "" AndAlso NowSelectedFileNameData.StartsWith(GetFilepath(UI_Mode(1)), StringComparison.OrdinalIgnoreCase) Then SelectedFileNameData = NowSelectedFileNameData.Remove(0, GetFilepath(UI_Mode(1)).Length) Else SelectedFileNameData = NowSelectedFileNameData
        FillNotUsedByteDataOld = NowFillNotUsedByteData

        ' Only the data file is loaded here; the program file name is set above but
        ' StartLoadFile_1 is not called.
        StartLoadFile_2()


        SelectProgramLock = NowSelectProgramLock
        SelectDataLock = NowSelectDataLock

        LoadCusInfo_Confirm3()
    End Sub
End Module
