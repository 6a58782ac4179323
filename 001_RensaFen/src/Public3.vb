Imports System.IO

''' <summary>
''' The module keeps no fields of its own. Its routines pass results back through ByRef arguments
''' and through globals such as Trim_Method, DCMP_fileCS, ShowMsgMode and the Launch_Wizard
''' selections. The production-file routines share one byte layout: three signature bytes at 0, a
''' 2-byte version at 3, an 8-byte checksum at 5, a 4-byte total length at 13, a 4-byte record count
''' at 17, and records starting at offset 256.
''' </summary>
Module Public3
#Region "WinReg API"
    ''' <summary>
    ''' Opens the key under HKEY_LOCAL_MACHINE for reading. False means only that the key itself is
    ''' missing, and then sValue keeps its previous value. If the key exists but the named value
    ''' does not, the function still returns True, and GetValue hands back sDefValue.
    ''' </summary>
    Public Function GetRegistry(ByVal sKeyName As String, ByVal sKey As String, ByRef sValue As String, ByVal sDefValue As String) As Boolean
        Dim RegKey As Microsoft.Win32.RegistryKey
        RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKeyName)
        If RegKey Is Nothing Then Return False
        sValue = RegKey.GetValue(sKey, sDefValue)
        RegKey.Close()
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Shows or hides a text box and its label based on the chip and programming board chosen in
    ''' Launch_Wizard. Both start hidden. They are shown only on the listed family/device/part
    ''' paths, and on most of those only when the board is anything other than "DC6688EDP-USB
    ''' Rev2.0". For example, device DC6688FST with part DC6688F4STY hits an empty Case, so the pair
    ''' stays hidden on every board.
    ''' </summary>
    Public Sub Set_Text5Box(ByRef TB As TextBox, ByRef LB As Label)
        Dim sFamily As String = Launch_Wizard.NowSelectWhichFamily
        Dim sDevice As String = Launch_Wizard.NowSelectWhichDevice
        Dim sPartno As String = Launch_Wizard.NowSelectWhichPartNo2
        Dim sbName As String = Launch_Wizard.NowMSG_ISPBoard
        '---Default invisible
        TB.Visible = False
        LB.Visible = False
        Select Case sFamily
            Case "DC6288"
                Select Case sDevice
                    Case "DC6288FT"
                        Select Case sbName
                            ' An empty Case acts as the exclusion here: this board keeps the
                            ' controls hidden, and any other board name reaches Case Else and
                            ' shows them.
                            Case "DC6688EDP-USB Rev2.0"
                            Case Else
                                TB.Visible = True
                                LB.Visible = True
                        End Select
                    Case "DC6288FO"
                        Select Case sbName
                            Case "DC6688EDP-USB Rev2.0"
                            Case Else
                                TB.Visible = True
                                LB.Visible = True
                        End Select
                End Select
            Case "DC6688"
                Select Case sDevice
                    Case "DC6688BT"
                        Select Case sPartno
                            Case "DC6688BT96UZ", "DC6688BT32UL"
                                Select Case sbName
                                    Case "DC6688EDP-USB Rev2.0"
                                    Case Else
                                        TB.Visible = True
                                        LB.Visible = True
                                End Select
                        End Select
                    ' These two devices show the pair for every part number and every board, with
                    ' no inner check.
                    Case "DC6688F2STR", "DC6688F2SPN"
                        TB.Visible = True
                        LB.Visible = True
                    Case "DC6688FST"
                        Select Case sPartno
                            ' This part number matches an empty Case, so the pair keeps the hidden
                            ' state set at the top.
                            Case "DC6688F4STY"
                            Case "DC6688F30ST/STT/STE", "DC6688F16ST/STT", "DC6688F16ETK/TV"
                                Select Case sbName
                                    Case "DC6688EDP-USB Rev2.0"
                                    Case Else
                                        TB.Visible = True
                                        LB.Visible = True
                                End Select
                        End Select
                    Case "DC6688FLT"
                        Select Case sPartno
                            Case "DC6688FL96TH4", "DC6688FL32TH6(ES_B6)", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                                Select Case sbName
                                    Case "DC6688EDP-USB Rev2.0"
                                    Case Else
                                        TB.Visible = True
                                        LB.Visible = True
                                End Select
                        End Select
                End Select
        End Select
        '-----------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Sets up the trimming controls for the current Launch_Wizard selection. CB is made visible
    ''' only for board "DC6688EDP-USB Rev2.0" on the listed devices. Each branch passes
    ''' TrimmingOption_En a mode string. Apart from "D", each mode is built as Trim_Method &amp;
    ''' suffix, and concatenating a Boolean gives "True" or "False". So Trim_Method True with "-V"
    ''' becomes "True-V". After the Select, Trim_Method is read back from RadioA.Checked. In a "D"
    ''' mode, which sets no check marks, Trim_Method therefore takes whatever RadioA already showed.
    ''' </summary>
    Public Sub Set_Trimming_UI(ByRef RadioA As RadioButton, ByRef RadioB As RadioButton, ByRef CB As CheckBox, ByVal iOption As Integer)
        Dim sFamily As String = Launch_Wizard.NowSelectWhichFamily
        Dim sDevice As String = Launch_Wizard.NowSelectWhichDevice
        Dim sPartno As String = Launch_Wizard.NowSelectWhichPartNo2
        Dim sbName As String = Launch_Wizard.NowMSG_ISPBoard
        ' CB starts hidden. Branches that do not assign it again, such as part DC6688F4STY, leave
        ' it hidden.
        CB.Visible = False
        Select Case sFamily
            Case "DC6288"
                Select Case sDevice
                    Case "DC6288FT"
                        Select Case sbName
                            Case "DC6688EDP-USB Rev2.0"
                                CB.Visible = True
                                TrimmingOption_En(RadioA, RadioB, "D")
                            Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1"
                                CB.Visible = False
                                ' Trim_Method is forced to False before the mode string is built,
                                ' so this call always passes "False-S". TrimmingOption_En has no
                                ' "True-S" case, so a True prefix here would drop to its default
                                ' branch.
                                Trim_Method = False
                                TrimmingOption_En(RadioA, RadioB, Trim_Method & "-S")
                            Case "FT2232D TEST Rev1.0", "DCT-EDP Rev3.0"
                                CB.Visible = False
                                Trim_Method = False
                                TrimmingOption_En(RadioA, RadioB, Trim_Method & "-S")
                            Case Else
                                CB.Visible = False
                                TrimmingOption_En(RadioA, RadioB, "D")
                        End Select
                    Case "DC6288FO"
                        Select Case sPartno
                            Case "DC6288FO32(TC_12)"
                                Select Case sbName
                                    Case "DC6688EDP-USB Rev2.0"
                                        CB.Visible = True
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                    Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1"
                                        CB.Visible = False
                                        ' Unlike the DC6288FT SLP branch, Trim_Method is not reset
                                        ' here. The radios open checked according to its current
                                        ' value.
                                        TrimmingOption_En(RadioA, RadioB, Trim_Method & "-V")
                                    Case Else
                                        CB.Visible = False
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                End Select
                            Case Else
                                CB.Visible = False
                                TrimmingOption_En(RadioA, RadioB, "D")
                        End Select
                    Case Else
                        CB.Visible = False
                        TrimmingOption_En(RadioA, RadioB, "D")
                End Select
            Case "DC6388"
                CB.Visible = False
                TrimmingOption_En(RadioA, RadioB, "D")
            Case "DC6688"
                Select Case sDevice
                    Case "DC6688BT"
                        Select Case sPartno
                            Case "DC6688BT32UL", "DC6688BT96UZ"
                                Select Case sbName
                                    Case "DC6688EDP-USB Rev2.0"
                                        CB.Visible = True
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                    Case "FT2232D TEST Rev1.0", "DCT-EDP Rev3.0"
                                        CB.Visible = False
                                        TrimmingOption_En(RadioA, RadioB, Trim_Method & "-V")
                                    Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1"
                                        CB.Visible = False
                                        ' The stored DCX_Trim_Method replaces the current choice
                                        ' only when iOption is 1. Any other iOption keeps the
                                        ' value Trim_Method already holds.
                                        If iOption = 1 Then Trim_Method = DCX_Trim_Method
                                        TrimmingOption_En(RadioA, RadioB, Trim_Method & "-V")
                                    Case Else
                                        CB.Visible = False
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                End Select
                            Case Else
                                CB.Visible = False
                                TrimmingOption_En(RadioA, RadioB, "D")
                        End Select
                    Case "DC6688F2STR", "DC6688F2SPN"
                        Select Case sbName
                            Case "DC6688EDP-USB Rev2.0"
                                CB.Visible = False
                                ' Trim_Method is cleared even though mode "D" ignores it. The
                                ' closing assignment then replaces it with RadioA.Checked anyway.
                                Trim_Method = False
                                TrimmingOption_En(RadioA, RadioB, "D")
                            Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1"
                                CB.Visible = False
                                Trim_Method = False
                                ' This always yields "False-I": the radios stay hidden but RadioB
                                ' is checked. The closing line of the Sub therefore leaves
                                ' Trim_Method False.
                                TrimmingOption_En(RadioA, RadioB, Trim_Method & "-I")
                            Case Else
                                CB.Visible = False
                                TrimmingOption_En(RadioA, RadioB, "D")
                        End Select
                    Case "DC6688FST"
                        Select Case sPartno
                            Case "DC6688F4STY"
                                ' CB is not assigned on this path, so it keeps the False set at
                                ' the top.
                                TrimmingOption_En(RadioA, RadioB, "D")
                            Case "DC6688F30ST/STT/STE", "DC6688F16ST/STT", "DC6688F16ETK/TV"
                                Select Case sbName
                                    Case "DC6688EDP-USB Rev2.0"
                                        CB.Visible = True
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                    Case "FT2232D TEST Rev1.0", "DCT-EDP Rev3.0"
                                        CB.Visible = False
                                        TrimmingOption_En(RadioA, RadioB, Trim_Method & "-V")
                                    Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1"
                                        CB.Visible = False
                                        If iOption = 1 Then Trim_Method = DCX_Trim_Method
                                        TrimmingOption_En(RadioA, RadioB, Trim_Method & "-V")
                                    Case Else
                                        CB.Visible = False
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                End Select
                            Case Else
                                CB.Visible = False
                                TrimmingOption_En(RadioA, RadioB, "D")
                        End Select
                    Case "DC6688FLT"
                        Select Case sPartno
                            Case "DC6688FL96TH4", "DC6688FL32TH6(ES_B6)", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                                Select Case sbName
                                    Case "DC6688EDP-USB Rev2.0"
                                        CB.Visible = True
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                    Case "FT2232D TEST Rev1.0", "DCT-EDP Rev3.0"
                                        CB.Visible = False
                                        TrimmingOption_En(RadioA, RadioB, Trim_Method & "-V")
                                    Case "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1"
                                        CB.Visible = False
                                        If iOption = 1 Then Trim_Method = DCX_Trim_Method
                                        TrimmingOption_En(RadioA, RadioB, Trim_Method & "-V")
                                    Case Else
                                        CB.Visible = False
                                        TrimmingOption_En(RadioA, RadioB, "D")
                                End Select
                            Case Else
                                CB.Visible = False
                                TrimmingOption_En(RadioA, RadioB, "D")
                        End Select
                    Case Else
                        CB.Visible = False
                        TrimmingOption_En(RadioA, RadioB, "D")
                End Select
            Case Else
                CB.Visible = False
                TrimmingOption_En(RadioA, RadioB, "D")
        End Select
        '-----------------------------------------------------------------------
        Trim_Method = RadioA.Checked
    End Sub
    ''' <summary>
    ''' Maps a mode string to the visible, enabled and checked state of two radio buttons. "-V"
    ''' modes show both and check the one that matches the Boolean prefix. "-I" modes hide both but
    ''' still set the checks, so the choice is kept without being shown. "False-S" shows both,
    ''' disabled, with RadioB checked. "D" and any unknown string hide both and leave their checks
    ''' untouched.
    ''' </summary>
    Public Sub TrimmingOption_En(ByRef RadioA As RadioButton, ByRef RadioB As RadioButton, ByVal bMode As String)
        Select Case bMode
            Case "D"
                RadioA.Enabled = True
                RadioA.Visible = False
                RadioB.Enabled = True
                RadioB.Visible = False
            ' The prefix comes from Boolean-to-string conversion, so only the exact spellings
            ' "True" and "False" match these cases.
            Case "True-V"
                RadioA.Enabled = True
                RadioA.Visible = True
                RadioA.Checked = True
                RadioB.Enabled = True
                RadioB.Visible = True
                RadioB.Checked = False
            Case "False-V"
                RadioA.Enabled = True
                RadioA.Visible = True
                RadioA.Checked = False
                RadioB.Enabled = True
                RadioB.Visible = True
                RadioB.Checked = True
            Case "True-I"
                RadioA.Enabled = True
                RadioA.Visible = False
                RadioA.Checked = True
                RadioB.Enabled = True
                RadioB.Visible = False
                RadioB.Checked = False
            Case "False-I"
                RadioA.Enabled = True
                RadioA.Visible = False
                RadioA.Checked = False
                RadioB.Enabled = True
                RadioB.Visible = False
                RadioB.Checked = True
            ' The radios are visible but disabled, so the user sees the fixed choice and cannot
            ' change it.
            Case "False-S"
                RadioA.Enabled = False
                RadioA.Visible = True
                RadioA.Checked = False
                RadioB.Enabled = False
                RadioB.Visible = True
                RadioB.Checked = True
            ' Any unlisted string, "True-S" included, behaves exactly like "D".
            Case Else
                RadioA.Enabled = True
                RadioA.Visible = False
                RadioB.Enabled = True
                RadioB.Visible = False
        End Select
        '-----------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Writes a snapshot of the current job to a new UTF-16 text log under My
    ''' Documents\Evririx\SLP\Log\&lt;year&gt;. The folder is created if it is missing. The log
    ''' records the application version, the project or production file, the selected chip, the
    ''' three input files, and the trim method.
    ''' </summary>
    Public Sub Add_LogFile()
        Dim sPath As String
        Dim sModeA As String
        Dim sModeD As String
        Dim sModeE As String
        Dim sModeF As String
        Dim sModeG As String
        Dim sFile As String
        '====================================================
        If Path.GetExtension(ProjectNameA) = ".dcmp" Then
            sModeD = ProjectNameA
            sModeE = IO.Path.GetFileName(SelectedFileNameProgram)
            sModeF = IO.Path.GetFileName(SelectedFileNameData)
            sModeG = IO.Path.GetFileName(SelectedFileNameCustom)
        Else
            sModeD = SelectedFileNameProject
            sModeE = SelectedFileNameProgram
            sModeF = SelectedFileNameData
            sModeG = SelectedFileNameCustom
        End If
        '------------------------------------------------------------------------------------
        sPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        sPath = IO.Path.Combine(sPath, "Evririx")
        sPath = IO.Path.Combine(sPath, "SLP")
        sPath = IO.Path.Combine(sPath, "Log")
        sModeA = Date.Today.Year
        sPath = IO.Path.Combine(sPath, sModeA)
        If System.IO.Directory.Exists(sPath) = False Then System.IO.Directory.CreateDirectory(sPath)
        ' Adding 100 and keeping the right two characters zero-pads each part. For example, month
        ' 3 becomes 103 and then "03", and minute 45 becomes 145 and then "45". Names only go down
        ' to the minute, so a second log written in the same minute replaces the first, because
        ' the writer opens with append set to False.
        sFile = "log-" & Date.Now.Year & "y-" & Right(Date.Now.Month + 100, 2) & "m-" & Right(Date.Now.Day + 100, 2) & "d-" & Right(Date.Now.Hour + 100, 2) & "h-" & Right(Date.Now.Minute + 100, 2) & "m.txt"
        sFile = IO.Path.Combine(sPath, sFile)
        '------------------------------------------------------------------------------------
        Dim objWriter As New System.IO.StreamWriter(sFile, False, System.Text.Encoding.Unicode)
        '------------------------------------------------------------------------------------
        With objWriter 'add your list into file
            .WriteLine("[SETTINGS]")
            ' The version written is Major.Minor.Build; the revision number is not included.
            .WriteLine("SLP REV=" & Chr(34) & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & Chr(34))
            .WriteLine("")
            .WriteLine("Project File(*.dcx)/Production File(*.dcmp)=" & Chr(34) & sModeD & Chr(34))
            .WriteLine("")
            .WriteLine("Family=" & Chr(34) & SelectWhichFamily & Chr(34))
            .WriteLine("Device=" & Chr(34) & SelectWhichDevice & Chr(34))
            .WriteLine("Part No=" & Chr(34) & SelectWhichPartNo2 & Chr(34))
            .WriteLine("Program Flash Memory=" & Chr(34) & sModeE & Chr(34))
            .WriteLine("Program Data Memory=" & Chr(34) & sModeF & Chr(34))
            .WriteLine("Input Customer Information=" & Chr(34) & sModeG & Chr(34))
            ' True is written as factory trim and False as on-site trim. This matches the Boolean
            ' that Set_Trimming_UI last copied from RadioA.
            If Trim_Method Then
                .WriteLine("Trim Method=" & Chr(34) & "Factory Trim" & Chr(34))
            Else
                .WriteLine("Trim Method=" & Chr(34) & "On site Trim" & Chr(34))
            End If
            ' Close flushes the buffered lines to disk and releases the file.
            .Close()
        End With
        '------------------------------------------------------------------------------------
    End Sub
    '----Check the setting on the UI------------------------------------------------------------------------ 
    Public Function Check_SettingsA(ByVal iMode As Integer) As Boolean
        '------------------------------------------------------------------------------------ 
        Dim bResult As Boolean = False
        ' Checks the Launch_Wizard selections in a fixed order: family, device, part number, ISP
        ' board, program file, then flash size. It stops at the first gap, shows one message and
        ' returns False. It returns True only when every required item is present.
        Dim sDevice As String = Launch_Wizard.NowSelectWhichDevice
        Dim sPartNo As String = Launch_Wizard.NowSelectWhichPartNo2
        'if no mode select yet then stop
        If Launch_Wizard.NowSelectWhichFamily = "" Then
            DisplayErrMessage(ShowMsgMode, "No IC Family Selected", sFile_SYS, ErrLineNo, 0, "Saving Project...")
            GoTo Msg_Err
        End If
        'if no device select yet then stop
        If sDevice = "" Then
            DisplayErrMessage(ShowMsgMode, "No Device Selected", sFile_SYS, ErrLineNo, 0, "Saving Project...")
            GoTo Msg_Err
        End If
        'if no Partno select yet then stop
        If Launch_Wizard.NowSelectWhichPartNo2 = "" Then
            DisplayErrMessage(ShowMsgMode, "No Part No Selected", sFile_SYS, ErrLineNo, 0, "Saving Project...")
            GoTo Msg_Err
        End If
        'if no ISP Board select yet then stop
        If Launch_Wizard.NowMSG_ISPBoard = "" Then
            DisplayErrMessage(ShowMsgMode, "No ISP Board Selected", sFile_SYS, ErrLineNo, 0, "Saving Project...")
            GoTo Msg_Err
        End If
        'if no Program File select yet then stop
        If Launch_Wizard.NowSelectedFileNameProgram = "" Then
            ' A program file is required only when iMode is 0. Any other mode accepts an empty
            ' program file name.
            If iMode = 0 Then
                DisplayErrMessage(ShowMsgMode, "No Program File Selected", sFile_SYS, ErrLineNo, 0, "Saving Project...")
                GoTo Msg_Err
            End If
        End If
        '----------------------------------------------------
        'if no Program Flash Size select yet then stop
        If Launch_Wizard.NowSelectFlashSize = "" Then
            ' Flash size is required only for the devices listed here; any other device passes
            ' with an empty size. DC6688FLE is a partial exception: part DC6688FL16E/ET passes
            ' without a size, and every other FLE part fails.
            Select Case sDevice
                Case "DC6688BT", "DC6388FD", "DC6688FLP", "DC6388FL32", "DC6688FLX", "DC6688FLT"
                    DisplayErrMessage(ShowMsgMode, "No Program Flash Size Selected", sFile_SYS, ErrLineNo, 0, "Checking Config...")
                    GoTo Msg_Err
                Case "DC6688FLE"
                    Select Case sPartNo
                        Case "DC6688FL16E/ET"
                        Case Else
                            DisplayErrMessage(ShowMsgMode, "No Program Flash Size Selected", sFile_SYS, ErrLineNo, 0, "Checking Config...")
                            GoTo Msg_Err
                    End Select
            End Select
        End If
        ' This line is reached only when none of the checks above jumped to Msg_Err.
        bResult = True
        Check_SettingsA = bResult
        Exit Function
        '------------------------------------------------------------------------------------ 
