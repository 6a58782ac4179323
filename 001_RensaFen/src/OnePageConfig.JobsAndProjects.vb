' Runs device jobs from the form and loads and saves project files. A run leaves its outcome in
' DN_Result. Action_TEST calls test_case_4, which hands writeISP_Test to a worker thread and steps
' the progress bar on the form's thread until it ends; the status then shows OK or Error from
' Public1.DN_Result. The download, verify, erase and image workers pick a RunT_ or Run2_ module
' from the device and part strings in Public1 and pass the form's controls to it. Project loading
' goes from LoadProject to GetProjectSettings2, which gives a format code from the file's version
' line, and then to the matching LoadP2_ loader, which refills the selection combos in order with
' their *_Event flags cleared; only a successful load sets the title, SelectedFileNameProject and,
' in operating mode 1, the recent-project list.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports EvririxPublic1
Imports uCommon1

Partial Public Class OnePageConfig
    Inherits System.Windows.Forms.Form

    Private Sub readSLP_Setting()
        Dim SelectWhichFamily, SelectWhichDevice, SelectWhichPartNo As String
        Dim Process_status As Long = 0

        SelectWhichFamily = Public1.SelectWhichFamily
        SelectWhichDevice = Public1.SelectWhichDevice
        SelectWhichPartNo = Public1.SelectWhichPartNo2
        If SelectWhichFamily = "DC6288" Or SelectWhichFamily = "DC6388" Or SelectWhichFamily = "DC6688" Then
            Public1.AutoResult = 0
            ' Process_status goes in as 0 and takes the function's return value. The result kept
            ' for the form comes from AutoResult, which is cleared just above so that only this
            ' read can set it; for a family other than the three listed, DN_Result keeps whatever
            ' an earlier run left.
            Process_status = AnySLP_ReadSetting(Process_status, AutoRichTextBox1)
            DN_Result = Public1.AutoResult
        End If
    End Sub

    ''' <summary>
    ''' Runs the test job for the committed part and shows its outcome. The status ends as "OK!"
    ''' only when Public1.DN_Result is 0 after the run; any non-zero code gives "Error!" in red.
    ''' Control stays in this method until the worker thread has ended, because test_case_4 waits
    ''' for it.
    ''' </summary>
    Private Sub Action_TEST()

        ' In operating mode 1 the selection and option boxes are disabled for the run, so the
        ' device, board, frequency and files cannot be changed while the worker uses them. The
        ' block at the end enables them again in the same mode. In other modes they are left as
        ' they are.
        If Public1.iOperatingMode = 1 Then
            SelectDeviceBox.Enabled = False
            ISPBoardBox.Enabled = False
            SelectFreqBox.Enabled = False
            FileBox.Enabled = False
            SLBoardOption.Enabled = False
            FirmwareInfoBox.Enabled = False
            ConfigButton.Enabled = False
            GroupBox1.Enabled = False
        End If
        ' AllowCloseApp stays False from here until the last lines of this method, where it is set
        ' True again after the result is shown.
        AllowCloseApp = False
        StatusLabel.Text = "Checking"
        ' As in Action1: a run that Check_SettingsA stops, or a part with no test, shows "Error!"
        ' rather than the result of the last run.
        DN_Result = EC_Unkown

        Dim popupWindow As New Form()

        Dim txtFirmware As New TextBox()
        Dim btnSave As New Button()

        ' When Check_SettingsA(0) returns False, the reload and the run are skipped and the
        ' checkbox values below are not copied. The shared GenTmp, OwTmp and Test_Xilinx_File then
        ' keep what an earlier run left.
        If Check_SettingsA(0) Then

            ResetStatusB()

            StatusLabel.Text = "Reloading Files. . ."
            ' DoEvents lets the label text set just above paint before LoadFile1 holds the form's
            ' thread. The same is done before the run starts.
            System.Windows.Forms.Application.DoEvents()
            ' Files are reloaded only after the settings are committed, so the run uses the files
            ' as they are on disk now and not as they were when the project was opened.
            LoadFile1()

            ' The three checkbox states are copied into shared fields before test_case_4 starts
            ' the worker thread, so the run sees the states as they were when it began.
            GenTmp = GenTmpCheckBox.Checked
            OwTmp = OwTmpCheckBox.Checked
            Test_Xilinx_File = UFFFFFFFF_CheckBox.Checked

            ResetStatusB()
            StatusLabel.Text = "Running. . ."
            System.Windows.Forms.Application.DoEvents()

            test_case_4()
            ' The bar is set to 15000 after the run. ProgressBar.Value throws if this is above the
            ' bar's Maximum or below its Minimum.
            ProgressBar.Value = 15000

        End If

        If Public1.DN_Result = 0 Then
            ProgressBar.ForeColor = Color.GreenYellow
            StatusLabel.Text = "OK!"
        Else
            ProgressBar.ForeColor = Color.Red
            StatusLabel.Text = "Error!"
        End If

        If Public1.iOperatingMode = 1 Then
            SelectDeviceBox.Enabled = True
            ISPBoardBox.Enabled = True
            SelectFreqBox.Enabled = True
            FileBox.Enabled = True
            ' Unlike the disabling block, this block does not name SLBoardOption. RstMiscBox runs
            ' in its place, and Set_Trimming_UI is called with the two trimming radios, the
            ' overwrite check and 0.
            RstMiscBox()
            FirmwareInfoBox.Enabled = True
            ConfigButton.Enabled = True
            GroupBox1.Enabled = True
            Set_Trimming_UI(FactTrimRadio, OnSiteTrimRadio, TrimOWCheck, 0)
        End If
        AllowCloseApp = True
        ' DoEvents lets the final status, colour and enabled boxes paint before the handler
        ' returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Starts writeISP_Test on a new thread and waits for it on the calling thread. Each pass of
    ''' the loop steps the progress bar once and then waits at most 100 ms in Join. Join returns
    ''' True as soon as the thread has ended, and the method returns. A run of about 2 seconds gives
    ''' around 20 steps, and a run that never ends keeps this loop, and the form, here.
    ''' </summary>
    Private Sub test_case_4()
        Dim TransferT As Thread

        ' The worker hands ProgressBar, StatusLabel, the log box and other form controls to the
        ' module it calls, on the new thread. With this process-wide setting False, touching those
        ' controls from that thread does not throw InvalidOperationException. The setting is not
        ' set back after the run.
        Control.CheckForIllegalCrossThreadCalls = False

        TransferT = New Thread(New ThreadStart(AddressOf writeISP_Test))
        TransferT.Start()


