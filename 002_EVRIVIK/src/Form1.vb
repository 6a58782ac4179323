' Drives a three-level selection cascade (IC family, then device, then part number) and creates a
' source-code project from a template program for the chosen part. Each reset routine clears its
' own combo and the shared Module1 selection, refills the combo, then calls the next level down:
' family → device → part number → language choices → status bar. Each combo handler records the
' user's pick and restarts the chain just below its own level. A Boolean flag per combo stays
' False while code repopulates that combo, so the handler ignores the SelectedIndexChanged events
' that clearing, inserting and selecting raise. TemplateButton_Click reads the final selections,
' runs the template program into a user-chosen folder and shows the result on the status bar.
Imports System.IO
Public Class Form1

    ''' <summary>
    ''' Families offered in the first combo, added in this order.
    ''' </summary>
    Dim DeviceFamilyList() As String = {"DC6288", "DC6388", "DC6688"}

    ''' <summary>
    ''' Read only by the "DC6088" branch of RstDeviceCombo.
    ''' </summary>
    Dim DC6088DeviceList() As String = {"DC6088F5"}
    Public DC6288DeviceList(,) As String
    Public DC6388DeviceList(,) As String
    Public DC6688DeviceList3(,) As String

    ''' <summary>
    ''' While False, the matching SelectedIndexChanged handler returns at once; each reset routine
    ''' sets it False before rebuilding its combo and True when done.
    ''' </summary>
    Dim SelectFamilyCombo_Event As Boolean
    Dim SelectDeviceCombo_Event As Boolean
    Dim SelectPartNoCombo_Event As Boolean


    ''' <summary>
    ''' Each row holds a device name followed by two flag columns, where 1 means supported and 0
    ''' means not; the numeric literals are stored as the strings "1" and "0" because the array is
    ''' String(,).
    ''' </summary>
    Function Init_DC6288DeviceList() As String(,)
        'array for device list of this family
        Return New String(,) {{"DC6288FT", 1, 1}} '1 for support, 0 for no support
    End Function

    Function Init_DC6388DeviceList() As String(,)
        'array for device list of this family
        Return New String(,) {{"DC6388FD", 1, 1}} '1 for support, 0 for no support
    End Function


    ''' <summary>
    ''' Sixteen rows in the same three-column layout; for example "DC6688F2T" has 0 in both flag
    ''' columns and "DC6688F2SEN" has 1 then 0.
    ''' </summary>
    Function Init_DC6688DeviceList3() As String(,)
        'array for device list of this family
        Return New String(,) {{"DC6688BT", 1, 1},
                              {"DC6688F2SPN", 1, 1},
                              {"DC6688F2STR", 1, 1},
                              {"DC6688F2SEN", 1, 0},
                              {"DC6688FST", 1, 1},
                              {"DC6688F2SER", 1, 1},
                              {"DC6688F2T", 0, 0},
                              {"DC6688FSE", 1, 1},
                              {"DC6688F05S", 1, 0},
                              {"DC6688F2SCN", 1, 0},
                              {"DC6688FLT", 1, 1},
                              {"DC6688FLE", 1, 1},
                              {"DC6688FLB", 1, 1},
                              {"DC6688FLX", 1, 1},
                              {"DC6688FSB", 1, 1},
                              {"DC6688FSX", 1, 1}} '1 for support, 0 for no support
    End Function

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Get Account information 

        ReDim Module1.UI_Mode(5)
        Module1.UI_Mode(0) = ""

        Module1.ProgramDirectoryPath = My.Application.Info.DirectoryPath
        ' The account is cleared before Chk_AcctFile runs, and SetAccount then reads whatever
        ' value is left in frm_login.Account.
        frm_login.Account = ""
        frm_login.Chk_AcctFile()
        SetAccount()

        'Display version and copyright info (year from LastWriteTime)

        Dim d As System.DateTime
        d = File.GetLastWriteTime(My.Application.Info.DirectoryPath + "\EVRIVIK.exe")
        lblVersion.Text = "Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & " " & My.Application.Info.Description
        lblDescription.Text = "Copyright " & d.Year & " Evririx Ltd. All rights reserved. "

        ' Starts the whole cascade; every lower combo, the language group and the status bar are
        ' set up through this one call.
        RstFamilyCombo()

    End Sub

    'Re-Setting the Family Combo

    Private Sub RstFamilyCombo()
        Dim TempResult As Integer

        ' The flag stays False while Clear, Insert and SelectedIndex fire SelectedIndexChanged, so
        ' the handler doesn't rebuild the lower combos halfway through.
        SelectFamilyCombo_Event = False
        NowSelectWhichFamily = ""
        SelectFamilyCombo.Items.Clear()


        For Each a As String In DeviceFamilyList
            SelectFamilyCombo.Items.Add(a)
        Next

        ' NowSelectWhichFamily was cleared just above, so this looks for an empty entry, which the
        ' family list doesn't contain; the "-Please Select-" placeholder is then inserted at index
        ' 0 and selected.
        TempResult = SelectFamilyCombo.FindStringExact(NowSelectWhichFamily)

        If TempResult < 0 Then
            NowSelectWhichFamily = ""

            SelectFamilyCombo.Items.Insert(0, ("-Please Select-"))
            SelectFamilyCombo.SelectedIndex = 0

        Else
            SelectFamilyCombo.SelectedIndex = TempResult
        End If

        SelectFamilyCombo.Enabled = True
        SelectFamilyCombo_Event = True


        RstDeviceCombo()


    End Sub

    Private Sub SelectFamilyCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectFamilyCombo.SelectedIndexChanged

        ' Skips events raised while a reset routine is repopulating this combo.
        If SelectFamilyCombo_Event = False Then
            Exit Sub
        End If

        ' Picking the placeholder leaves NowSelectWhichFamily as it was, but the device combo is
        ' still rebuilt below.
        If SelectFamilyCombo.SelectedItem <> "-Please Select-" Then
            ' Mono raises SelectedIndexChanged again from inside Remove; the flag keeps that
            ' nested call from removing another entry.
            SelectFamilyCombo_Event = False
            SelectFamilyCombo.Items.Remove("-Please Select-")
            SelectFamilyCombo_Event = True
            NowSelectWhichFamily = SelectFamilyCombo.SelectedItem
        End If

        ' Rebuilding the device combo also clears the device and part-number selections, so an
        ' earlier choice never carries over to a new family.
        RstDeviceCombo()

    End Sub

    'Re-Setting the Device Combo

    Private Sub RstDeviceCombo()
        Dim TempResult As Integer

        SelectDeviceCombo_Event = False
        SelectDeviceCombo.Items.Clear()
        NowSelectWhichDevice = ""

        ' With no family chosen, the device combo stays empty and disabled, and RstPartNoCombo
        ' below disables the part-number combo as well.
        If NowSelectWhichFamily = "" Then
            NowSelectWhichDevice = ""
            SelectDeviceCombo.Enabled = False
        Else


            Select Case NowSelectWhichFamily

                Case "DC6088"
                    For Each a As String In DC6088DeviceList
                        SelectDeviceCombo.Items.Add(a)
                    Next

                Case "DC6288"
                    '--Define Device list, so need to update
                    DC6288DeviceList = Init_DC6288DeviceList()
                    Make_DeviceList(DC6288DeviceList, SelectDeviceCombo)

                Case "DC6688"
                    '--Define Device list, so need to update
                    DC6688DeviceList3 = Init_DC6688DeviceList3()
                    Make_DeviceList(DC6688DeviceList3, SelectDeviceCombo)

                Case "DC6388"
                    '--Define Device list, so need to update
                    DC6388DeviceList = Init_DC6388DeviceList()
                    Make_DeviceList(DC6388DeviceList, SelectDeviceCombo)

                ' An unknown family exits without setting SelectDeviceCombo_Event back to True or
                ' calling RstPartNoCombo, so the lower levels keep their earlier state.
                Case Else
                    SelectDeviceCombo.Enabled = False
                    Exit Sub
            End Select

            TempResult = SelectDeviceCombo.FindStringExact(NowSelectWhichDevice)


            ' As in RstFamilyCombo, the device selection was cleared at the start of this routine,
            ' so the placeholder is inserted and selected while the event flag is still False.
            If TempResult < 0 Then
                NowSelectWhichDevice = ""

                SelectDeviceCombo.Items.Insert(0, ("-Please Select-"))
                SelectDeviceCombo.SelectedIndex = 0
                SelectDeviceCombo.Enabled = True
            Else
                SelectDeviceCombo.Items.Remove("-Please Select-")
                SelectDeviceCombo.SelectedIndex = TempResult
                SelectDeviceCombo.Enabled = True
            End If

        End If

        ' The event flag is turned back on only after the combo is fully built and selected.
        SelectDeviceCombo_Event = True
        RstPartNoCombo()

    End Sub

    Private Sub SelectDeviceCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectDeviceCombo.SelectedIndexChanged


        If SelectDeviceCombo_Event = False Then
            Exit Sub
        End If

        ' Same pattern as the family handler: the first real choice removes the placeholder and
        ' records the device, then the part numbers are rebuilt for it.
        If SelectDeviceCombo.SelectedItem <> "-Please Select-" Then
            ' Mono raises SelectedIndexChanged again from inside Remove; the flag keeps that
            ' nested call from removing another entry.
            SelectDeviceCombo_Event = False
            SelectDeviceCombo.Items.Remove("-Please Select-")
            SelectDeviceCombo_Event = True
            NowSelectWhichDevice = SelectDeviceCombo.SelectedItem
        End If


        RstPartNoCombo()

    End Sub

    'Re-Setting the PartNo Combo
    Private Sub RstPartNoCombo()
        SelectPartNoCombo_Event = False
        SelectPartNoCombo.Items.Clear()

        NowSelectWhichPartNo2 = ""

        ' Part numbers need both a family and a device; if either is empty, the combo is left
        ' cleared and disabled.
        If NowSelectWhichFamily = "" Or NowSelectWhichDevice = "" Then
            NowSelectWhichPartNo2 = ""
            SelectPartNoCombo.Enabled = False
        Else
            ' After Part_No.PartNo_FormLoad runs, the item count in SelectPartNoCombo decides the
            ' case: 0 items disables the combo, 1 item is selected and locked, and 2 or more get
            ' the placeholder so the user must choose.
            Part_No.PartNo_FormLoad(SelectPartNoCombo)
            '------If only one case, just do it-------------       
            If SelectPartNoCombo.Items.Count = 0 Then  'no part No at all
                NowSelectWhichPartNo2 = ""
                SelectPartNoCombo.Enabled = False
            ElseIf SelectPartNoCombo.Items.Count = 1 Then 'Only one part no
                SelectPartNoCombo.SelectedIndex = 0
                ' With a single entry, the selection is recorded directly because the handler is
                ' muted while the flag is False.
                NowSelectWhichPartNo2 = SelectPartNoCombo.SelectedItem
                SelectPartNoCombo.Enabled = False
            Else
                '--------    Allow user to select Part No. ----------------

                Dim TempResult = SelectPartNoCombo.FindStringExact(NowSelectWhichPartNo2)

                If TempResult <> -1 Then
                    SelectPartNoCombo.SelectedIndex = TempResult
                Else 'can't find selection? or first time to run this
                    NowSelectWhichPartNo2 = ""
                    SelectPartNoCombo.Items.Insert(0, ("-Please Select-"))
                    SelectPartNoCombo.SelectedIndex = 0
                End If
                SelectPartNoCombo.Enabled = True

            End If

        End If

        SelectPartNoCombo_Event = True
        RstFirmware()

    End Sub


    Private Sub SelectPartNoCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectPartNoCombo.SelectedIndexChanged

        If SelectPartNoCombo_Event = False Then
            Exit Sub
        End If

        ' Same placeholder handling as the other two combos; the recorded part number decides
        ' which template RstFirmware checks.
        If SelectPartNoCombo.SelectedItem <> "-Please Select-" Then
            ' Mono raises SelectedIndexChanged again from inside Remove; the flag keeps that
            ' nested call from removing another entry.
            SelectPartNoCombo_Event = False
            SelectPartNoCombo.Items.Remove("-Please Select-")
            SelectPartNoCombo_Event = True
            NowSelectWhichPartNo2 = SelectPartNoCombo.SelectedItem
        End If

        RstFirmware()

    End Sub

    'Re-Setting the Firmware
    Private Sub RstFirmware()
        Dim sTemplatePath As String
        Dim sTemplateRemark As String

        ' The combo text is checked as well, so a stale NowSelectWhichPartNo2 can't enable the
        ' language choices while the placeholder is showing.
        If NowSelectWhichPartNo2 = "" Or SelectPartNoCombo.Text = "-Please Select-" Then
            sTemplateRemark = ""
            LblRemark2.Text = sTemplateRemark
            LangGroupBox.Enabled = False
        Else

            sTemplatePath = ""
            sTemplateRemark = ""
            ' Both variables are passed to GetTemplatePath, and the remark label and the file
            ' checks below read them afterwards.
            GetTemplatePath(sTemplatePath, sTemplateRemark)
            LblRemark2.Text = sTemplateRemark

            ' Each language option is enabled only if its template program (C.exe or ASM.exe) is
            ' in the template folder. If both exist, both are enabled and ASMRadio is the one set
            ' Checked last; if only C.exe exists, CRadio is checked and ASMRadio is disabled and
            ' unchecked.
            If Not File.Exists(sTemplatePath & "\C.exe") Then
                Me.CRadio.Enabled = False
                Me.CRadio.Checked = False
            Else
                Me.CRadio.Enabled = True
                Me.CRadio.Checked = True
            End If

            If Not File.Exists(sTemplatePath & "\ASM.exe") Then
                Me.ASMRadio.Enabled = False
                Me.ASMRadio.Checked = False
            Else
                Me.ASMRadio.Enabled = True
                Me.ASMRadio.Checked = True
            End If

            LangGroupBox.Enabled = True
            ' The group is disabled only when neither template program exists.
            If Not Me.CRadio.Enabled And Not Me.ASMRadio.Enabled Then
                LangGroupBox.Enabled = False
            End If

        End If

        ' Any change of selection sends the status bar back to Ready, hiding an earlier OK or NG
        ' result.
        RstStatusLabel()

    End Sub

    'Setup the Status Bar
    Private Sub RstStatusLabel()
        ReadyStatusLabel.Visible = True
        OK_StatusLabel.Visible = False
        NG_StatusLabel.Visible = False
    End Sub


    'Setup the Template copy by user's select
    Private Sub TemplateButton_Click(sender As Object, e As EventArgs) Handles TemplateButton.Click

        ' Reads the selections that the combo cascade stored in Module1; a missing level stops the
        ' command with a message before any folder is asked for.
        Dim NowSelectWhichFamily2 As String = Module1.NowSelectWhichFamily
        Dim NowSelectWhichDevice2 As String = Module1.NowSelectWhichDevice
        Dim NowSelectWhichPartNo22 As String = Module1.NowSelectWhichPartNo2

        If NowSelectWhichFamily2 = "" Then
            MsgBox("No IC Family Selected", MsgBoxStyle.OkOnly, "Creating Template...")
            Exit Sub
        ElseIf NowSelectWhichDevice2 = "" Then
            MsgBox("No Device Selected", MsgBoxStyle.OkOnly, "Creating Template...")
            Exit Sub
        ElseIf NowSelectWhichPartNo22 = "" Then
            MsgBox("No Part No Selected", MsgBoxStyle.OkOnly, "Creating Template...")
            Exit Sub
        End If

        Dim Path2 As String
        Path2 = My.Application.Info.DirectoryPath

        ' If neither radio is checked, sTP_Type keeps whatever value it already had.
        If ASMRadio.Checked Then
            sTP_Type = "ASM.exe"

        ElseIf CRadio.Checked Then
            sTP_Type = "C.exe"
        End If

        Dim targetPath As String = ""
        SaveFolderDialog.Description = "Select / Create Folder to save project" + vbCrLf + "Folder 'SourceCode' will be created."
        SaveFolderDialog.ShowDialog()

        targetPath = SaveFolderDialog.SelectedPath

        If targetPath <> "" Then
            ' The project is created only if the chosen folder doesn't already contain SourceCode;
            ' an existing SourceCode folder or an empty selected path goes to the NG status.
            If Not Directory.Exists(targetPath & "\SourceCode") Then

            Else
                MsgBox("Folder ""SourceCode"" already exists. Create fail!", MsgBoxStyle.OkOnly, "Creating Template...")
                GoTo CreateFail_Label
            End If
        Else
            MsgBox("No folder is selected. Create fail!", MsgBoxStyle.OkOnly, "Creating Template...")
            GoTo CreateFail_Label
        End If

        Dim sTemplatePath As String
        Dim sTemplateRemark As String
        sTemplatePath = ""
        sTemplateRemark = ""
        ' The template path is looked up again for the current part number rather than reused from
        ' RstFirmware.
        GetTemplatePath(sTemplatePath, sTemplateRemark)
        LblRemark2.Text = sTemplateRemark

        ' If the file is missing, the message is shown and execution falls through to
        ' CreateFail_Label, so the NG label appears too.
        If Not File.Exists(sTemplatePath & "\" & sTP_Type) Then

            MsgBox("Unexpected Error occur. Create fail!", MsgBoxStyle.OkOnly, "Creating Template...")

        Else

            ' The target folder is passed in quotes after -d; for example, D:\Work gives the
            ' arguments -s -d"D:\Work".
            Run_Process(sTemplatePath & "\" & sTP_Type, "-s -d""" & (targetPath) & """", True)
            ' Explorer's /select opens the parent folder with SourceCode highlighted; the path is
            ' quoted as the target above is.
            Run_Process("explorer.exe", " /select,""" & targetPath & "\SourceCode""", False)

            ReadyStatusLabel.Visible = False
            OK_StatusLabel.Visible = True
            NG_StatusLabel.Visible = False
            ' Exit Sub keeps the success path from running into the failure label below.
            Exit Sub
        End If

' Shared by all three failure paths above: an existing SourceCode folder, no folder selected, and
' a missing template program.
CreateFail_Label:
        ReadyStatusLabel.Visible = False
        OK_StatusLabel.Visible = False
        NG_StatusLabel.Visible = True

    End Sub

    'Version checking
    Private Sub SetAccount()

        '-----------------set User---------------------------------

        Select Case frm_login.Account
            ' Only the account "develop" changes the window title; every other value, including an
            ' empty one, leaves it unchanged.
            Case "develop"
                Me.Text = Me.Text + " - Test version! not MP"
            Case Else
        End Select

    End Sub

End Class