Msg_Err:
        bResult = False
        Check_SettingsA = bResult
        '------------------------------------------------------------------------------------ 
    End Function
    ''' <summary>
    ''' Reads a production file from disk, checks its header, then walks the records looking for the
    ''' first name that matches *.dcx. That record's text lines are passed to ReadDCX_A, whose code
    ''' (40 or 41) is returned. Nothing is written to disk here. Any failed header check, or a walk
    ''' that finds no .dcx, shows the corruption message and returns 42.
    ''' </summary>
    Public Function ExtractDCXfromDCMP(sFileName As String) As Integer
        Dim iByteCount As Long, lVer As Long
        Dim iPoint As Integer
        Dim iRef As Integer
        Dim bResult As Boolean
        Dim sHead As String = ""
        Dim sArg As String = ""
        Dim btFileA() As Byte
        Dim sFileArray(0) As String
        Dim btTemp(0) As Byte
        Dim sDcmp As String = ""
        '-------------------------------------------------------------------
        btFileA = My.Computer.FileSystem.ReadAllBytes(sFileName)
        '-------------------------------------------------------------------
        'Check sign, ver, check sum, file size
        If Check_DCMP_Sign(btFileA) = False Then GoTo Msg_Err
        ' Check_DCMP_Ver always returns True and only reports the version number. An unknown
        ' version is caught later, because neither decoder runs for it.
        If Check_DCMP_Ver(btFileA, lVer) = False Then GoTo Msg_Err
        If Check_DCMP_CS(btFileA) = False Then GoTo Msg_Err
        If Check_DCMP_FileSize(btFileA) = False Then GoTo Msg_Err
        '-------------------------------------------------------------------
        'Decode file 
        iPoint = 17
        ' The record count is stored big-endian in 4 bytes at offset 17. ConvertByte2Long moves
        ' iPoint on to 21, but the next line resets it.
        ConvertByte2Long(iByteCount, btFileA, iPoint, 4)
        ' Records begin right after the 256-byte header. Create_DCMP_File pads the unused header
        ' bytes with 0xFF.
        iPoint = 256
        For iRef = 1 To iByteCount
            ' Version 16 stores text in ASCII and version 32 stores names and times in UTF-16. For
            ' any other value no decoder runs, bResult stays False on every pass, and the loop
            ' falls through to the error.
            Select Case lVer
                Case 16 'ver 1.0
                    ' With sFiletype 1, a matching record's content comes back as text lines in
                    ' sFileArray. iPoint is passed ByRef, so each call leaves it at the start of
                    ' the next record, whether or not the name matched.
                    bResult = Decode1FileInfoB(sDcmp, "*.dcx", btFileA, 1, sFileArray, btTemp, iPoint)
                Case 32 'ver 2.0
                    bResult = Decode1FileInfoD(sDcmp, "*.dcx", btFileA, 1, sFileArray, btTemp, iPoint)
            End Select
            '-------------------------------------------------------------------
            If bResult = True Then
                ' This runs before ReadDCX_A fills the selection globals from the .dcx lines.
                Launch_Wizard.InitialParameter_LaunchWizard3()
                Return ReadDCX_A(sFileArray)
            End If
        Next iRef
