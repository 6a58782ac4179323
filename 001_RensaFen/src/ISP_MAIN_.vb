''' <summary>
''' Program entry point: it moves the working folder to the program's own directory, clears the
''' shared settings, and then reads command-line switches into the shared UI_Mode slots and setting
''' globals. A mode switch such as /P or /SLPA puts the mode in slot 0 and its value in slot 1.
''' Every mode switch except /EMT also sets the account to the tool user. File and ID switches then
''' fill the next slots from 2 on, and the other switches each set a single global. /APR loads the
''' named project and checks its part number without opening any form; every other mode, and no mode
''' at all, opens the OnePageConfig dialog. DN_Result is returned as the exit code, and ChDrive
''' stands in for the runtime's drive change so that paths without a drive letter pass through.
''' </summary>
Module ISP_MAIN_

    <STAThread()>
    Function Main() As Integer
        ' Next free UI_Mode slot for the file and ID switches; a mode switch sets it to 2.
        Dim i As Integer
        ' Its size matters only until /SLPPI replaces it with the parts of its comma split.
        Dim ToolKeyArray() As String = New String(1) {}
        i = 0

        ' Six slots, 0 to 5, all Nothing at first. Slot 0 holds the mode, slot 1 its value, and
        ' slots 2 on hold the file and ID values in the order they are given.
        ReDim UI_Mode(5)
        ChDrive(My.Application.Info.DirectoryPath)
        ' Relative paths used in the later steps then resolve against the program's folder.
        ChDir(My.Application.Info.DirectoryPath)

        ProgramDirectoryPath = My.Application.Info.DirectoryPath

        frm_login.Account = ""
        UI_Mode(0) = ""
        SLPX_Tot_Dev = ""
        SLPX_Trim = ""
        TrimEMT = False
        SLPQ_Qty = ""
        SLPID_ID = ""
        SLPU_Custom2 = ""
        SLPUR_Custom = ""
        SLPG_Voltage = ""
        CFU_en = False
        ' Stays 255 unless a /PPT: switch gives another port.
        PPT_Port = 255
        SpecialProgrID.eDescription = ""
        ' The target profile's checksum slots 0 to 6, as Initial_Controller_Profile gives the
        ' controller's; the file loads and the runs fill them.
        ProjectProfileTarget.eMVC.eCheckSum = New Long(6) {}
        Init_Board_ID()
        Init_Board_ID2()

        ' The first element is the program's own path, which matches no switch and falls to the
        ' empty Else. Each prefix ends in its colon, so "/SLPA2R:x" does not match "/SLPA:" and
        ' "/SLPUR:x" does not match "/SLPU:". The text after the colon is the value, e.g.
        ' "/P:a.prj" gives "a.prj".
        For Each Arg As String In Environment.GetCommandLineArgs()
            ' A mode switch writes slots 0 and 1 and resets i to 2. A later mode switch therefore
            ' replaces an earlier one, and file switches after it start over at slot 2.
            If Arg.StartsWith("/SLPA:") Then
                UI_Mode(0) = "/SLPA"
                UI_Mode(1) = Arg.Substring("/SLPA".Length + 1)
                i = 2
                frm_login.Account = "tooluser"
            ElseIf Arg.StartsWith("/P:") Then
                UI_Mode(0) = "/P"
                UI_Mode(1) = Arg.Substring("/P".Length + 1)
                i = 2
                frm_login.Account = "tooluser"
            ElseIf Arg.StartsWith("/EMT:") Then
                ' /EMT is the one mode switch that leaves the account empty.
                UI_Mode(0) = "/EMT"
                UI_Mode(1) = Arg.Substring("/EMT".Length + 1)
                i = 2
            ElseIf Arg.StartsWith("/SLPX:") Then
                UI_Mode(0) = "/SLPX"
                UI_Mode(1) = Arg.Substring("/SLPX".Length + 1)
                i = 2
                frm_login.Account = "tooluser"
            ElseIf Arg.StartsWith("/SLPV:") Then
                UI_Mode(0) = "/SLPV"
                UI_Mode(1) = Arg.Substring("/SLPV".Length + 1)
                i = 2
                frm_login.Account = "tooluser"
            ElseIf Arg.StartsWith("/SLPC:") Then
                UI_Mode(0) = "/SLPC"
                UI_Mode(1) = Arg.Substring("/SLPC".Length + 1)
                i = 2
                frm_login.Account = "tooluser"

            ElseIf Arg.StartsWith("/SLPL:") Then
                UI_Mode(0) = "/SLPL"
                UI_Mode(1) = Arg.Substring("/SLPL".Length + 1)
                i = 2
                frm_login.Account = "tooluser"

            ElseIf Arg.StartsWith("/SLPS:") Then
                UI_Mode(0) = "/SLPS"
                UI_Mode(1) = Arg.Substring("/SLPS".Length + 1)
                i = 2
                frm_login.Account = "tooluser"

            ElseIf Arg.StartsWith("/APR:") Then
                UI_Mode(0) = "/APR"
                UI_Mode(1) = Arg.Substring("/APR".Length + 1)
                i = 2
                frm_login.Account = "tooluser"

            ElseIf Arg.StartsWith("/SLDI:") Then
                UI_Mode(0) = "/SLDI"
                UI_Mode(1) = Arg.Substring("/SLDI".Length + 1)
                i = 2
                frm_login.Account = "tooluser"

            ElseIf Arg.StartsWith("/SLPA2R:") Then
                UI_Mode(0) = "/SLPA2R"
                UI_Mode(1) = Arg.Substring("/SLPA2R".Length + 1)
                i = 2
                frm_login.Account = "tooluser"

            ElseIf Arg.StartsWith("/SLPR:") Then
                ' An empty /SLPR: still takes a slot, holding the placeholder text in place of the
                ' empty value.
                UI_Mode(i) = Arg.Substring("/SLPR".Length + 1)
                If UI_Mode(i) = "" Then UI_Mode(i) = "File Not Specified."
                i += 1
            ElseIf Arg.StartsWith("/SLPK:") Then
                ' Unlike /SLPR, an empty value here is stored as it is.
                UI_Mode(i) = Arg.Substring("/SLPK".Length + 1)
                i += 1

            ElseIf Arg.StartsWith("/ID:") Then
                UI_Mode(i) = Arg.Substring("/ID".Length + 1)
                i += 1
            ElseIf Arg.StartsWith("/HEX:") Then
                ' The program file of /P is slot 3 (LoadP2_Rev5_x), after the /ID slot that
                ' Overwrite_Settings reads, also when no /ID comes first.
                If i < 3 Then i = 3
                UI_Mode(i) = Arg.Substring("/HEX".Length + 1)
                i += 1
            ElseIf Arg.StartsWith("/TM:") Then
                ' Flag switch: any text after the colon is ignored, as it is for /CFU:.
                TrimEMT = True
            ElseIf Arg.StartsWith("/SLPU:") Then
                SLPU_Custom2 = Arg.Substring("/SLPU".Length + 1)
                If SLPU_Custom2 = "" Then SLPU_Custom2 = "File Not Specified."
            ElseIf Arg.StartsWith("/SLPD:") Then
                '/SLPX_Tot_Dev = BH67F3147-08-LL20-P32-54A-LCP
                '/SLPX_Trim:  1 2 3
                SLPX_Tot_Dev = Arg.Substring("/SLPD".Length + 1)
            ElseIf Arg.StartsWith("/SLPT:") Then
                SLPX_Trim = Arg.Substring("/SLPT".Length + 1)
            ElseIf Arg.StartsWith("/SLPQ:") Then
                SLPQ_Qty = Arg.Substring("/SLPQ".Length + 1)

            ElseIf Arg.StartsWith("/SLPID:") Then
                SLPID_ID = Arg.Substring("/SLPID".Length + 1)

            ElseIf Arg.StartsWith("/SLPG:") Then
                SLPG_Voltage = Arg.Substring("/SLPG".Length + 1)
            ElseIf Arg.StartsWith("/CFU:") Then
                CFU_en = True

            ElseIf Arg.StartsWith("/PPT:") Then
                PPT_Port = Arg.Substring("/PPT".Length + 1)

            ElseIf Arg.StartsWith("/SLPPI:") Then
                'SerialNo,00000003030FFFF
                SpecialProgrID.eDescription = Arg.Substring("/SLPPI".Length + 1)
                ' The value is kept only as an exact pair whose second part is one of the two
                ' listed values. For example, "A1,DC190601" gives description "A1" and serial
                ' "DC190601"; anything else leaves the description empty.
                ToolKeyArray = SpecialProgrID.eDescription.Split(","c)
                SpecialProgrID.eDescription = ""
                If ToolKeyArray.Length = 2 Then
                    If ToolKeyArray(1) = "DC190601" Or ToolKeyArray(1) = "DC150601" Then
                        SpecialProgrID.eDescription = ToolKeyArray(0)
                        SpecialProgrID.eSerial = ToolKeyArray(1)
                        SpecialProgrID.eSubID = "FFFF"
                        SpecialProgrID.eSLP = "DC6688SLP-USB Rev3.2"
                    End If
                End If

            ElseIf Arg.StartsWith("/SLPPV:") Then
                Board_ID_LKT_B(Arg.Substring("/SLPPV".Length + 1), SpecialProgrID)
                'DC6688SLP-USB, Rev3.2, 5A1, SN: F06467, Version: PASS

            ElseIf Arg.StartsWith("/SLPUR:") Then
                'SLP使用者电表自定模组参数，为档名档案位置
                SLPUR_Custom = Arg.Substring("/SLPUR".Length + 1)
                If SLPUR_Custom = "" Then SLPUR_Custom = "File Not Specified."

            Else
            End If
        Next

        ' For these two modes an absent or empty slot 3 becomes "0"; in VB an empty string and
        ' Nothing compare equal.
        If UI_Mode(0) = "/SLPA" Or UI_Mode(0) = "/SLPV" Then
            If UI_Mode(3) = Nothing Or UI_Mode(3) = "" Then UI_Mode(3) = "0"
        End If

        ' Only /APR runs without a form; every other mode, or no mode, goes to the dialog.
        Select Case UI_Mode(0)
            Case "/APR"
                ' A project file that is not there ends with the program's own code and message.
                If Not FileManage.FExists(UI_Mode(1)) Then
                    DisplayErrMessage(ShowMsgMode, " Project File not found !! ", sFile_SYS, ErrLineNo, 48, " Error ")
                    DN_Result = EC_UNCFileNotExist
                    Exit Select
                End If
                LoadP2_Setting3(UI_Mode(1))
                ' The part check's result becomes the exit code, and a result of 64 also shows a
                ' message naming the family, device and part number.
                DN_Result = Chk_Part_No_Exist(DcmSelectWhichFamily, DcmSelectWhichDevice, DcmSelectWhichPartNo2)
                If (DN_Result = 64) Then
                    NewMsgBoxB(DcmSelectWhichFamily, DcmSelectWhichDevice, DcmSelectWhichPartNo2)
                End If
                Exit Select

            Case Else
                ' ShowDialog blocks until the form closes, so Main returns only after that.
                OnePageConfig.ShowDialog()
        End Select

        ' The Integer that Main returns is the process exit code.
        Return DN_Result

    End Function

    ''' <summary>
    ''' Stands before the runtime's ChDrive for every caller. A path with no drive letter (as on
    ''' Linux) has no drive to change to, so only a drive path is passed on.
    ''' </summary>
    Public Sub ChDrive(ByVal Drive As String)
        ' For example, "C:\Tools" matches and is passed on, while "/opt/tools" does not match and
        ' is skipped.
        If Drive Like "[A-Za-z]:*" Then FileSystem.ChDrive(Drive)
    End Sub

End Module
