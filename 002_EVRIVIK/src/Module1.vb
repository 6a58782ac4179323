''' <summary>
''' Holds the shared selection state and constants used to pick a device and find its project
''' template folder under the program directory. The caller stores the chosen family, device and
''' part number in the NowSelectWhich fields. GetTemplatePath then reads those fields, builds a
''' folder path from a root constant and a per-part constant, and appends to a message the files the
''' user should expect. SearchListIndex finds an item's position in a ComboBox, and Run_Process
''' launches an external program, optionally waiting for it. UI_Mode and the command constants hold
''' the mode switch that Make_DeviceList uses to choose which list column filters devices.
''' </summary>
Module Module1

    ''' <summary>
    ''' Chk_AcctFile reads this field to find its marker file. GetTemplatePath declares a local of
    ''' the same name from My.Application.Info.DirectoryPath, so setting this field has no effect on
    ''' template paths.
    ''' </summary>
    Public ProgramDirectoryPath As String
    '' Project file mark respectively having ASM/C Type.


    Public Const sMark_1 As String = "Program Flash Memory: '*.uvproj'"
    ''' <summary>
    ''' The sMark constants are the message lines GetTemplatePath appends. Families with separate
    ''' data flash get sMark_1, sMark_2 and usually sMark_3. Whole-flash families get sMark_4 then
    ''' sMark_3.
    ''' </summary>
    Public Const sMark_2 As String = "Data Flash Memory: 'Data_Flash.bin'"
    Public Const sMark_3 As String = "Customer information: 'CustomInfo.bin'"
    Public Const sMark_4 As String = "Whole Flash Memory: '*.uvproj'"
    Public Const sTargetFolder As String = "SourceCode"

    ''' <summary>
    ''' GetTemplatePath builds each path as program directory, then "\", then a root, then a part
    ''' folder. Each root therefore ends with a backslash and each part folder has none at either
    ''' end.
    ''' </summary>
    Public Const sTP_Root_6288 As String = "TP\6288\"
    Public Const sTP_FT32 As String = "FT\FT32"
    Public Const sTP_FT16 As String = "FT\FT16"
    Public Const sTP_FT8 As String = "FT\FT8"

    Public Const sTP_Root_6388 As String = "TP\6388\"
    Public Const sTP_FD32D4 As String = "FD32\FD32D4"
    Public Const sTP_FD32 As String = "FD32\FD32A4"
    Public Const sTP_FD16D4 As String = "FD32\FD16D4"
    Public Const sTP_FD16 As String = "FD32\FD16T4"
    Public Const sTP_FD8 As String = "FD32\FD8"

    ''' <summary>
    ''' Despite having no family number in its name, sTP_Root is used only in the DC6688 branches of
    ''' GetTemplatePath.
    ''' </summary>
    Public Const sTP_Root As String = "TP\6688\"
    Public Const sTP_BT96T As String = "BTT\BT96"
    Public Const sTP_BT32T As String = "BTT\BT32"
    Public Const sTP_F2SPN As String = "F2SPN\F2"
    Public Const sTP_F2STR As String = "F2STR\F2"
    Public Const sTP_F2SEN As String = "F2SEN\F2"
    Public Const sTP_F30ST As String = "FST\F30"
    Public Const sTP_F16ET As String = "FST\F16ET"
    Public Const sTP_F16ST As String = "FST\F16"
    Public Const sTP_F2SER As String = "F2SER\F2"
    Public Const sTP_F2SCN As String = "F2SCN\F2"
    Public Const sTP_FL16B As String = "FLB\FL16B"
    Public Const sTP_FL32B As String = "FLB\FL32B"
    Public Const sTP_FL96E As String = "FLE\FL96"
    Public Const sTP_FL64E As String = "FLE\FL64"
    Public Const sTP_FL32E As String = "FLE\FL32"
    Public Const sTP_FL16E As String = "FLE\FL16"
    Public Const sTP_FL96TH4 As String = "FLT\FL96TH4"
    Public Const sTP_FL96TE As String = "FLT\FL96TE"
    Public Const sTP_FL96T As String = "FLT\FL96"
    Public Const sTP_FL64T As String = "FLT\FL64"
    Public Const sTP_FL32T As String = "FLT\FL32"
    Public Const sTP_FL32TH As String = "FLT\FL32TH"
    Public Const sTP_FL32TC As String = "FLT\FL32TC"
    Public Const sTP_FL16T As String = "FLT\FL16"
    Public Const sTP_FL16TK As String = "FLT\FL16TK"
    Public Const sTP_FL64X As String = "FLX\FL64"
    Public Const sTP_FL48X As String = "FLX\FL48"
    Public Const sTP_F2SB As String = "FSB\F2"
    Public Const sTP_F4SB As String = "FSB\F4"
    Public Const sTP_F8SB As String = "FSB\F8"
    Public Const sTP_F16SB As String = "FSB\F16"
    Public Const sTP_F24SB As String = "FSB\F24"
    Public Const sTP_F30SB As String = "FSB\F30"
    Public Const sTP_FS4SE As String = "FSE\F4SE"
    Public Const sTP_FS8SE As String = "FSE\F8SE"
    Public Const sTP_FS16SE As String = "FSE\F16SE"
    Public Const sTP_F16SEEE As String = "FSE\F16SEEE"
    Public Const sTP_F30SE As String = "FSE\F30SE"
    Public Const sTP_F62SE As String = "FSE\F62SE"
    Public Const sTP_F62SX As String = "FSX\F62SX"

    Public sTP_Type As String

    '' File extension
    Public Const ASM_File As String = "ASM.exe"
    Public Const C_File As String = "C.exe"
    ''' <summary>
    ''' These file names match the ones quoted in sMark_2 and sMark_3.
    ''' </summary>
    Public Const EEP_File As String = "Data_Flash.bin"
    Public Const Cust_File As String = "CustomInfo.bin"

    '' If user chooses a device to operate, it is recorded in it.
    Public NowSelectWhichFamily As String
    ''' <summary>
    ''' Together with NowSelectWhichFamily, these must be set before GetTemplatePath is called. They
    ''' are compared against literal names such as "DC6688F30ST/STT/STE", so they must hold the full
    ''' text, including slashes and suffixes.
    ''' </summary>
    Public NowSelectWhichDevice As String
    Public NowSelectWhichPartNo2 As String

    ' Default Text for ComboBox.
    Public Const ComboDefaultText As String = "-Please Select-"

    ' PC Mode
    Public UI_Mode As String()
    ''' <summary>
    ''' Make_DeviceList compares only UI_Mode(0) with EMT_cmd. UI_Mode therefore needs at least one
    ''' element before that call. Any other first value, including DN_cmd, selects column 1 of the
    ''' device list instead of column 2.
    ''' </summary>
    Public Const EMT_cmd As String = "/EMT"
    Public Const DN_cmd As String = "/P"
    Public Const CLK_cmd As String = "/CLK"
    Public Const PID_cmd As String = "/ID"

    ''' <summary>
    ''' Returns the index of the first item equal to k, or -1 when nothing matches or the list is
    ''' empty. The item is an Object compared to a String, so the comparison uses late binding on
    ''' the converted values. Example: items "-Please Select-", "A", "B" with k = "B" returns 2.
    ''' </summary>
    Public Function SearchListIndex(ByVal Combo As ComboBox, ByVal k As String) As Integer
        For i = 0 To Combo.Items.Count - 1 Step 1
            If Combo.Items(i) = k Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Starts sProc with sArg in a normal window. When sWait is True, the call blocks until that
    ''' program exits. Any exception, such as a missing executable, is caught and only shown in a
    ''' message box. The caller gets no result to tell success from failure.
    ''' </summary>
    Public Sub Run_Process(ByVal sProc As String, ByVal sArg As String, ByVal sWait As Boolean)
        Try
            Dim cMyExe As System.Diagnostics.Process = New System.Diagnostics.Process()
            cMyExe.StartInfo.FileName = sProc
            cMyExe.StartInfo.Arguments = sArg
            cMyExe.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
            cMyExe.Start()
            If sWait = True Then
                cMyExe.WaitForExit()
            End If
            ' Close releases this Process object's resources. When sWait is False, the started
            ' program keeps running after this.
            cMyExe.Close()
        Catch
            MsgBox("Could not start process " + sProc, , "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets sTP to the template folder for the current selection and appends the expected-file list
    ''' to sMg. sMg is extended rather than replaced, so the caller should pass it empty or with a
    ''' prefix. sTP keeps its incoming value whenever no part case matches. Example: family
    ''' "DC6688", device "DC6688FLE", part "DC6688FL32E/ET" gives sTP = dir &amp;
    ''' "\TP\6688\FLE\FL32", and sMg gains the sMark_4 and sMark_3 lines.
    ''' </summary>
    Public Sub GetTemplatePath(ByRef sTP As String, ByRef sMg As String)
        Dim FName As String = NowSelectWhichFamily
        Dim DName As String = NowSelectWhichDevice
        Dim PartNo2 As String = NowSelectWhichPartNo2
        ' This local shadows the module-level field, so the path always comes from the running
        ' application's folder.
        Dim ProgramDirectoryPath As String = My.Application.Info.DirectoryPath

        '' Template Path for IC types
        Select Case FName
            Case "DC6288"
                Select Case DName
                    Case "DC6288FT"
                        Select Case PartNo2
                            Case "DC6288FT32"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6288 & sTP_FT32
                            Case "DC6288FT16"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6288 & sTP_FT16
                            Case "DC6288FT8"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6288 & sTP_FT8
                        End Select
                        ' The message is appended once the device matches, even if no part case
                        ' set sTP. Each mark gets a short prefix built from character codes, and
                        ' Chr(13) & Chr(10) puts each one on its own line.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_4 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                End Select
            Case "DC6388"
                Select Case DName
                    Case "DC6388FD"
                        Select Case PartNo2
                            Case "DC6388FD32D4"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6388 & sTP_FD32D4
                            Case "DC6388FD32A4"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6388 & sTP_FD32
                            Case "DC6388FD16D4"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6388 & sTP_FD16D4
                            ' Part names with slashes are matched as whole strings.
                            ' "DC6388FD16T4/A4" maps to the single folder FD32\FD16T4 under the
                            ' 6388 root.
                            Case "DC6388FD16T4/A4"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6388 & sTP_FD16
                            Case "DC6388FD8T4/A4"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root_6388 & sTP_FD8
                        End Select
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_4 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                End Select
            Case "DC6688"
                Select Case DName
                    Case "DC6688BT"
                        Select Case PartNo2
                            Case "DC6688BT96UZ"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_BT96T
                            Case "DC6688BT32UL"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_BT32T
                        End Select
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_4 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                    ' Single-part devices use an If instead of a nested Select Case. Any other
                    ' part text leaves sTP unchanged but still appends the three-line message.
                    Case "DC6688F2SPN"
                        If PartNo2 = "DC6688F2SPN(ES_AE)" Then sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F2SPN
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2 & Chr(13) & Chr(10) & Chr(51) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688F2STR"
                        If PartNo2 = "DC6688F2STR/TK" Then sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F2STR
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2 & Chr(13) & Chr(10) & Chr(51) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688F2SEN"
                        If PartNo2 = "DC6688F2SENP" Then sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F2SEN
                        ' Unlike F2SPN and F2STR, this message lists only sMark_1 and sMark_3,
                        ' with no data flash line.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688FST"
                        Select Case PartNo2
                            Case "DC6688F30ST/STT/STE"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F30ST
                            Case "DC6688F16ETK/TV"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F16ET
                            Case "DC6688F16ST/STT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F16ST
                        End Select
                        ' All three FST part names share the same three-mark message. Only the
                        ' folder (F30, F16ET or F16 under FST) differs.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2 & Chr(13) & Chr(10) & Chr(51) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688F2SER"
                        If PartNo2 = "DC6688F2SER/ERD" Then sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F2SER
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2 & Chr(13) & Chr(10) & Chr(51) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688FSE"
                        Select Case PartNo2
                            Case "DC6688F62SE/SER/SEE"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F62SE
                            Case "DC6688F30SE/SET/SEE"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F30SE
                            Case "DC6688F16SEEE"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F16SEEE
                            Case "DC6688F16SE/SET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FS16SE
                            Case "DC6688F8SE/SET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FS8SE
                            Case "DC6688F4SE/SET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FS4SE
                        End Select
                        ' "DC6688F16SEEE" is its own case before "DC6688F16SE/SET". Each Select
                        ' Case string must match exactly, so the order of these two does not
                        ' affect the result.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2 & Chr(13) & Chr(10) & Chr(51) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688FLT"
                        Select Case PartNo2
                            Case "DC6688FL96TE/TET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL96TE
                            Case "DC6688FL96TH4"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL96TH4
                            Case "DC6688FL96TT/TH"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL96T
                            Case "DC6688FL64TT/TH"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL64T
                            Case "DC6688FL32TH"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL32TH
                            Case "DC6688FL32TT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL32T
                            Case "DC6688FL32TC"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL32TC
                            Case "DC6688FL16TT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL16T
                            Case "DC6688FL16TK/TV"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL16TK
                        End Select
                        ' FLT, like FLE, FLX, FT, FD and BT, is a whole-flash family and lists
                        ' sMark_4 then sMark_3.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_4 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688FLE"
                        Select Case PartNo2
                            Case "DC6688FL96E/ET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL96E
                            Case "DC6688FL64E/ET/EE/EET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL64E
                            Case "DC6688FL32E/ET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL32E
                            Case "DC6688FL16E/ET"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL16E
                        End Select
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_4 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688F2SCN"
                        If PartNo2 = "DC6688F2SCN/F2SCNP" Then sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F2SCN
                        ' F2SCN, like F2SEN, lists only sMark_1 and sMark_3.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688FSB"
                        Select Case PartNo2
                            Case "DC6688F2SB/SBT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F2SB
                            Case "DC6688F4SB/SBT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F4SB
                            Case "DC6688F8SB/SBT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F8SB
                            Case "DC6688F16SB/SBT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F16SB
                            Case "DC6688F24SB/SBT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F24SB
                            Case "DC6688F30SB/SBT/SBE"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F30SB
                        End Select
                        ' FSB lists sMark_1 and sMark_2 only, with no customer information line.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2
                    Case "DC6688FSX"
                        If PartNo2 = "DC6688F62SX/SXR/SXE" Then sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_F62SX
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2 & Chr(13) & Chr(10) & Chr(51) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688FLX"
                        Select Case PartNo2
                            Case "DC6688FL64X/XE"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL64X
                            Case "DC6688FL48X"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL48X
                        End Select
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_4 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_3
                    Case "DC6688FLB"
                        Select Case PartNo2
                            Case "DC6688FL16B/FL16BT"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL16B
                            Case "DC6688FL32B"
                                sTP = ProgramDirectoryPath & "\" & sTP_Root & sTP_FL32B
                        End Select
                        ' FLB uses the three-mark message of the project-plus-data-flash families,
                        ' unlike the other FL families.
                        sMg = sMg & Chr(49) & Chr(41) & Chr(32) & sMark_1 & Chr(13) & Chr(10) & Chr(50) & Chr(41) & Chr(32) & sMark_2 & Chr(13) & Chr(10) & Chr(51) & Chr(41) & Chr(32) & sMark_3
                End Select
            ' A DC6088 family matches this case but assigns nothing. sTP and sMg keep their
            ' incoming values, the same outcome as an unrecognised family.
            Case "DC6088"
        End Select
    End Sub

End Module