' Execution reaches this label both from a failed header check and from a record loop that ends
' without a .dcx match.
Msg_Err:
        DisplayErrMessage(ShowMsgMode, "Production file(dcx/dcmp) Corrupted!", sFile_SYS, ErrLineNo, 0, Nothing)
        Return 42
        '-------------------------------------------------------------------
    End Function
    Public Function Extract_DCMP_File(sFileName As String, ByRef sDcxFile As String) As Boolean
        Dim iByteCount As Long, lVer As Long
        Dim iPoint As Integer
        Dim iRef As Integer
        Dim sHead As String = ""
        Dim btFileA() As Byte
        Dim sTempA As String = ""
        Dim sTempB As String = ""
        Dim sFileB As String
        Dim sFileC As String
        Dim sFileE As String
        Dim sFileF() As String = {""}
        ' The account name is read up front. It only decides, at the end, whether the unpacked
        ' files are also copied to TempC.
        Dim sAccount As String = frm_login.SelectAccountName()
        '-------------------------------------------------------------------
        ' Make a /temp folder if needed
        Clean_Folder(IO.Path.GetTempPath, "TempB", sTempA)
        '-------------------------------------------------------------------
        ' Read dcmp file (download it, or copy it to /TempB folder)
        If IsURL(sFileName) Then
            Try
                Dim wc As New System.Net.WebClient
                ' The downloaded file is kept only in memory. Unlike the local branch, no copy of
                ' the .dcmp is placed in TempB.
                btFileA = wc.DownloadData(sFileName)
                Dim md5Obj As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
                Using md5Obj
                    ' For example, the address of p.dcmp in a remote folder becomes the address of
                    ' p.txt in the same folder.
                    sFileE = FileType_dcmp2txt(sFileName)
                    Dim sContent1 As String = System.Text.Encoding.ASCII.GetString(wc.DownloadData(sFileE))
                    ' The hash inputs are the downloaded bytes decoded as UTF-16 text and the
                    ' companion file read as ASCII. A False result sends control to the corruption
                    ' message.
                    If Security.VerifyMd5Hash(md5Obj, System.Text.Encoding.Unicode.GetString(btFileA), sContent1) = True Then
                    Else
                        GoTo Msg_Err
                    End If
                End Using
            Catch ex As Exception
                ' Any download or hashing error, such as an unreachable host or a missing .txt,
                ' ends in the same corruption message.
                GoTo Msg_Err
            End Try
        Else
            sFileB = IO.Path.GetFileName(sFileName)
            sFileC = IO.Path.Combine(sTempA, sFileB)
            ' The local file is copied into the emptied TempB first and read from there, so the
            ' original is only read.
            FileCopy(sFileName, sFileC)
            btFileA = My.Computer.FileSystem.ReadAllBytes(sFileC)
        End If
        '-------------------------------------------------------------------
        'Check sign, ver, check sum, file size
        If Check_DCMP_Sign(btFileA) = False Then GoTo Msg_Err
        If Check_DCMP_Ver(btFileA, lVer) = False Then GoTo Msg_Err
        If Check_DCMP_CS(btFileA) = False Then GoTo Msg_Err
        If Check_DCMP_FileSize(btFileA) = False Then GoTo Msg_Err
        '-------------------------------------------------------------------
        'Decode file 
        iPoint = 17
        ' This is the same 4-byte big-endian record count at offset 17 used by ExtractDCXfromDCMP.
        ConvertByte2Long(iByteCount, btFileA, iPoint, 4)
        iPoint = 256
        Try
            For iRef = 1 To iByteCount
                Select Case lVer
                    Case 16 'ver 1.0
                        ' These decoders write each record's content into TempB, stamp its times,
                        ' and return the record's name in sHead.
                        Decode1FileInfoA(sTempA, sHead, btFileA, iPoint)
                    Case 32 'ver 2.0
                        Decode1FileInfoC(sTempA, sHead, btFileA, iPoint)
                End Select
                '-------------------------------------------------------------------
                If sHead = "" Then
                Else
                    ' sFileF(0) stays as an empty placeholder and the names fill indexes 1 to n.
                    ' For example, records a.dcx and b.bin give {"", "a.dcx", "b.bin"}.
                    ReDim Preserve sFileF(iRef)
                    sFileF(iRef) = sHead
                End If
            Next iRef
        Catch ex As IO.InvalidDataException
            ' A record whose name would land outside TempB raises this exception in
            ' CombineInsideFolder. It is the only exception type this Try catches.
            GoTo Msg_Err
        End Try
        '-------------------------------------------------------------------
        If sFileF.Length < 2 Then GoTo Msg_Err
        ' A length below 2 means no record produced a name. Only the first name is examined: a
        ' .dcx extension sets sDcxFile and exits the loop, and any other extension is a failure.
        ' The .dcx must therefore be the first record.
        For iRef = 1 To sFileF.Length - 1
            Select Case Path.GetExtension(sFileF(iRef))
                Case ".dcx"
                    sFileC = IO.Path.Combine(sTempA, sFileF(iRef))
                    sDcxFile = sFileC
                    Exit For
                Case Else
                    GoTo Msg_Err
            End Select
        Next iRef
        '-------------------------------------------------------------------
        ' Make a /TempC folder if needed
        Clean_TempC(sTempB)
        '-------------------------------------------------------------------
        ' Copy all file in /TempB folder to /TempC
        If sAccount = "Test version! not MP" Or sAccount = "Evririx" Then
            For iRef = 1 To sFileF.Length - 1
                IO.File.Copy(IO.Path.Combine(sTempA, sFileF(iRef)), IO.Path.Combine(sTempB, sFileF(iRef)), True)
            Next
        End If
        '-------------------------------------------------------------------
        Return True
        '-------------------------------------------------------------------