L1:

        ' PerformStep runs on this thread, so the bar moves while the worker is busy. The bar's
        ' Step and Maximum decide how far it goes before it stops at the top.
        ProgressBar.PerformStep()

        If TransferT.Join(100) Then Exit Sub

        GoTo L1
    End Sub

    ''' <summary>
    ''' Only the listed DC6688FLT part numbers run a test. Any other selection returns at once and
    ''' leaves DN_Result as Action_TEST set it (EC_Unkown).
    ''' </summary>
    Private Sub writeISP_Test()

        ' The selection is read from Public1 when the worker starts, after Check_SettingsA has
        ' committed it in Action_TEST.
        Dim SWF, SWD, SWP As String

        SWF = Public1.SelectWhichFamily
        SWD = Public1.SelectWhichDevice
        SWP = Public1.SelectWhichPartNo2

        If (SWF = "DC6688") Then

            If (SWD = "DC6688FLT") Then

                ' These are the same five part numbers that writeISP sends to RunT_DC6688FL32T.
                ' Here the test module gets IC_Program for the program-IC flag and the literal 10
                ' as the item, in place of the checkbox and a USB_ constant.
                If ((SWP = "DC6688FL32TC") Or (SWP = "DC6688FL32TH") Or (SWP = "DC6688FL32TT") Or (SWP = "DC6688FL16TT") Or (SWP = "DC6688FL16TK/TV")) Then
                    DN_Result = RunT_DC6688FL32T_TEST(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, IC_Program, 10, ProgressBar, StatusLabel, Text5)
                End If

            End If
        End If


    End Sub

    ''' <summary>
    ''' Worker of the Download button (Action1): runs the RunT_ module of the committed family,
    ''' device and part with item USB_AutoFn, and keeps its result in DN_Result. A part that no
    ''' module handles gives EC_PART_NO_MISMATCH.
    ''' </summary>
    Private Sub writeISP()
        Dim SWD, SWP As String
        Dim ProgIC As Boolean = ProgramICCheckBox.Checked
        ' item picks the operation the module asks of the board. USB_AutoFn is kept unless one of
        ' the two conditions below applies.
        Dim item As Short = USB_AutoFn
        ' /SLPC reads the checksums of the programmed devices (item 9) after the download; a
        ' customer image (/SLPU) programs through AUTO v2 (item 13), which sends it.
        If UI_Mode(0) = SLPC_cmd Then
            ' The /SLPC test comes first. So when UI_Mode(0) is SLPC_cmd and SLPU_Custom2 is also
            ' set, item is USB_ChecksumFn and the custom-image item is not used.
            item = USB_ChecksumFn
        ElseIf SLPU_Custom2 <> "" Then
            item = USB_AutoFn2
        End If

        SWD = Public1.SelectWhichDevice
        SWP = Public1.SelectWhichPartNo2

        ' The device name picks the module. For DC6688BT, DC6688FSE, DC6688FLT and DC6688FLE, the
        ' part number picks among several modules. Every branch assigns DN_Result, so no earlier
        ' result survives this method. Names are compared as whole strings, so a new device or
        ' part must be spelled here exactly as it is in SelectWhichDevice or SelectWhichPartNo2.
        Select Case SWD
            Case "DC6088F5"
                ' The DC6088F5 module gets only the log box and the lock checkbox, so item and
                ' ProgIC have no effect for this device.
                DN_Result = RunT_DC6088F5(AutoRichTextBox1, ProgLockCheckBox)
            Case "DC6288FT"
                ' The modules do not share one argument list. Some take DataLockCheckBox, and some
                ' also take ProgressBar, StatusLabel and Text5. A call must match its own module's
                ' parameters, in their order, when a case is added or moved.
                DN_Result = RunT_DC6288FT32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6288FO"
                DN_Result = RunT_DC6288Fo32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6388F30"
                DN_Result = RunT_DC6388F30(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6388FL32"
                DN_Result = RunT_DC6388FL32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6388FD"
                DN_Result = RunT_DC6388FD32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688BT"
                If SWP = "DC6688BT96UZ" Then
                    DN_Result = RunT_DC6688BT96U(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                ElseIf SWP = "DC6688BT32UL" Then
                    DN_Result = RunT_DC6688BT32T(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                Else
                    DN_Result = EC_PART_NO_MISMATCH
                End If
            Case "DC6688F2SPN"
                DN_Result = RunT_DC6688F2SP(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6688F2STR"
                DN_Result = RunT_DC6688F2ST(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6688F2SEN"
                DN_Result = RunT_DC6688F2SEN(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688F2SCN"
                DN_Result = RunT_DC6688F2SCN(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688FST"
                DN_Result = RunT_DC6688FST(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6688FLP"
                DN_Result = RunT_DC6688FL96P(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688F2SER"
                DN_Result = RunT_DC6688F2SER(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688F2T"
                DN_Result = RunT_DC6688F2T(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688FSE"
                ' The 62 KB part has its own module; every other FSE part uses AutoDC6688FSE.
                If SWP = "DC6688F62SE/SER/SEE" Then
                    DN_Result = RunT_DC6688F94SX(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
                Else
                    DN_Result = RunT_DC6688FSE(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
                End If
            Case "DC6688F05S"
                ' This module gets no quantity, mask or ID controls: only the voltage, the lock,
                ' the port count, the buzzer, ProgIC and item.
                DN_Result = RunT_DC6688F05S(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, BuzzerCheckBox, ProgIC, item)
            Case "DC6688FLT"
                Select Case SWP
                    ' Names with slashes are single part numbers in this list, such as
                    ' "DC6688FL96TE/TET". A selection of "DC6688FL96TE" alone would not match and
                    ' would fall to Case Else.
                    Case "DC6688FL96TE/TET", "DC6688FL64TE/TET", "DC6688FL48T/TT"
                        DN_Result = RunT_DC6688FL96TE(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
                    Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL48TT/TH"
                        DN_Result = RunT_DC6688FL96U(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                    ' These five are the parts that writeISP_Test also accepts for the test run.
                    Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                        DN_Result = RunT_DC6688FL32T(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                    ' DC6688FL32TH6(ES_B6) has its own module, apart from DC6688FL32TH in the case
                    ' above.
                    Case "DC6688FL32TH6(ES_B6)"
                        DN_Result = RunT_DC6688FL32TH(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                    Case Else
                        DN_Result = EC_PART_NO_MISMATCH
                End Select
            Case "DC6688FLE"
                Select Case SWP
                    Case "DC6688FL96E/ET", "DC6688FL64E/ET/EE/EET", "DC6688FL48E/ET"
                        DN_Result = RunT_DC6688FL96X(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
                    Case "DC6688FL32E/ET", "DC6688FL16E/ET"
                        DN_Result = RunT_DC6688FL32E(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
                    Case Else
                        DN_Result = EC_PART_NO_MISMATCH
                End Select
            Case "DC6688FLB"
                DN_Result = RunT_DC6688FLB(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688FLX"
                DN_Result = RunT_DC6688FLX(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688FSB"
                DN_Result = RunT_DC6688FSB(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688FSX"
                DN_Result = RunT_DC6688FSX(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            ' Any device not listed, including an empty selection, gives EC_PART_NO_MISMATCH.
            Case Else
                DN_Result = EC_PART_NO_MISMATCH
        End Select

    End Sub

    ''' <summary>
    ''' Verify worker (Action_Verify2): the same choice of module as writeISP, running its
    ''' RunT_Verify function with item USB_VerifyFn. DC6688F05S has no verify module.
    ''' </summary>
    Private Sub readISP()
        Dim SWD, SWP As String
        Dim ProgIC As Boolean = ProgramICCheckBox.Checked
        ' Unlike writeISP, item is always USB_VerifyFn here; the /SLPC and custom-image settings
        ' do not change it.
        Dim item As Short = USB_VerifyFn

        SWD = Public1.SelectWhichDevice
        SWP = Public1.SelectWhichPartNo2

        ' The cases and module groups match writeISP one for one, with RunT_Verify in place of
        ' RunT_, except DC6688F05S. A device or part added to one switch needs its match in the
        ' other.
        Select Case SWD
            Case "DC6088F5"
                DN_Result = RunT_VerifyDC6088F5(AutoRichTextBox1, ProgLockCheckBox)
            Case "DC6288FT"
                DN_Result = RunT_VerifyDC6288FT32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6288FO"
                DN_Result = RunT_VerifyDC6288Fo32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6388F30"
                DN_Result = RunT_VerifyDC6388F30(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6388FL32"
                DN_Result = RunT_VerifyDC6388FL32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6388FD"
                DN_Result = RunT_VerifyDC6388FD32(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688BT"
                If SWP = "DC6688BT96UZ" Then
                    DN_Result = RunT_VerifyDC6688BT96U(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                ElseIf SWP = "DC6688BT32UL" Then
                    DN_Result = RunT_VerifyDC6688BT32T(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                Else
                    DN_Result = EC_PART_NO_MISMATCH
                End If
            Case "DC6688F2SPN"
                DN_Result = RunT_VerifyDC6688F2SP(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6688F2STR"
                DN_Result = RunT_VerifyDC6688F2ST(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6688F2SEN"
                DN_Result = RunT_VerifyDC6688F2SEN(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688F2SCN"
                DN_Result = RunT_VerifyDC6688F2SCN(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688FST"
                DN_Result = RunT_VerifyDC6688FST(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
            Case "DC6688FLP"
                DN_Result = RunT_VerifyDC6688FL96P(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688F2SER"
                DN_Result = RunT_VerifyDC6688F2SER(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688F2T"
                DN_Result = RunT_VerifyDC6688F2T(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688FSE"
                If SWP = "DC6688F62SE/SER/SEE" Then
                    DN_Result = RunT_VerifyDC6688F94SX(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
                Else
                    DN_Result = RunT_VerifyDC6688FSE(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
                End If
            Case "DC6688FLT"
                Select Case SWP
                    Case "DC6688FL96TE/TET", "DC6688FL64TE/TET", "DC6688FL48T/TT"
                        DN_Result = RunT_VerifyDC6688FL96TE(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
                    Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL48TT/TH"
                        DN_Result = RunT_VerifyDC6688FL96U(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                    Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                        DN_Result = RunT_VerifyDC6688FL32T(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                    Case "DC6688FL32TH6(ES_B6)"
                        DN_Result = RunT_VerifyDC6688FL32TH(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel, Text5)
                    Case Else
                        DN_Result = EC_PART_NO_MISMATCH
                End Select
            Case "DC6688FLE"
                Select Case SWP
                    Case "DC6688FL96E/ET", "DC6688FL64E/ET/EE/EET", "DC6688FL48E/ET"
                        DN_Result = RunT_VerifyDC6688FL96X(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
                    Case "DC6688FL32E/ET", "DC6688FL16E/ET"
                        DN_Result = RunT_VerifyDC6688FL32E(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
                    Case Else
                        DN_Result = EC_PART_NO_MISMATCH
                End Select
            Case "DC6688FLB"
                DN_Result = RunT_VerifyDC6688FLB(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            Case "DC6688FLX"
                DN_Result = RunT_VerifyDC6688FLX(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688FSB"
                DN_Result = RunT_VerifyDC6688FSB(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item, ProgressBar, StatusLabel)
            Case "DC6688FSX"
                DN_Result = RunT_VerifyDC6688FSX(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgIC, item)
            ' DC6688F05S reaches this case, so verifying it gives EC_PART_NO_MISMATCH.
            Case Else
                DN_Result = EC_PART_NO_MISMATCH
        End Select

    End Sub

    ''' <summary>
    ''' Download, like the buttons below, passes the button itself to Action1.
    ''' </summary>
    Private Sub ConfigButton_Click(sender As Object, e As EventArgs) Handles ConfigButton.Click
        Action1(ConfigButton)
    End Sub

    ''' <summary>
    ''' Verify, Read, Erase, Verify Progr and Debug share the Download button's frame: Action1
    ''' clears DN_Result, so a run that Check_SettingsA stops shows "Error!", and Action5 picks
    ''' the worker by the button caption.
    ''' </summary>
    Private Sub VerifyButton_Click(sender As Object, e As EventArgs) Handles VerifyButton.Click
        Action1(VerifyButton)
    End Sub

    Private Sub ReadButton_Click(sender As Object, e As EventArgs) Handles ReadButton.Click
        Action1(ReadButton)
    End Sub

    Private Sub EraseButton_Click(sender As Object, e As EventArgs) Handles EraseButton.Click
        Action1(EraseButton)
    End Sub

    Private Sub VerifyProgImage_Click(sender As Object, e As EventArgs) Handles VerifyProgImage.Click
        Action1(VerifyProgImage)
    End Sub

    Private Sub DebugButton_Click(sender As Object, e As EventArgs) Handles DebugButton.Click
        Action1(DebugButton)
    End Sub

    ''' <summary>
    ''' Worker of the Erase button: RunT_Erase erases and blank-checks the chip on an EDP board.
    ''' An SLP board has no erase of its own and gives 0.
    ''' </summary>
    Private Sub eraseISP()
        ' The erase worker passes USB_AutoFn as the item and reads ProgramICCheckBox directly,
        ' where writeISP first copies it into ProgIC. The result goes straight into DN_Result,
        ' with no choice by device.
        DN_Result = RunT_Erase(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgramICCheckBox.Checked, USB_AutoFn, ProgressBar, StatusLabel, Text5)
    End Sub

    ''' <summary>
    ''' Worker of the Verify Progr button: reads the program image back from the SLP board
    ''' (Run2_VerifyDC6688FL96U). The reload result comes back as the function value, the read
    ''' result in AutoResult.
    ''' </summary>
    Private Sub verifyImageISP()
        DN_Result = Run2_VerifyDC6688FL96U(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, ProgramICCheckBox.Checked, USB_VerifyFn, ProgressBar, StatusLabel, Text5)
        ' A failed reload keeps its code in DN_Result, and AutoResult is not looked at. Only after
        ' a reload result of 0 does the read result decide. For example, a reload of 0 with
        ' AutoResult 5 gives 5, and a reload of 3 gives 3 whatever AutoResult holds.
        If DN_Result = 0 Then DN_Result = AutoResult
    End Sub

    ''' <summary>
    ''' Worker of the Debug button: programs write6-test.tmp through the EDP3 controller and
    ''' reads it back (Write128B_Only).
    ''' </summary>
    Private Sub debugISP()
        ' The outcome of Write128B_Only is taken from AutoResult and not from a return value.
        ' Without this reset, a code left by an earlier run could be reported.
        AutoResult = 0
        Write128B_Only(AutoRichTextBox1, VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, Text5)
        DN_Result = AutoResult
    End Sub

    ''' <summary>
    ''' The dialog reads the chip on the committed board, so the form's choices are committed
    ''' first (no program file needed).
    ''' </summary>
    Private Sub ProductInfoButton_Click(sender As Object, e As EventArgs) Handles ProductInfoButton.Click
        If Check_SettingsA(1) Then
            LoadFile1()
            ProductInfoDialog.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' As for Device Info; the dialog's Run button reads the devices (Run_CustInfo).
    ''' </summary>
    Private Sub CustomerInfoButton_Click(sender As Object, e As EventArgs) Handles CustomerInfoButton.Click
        If Check_SettingsA(1) Then
            LoadFile1()
            CustomInfoDialog.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Writes the SLP image of the project (settings block and images) to a .bin file named in
    ''' SaveFileDialog1, through OutFile of the committed part's module. DC6088F5 and DC6688F05S
    ''' have none.
    ''' </summary>
    Private Sub OutFileButton_Click(sender As Object, e As EventArgs) Handles OutFileButton.Click
        ' There is no Case Else here. A device not listed, or a DC6688BT, DC6688FLT or DC6688FLE
        ' part that none of the inner cases names, writes nothing and shows no message.
        Dim SWP As String

        ' A failed Check_SettingsA ends the handler before any file is reloaded or any dialog is
        ' shown. LoadFile1 then rereads the files, so the output is built from their current
        ' contents.
        If Not Check_SettingsA(0) Then Exit Sub
        LoadFile1()
        SWP = Public1.SelectWhichPartNo2

        Select Case Public1.SelectWhichDevice
            Case "DC6288FT"
                OutFile_DC6288FT32(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
            Case "DC6288FO"
                OutFile_DC6288Fo32(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
            Case "DC6388F30"
                OutFile_DC6388F30(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6388FL32"
                OutFile_DC6388FL32(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6388FD"
                OutFile_DC6388FD32(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688BT"
                If SWP = "DC6688BT96UZ" Then
                    OutFile_DC6688BT96U(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
                ElseIf SWP = "DC6688BT32UL" Then
                    OutFile_DC6688BT32T(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
                End If
            Case "DC6688F2SPN"
                OutFile_DC6688F2SP(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
            Case "DC6688F2STR"
                OutFile_DC6688F2ST(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
            Case "DC6688F2SEN"
                OutFile_DC6688F2SEN(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688F2SCN"
                OutFile_DC6688F2SCN(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688FST"
                OutFile_DC6688FST(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
            Case "DC6688FLP"
                OutFile_DC6688FL96P(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688F2SER"
                OutFile_DC6688F2SER(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688F2T"
                OutFile_DC6688F2T(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688FSE"
                If SWP = "DC6688F62SE/SER/SEE" Then
                    OutFile_DC6688F94SX(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
                Else
                    OutFile_DC6688FSE(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
                End If
            Case "DC6688FLT"
                Select Case SWP
                    Case "DC6688FL96TE/TET", "DC6688FL64TE/TET", "DC6688FL48T/TT"
                        OutFile_DC6688FL96TE(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
                    Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL48TT/TH"
                        OutFile_DC6688FL96U(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
                    Case "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                        OutFile_DC6688FL32T(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
                    Case "DC6688FL32TH6(ES_B6)"
                        OutFile_DC6688FL32TH(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1, Text5)
                End Select
            Case "DC6688FLE"
                Select Case SWP
                    Case "DC6688FL96E/ET", "DC6688FL64E/ET/EE/EET", "DC6688FL48E/ET"
                        OutFile_DC6688FL96X(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
                    Case "DC6688FL32E/ET", "DC6688FL16E/ET"
                        OutFile_DC6688FL32E(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
                End Select
            Case "DC6688FLB"
                OutFile_DC6688FLB(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688FLX"
                OutFile_DC6688FLX(VoltageTextBox, ProgLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688FSB"
                OutFile_DC6688FSB(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
            Case "DC6688FSX"
                OutFile_DC6688FSX(VoltageTextBox, ProgLockCheckBox, DataLockCheckBox, NumSLPortCombo, QtyText, MaskText, IDCheck, QtyCheck, BuzzerCheckBox, SaveFileDialog1)
        End Select
    End Sub

    ''' <summary>
    ''' When UI_Mode(1) holds a path, the committed settings are saved as a project at that path and
    ''' the application ends with DN_Result 0. When UI_Mode(1) is empty, or Check_SettingsA(1)
    ''' returns False, nothing is saved and the form stays open.
    ''' </summary>
    Private Sub Config2_Button_Click(sender As Object, e As EventArgs) Handles Config2_Button.Click

        Dim FileN(0) As String

        If Check_SettingsA(1) Then

            ' The handler is armed only after Check_SettingsA, so an error inside that call is not
            ' caught here. From here on, any error jumps to L0 and shows Err.Description.
            On Error GoTo L0

            If Not (Public1.UI_Mode(1) = "") Then
                Call SaveParameter_LaunchWizard3()
                Public1.SelectedFileNameProject = Public1.UI_Mode(1)
                ' FileN is a one-element array passed to SaveProjectSettings along with the path,
                ' as in the Project File menu handler.
                Call SaveProjectSettings(Public1.SelectedFileNameProject, FileN)

                ' DN_Result is set to 0 just before Application.Exit, so it holds 0 when the
                ' application ends after the save.
                Public1.DN_Result = 0

                Application.Exit()

            End If
        End If

        Exit Sub
L0:
        Call DisplayErrMessage(ShowMsgMode, Err.Description, sFile_SYS, ErrLineNo, 48, " Error ")
    End Sub

    ''' <summary>
    ''' Saves the committed settings as a .dcx project in a folder the user picks or creates, then
    ''' puts that project at the top of the recent-project list.
    ''' </summary>
    Private Sub ProjectFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProjectFileToolStripMenuItem.Click

        Dim FileNameFolder As String
        Dim FileN(0) As String

        If Check_SettingsA(0) Then

            ' SaveParameter_LaunchWizard2 runs before On Error is set, so an error it raises is
            ' not caught by L0.
            Call SaveParameter_LaunchWizard2()

            On Error GoTo L0

            SaveFolderDialog.Description = "Select / Create Folder to save project ""*.dcx"" " & vbCrLf & _
            "Project will be automatically created with the name same as folder one."

            ' Cancelling the dialog or an empty SelectedPath skips the save.
            If Not (SaveFolderDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then Exit Sub

            If Not (SaveFolderDialog.SelectedPath = "") Then
                ' The project takes the folder's own name, as the dialog text says. Choosing a
                ' folder named LotA gives LotA.dcx inside that folder.
                FileNameFolder = GetFilename(SaveFolderDialog.SelectedPath)


                Public1.SelectedFileNameProject = Path.Combine(SaveFolderDialog.SelectedPath, FileNameFolder & ".dcx")
                Call SaveProjectSettings(Public1.SelectedFileNameProject, FileN)
                Call UpdateFileHistory3(LoadButton, Public1.SelectedFileNameProject)
            End If

        End If

' Any error after On Error reaches this label, and the handler ends with no message.
L0:
    End Sub

    Private Sub ProductionFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProductionFileToolStripMenuItem.Click
        Call Export_DCMP_File()
    End Sub

    ''' <summary>
    ''' Opens a project picked from the recent list. Each history item's text is the full path of
    ''' its project.
    ''' </summary>
    Private Sub LoadButton_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles LoadButton.DropDownItemClicked

        Dim FilePath As String
        Dim DirInfo As String

        On Error GoTo L0

        FilePath = ""
        FilePath = e.ClickedItem.ToString

        ' The "Browse..." item is in the same list but is not handled here; only a history path
        ' goes on.
        If (FilePath = "Browse...") Then
            Exit Sub
        End If

        ' Dir returns an empty string when no file matches the path. So a project moved or deleted
        ' since it was listed shows a message, and nothing is loaded.
        DirInfo = Dir(FilePath)
        If (DirInfo = "") Then
            Call DisplayErrMessage(ShowMsgMode, " Project File not found !! ", sFile_SYS, ErrLineNo, 48, " Error ")
            Exit Sub
        End If


        ' Only a .dcx path is loaded, and LoadProject is followed by Misc_B as in
        ' LoadMenuItem_Click. Any error jumps to L0 and ends the handler with no message.
        If (Path.GetExtension(FilePath) = ".dcx") Then
            Call LoadProject(FilePath)
            Call Misc_B()
        Else
            MsgBox("Not Project File!")
        End If

        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' Puts FileName first in the recent-project list (RecentProjectBuffer, which SaveSettingsA
    ''' keeps) and rebuilds the history items of DropButton from it. Each item's text is the full
    ''' path that LoadButton_DropDownItemClicked opens. An empty FileName only rebuilds the items.
    ''' </summary>
    Private Sub UpdateFileHistory3(ByVal DropButton As ToolStripDropDownButton, ByVal FileName As String)
        Dim i As Integer
        Dim OutputSearch As Integer

        If FileName <> "" Then
            OutputSearch = SearchStringArray(RecentProjectBuffer, RecentProjectIndex, FileName)
            OutputSearch = ReorderArray(OutputSearch, RecentProjectBuffer, RecentProjectIndex, FileName)
        End If

        ' The first two items, "Browse..." and the separator, stay.
        Do While DropButton.DropDownItems.Count > 2
            DropButton.DropDownItems.RemoveAt(2)
        Loop
        ' The loop runs from 0 to RecentProjectIndex inclusive and skips empty slots, so unused
        ' buffer entries add no blank items.
        For i = 0 To RecentProjectIndex
            If RecentProjectBuffer(i) <> "" Then
                DropButton.DropDownItems.Add(RecentProjectBuffer(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' ProjectNameA is cleared first, so a cancelled dialog leaves it empty. In operating mode 1
    ''' only .dcx projects can be opened. In other modes a .dcmp production file is imported with
    ''' Import_DCMP_File, and a .dcx is loaded as a project.
    ''' </summary>
    Private Sub LoadMenuItem_Click(sender As Object, e As EventArgs) Handles LoadMenuItem.Click
        On Error GoTo L0
        Public1.ProjectNameA = ""

        If (Public1.iOperatingMode = 1) Then
            OpenFileDialog1.Filter = "Project File (*.dcx)|*.dcx"
            OpenFileDialog1.Title = "Open Project File (dcx)"
            OpenFileDialog1.CheckPathExists = True
            OpenFileDialog1.CheckFileExists = True

            OpenFileDialog1.RestoreDirectory = True

            If Not (OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then Exit Sub

            Public1.ProjectNameA = OpenFileDialog1.FileName


            ' The extension is checked again after the dialog's filter. A name that does not end
            ' in .dcx shows "Not Project File!".
            If (Path.GetExtension(Public1.ProjectNameA) = ".dcx") Then
                Call LoadProject(Public1.ProjectNameA)
                Call Misc_B()
            Else
                MsgBox("Not Project File!")
            End If
        Else
            OpenFileDialog1.Filter = "Production file (*.dcmp)|*.dcmp|Project File (*.dcx)|*.dcx"
            OpenFileDialog1.Title = "Open Production File (dcmp)"
            OpenFileDialog1.CheckPathExists = True
            OpenFileDialog1.CheckFileExists = True
            OpenFileDialog1.RestoreDirectory = True

            If Not (OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then Exit Sub

            Public1.ProjectNameA = OpenFileDialog1.FileName
            ' In this branch, a file that is neither .dcmp nor .dcx is ignored with no message,
            ' unlike in the mode 1 branch.
            If (Path.GetExtension(Public1.ProjectNameA) = ".dcmp") Then
                Call Import_DCMP_File(Public1.ProjectNameA, 1)
            Else
                If (Path.GetExtension(Public1.ProjectNameA) = ".dcx") Then
                    Call LoadProject(Public1.ProjectNameA)
                    Call Misc_B()
                End If
            End If
        End If


        Exit Sub


' An error anywhere in the handler reaches this label and ends it with no message.
L0:


    End Sub

    ''' <summary>
    ''' Loads a .dcx project with the loader its format code calls for. An empty FileName does
    ''' nothing, and a format code of 0 stops the load at once. A load counts as done only when the
    ''' loader returns 0 for format 1, or 40 for formats 2 and 3. Any other result shows "Please
    ''' re-input all the parameters" and leaves the window title and SelectedFileNameProject as they
    ''' were.
    ''' </summary>
    Private Sub LoadProject(ByVal FileName As String)

        On Error GoTo L1

        If Not (FileName = "") Then

            Select Case GetProjectSettings2(FileName)
                Case 0
                    Exit Sub
                Case 1
                    ' LoadP2_Rev4_9_0 returns the number of files that failed to open, or -1 when a
                    ' setting is missing. Any non-zero result shows the message and keeps the window title.
                    OpenProject2.ShowDialog()
                    If Not (LoadP2_Rev4_9_0(FileName) = 0) Then
                        Call DisplayErrMessage(ShowMsgMode, " Please re-input all the parameters ", sFile_SYS, ErrLineNo, 0, Nothing)
                        Exit Sub
                    Else
                        Me.Text = MainTitle & Public1.Title_OperatingMode & " - " & Path.GetFileName(FileName)
                    End If
                Case 2
                    ' SourceFileType is True in operating mode 1 and False otherwise. It is set
                    ' before the loader runs, and format 3 sets it the same way.
                    If Public1.iOperatingMode = 1 Then
                        Public1.SourceFileType = True
                    Else
                        Public1.SourceFileType = False
                    End If
                    If Not (LoadP2_Rev5_0_0(FileName) = 40) Then
                        Call DisplayErrMessage(ShowMsgMode, " Please re-input all the parameters ", sFile_SYS, ErrLineNo, 0, Nothing)
                        Exit Sub
                    Else
                        Me.Text = MainTitle & Public1.Title_OperatingMode & " - " & Path.GetFileName(FileName)
                    End If

                Case 3
                    If Public1.iOperatingMode = 1 Then
                        Public1.SourceFileType = True
                    Else
                        Public1.SourceFileType = False
                    End If

                    ' LoadP2_Setting3 runs first and fills the Dcm selection fields, so the part
                    ' can be checked before the full load.
                    Call LoadP2_Setting3(FileName)


                    Dim Results As Integer
                    Dim SelectWhichFamilyTemp As String
                    Dim SelectWhichDeviceTemp As String
                    Dim SelectWhichPartNoTemp As String

                    SelectWhichFamilyTemp = Public1.DcmSelectWhichFamily
                    SelectWhichDeviceTemp = Public1.DcmSelectWhichDevice
                    SelectWhichPartNoTemp = Public1.DcmSelectWhichPartNo2

                    Results = Chk_Part_No_Exist(SelectWhichFamilyTemp, SelectWhichDeviceTemp, SelectWhichPartNoTemp)

                    ' A result of 64 from Chk_Part_No_Exist stops the load: NewMsgBoxA is shown
                    ' and ProductionMode_Init is called before the rest of the file is loaded.
                    If (Results = 64) Then
                        Call NewMsgBoxA()
                        Call ProductionMode_Init()
                        Exit Sub
                    End If

                    Results = LoadP2_Rev5_1_0(FileName)
                    ' Unlike format 2, a failed 5.1.0 load also calls ProductionMode_Init after
                    ' the message.
                    If Not (Results = 40) Then
                        Call DisplayErrMessage(ShowMsgMode, " Please re-input all the parameters ", sFile_SYS, ErrLineNo, 0, Nothing)
                        Call ProductionMode_Init()
                        Exit Sub
                    Else
                        Me.Text = MainTitle & Public1.Title_OperatingMode & " - " & Path.GetFileName(FileName)
                    End If
            End Select
            ' This runs only after a successful load, so only a loaded file is recorded and added
            ' to the history.
            Public1.SelectedFileNameProject = FileName
            If (Public1.iOperatingMode = 1) Then
                Call UpdateFileHistory3(LoadButton, Public1.SelectedFileNameProject)
            End If
        End If

        Exit Sub

' Errors from GetProjectSettings2 and LoadP2_Rev4_9_0, which have no handler of their own, end
' here with Err.Description. The title and the history are then left unchanged.
L1:
        Call DisplayErrMessage(ShowMsgMode, Err.Description, sFile_SYS, ErrLineNo, 48, " Error ")
    End Sub

    ''' <summary>
    ''' Loads a project by format code as LoadProject does, but returns the loader's result instead
    ''' of showing messages. It does none of LoadProject's other steps: no OpenProject2, no
    ''' SourceFileType, no part check, and no title or history update. Formats 0 and 1 load nothing
    ''' and return 0, the Integer default. Formats 2 and 3 return what LoadP2_Rev5_0_0 or
    ''' LoadP2_Rev5_1_0 gives. An error jumps to L0 and returns whatever was assigned before it, or
    ''' 0 if nothing was.
    ''' </summary>
    Private Function LoadProjectB(ByVal FileName As String) As Integer

        On Error GoTo L0

        If Not (FileName = "") Then

            Select Case GetProjectSettings2(FileName)
                Case 0
                Case 1
                Case 2


                    LoadProjectB = LoadP2_Rev5_0_0(FileName)

                Case 3

                    LoadProjectB = LoadP2_Rev5_1_0(FileName)

            End Select
        End If

        Exit Function

L0:
    End Function

    ''' <summary>
    ''' This has no error handler, so a ReadAllLines failure goes to the caller's handler. In
    ''' LoadProject that ends the load with an error message.
    ''' </summary>
    Private Function GetProjectSettings2(ByVal FileName As String) As Integer

        Dim SW_Ver As String = ""
        Dim NowLine As Integer
        Dim FileTxt(1) As String

        ' ProjectFilePath and ProjectFileName are set before the file is read, so they change even
        ' when the result is 0.
        ProjectFilePath = GetFilepath(FileName)
        ProjectFileName = FileName

        FileTxt = File.ReadAllLines(ProjectFileName)

        ' The SLP Version check runs only when the file has that line. CheckSW_RevValid compares
        ' it with MeSW_Ver, and a failed check returns 0 with a message naming the version found
        ' in the file.
        If (SearchText2(FileTxt, "SLP Version:", SW_Ver, NowLine)) Then
            If Not (CheckSW_RevValid(Public1.MeSW_Ver, SW_Ver)) Then
                Call DisplayErrMessage(ShowMsgMode, "Use SLP " & SW_Ver & " or higher to open!", sFile_SYS, ErrLineNo, 0, Nothing)
                GetProjectSettings2 = 0
                Exit Function
            End If
        End If


        ' The format tests run newest first, and the first match wins. Version 5.1.0 gives 3,
        ' 5.0.0 gives 2 and 4.9.0 gives 1. Versions 4.8.0 and 4.2.0 give 0 with a message. A file
        ' with none of these lines gives 0 with no message, so LoadProject then stops without
        ' saying why.
        If (SearchText2(FileTxt, "Version:5.1.0", SW_Ver, NowLine)) Then
            GetProjectSettings2 = 3
        ElseIf (SearchText2(FileTxt, "Version:5.0.0", SW_Ver, NowLine)) Then
            GetProjectSettings2 = 2
        ElseIf (SearchText2(FileTxt, "Version:4.9.0", SW_Ver, NowLine)) Then
            GetProjectSettings2 = 1
        ElseIf (SearchText2(FileTxt, "Version:4.8.0", SW_Ver, NowLine)) Then
            Call DisplayErrMessage(ShowMsgMode, "Old version of *.dcx, fail to load!", sFile_SYS, ErrLineNo, 0, Nothing)
            GetProjectSettings2 = 0
        ElseIf (SearchText2(FileTxt, "Version:4.2.0", SW_Ver, NowLine)) Then
            Call DisplayErrMessage(ShowMsgMode, "Old version of *.dcx, fail to load!", sFile_SYS, ErrLineNo, 0, Nothing)
            GetProjectSettings2 = 0
        Else
            GetProjectSettings2 = 0
        End If

        Exit Function


    End Function


    ''' <summary>
    ''' Returns the count of program, data and custom files that failed to open. Any early Exit
    ''' Function returns -1, which the caller treats as a failed load.
    ''' </summary>
    Private Function LoadP2_Rev4_9_0(ByVal FileName As String) As Integer
        Dim NowLine As Integer
        Dim FileTxt(1) As String
        Dim NowSelectWhichFrequencyTxt As String = ""
        Dim iDummy As Integer
        Dim SelectWhichFamily As String
        Dim SelectWhichDevice As String
        Dim SelectWhichPartNo As String
        Dim Invalid_File_Cnt As Integer = 0

        ' The result is -1 until the last line, so each Exit Function below returns -1, which
        ' LoadProject treats as a failed load.
        LoadP2_Rev4_9_0 = -1
        ' InitialParameter2_LaunchWizard runs before the file is read. If ReadAllLines then fails,
        ' the error goes to the caller after that call has already run.
        Call InitialParameter2_LaunchWizard()

        FileTxt = File.ReadAllLines(FileName)

        ' Each combo is set with its *_Event flag False, and the flag is set True afterwards. The
        ' order is family, device, part, board, frequency, then size. After each value, the Rst
        ' routines for the following boxes run before the next value is looked up. A missing key
        ' line ends the load with -1 and leaves that step's flag False.
        SelectFamilyCombo_Event = False
        If Not (SearchText2(FileTxt, "Family:", NowSelectWhichFamily, NowLine)) Then

            Exit Function
        End If

        NowSelectWhichFamily = FindSelectOrClear(SelectFamilyCombo, NowSelectWhichFamily, "-Please Select-")

        ' The family, device and part are also kept in locals, which are used below to decide
        ' which devices load a custom file.
        SelectWhichFamily = NowSelectWhichFamily

        Call RstDeviceCombo()
        SelectFamilyCombo_Event = True

        SelectDeviceCombo_Event = False
        If Not (SearchText2(FileTxt, "Device:", NowSelectWhichDevice, NowLine)) Then

            Exit Function
        End If

        NowSelectWhichDevice = FindSelectOrClear(SelectDeviceCombo, NowSelectWhichDevice, "-Please Select-")


        SelectWhichDevice = NowSelectWhichDevice

        Call RstPartNoCombo()
        SelectDeviceCombo_Event = True

        SelectPartNoCombo_Event = False
        If Not (SearchText2(FileTxt, "Part No:", NowSelectWhichPartNo2, NowLine)) Then

            Exit Function
        End If

        NowSelectWhichPartNo2 = FindSelectOrClear(SelectPartNoCombo, NowSelectWhichPartNo2, "-Please Select-")

        SelectWhichPartNo = NowSelectWhichPartNo2

        Call SelectPartNextStep()
        Call RstSLBoardBox()
        Call RstProgSizeBox()


        SelectPartNoCombo_Event = True

        SelectSLBoardCombo_Event = False
        If Not (SearchText2(FileTxt, "ISP Board:", NowMSG_ISPBoard, NowLine)) Then

            Exit Function
        End If
        NowMSG_ISPBoard = FindSelectOrClear(SelectSLBoardCombo, NowMSG_ISPBoard, "-Please Select-")

        Call RstFreqBox()
        Call RstMiscBox()
        SelectSLBoardCombo_Event = True

        SelectFreqCombo_Event = False
        If Not (SearchText2(FileTxt, "Input Oscillator Frequency:", NowSelectWhichFrequencyTxt, NowLine)) Then

            Exit Function
        End If
        ' An empty frequency value keeps the earlier NowSelectWhichFrequency. Text such as " 12 "
        ' is trimmed and read as 12. Single.Parse throws on text that is not a number, and with no
        ' handler here the error ends the load in the caller's handler.
        If Not (NowSelectWhichFrequencyTxt = "") Then
            NowSelectWhichFrequency = Single.Parse(NowSelectWhichFrequencyTxt.Trim)
        End If


        ' SearchStringInCombo gives -1 when the frequency is not in the list. A visible combo gets
        ' the match, or keeps its selection when there is none. A visible text box gets the number
        ' as text. When neither is visible, the value is only stored.
        iDummy = SearchStringInCombo(SelectFreqCombo, NowSelectWhichFrequency)
        If SelectFreqCombo.Visible Then
            If Not (iDummy = -1) Then SelectFreqCombo.SelectedIndex = iDummy
        ElseIf SelectFreqTextBox.Visible Then
            SelectFreqTextBox.Text = NowSelectWhichFrequency
        End If

        SelectFreqCombo_Event = True

        SelectProgSizeCombo_Event = False
        If Not (SearchText2(FileTxt, "Program Flash Size:", NowSelectFlashSize, NowLine)) Then

            Exit Function
        End If

        NowSelectFlashSize = FindSelectOrClear(SelectProgSizeCombo, NowSelectFlashSize, "-Please Select-")
        ' InitialOtherSteps3 runs unless the size combo is enabled and still shows "-Please
        ' Select-".
        If SelectProgSizeCombo.Enabled And SelectProgSizeCombo.Text = "-Please Select-" Then

        Else
            Call InitialOtherSteps3()
        End If

        Call RstFileBox()
        SelectProgSizeCombo_Event = True

        ' The same test gates all file loading. With an enabled size combo left at "-Please
        ' Select-", no program, data or custom file is opened, and the function returns 0, which
        ' LoadProject takes as success.
        If SelectProgSizeCombo.Enabled And SelectProgSizeCombo.Text = "-Please Select-" Then

        Else

            SF_Toggle = False

            ' Select_File_1_PS3 reads the program-file entry from the text. A False result ends
            ' the load with -1 before any file is opened.
            If Not (Select_File_1_PS3(FileTxt)) Then
                Exit Function
            End If

            ' A failed open is counted only when a name was given; with an empty name,
            ' OpenProgFile is still called and its result is ignored. For example, a program file
            ' that opens, a data file that fails and a custom file that opens give 1, and
            ' LoadProject then shows its message.
            If (NowSelectedFileNameProgram <> "") Then

                iDummy = OpenProgFile(NowSelectedFileNameProgram)
                If (iDummy <> 0) Then
                    Invalid_File_Cnt = Invalid_File_Cnt + 1
                End If
            Else
                Call OpenProgFile(NowSelectedFileNameProgram)
            End If


            ' The program lock checkbox takes NowSelectProgramLock after the program file is
            ' opened, and the data lock below takes its value after the data file.
            ProgLockCheckBox.Checked = NowSelectProgramLock


            SF_Toggle = True

            SF_Toggle = False

            If Not (Select_File_2_PS3(FileTxt)) Then
                Exit Function
            End If

            If (NowSelectedFileNameData <> "") Then

                iDummy = OpenDataFile(NowSelectedFileNameData)
                If (iDummy <> 0) Then
                    Invalid_File_Cnt = Invalid_File_Cnt + 1
                End If
            Else
                Call OpenDataFile(NowSelectedFileNameData)
            End If

            DataLockCheckBox.Checked = NowSelectDataLock

            SF_Toggle = True

            ' The custom file is loaded with LC_Toggle False, as the program and data files are
            ' loaded with SF_Toggle False.
            LC_Toggle = False

            ' The custom-file step depends on the family and device kept above. The listed DC6288,
            ' DC6388 and DC6688 devices read it from the text with LoadCustomInfo_2_PS2 and count
            ' a failed open. DC6688FSB uses LoadCustomInfo_1_PS with the file name and counts
            ' nothing. DC6088 and unlisted devices, such as DC6688F2SPN, load no custom file.
            If (SelectWhichFamily = "DC6288") Then
                If (SelectWhichDevice = "DC6288FT") Or (SelectWhichDevice = "DC6288FO") Then
                    If Not (LoadCustomInfo_2_PS2(FileTxt)) Then
                        Exit Function
                    End If
                    If (NowSelectedFileNameCustom <> "") Then
                        iDummy = OpenCustFile(NowSelectedFileNameCustom)
                        If (iDummy <> 0) Then
                            Invalid_File_Cnt = Invalid_File_Cnt + 1
                        End If
                    Else
                        Call OpenCustFile(NowSelectedFileNameCustom)
                    End If
                End If
            ElseIf (SelectWhichFamily = "DC6388") Then
                If (SelectWhichDevice = "DC6388FD") Or (SelectWhichDevice = "DC6388F30") Or (SelectWhichDevice = "DC6388FL32") Then
                    If Not (LoadCustomInfo_2_PS2(FileTxt)) Then
                        Exit Function
                    End If
                    If (NowSelectedFileNameCustom <> "") Then
                        iDummy = OpenCustFile(NowSelectedFileNameCustom)
                        If (iDummy <> 0) Then
                            Invalid_File_Cnt = Invalid_File_Cnt + 1
                        End If
                    Else
                        Call OpenCustFile(NowSelectedFileNameCustom)
                    End If
                End If
            ElseIf (SelectWhichFamily = "DC6688") Then
                If (SelectWhichDevice = "DC6688BT") Or (SelectWhichDevice = "DC6688FST") Or (SelectWhichDevice = "DC6688FLP") Or (SelectWhichDevice = "DC6688FSE") Or (SelectWhichDevice = "DC6688FLE") Or (SelectWhichDevice = "DC6688FLT") Or (SelectWhichDevice = "DC6688FLB") Or (SelectWhichDevice = "DC6688FLX") Or (SelectWhichDevice = "DC6688FSX") Then
                    If Not (LoadCustomInfo_2_PS2(FileTxt)) Then
                        Exit Function
                    End If
                    If (NowSelectedFileNameCustom <> "") Then
                        iDummy = OpenCustFile(NowSelectedFileNameCustom)
                        If (iDummy <> 0) Then
                            Invalid_File_Cnt = Invalid_File_Cnt + 1
                        End If
                    Else
                        Call OpenCustFile(NowSelectedFileNameCustom)
                    End If
                ElseIf (SelectWhichDevice = "DC6688FSB") Then
                    Call LoadCustomInfo_1_PS(FileName)
                End If
            ElseIf (SelectWhichFamily = "DC6088") Then



            End If


            LC_Toggle = True

        End If

        ' The current drive and folder are set to the application's folder before the count is
        ' returned. An early -1 exit skips this step.
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)


        LoadP2_Rev4_9_0 = Invalid_File_Cnt


    End Function


End Class
