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

End Class