Msg_Err:
        MsgBox("File Corrupted!")
        Return False
        '-------------------------------------------------------------------
    End Function
    ''' <summary>
    ''' Creates My Documents\Evririx\SLP\TempC if needed, deletes the files directly inside it, and
    ''' returns its full path through sB.
    ''' </summary>
    Public Sub Clean_TempC(ByRef sB As String)
        Dim sTempB As String
        '------------------------------------------------------------------------------------
        sTempB = ""
        sTempB = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' Clean_Folder overwrites sTempB with the full path, so the My Documents value assigned
        ' above is only the root it starts from.
        Clean_Folder(sTempB, "TempC", sTempB)
        sB = sTempB
        '------------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Compares the 4-byte big-endian length at offset 13 with the real buffer size, which catches
    ''' a truncated or padded file. For example, a 1000-byte file must hold 00 00 03 E8 there.
    ''' </summary>
    Public Function Check_DCMP_FileSize(ByRef BufA() As Byte) As Boolean
        Dim iPoint As Integer
        Dim iByteCount As Long
        Dim Result As Boolean = True
        '------------------------------------------------------------------------------------
        iPoint = 13
        ConvertByte2Long(iByteCount, BufA, iPoint, 4)
        'check file size
        If BufA.Length = iByteCount Then
        Else
            Result = False
        End If
        Return Result
        '------------------------------------------------------------------------------------
    End Function
    ''' <summary>
    ''' Compares the 8-byte big-endian sum stored at offset 5 with CalculateCheckSum run from offset
    ''' 17 over the buffer length. Those are the same arguments Create_DCMP_File uses when it writes
    ''' the sum.
    ''' </summary>
    Public Function Check_DCMP_CS(ByRef BufA() As Byte) As Boolean
        'Check sum
        Dim iPoint As Integer
        Dim iByteCount, iByteCount2 As Long
        Dim Result As Boolean = True
        '------------------------------------------------------------------------------------
        iPoint = 5
        ConvertByte2Long(iByteCount, BufA, iPoint, 8)
        CalculateCheckSum(iByteCount2, BufA, 17, BufA.Length)
        'check check sum
        If iByteCount2 = iByteCount Then
        Else
            Result = False
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Reads the 2-byte big-endian version at offset 3 into LVer and always returns True. For
    ''' example, bytes 00 20 give 32.
    ''' </summary>
    Public Function Check_DCMP_Ver(ByRef BufA() As Byte, ByRef LVer As Long) As Boolean
        'get version
        Dim iPoint As Integer
        Dim iByteCount As Long
        Dim Result As Boolean = True
        '------------------------------------------------------------------------------------
        iPoint = 3
        ConvertByte2Long(iByteCount, BufA, iPoint, 2)
        LVer = iByteCount
        Return Result
        '------------------------------------------------------------------------------------
    End Function
    ''' <summary>
    ''' All three leading bytes must be 0xAA. The loop does not stop early; one mismatch is enough
    ''' to make the result False.
    ''' </summary>
    Public Function Check_DCMP_Sign(ByRef BufA() As Byte) As Boolean
        '------------------------------------------------------------------------------------
        Dim iPoint As Integer
        Dim Result As Boolean = True
        '------------------------------------------------------------------------------------
        'First check sign id
        For iPoint = 0 To 2
            If BufA(iPoint) = &HAA Then
            Else
                Result = False
            End If
        Next iPoint
        Return Result
    End Function
    ''' <summary>
    ''' Builds a production file. The project is first saved as a .dcx in the emptied
    ''' Temp\Evririx\SLP\TempA. Every file listed in sFileA from index 1 is then packed behind a
    ''' 256-byte header. The total length and checksum are written last, and the result is saved and
    ''' copied to sFileName.
    ''' </summary>
    Public Sub Create_DCMP_File(sFileName As String)
        Dim sXFile As String = ""
        Dim sX, sTempA As String
        Dim sPath, sFileA(0) As String
        Dim btFileA(255) As Byte
        Dim iRef As Integer
        Dim iPoint As Integer
        '------------------------------------------------------------------------------------
        'prepare data
        For iRef = 0 To &HFF
            ' Header bytes that no field claims stay 0xFF.
            btFileA(iRef) = &HFF
        Next iRef
        '-------------------
        sPath = Path.GetFileNameWithoutExtension(sFileName)
        sTempA = Path.GetDirectoryName(sFileName)
        '-------------------
        Clean_Folder(IO.Path.GetTempPath, "TempA", sXFile)
        ' The .dcx takes the base name of the target file. For example, a target of C:\x\job.dcmp
        ' saves job.dcx in TempA.
        sX = IO.Path.Combine(sXFile, sPath & ".dcx")
        '------------------------------------------------------------------------------------
        'make dcx file
        ProjectSetting.SaveProjectSettings(sX, sFileA)
        '------------------------------------------------------------------------------------
        'Create dcmp file format
        btFileA(0) = &HAA
        btFileA(1) = &HAA
        btFileA(2) = &HAA
        '---
        iPoint = 3
        ' Version 0x20 (32) selects the UTF-16 decoders with UTC-to-local time conversion on the
        ' reading side.
        ConvertLong2Byte(&H20, btFileA, iPoint, 2)
        '---
        iPoint = 17
        ' The record count excludes sFileA(0), matching the readers, which loop from 1 to the
        ' stored count.
        ConvertLong2Byte(sFileA.Length - 1, btFileA, iPoint, 4)
        '---
        iPoint = 256
        Dim sExtension As String
        Dim lExist As Integer
        For iRef = 1 To sFileA.Length - 1
            sExtension = Path.GetExtension(sFileA(iRef))
            Select Case sExtension
                Case ".dcx"
                    ' The type byte is 1 for the .dcx and 0 for every other file. The decoders
                    ' skip this byte without reading it.
                    lExist = 1
                Case Else
                    lExist = 0
            End Select
            ' Make1FileInfo appends at the current end of the array. Because the buffer starts as
            ' 256 bytes, the first record begins at offset 256, where the readers expect it.
            Make1FileInfo(sXFile, sFileA(iRef), btFileA, lExist)
        Next iRef
        '---
        iPoint = 13
        ' The length is written after the last record has been appended, so it equals the final
        ' size that Check_DCMP_FileSize compares.
        ConvertLong2Byte(btFileA.Length, btFileA, iPoint, 4)
        ' The sum goes into the global DCMP_fileCS and is then stored big-endian in the 8 bytes at
        ' offset 5.
        CalculateCheckSum(DCMP_fileCS, btFileA, 17, btFileA.Length)
        iPoint = 5
        ConvertLong2Byte(DCMP_fileCS, btFileA, iPoint, 8)
        ' The packed bytes are saved under TempA with the base name plus ".dcmp" before being
        ' copied to the requested name.
        SaveFile(sPath & ".dcmp", sXFile, btFileA)
        FileCopy(sPath & ".dcmp", sFileName)
        '------------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Decodes one version-16 record at StartAddr. The content is written to a file inside sPath,
    ''' the name is returned in sFileName, and StartAddr is left just past the record. Layout: one
    ''' skipped type byte, then four fields, each a 4-byte big-endian length followed by that many
    ''' bytes: name, creation time text, write time text, content. For example, a name field of 00
    ''' 00 00 05 is followed by "a.dcx" in ASCII.
    ''' </summary>
    Public Sub Decode1FileInfoA(ByVal sPath As String, ByRef sFileName As String, ByRef sA() As Byte, ByRef StartAddr As Integer)
        Dim sFullName, sTemp As String
        Dim lFileLen As Long
        Dim BytesB() As Byte  'read in as a byte() type string
        Dim dtCreateTime, dtWriteTime As DateTime
        '------------------------------------------------------------------------------------ 
        StartAddr = StartAddr + 1
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ' ReDim to length minus 1 sizes the buffer exactly. A zero length gives an empty array and
        ' an empty string.
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        sFileName = System.Text.Encoding.ASCII.GetString(BytesB)
        ' This throws InvalidDataException if the stored name would resolve outside sPath.
        sFullName = CombineInsideFolder(sPath, sFileName)
        StartAddr = StartAddr + lFileLen
        'Create time
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        sTemp = System.Text.Encoding.ASCII.GetString(BytesB)
        ' Text that does not parse as a date falls back to the current time rather than failing
        ' the record.
        If IsDate(sTemp) Then
            ' The conversion from string to date follows the current culture, so the stored text
            ' must parse under the local settings.
            dtCreateTime = sTemp
        Else
            dtCreateTime = Now()
        End If
        StartAddr = StartAddr + lFileLen
        'Write time
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        sTemp = System.Text.Encoding.ASCII.GetString(BytesB)
        If IsDate(sTemp) Then
            dtWriteTime = sTemp
        Else
            dtWriteTime = Now()
        End If
        StartAddr = StartAddr + lFileLen
        'file content
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        ' Passing False for append replaces any existing file of that name.
        My.Computer.FileSystem.WriteAllBytes(sFullName, BytesB, False)
        StartAddr = StartAddr + lFileLen
        '----Set datetime
        IO.File.SetCreationTime(sFullName, dtCreateTime)
        IO.File.SetLastWriteTime(sFullName, dtWriteTime)
        '-------------------
    End Sub
    ''' <summary>
    ''' Follows the same record layout as Decode1FileInfoA, but names and times are UTF-16 text. The
    ''' times are converted from UTC, because Make1FileInfo stores them with ToUniversalTime.
    ''' </summary>
    Public Sub Decode1FileInfoC(ByVal sPath As String, ByRef sFileName As String, ByRef sA() As Byte, ByRef StartAddr As Integer)
        Dim sFullName, sTemp As String
        Dim lFileLen As Long
        Dim BytesB() As Byte  'read in as a byte() type string
        Dim dtCreateTime, dtWriteTime As DateTime
        '------------------------------------------------------------------------------------ 
        StartAddr = StartAddr + 1
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        sFileName = System.Text.Encoding.Unicode.GetString(BytesB)
        sFullName = CombineInsideFolder(sPath, sFileName)
        StartAddr = StartAddr + lFileLen
        'Create time
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        sTemp = System.Text.Encoding.Unicode.GetString(BytesB)
        If IsDate(sTemp) Then
            dtCreateTime = sTemp
            ' The parsed value has an unspecified kind, so ToLocalTime treats it as UTC and shifts
            ' it by the local offset. This undoes the conversion applied when the record was
            ' written.
            dtCreateTime = dtCreateTime.ToLocalTime
        Else
            dtCreateTime = Now()
        End If
        StartAddr = StartAddr + lFileLen
        'Write time
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        sTemp = System.Text.Encoding.Unicode.GetString(BytesB)
        If IsDate(sTemp) Then
            dtWriteTime = sTemp
            dtWriteTime = dtWriteTime.ToLocalTime
        Else
            dtWriteTime = Now()
        End If
        StartAddr = StartAddr + lFileLen
        'file content
        ConvertByte2Long(lFileLen, sA, StartAddr, 4)
        ReDim BytesB(lFileLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lFileLen)
        My.Computer.FileSystem.WriteAllBytes(sFullName, BytesB, False)
        StartAddr = StartAddr + lFileLen
        '----Set datetime
        IO.File.SetCreationTime(sFullName, dtCreateTime)
        IO.File.SetLastWriteTime(sFullName, dtWriteTime)
        '-------------------
    End Sub
    ''' <summary>
    ''' Resolves sName against sBase and throws InvalidDataException if the result lies outside that
    ''' folder. For example, base C:\T with name ..\x.dcx resolves to C:\x.dcx and is rejected. An
    ''' empty sBase means the current directory.
    ''' </summary>
    Private Function CombineInsideFolder(ByVal sBase As String, ByVal sName As String) As String
        Dim sRoot As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(sBase), ".", sBase))
        Dim sFull As String = IO.Path.GetFullPath(IO.Path.Combine(sRoot, sName))
        ' The separator is appended only after sFull is built, so a sibling such as C:\T2\x is not
        ' taken as inside C:\T. An empty name resolves to the folder itself, without the trailing
        ' separator, and so fails the test too.
        If Not sRoot.EndsWith(IO.Path.DirectorySeparatorChar) Then sRoot &= IO.Path.DirectorySeparatorChar
        If Not sFull.StartsWith(sRoot, StringComparison.OrdinalIgnoreCase) Then
            Throw New IO.InvalidDataException("Invalid file name in production file: " & sName)
        End If
        Return sFull
    End Function
    ''' <summary>
    ''' Decodes one version-16 record without writing anything to disk. It returns True when the
    ''' name matches wildcardString. With sFiletype 0 the raw content goes to sK; with 1 it goes to
    ''' sF as lines; with any other value the result is True but neither is set. StartAddr always
    ''' moves past the whole record, match or not, so the caller can step through records.
    ''' </summary>
    Public Function Decode1FileInfoB(ByRef sFileName As String, wildcardString As String, ByRef sA() As Byte, sFiletype As Integer, ByRef sF() As String, ByRef sK() As Byte, ByRef StartAddr As Integer) As Boolean
        Dim bResultA As Boolean
        Dim lLen As Long
        Dim BytesB() As Byte  'read in as a byte() type string
        '------------------------------------------------------------------------------------ 
        StartAddr = StartAddr + 1
        '-------------------
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        'Read file name
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        ' The name is ASCII here, yet the content below is decoded as UTF-16 text.
        sFileName = System.Text.Encoding.ASCII.GetString(BytesB)
        StartAddr = StartAddr + lLen
        'Read create time
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        Dim sInfo As String = System.Text.Encoding.ASCII.GetString(BytesB)
        Dim dtCreateTime As DateTime
        If IsDate(sInfo) Then
            dtCreateTime = sInfo
        Else
            dtCreateTime = Now()
        End If
        StartAddr = StartAddr + lLen
        'Read write time
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        sInfo = System.Text.Encoding.ASCII.GetString(BytesB)
        Dim dtWriteTime As DateTime
        If IsDate(sInfo) Then
            dtWriteTime = sInfo
        Else
            dtWriteTime = Now()
        End If
        StartAddr = StartAddr + lLen
        'Read contentA
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        '----Return value
        If sFileName Like wildcardString Then
            If sFiletype = 0 Then
                sK = BytesB
            ElseIf sFiletype = 1 Then
                Dim sTemp = System.Text.Encoding.Unicode.GetString(BytesB)
                ' The split is on CR LF only. Lines ending in a bare LF stay joined to the next
                ' line.
                sF = Split(sTemp, vbCrLf, , CompareMethod.Binary)
            End If
            bResultA = True
        Else
            bResultA = False
        End If
        '-------------------
        StartAddr = StartAddr + lLen
        Decode1FileInfoB = bResultA
        '------------------------------------------------------------------------------------ 
    End Function
    ''' <summary>
    ''' This is the version-32 form of Decode1FileInfoB: names and times are read as UTF-16, and the
    ''' times are converted from UTC to local.
    ''' </summary>
    Public Function Decode1FileInfoD(ByRef sFileName As String, wildcardString As String, ByRef sA() As Byte, sFiletype As Integer, ByRef sF() As String, ByRef sK() As Byte, ByRef StartAddr As Integer) As Boolean
        Dim bResultA As Boolean
        Dim lLen As Long
        Dim BytesB() As Byte  'read in as a byte() type string
        '------------------------------------------------------------------------------------ 
        StartAddr = StartAddr + 1
        '-------------------
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        'Read file name
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        sFileName = System.Text.Encoding.Unicode.GetString(BytesB)
        StartAddr = StartAddr + lLen
        'Read create time
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        Dim sInfo As String = System.Text.Encoding.Unicode.GetString(BytesB)
        Dim dtCreateTime As DateTime
        If IsDate(sInfo) Then
            dtCreateTime = sInfo
            dtCreateTime = dtCreateTime.ToLocalTime
        Else
            dtCreateTime = Now()
        End If
        StartAddr = StartAddr + lLen
        'Read write time
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        sInfo = System.Text.Encoding.Unicode.GetString(BytesB)
        Dim dtWriteTime As DateTime
        If IsDate(sInfo) Then
            dtWriteTime = sInfo
            dtWriteTime = dtWriteTime.ToLocalTime
        Else
            dtWriteTime = Now()
        End If
        StartAddr = StartAddr + lLen
        'Read contentA
        ConvertByte2Long(lLen, sA, StartAddr, 4)
        ReDim BytesB(lLen - 1)
        Array.Copy(sA, StartAddr, BytesB, 0, lLen)
        '----Return value
        If sFileName Like wildcardString Then
            If sFiletype = 0 Then
                sK = BytesB
            ElseIf sFiletype = 1 Then
                Dim sTemp = System.Text.Encoding.Unicode.GetString(BytesB)
                sF = Split(sTemp, vbCrLf, , CompareMethod.Binary)
            End If
            bResultA = True
        Else
            bResultA = False
        End If
        '-------------------
        StartAddr = StartAddr + lLen
        Decode1FileInfoD = bResultA
        '------------------------------------------------------------------------------------ 
    End Function
    ''' <summary>
    ''' Appends one record to the end of sA, growing it with ReDim Preserve at each step. Because sA
    ''' is passed ByRef, the caller sees the larger array. The record holds the type byte, then four
    ''' length-prefixed fields: the UTF-16 name, the creation time and last-write time as UTC text,
    ''' and the raw file content.
    ''' </summary>
    Public Sub Make1FileInfo(ByVal sPath As String, ByVal sFileName As String, ByRef sA() As Byte, ByVal FileType As Byte)
        Dim sFullName As String
        Dim iPoint, iRef, iFileLen As Integer
        Dim BytesA() As Byte  'read in as a byte() type string
        '------------------------------------------------------------------------------------
        sFullName = IO.Path.Combine(sPath, sFileName)
        iPoint = sA.Length
        ReDim Preserve sA(iPoint + 1 - 1)
        sA(iPoint) = FileType
        iPoint = iPoint + 1
        ' The array grows by 4 before ConvertLong2Byte writes the length. That call moves iPoint
        ' past those 4 bytes, so the name bytes that follow start at the right place.
        ReDim Preserve sA(iPoint + 4 - 1)
        '----------------------------------------------------
        'file name
        BytesA = System.Text.Encoding.Unicode.GetBytes(sFileName)
        ' For example, "a.dcx" encodes to 10 UTF-16 bytes, so the length field holds 00 00 00 0A.
        ConvertLong2Byte(BytesA.Length, sA, iPoint, 4)
        ReDim Preserve sA(iPoint + BytesA.Length - 1)
        For iRef = 0 To BytesA.Length - 1
            sA(iPoint) = BytesA(iRef)
            iPoint = iPoint + 1
        Next iRef
        'create time
        ReDim Preserve sA(iPoint + 4 - 1)
        Dim dtCreateTime As DateTime = IO.File.GetCreationTime(sFullName)
        ' ToString formats the time in the current culture. The decoders later parse that text
        ' with IsDate and a string conversion.
        Dim sTemp As String = dtCreateTime.ToUniversalTime.ToString
        BytesA = System.Text.Encoding.Unicode.GetBytes(sTemp)
        ConvertLong2Byte(BytesA.Length, sA, iPoint, 4)
        ReDim Preserve sA(iPoint + BytesA.Length - 1)
        For iRef = 0 To BytesA.Length - 1
            sA(iPoint) = BytesA(iRef)
            iPoint = iPoint + 1
        Next iRef
        'write time
        ReDim Preserve sA(iPoint + 4 - 1)
        Dim dtWriteTime As DateTime = IO.File.GetLastWriteTime(sFullName)
        sTemp = dtWriteTime.ToUniversalTime.ToString
        BytesA = System.Text.Encoding.Unicode.GetBytes(sTemp)
        ConvertLong2Byte(BytesA.Length, sA, iPoint, 4)
        ReDim Preserve sA(iPoint + BytesA.Length - 1)
        For iRef = 0 To BytesA.Length - 1
            sA(iPoint) = BytesA(iRef)
            iPoint = iPoint + 1
        Next iRef
        'file content
        iFileLen = FileLen(sFullName)
        ReDim Preserve sA(iPoint + 4 - 1)
        ConvertLong2Byte(iFileLen, sA, iPoint, 4)
        ReDim Preserve sA(iPoint + iFileLen - 1)
        BytesA = My.Computer.FileSystem.ReadAllBytes(sFullName)
        For iRef = 0 To BytesA.Length - 1
            sA(iPoint) = BytesA(iRef)
            iPoint = iPoint + 1
        Next iRef
        '------------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Writes the low iDigit bytes of iK into sA at StartAddr, most significant byte first, and
    ''' moves StartAddr on by iDigit. For example, iK 0x120 with iDigit 2 writes 01 20. The array is
    ''' passed ByVal, but writes still land in the caller's array; it cannot be grown here, so the
    ''' caller must size it first.
    ''' </summary>
    Public Sub ConvertLong2Byte(ByVal iK As Long, ByVal sA() As Byte, ByRef StartAddr As Integer, ByVal iDigit As Integer)
        Dim iRef As Integer
        Dim iPoint As Integer
        Dim BytesA() As Byte  'read in as a byte() type string
        '------------------------------------------------------------------------------------
        iPoint = iDigit - 1
        '------------------------------------------------------------------------------------
        BytesA = BitConverter.GetBytes(iK)
        ' BitConverter returns the least significant byte first on little-endian machines. Walking
        ' it backwards from iDigit minus 1 therefore produces big-endian order.
        For iRef = iPoint To 0 Step -1
            sA(StartAddr) = BytesA(iRef)
            StartAddr = StartAddr + 1
        Next iRef
    End Sub
    ''' <summary>
    ''' Reads iDigit bytes at StartAddr as a big-endian number, zero-extends it into a Long, and
    ''' moves StartAddr on by iDigit. For example, 00 00 01 00 with iDigit 4 gives 256. If iDigit is
    ''' below 1, the Sub returns early and leaves both iK and StartAddr unchanged.
    ''' </summary>
    Public Sub ConvertByte2Long(ByRef iK As Long, ByVal sA() As Byte, ByRef StartAddr As Integer, ByVal iDigit As Integer)
        Dim iRef As Integer
        Dim BytesA(7) As Byte
        '------------------------------------------------------------------------------------
        For iRef = 0 To 7
            BytesA(iRef) = &H0
        Next iRef
        If iDigit < 1 Then Exit Sub
        For iRef = iDigit - 1 To 0 Step -1
            BytesA(iRef) = sA(StartAddr)
            StartAddr = StartAddr + 1
        Next iRef
        iK = BitConverter.ToInt64(BytesA, 0)
    End Sub
    ''' <summary>
    ''' Makes sure Temp\Evririx\SLP\&lt;sSubFolder&gt; exists and returns its path. Existing
    ''' contents are left alone. The Msg_Err label is also reached by normal fall-through, so
    ''' sFullPath is set whether or not creation failed.
    ''' </summary>
    Public Sub Create_Folder(ByVal sSubFolder As String, ByRef sFullPath As String)
        On Error GoTo Msg_Err
        '------------------------------------------------------------------------------------
        Dim sModeC As String = IO.Path.GetTempPath()
        sModeC = IO.Path.Combine(sModeC, "Evririx")
        sModeC = IO.Path.Combine(sModeC, "SLP")
        sModeC = IO.Path.Combine(sModeC, sSubFolder)
        If System.IO.Directory.Exists(sModeC) = False Then
            System.IO.Directory.CreateDirectory(sModeC)
        End If
        '------------------------------------------------------------------------------------
Msg_Err:
        sFullPath = sModeC
        '------------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Like Create_Folder, but an existing folder is deleted with everything in it, subfolders
    ''' included, and then recreated empty.
    ''' </summary>
    Public Sub Create_FolderB(ByVal sSubFolder As String, ByRef sFullPath As String)
        On Error GoTo Msg_Err
        '------------------------------------------------------------------------------------
        Dim sModeC As String = IO.Path.GetTempPath()
        sModeC = IO.Path.Combine(sModeC, "Evririx")
        sModeC = IO.Path.Combine(sModeC, "SLP")
        sModeC = IO.Path.Combine(sModeC, sSubFolder)
        If System.IO.Directory.Exists(sModeC) = False Then
            System.IO.Directory.CreateDirectory(sModeC)
        Else
            Do
                ' The loop repeats until the folder is really gone, since the delete may finish
                ' after the call returns. DoEvents keeps the window responsive while it waits. An
                ' error during the delete jumps to the label, which returns the path without
                ' recreating the folder.
                System.IO.Directory.Delete(sModeC, True)
                System.Windows.Forms.Application.DoEvents()
            Loop While (System.IO.Directory.Exists(sModeC))
            Do
                System.IO.Directory.CreateDirectory(sModeC)
            Loop Until System.IO.Directory.Exists(sModeC)
        End If
        '------------------------------------------------------------------------------------
Msg_Err:
        sFullPath = sModeC
        '------------------------------------------------------------------------------------ 
    End Sub
    ''' <summary>
    ''' Makes sure sRootFolder\Evririx\SLP\&lt;sSubFolder&gt; exists and deletes only the files
    ''' directly inside it. Subfolders and their contents remain. If an error occurs, for example on
    ''' a locked file, the remaining files stay, but the path is still returned.
    ''' </summary>
    Public Sub Clean_Folder(ByVal sRootFolder As String, ByVal sSubFolder As String, ByRef sFullPath As String)
        On Error GoTo Msg_Err
        '------------------------------------------------------------------------------------ 
        Dim sTempA As String
        Dim sTempB As String = sRootFolder
        sTempB = IO.Path.Combine(sTempB, "Evririx")
        sTempB = IO.Path.Combine(sTempB, "SLP")
        sTempB = IO.Path.Combine(sTempB, sSubFolder)
        '------------------------------------------------------------------------------------
        If System.IO.Directory.Exists(sTempB) = False Then
            System.IO.Directory.CreateDirectory(sTempB)
        End If
        'Remove the files
        For Each sTempA In System.IO.Directory.GetFiles(sTempB)
            System.IO.File.Delete(sTempA)
        Next
        '------------------------------------------------------------------------------------
