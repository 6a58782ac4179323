Imports System.IO

Partial Public Class OnePageConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each row holds a name and two flags, with the numbers stored as strings.
    ''' </summary>
    Public Function Init_DeviceFamilyList3() As String(,)
        If frm_login.Account = "develop" Or frm_login.Account = "qaadmin" Then
            Return {{"DC6088", 1, 0}, {"DC6288", 1, 1}, {"DC6688", 1, 1}, {"DC6388", 1, 1}}
        Else
            Return {{"DC6088", 1, 0}, {"DC6288", 1, 1}, {"DC6688", 1, 1}, {"DC6388", 1, 1}}
        End If
    End Function

    Public Function Init_DC6288DeviceList() As String(,)
        If frm_login.Account = "develop" Or frm_login.Account = "qaadmin" Then
            Return {{"DC6288FO", 1, 1}, {"DC6288FT", 1, 1}}
        Else
            Return {{"DC6288FO", 1, 1}, {"DC6288FT", 1, 1}}
        End If
    End Function

    Public Function Init_DC6388DeviceList() As String(,)
        If frm_login.Account = "develop" Or frm_login.Account = "qaadmin" Then
            Return {{"DC6388F30", 1, 1}, {"DC6388FL32", 1, 1}, {"DC6388FD", 1, 1}}
        Else
            ' Other accounts get 0 in both flags for the F30 and FL32 models.
            Return {{"DC6388F30", 0, 0}, {"DC6388FL32", 0, 0}, {"DC6388FD", 1, 1}}
        End If
    End Function

    Public Function Init_DC6688DeviceList3() As String(,)
        If frm_login.Account = "develop" Or frm_login.Account = "qaadmin" Then
            Return {{"DC6688BT", 1, 1}, {"DC6688F2SPN", 1, 1}, {"DC6688F2STR", 1, 1}, {"DC6688F2SEN", 1, 0}, {"DC6688FST", 1, 1}, {"DC6688FLP", 1, 1}, {"DC6688F2SER", 1, 1}, {"DC6688F2T", 1, 1}, {"DC6688FSE", 1, 1}, {"DC6688F05S", 1, 0}, {"DC6688F2SCN", 1, 0}, {"DC6688FLT", 1, 1}, {"DC6688FLE", 1, 1}, {"DC6688FLB", 1, 1}, {"DC6688FLX", 1, 1}, {"DC6688FSB", 1, 1}, {"DC6688FSX", 1, 1}}
        Else
            Return {{"DC6688BT", 1, 1}, {"DC6688F2SPN", 1, 1}, {"DC6688F2STR", 1, 1}, {"DC6688F2SEN", 1, 0}, {"DC6688FST", 1, 1}, {"DC6688FLP", 0, 0}, {"DC6688F2SER", 1, 1}, {"DC6688F2T", 0, 0}, {"DC6688FSE", 1, 1}, {"DC6688F05S", 1, 0}, {"DC6688F2SCN", 1, 0}, {"DC6688FLT", 1, 1}, {"DC6688FLE", 1, 1}, {"DC6688FLB", 1, 1}, {"DC6688FLX", 1, 1}, {"DC6688FSB", 1, 1}, {"DC6688FSX", 1, 1}}
        End If
    End Function

    Private Sub OnePageConfig_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' AllowCloseApp is set only at the end of a completed start-up. Every close reason lets
        ' the close go ahead; only a user close sets DN_Result to 30.
        If AllowCloseApp = True Then
            ExitProgram(1)
            Select Case e.CloseReason
                Case System.Windows.Forms.CloseReason.ApplicationExitCall
                    e.Cancel = False
                Case System.Windows.Forms.CloseReason.UserClosing
                    DN_Result = 30
                    e.Cancel = False
                Case Else
                    e.Cancel = False
            End Select

        End If


    End Sub

    Private Sub OnePageConfig_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        EnableReadOM = True
        OnePageConfig_Load1()
    End Sub

    Private Sub OnePageConfig_Load1()
        Dim temp As Integer
        Dim TMP As Long

        temp = directory(ProgramDirectoryPath)
        temp = directoryB(ProgramDirectoryPath)
        temp = DirectoryPROM(ProgramDirectoryPath)
        DDP = ProgramDirectoryPath
        MeSW_Ver = GetFileVersionInfo(ProgramDirectoryPath & "\" & "RensaFen.exe")

        temp = 0

        D2XXDLL_ready = LoadD2XXDLL()

        ' A nonzero result means the driver did not load. Start-up still continues to the settings
        ' and account steps.
        If (D2XXDLL_ready <> 0) Then
            DisplayErrMessage(ShowMsgMode, "DC6688SLP-USB's USB driver not detected. Software SLP can't use it" + vbCrLf + "Try this:" + vbCrLf + "Connect programmer to PC and turn on power, then re-open software SLP", sFile_SYS, ErrLineNo, 0, Nothing)

        Else
            ' ChkDLLVer returns 2 for an old driver and 1 for an accepted one. Any other value
            ' counts as a driver error.
            TMP = ChkDLLVer(Hex2Bin((Replace("3.01.15", ".", ""))))
            If TMP = 2 Then
                DisplayErrMessage(ShowMsgMode, "Old USB driver version detected! Please uninstall the driver, and install latest version 2.04.6 or later for DC6688SLP-USB", sFile_SYS, ErrLineNo, 0, Nothing)
                ' The driver is unloaded here because AllowCloseApp is still False, so FormClosing
                ' will not call ExitProgram during Application.Exit.
                UnLoadD2XXDLL()
                DN_Result = 32
                Application.Exit()
                Return

            ElseIf TMP = 1 Then
            Else
                DisplayErrMessage(ShowMsgMode, "DC6688SLP-USB's USB driver error! Software ISP cannot use this board", sFile_SYS, ErrLineNo, 0, Nothing)
                D2XXDLL_ready = 1
                ' This return skips creating the settings file and setting AllowCloseApp, so
                ' closing the window will not call ExitProgram.
                Return
            End If

        End If

        Dim targetSettFile = Path.Combine(My.Application.Info.DirectoryPath, "SETTINGS.TXT")
        Dim templateSettFile = Path.Combine(My.Application.Info.DirectoryPath, "SETTINGS-TEMPLATE.TXT")
        ' The template is copied only when SETTINGS.TXT is absent, so an existing file is never
        ' overwritten. File.Copy throws if the template is missing.
        If Not File.Exists(targetSettFile) Then
            File.Copy(templateSettFile, targetSettFile)
        End If

        AllowCloseApp = True
        Call frm_login.Chk_AcctFile()

        SetAccount()
    End Sub

    ''' <summary>
    ''' Runs first in SetAccount, so again after each log-in. The family list is refilled every time
    ''' (it depends on the account). The rest runs once per start-up, while EnableReadOM is set:
    ''' a command-line mode loads the project named in UI_Mode(1) and, for the modes Action1 can
    ''' run, starts Timer1, whose tick calls Action1(ConfigButton). A plain start reads the
    ''' operating mode from SETTINGS.TXT, then loads the production template (mode 2) or the last
    ''' session and file history saved by SaveSettingsA (mode 1).
    ''' </summary>
    Private Sub OnePageConfig_Load2()
        Dim SettFile As String = Path.Combine(My.Application.Info.DirectoryPath, "SETTINGS.TXT")

        ' Every project loader matches the stored family against this list.
        SelectFamilyCombo_Event = False
        SelectFamilyCombo.Items.Clear()
        DeviceFamilyList3 = Init_DeviceFamilyList3()
        Make_DeviceList(DeviceFamilyList3, SelectFamilyCombo)
        NowSelectWhichFamily = FindSelectOrClear(SelectFamilyCombo, NowSelectWhichFamily, "-Please Select-")
        Call RstDeviceCombo()
        SelectFamilyCombo_Event = True

        If Not EnableReadOM Then Exit Sub
        EnableReadOM = False

        If UI_Mode(0) <> "" Then
            ' The modes that run by themselves report their messages as ERRORn lines of the
            ' /SLPR result file (slot 2), numbered with the AppendTxt reports. In /P and /EMT slot 2
            ' is no result file and the message boxes stay.
            If UI_Mode(0) <> DN_cmd And UI_Mode(0) <> EMT_cmd And UI_Mode(2) <> "" Then
                ShowMsgMode = 1
                sFile_SYS = UI_Mode(2)
            End If
            ' A project file that is not there ends the run, as an old driver does in Load1. /EMT
            ' saves its project under UI_Mode(1), so there the file may still be new. The exit waits
            ' for the window's message loop: Mono disposes a dialog that exits during its Load.
            If UI_Mode(0) <> EMT_cmd And Not FileManage.FExists(UI_Mode(1)) Then
                DisplayErrMessage(ShowMsgMode, " Project File not found !! ", sFile_SYS, ErrLineNo, 48, " Error ")
                DN_Result = EC_UNCFileNotExist
                BeginInvoke(New MethodInvoker(AddressOf Application.Exit))
                Exit Sub
            End If
            ImportPrjStatus = LoadProjectB(UI_Mode(1))
            Call Misc_B()
            Call SLPX_RstTrimmingOption(FactTrimRadio, OnSiteTrimRadio)
            Call LoadProgQty_Cmd()
            ' Every mode but /EMT, the settings window, has a job in Action1 (/P the download),
            ' and only a full load (40, as LoadProject counts it) is run; otherwise the window
            ' waits for the user.
            If UI_Mode(0) <> EMT_cmd And ImportPrjStatus = 40 Then
                Timer1.Enabled = True
            End If
        Else
            GetSettings_OperatingMode(SettFile)
            OperatingMode(iOperatingMode)
            If iOperatingMode = 2 Then
                ProductionMode_Init()
            Else
                GetSettingsA(SettFile)
                Call UpdateFileHistory3(LoadButton, "")
                SourceFileType = True
                ImportPrjStatus = LoadP2_Rev5_0_0(SettFile)
                Call Misc_B()
            End If
        End If

        ' The buzzer and IC programming choices read from SETTINGS.TXT go to their check boxes.
        If Buzzer_Val = "True" Or Buzzer_Val = "False" Then BuzzerCheckBox.Checked = CBool(Buzzer_Val)
        If IC_Program = "True" Or IC_Program = "False" Then ProgramICCheckBox.Checked = CBool(IC_Program)
    End Sub

    ''' <summary>
    ''' Selects the item equal to Value and returns Value. When no item equals it, Placeholder is
    ''' put first and selected, and "" is returned, the empty choice Check_SettingsA rejects.
    ''' </summary>
    Private Function FindSelectOrClear(ByVal Combo As ComboBox, ByVal Value As String, ByVal Placeholder As String) As String
        Dim k As Integer

        Combo.Items.Remove(Placeholder)
        k = SearchListIndex(Combo, Value)
        If k <> -1 Then
            Combo.SelectedIndex = k
            Return Value
        End If

        Combo.Items.Insert(0, Placeholder)
        Combo.SelectedIndex = 0
        Return ""
    End Function

    ''' <summary>
    ''' Refills the device list for NowSelectWhichFamily and keeps NowSelectWhichDevice when it is
    ''' still listed. The callers reset the part number and the boxes below it themselves.
    ''' </summary>
    Private Sub RstDeviceCombo()
        SelectDeviceCombo_Event = False
        SelectDeviceCombo.Items.Clear()

        Select Case NowSelectWhichFamily
            Case "DC6088"
                For Each a As String In DC6088DeviceList
                    SelectDeviceCombo.Items.Add(a)
                Next
            Case "DC6288"
                DC6288DeviceList = Init_DC6288DeviceList()
                Make_DeviceList(DC6288DeviceList, SelectDeviceCombo)
            Case "DC6388"
                DC6388DeviceList = Init_DC6388DeviceList()
                Make_DeviceList(DC6388DeviceList, SelectDeviceCombo)
            Case "DC6688"
                DC6688DeviceList3 = Init_DC6688DeviceList3()
                Make_DeviceList(DC6688DeviceList3, SelectDeviceCombo)
        End Select

        If SelectDeviceCombo.Items.Count = 0 Then
            NowSelectWhichDevice = ""
            SelectDeviceCombo.Enabled = False
        Else
            NowSelectWhichDevice = FindSelectOrClear(SelectDeviceCombo, NowSelectWhichDevice, "-Please Select-")
            SelectDeviceCombo.Enabled = True
        End If

        SelectDeviceCombo_Event = True
    End Sub

    ''' <summary>
    ''' Refills the part list for the chosen family and device. A single part is taken and the box
    ''' is locked; otherwise NowSelectWhichPartNo2 is kept when it is still listed.
    ''' </summary>
    Private Sub RstPartNoCombo()
        SelectPartNoCombo_Event = False
        SelectPartNoCombo.Items.Clear()

        If NowSelectWhichFamily = "" Or NowSelectWhichDevice = "" Then
            NowSelectWhichPartNo2 = ""
            SelectPartNoCombo.Enabled = False
        Else
            PartNo_FormLoad(SelectPartNoCombo)
            If SelectPartNoCombo.Items.Count = 0 Then
                NowSelectWhichPartNo2 = ""
                SelectPartNoCombo.Enabled = False
            ElseIf SelectPartNoCombo.Items.Count = 1 Then
                SelectPartNoCombo.SelectedIndex = 0
                NowSelectWhichPartNo2 = SelectPartNoCombo.SelectedItem
                SelectPartNoCombo.Enabled = False
            Else
                NowSelectWhichPartNo2 = FindSelectOrClear(SelectPartNoCombo, NowSelectWhichPartNo2, "-Please Select-")
                SelectPartNoCombo.Enabled = True
            End If
        End If

        SelectPartNoCombo_Event = True
    End Sub

End Class