Msg_Err:
        sFullPath = sTempB
        '------------------------------------------------------------------------------------ 
    End Sub
    ''' <summary>
    ''' Starts sProc with sArg in a normal window. When sWait is True, the calling thread blocks
    ''' until the process exits. Close only releases the process handle and does not stop the
    ''' process. A failure to start shows a message box instead of raising an exception.
    ''' </summary>
    Public Sub Run_Process(ByVal sProc As String, ByVal sArg As String, sWait As Boolean)
        Try
            Dim p As New Process
            p.StartInfo.FileName = sProc
            p.StartInfo.Arguments = sArg
            p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            p.Start()
            If sWait Then
                p.WaitForExit()
            End If

            p.Close()

        Catch
            MsgBox("Could not start process " & sProc, MsgBoxStyle.OkOnly, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Sets the title suffix from the global iOperatingMode: 1 gives the development label, and any
    ''' other value gives the production label.
    ''' </summary>
    Public Sub TitleB(ByVal iMode As Integer)
        '========================================
        If iOperatingMode = 1 Then
            Title_OperatingMode = " [Software Development]"
        Else
            Title_OperatingMode = " [Production]"
        End If
    End Sub
    ''' <summary>
    ''' Builds a tooltip showing the file path with its creation and modification times. Zero delays
    ''' and ShowAlways make it appear without a hover wait. Show then displays it at once over the
    ''' combo box.
    ''' </summary>
    Public Sub ShowFileInfo(ByRef sFileName As String, ByRef CB As ComboBox, ByRef TT As ToolTip)
        TT.AutoPopDelay = 0
        TT.InitialDelay = 0
        TT.ReshowDelay = 0
        TT.ShowAlways = True
        Dim sToolTip As String = ""
        sToolTip = sFileName
        sToolTip += vbCrLf & "Created: " & IO.File.GetCreationTime(sFileName).ToString
        sToolTip += vbCrLf & "Modified: " & IO.File.GetLastWriteTime(sFileName).ToString
        TT.SetToolTip(CB, sToolTip)
        TT.Show(sToolTip, CB)
    End Sub
    ''' <summary>
    ''' Reads the family, device, part number and oscillator frequency from .dcx text lines into the
    ''' selection globals, and copies each value into ProjectProfileTarget. A missing key returns
    ''' 41. Keys read before the missing one stay stored. Success returns 40. An empty or
    ''' non-numeric frequency value leaves SelectWhichFrequency at its previous value.
    ''' </summary>
    Public Function ReadDCX_A(ByVal sF() As String) As Integer
        '==================================================================================== 
        Dim iPoint As Integer
        Dim bReturn As Integer = 0
        Dim sTemp As String = ""
        '==================================================================================== 
        If ProjectSetting.SearchText2(sF, "Family:", SelectWhichFamily, iPoint) Then
        Else
            Return 41
        End If
        ProjectProfileTarget.eSelectWhichFamily = SelectWhichFamily
        If ProjectSetting.SearchText2(sF, "Device:", SelectWhichDevice, iPoint) Then
        Else
            Return 41
        End If
        ProjectProfileTarget.eSelectWhichDevice = SelectWhichDevice
        '---------------------------------------------------------------
        If ProjectSetting.SearchText2(sF, "Part No:", SelectWhichPartNo2, iPoint) Then
        Else
            Return 41
        End If
        ProjectProfileTarget.eSelectWhichPartNo2 = SelectWhichPartNo2
        If ProjectSetting.SearchText2(sF, "Input Oscillator Frequency:", sTemp, iPoint) Then
        Else
            Return 41
        End If
        If sTemp <> "" And IsNumeric(sTemp) Then
            SelectWhichFrequency = Single.Parse(CSng(sTemp))
            ProjectProfileTarget.eSelectWhichFrequency = SelectWhichFrequency
        End If
        '---------------------------------------------------------------
        '======================================================================================
        Return 40 + bReturn
    End Function
    ''' <summary>
    ''' Chooses append mode by whether debug_append.txt exists in the current working directory. It
    ''' then writes a separator line and a quoted DATE line to debug.txt through SaveTextB.
    ''' </summary>
    Public Sub CreatLogFile()
        ' Check if debug_append.txt exist or not
        If System.IO.File.Exists("debug_append.txt") Then
            File_M_Append = True
        Else
            File_M_Append = False
        End If
        SaveTextB("debug.txt", "=========================================" & vbCrLf & "DATE=" & Chr(34) & System.DateTime.Now() & Chr(34) & vbCrLf, File_M_Append)
    End Sub
    Public Function IsURL(sFilename As String) As Boolean
        If sFilename.StartsWith("http://") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Sets TLS 1.2 on the process-wide ServicePointManager, which also affects later web requests.
    ''' It returns True when any response arrives. A WebException, such as a 404 or a failed name
    ''' lookup, returns False. Other exceptions, including a malformed address passed to
    ''' WebRequest.Create, are not caught.
    ''' </summary>
    Function UrlFile_Exist(sFilename As String) As Boolean
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Dim myRequest As System.Net.WebRequest = System.Net.WebRequest.Create(sFilename)
        Dim myResponse As System.Net.WebResponse
        Try
            myResponse = myRequest.GetResponse
            myResponse.Close()
            myRequest = Nothing
            Return True
        Catch Excep As System.Net.WebException
            myRequest = Nothing
            Return False
        End Try
    End Function
    Function FileType_dcmp2txt(sFileName As String) As String
        Dim sFileE As String
        If IsURL(sFileName) Then
            Dim sUrl As String = sFileName
            Dim fileAddress As New System.Uri(sUrl)
            Dim segment() As String = fileAddress.Segments
            sFileE = fileAddress.Scheme & "://" & fileAddress.Authority
            ' Segments for /a/b/p.dcmp are "/", "a/", "b/" and "p.dcmp". The loop stops before the
            ' last segment so the file name can be replaced.
            For x As Integer = 0 To segment.Length - 2
                sFileE = sFileE & segment(x)
            Next
            sFileE = sFileE & Path.GetFileNameWithoutExtension(sFileName) & ".txt"   'a.dcmp --> a.txt
        Else
            sFileE = ""
        End If
        Return sFileE
    End Function
End Module
