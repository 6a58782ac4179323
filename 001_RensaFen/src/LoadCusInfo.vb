' Loads a customer-information file for the part chosen in Launch_Wizard. It pulls out the model,
' version and stored checksum, plus trimming and OTP control bytes for some devices, and shows
' model, version and a computed checksum as four hex digits in three text boxes. CheckFile3 is the
' path for a chosen file: it checks the file, updates the file-history combo box, calls
' NowLoadFileCustomSubProcedure, then UpdateCustomInfoDisplayA, which picks one display routine by
' family and device. The CheckFile4 to CheckFile7 functions read a file into a buffer and return 1
' when their buffer check fails and 0 when it passes. State passes between the routines through
' Launch_Wizard's Now members rather than through parameters.
Imports System.IO

Module LoadCusInfo

    ''' <summary>
    ''' CheckFile3 sets this False only while it changes the history combo's selection, then sets it
    ''' back to True.
    ''' </summary>
    Public LC_Toggle As Boolean
    Dim Combo1_Visible As Boolean
    Dim Combo1_ListIndex As Integer

    Public Const Opt_CustomInfo_1 As String = "1"
    Public Const Opt_CustomInfo_2 As String = "2"

    Public Opt_CustomInfo As String

    ''' <summary>
    ''' Copies the wizard's current custom file name, model and version into the profile passed in;
    ''' the overload below writes the same three values to the Public1 globals instead.
    ''' </summary>
    Public Sub LoadCusInfo_Confirm2(ByRef Profile As Public1.ProjectProfile)
        With Profile
            .eFile.eSelectedFileNameCustom = Launch_Wizard.NowSelectedFileNameCustom
            .eMVC.eCustModel = Launch_Wizard.NowCustModel
            .eMVC.eCustVersion = Launch_Wizard.NowCustVersion
        End With
    End Sub
    Public Sub LoadCusInfo_Confirm2()
        Public1.SelectedFileNameCustom = Launch_Wizard.NowSelectedFileNameCustom
        Public1.CustModel = Launch_Wizard.NowCustModel
        Public1.CustVersion = Launch_Wizard.NowCustVersion
    End Sub
    ''' <summary>
    ''' Same copy as the parameterless Confirm2 except for the file name. The prefix test ignores
    ''' case, so with GetFilepath returning C:\Data\ the name c:\data\cus.bin is stored as cus.bin.
    ''' </summary>
    Public Sub LoadCusInfo_Confirm3()
        If Launch_Wizard.NowSelectedFileNameCustom <> "" AndAlso Launch_Wizard.NowSelectedFileNameCustom.StartsWith(FileManage.GetFilepath(Public1.UI_Mode(1)), StringComparison.OrdinalIgnoreCase) Then
            ' A name under the directory returned by GetFilepath loses that directory from its
            ' front. A name elsewhere, or an empty one, is copied unchanged.
            Public1.SelectedFileNameCustom = Launch_Wizard.NowSelectedFileNameCustom.Remove(0, FileManage.GetFilepath(Public1.UI_Mode(1)).Length)
        Else
            Public1.SelectedFileNameCustom = Launch_Wizard.NowSelectedFileNameCustom
        End If
        Public1.CustModel = Launch_Wizard.NowCustModel
        Public1.CustVersion = Launch_Wizard.NowCustVersion
    End Sub
    ''' <summary>
    ''' Shows model, version and NowCheckSum(1) as four uppercase hex digits each. Adding
    ''' &amp;H10000 forces at least five digits, so Right keeps the low four with leading zeros:
    ''' &amp;H1A gives Hex(&amp;H1001A) = 1001A, shown as 001A. UpdateCustomInfoDisplayA falls back
    ''' to this for DC6688 devices it has no dedicated routine for.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
    End Sub
    ''' <summary>
    ''' Display for DC6688FLX. Model and version are shown as in UpdateCustomInfoDisplay, but the
    ''' checksum depends on part number and flash size. Single.Parse throws on a flash size that is
    ''' not a number, and a part not listed leaves Text4 unchanged.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay2(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        ' Part and flash size are read once into locals, but the flash-size string is parsed again
        ' at every comparison below.
        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        ' There are three flash-size bands per part. Below the threshold, NowCheckSum(1) and
        ' NowCheckSum(3) are both added; exactly at it, only NowCheckSum(1); at the top size,
        ' NowCheckSum(1) alone without &HFE00. &H1FE00 instead of &H10000 puts &HFE00 into the low
        ' 16 bits: sums of &H0100 and &H0200 give &H1FE00 + &H300 = &H20100, shown as 0100. A size
        ' above the top value, or between the threshold and the top, leaves Text4 as it was.
        Select Case NowSelectWhichPartNo2
            Case "DC6688FL64X/XE"
                If Single.Parse(NowSelectFlashSize) < 63.5 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 63.5 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 64 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If

            ' Only two bands here, both with the plain &H10000 offset. Below 48, both checksums
            ' are summed; at 48 or more, NowCheckSum(1) is shown alone, so every parsable size
            ' updates Text4.
            Case "DC6688FL48X"
                If Single.Parse(NowSelectFlashSize) < 48 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                Else
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Display for DC6688FLE. Each part has its own band pair: 95/95.5 for the 96 part, 63.5/64 for
    ''' the 64 part, 31.5/32 for the 32 part, a single 48 split for the 48 part, and no split for
    ''' the 16 part.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay4(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6688FL96E/ET"
                If Single.Parse(NowSelectFlashSize) < 95 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 95 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 95.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If
            Case "DC6688FL64E/ET/EE/EET"
                If Single.Parse(NowSelectFlashSize) < 63.5 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 63.5 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 64 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If
            Case "DC6688FL48E/ET"
                If Single.Parse(NowSelectFlashSize) < 48 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                Else
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                End If
            Case "DC6688FL32E/ET"
                If Single.Parse(NowSelectFlashSize) < 31.5 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 31.5 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 32 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If
            ' No flash-size test for this part: the checksum shown is always NowCheckSum(1) alone,
            ' so a non-numeric size cannot throw here.
            Case "DC6688FL16E/ET"
                Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
        End Select
    End Sub
    ''' <summary>
    ''' Display for DC6688FLT, with several part names sharing a branch. The branches use the same
    ''' band rules as UpdateCustomInfoDisplay2, with thresholds chosen by the 96, 64, 48, 32 or 16
    ''' in the name.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay6(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6688FL96TH4", "DC6688FL96TT/TH", "DC6688FL96TE/TET"
                '檢查
                If Single.Parse(NowSelectFlashSize) < 95 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 95 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 95.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If
            Case "DC6688FL64TT/TH", "DC6688FL64TE/TET"
                '檢查
                If Single.Parse(NowSelectFlashSize) < 63.5 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 63.5 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 64 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If

            ' Split at 48 with the &H10000 offset on both sides, so any parsable size updates
            ' Text4.
            Case "DC6688FL48T/TT"
                '檢查
                If Single.Parse(NowSelectFlashSize) < 48 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                Else
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                End If
            ' For these 32 parts the bands sit at 31 and 31.5, half a unit lower than the
            ' DC6688FL32E/ET bands in UpdateCustomInfoDisplay4. A size of 32 therefore leaves
            ' Text4 unchanged here.
            Case "DC6688FL32TH6(ES_B6)", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                '檢查
                If Single.Parse(NowSelectFlashSize) < 31 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 31 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 31.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If
            ' Split at 16 with the &H10000 offset, so every parsable size sets Text4.
            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                '檢查
                If Single.Parse(NowSelectFlashSize) < 16 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                Else
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Display for device DC6388FL32, with only the DC6388FL32A part handled. Bands are at 31.5 and
    ''' 32; any other part name leaves Text4 unchanged.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay7(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6388FL32A"

                If Single.Parse(NowSelectFlashSize) < 31.5 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 31.5 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 32 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If


        End Select
    End Sub
    ''' <summary>
    ''' Display for DC6688FLP. Bands are 95/95.5 for the 96 part, 63.5/64 for the 64 part, and a
    ''' single 48 split for the 48 part.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay8(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6688FL96P(TC_A4)"

                If Single.Parse(NowSelectFlashSize) < 95 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 95 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 95.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If

            Case "DC6688FL64P"
                If Single.Parse(NowSelectFlashSize) < 63.5 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 63.5 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 64 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If

            Case "DC6688FL48P"
                If Single.Parse(NowSelectFlashSize) < 48 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                Else
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Display for DC6388FD, where the A4 and D4 variants share branches. The 96 and 32 parts use
    ''' three bands with the &amp;H1FE00 offset; the 16 and 8 parts use a single split with the
    ''' &amp;H10000 offset on both sides.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay9(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"

                '檢查
                If Single.Parse(NowSelectFlashSize) < 95 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 95 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 95.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If

            Case "DC6388FD32A4", "DC6388FD32D4"
                '檢查
                If Single.Parse(NowSelectFlashSize) < 31 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 31 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 31.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If

            Case "DC6388FD16T4/A4", "DC6388FD16D4"

                '檢查
                If Single.Parse(NowSelectFlashSize) < 16 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                Else
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                End If

            ' Smallest threshold in the module: below 8, NowCheckSum(3) is added to
            ' NowCheckSum(1); otherwise NowCheckSum(1) is shown alone.
            Case "DC6388FD8T4/A4"

                '檢查
                If Single.Parse(NowSelectFlashSize) < 8 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H10000), 4)
                Else
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Display for DC6288FO. Instead of inline bands, it hands the flash-size string, the value 31,
    ''' the whole NowCheckSum array and Text4.Text to Cal_CheckSum_A. Any other part leaves Text4
    ''' unchanged.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay10(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6288FO32(TC_12)"
                Cal_CheckSum_A(NowSelectFlashSize, 31, Launch_Wizard.NowCheckSum, Text4.Text)
        End Select
    End Sub
    ''' <summary>
    ''' Display for DC6688BT. Bands are 95/95.5 for the 96 part and 31/31.5 for the 32 part,
    ''' matching the DC6688FLT 96 and 32 groups.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay11(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6688BT96UZ"
                If Single.Parse(NowSelectFlashSize) < 95 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 95 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 95.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If

            Case "DC6688BT32UL"
                If Single.Parse(NowSelectFlashSize) < 31 Then
                    Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + Launch_Wizard.NowCheckSum(3) + &H1FE00), 4)
                Else
                    If Single.Parse(NowSelectFlashSize) = 31 Then
                        Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H1FE00), 4)
                    Else
                        If Single.Parse(NowSelectFlashSize) = 31.5 Then
                            Text4.Text = Right(Hex(Launch_Wizard.NowCheckSum(1) + &H10000), 4)
                        End If
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Display for DC6288FT. The 32 part goes to Cal_CheckSum_A with 31, the same value
    ''' UpdateCustomInfoDisplay10 uses; the 16 and 8 parts go to Cal_CheckSum_B with 16 and 8.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplay12(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichPartNo2 As String
        Dim NowSelectFlashSize As String

        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2
        NowSelectFlashSize = Launch_Wizard.NowSelectFlashSize

        Text2.Text = Right(Hex(Launch_Wizard.NowCustModel + &H10000), 4)
        Text3.Text = Right(Hex(Launch_Wizard.NowCustVersion + &H10000), 4)
        Select Case NowSelectWhichPartNo2
            Case "DC6288FT32"
                Cal_CheckSum_A(NowSelectFlashSize, 31, Launch_Wizard.NowCheckSum, Text4.Text)
            Case "DC6288FT16"
                Cal_CheckSum_B(NowSelectFlashSize, 16, Launch_Wizard.NowCheckSum, Text4.Text)
            Case "DC6288FT8"
                Cal_CheckSum_B(NowSelectFlashSize, 8, Launch_Wizard.NowCheckSum, Text4.Text)
        End Select

    End Sub

    ''' <summary>
    ''' Shows model, version and checksum in Text2 to Text4 by the display routine of the selected
    ''' family and device. CheckFile3 uses it after loading a custom file, and the main window after
    ''' loading a program or data file.
    ''' </summary>
    Public Sub UpdateCustomInfoDisplayA(ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox)
        Dim NowSelectWhichFamily As String = Launch_Wizard.NowSelectWhichFamily
        Dim NowSelectWhichDevice As String = Launch_Wizard.NowSelectWhichDevice

        ' A family other than these three, or a DC6288 or DC6388 device not named below, leaves
        ' all three text boxes untouched. Only DC6688 has a fallback branch.
        If NowSelectWhichFamily = "DC6288" Then
            If NowSelectWhichDevice = "DC6288FT" Then
                UpdateCustomInfoDisplay12(Text2, Text3, Text4)
            ElseIf NowSelectWhichDevice = "DC6288FO" Then
                UpdateCustomInfoDisplay10(Text2, Text3, Text4)
            End If
        ElseIf NowSelectWhichFamily = "DC6388" Then
            If NowSelectWhichDevice = "DC6388FL32" Then
                UpdateCustomInfoDisplay7(Text2, Text3, Text4)
            ElseIf NowSelectWhichDevice = "DC6388FD" Then
                UpdateCustomInfoDisplay9(Text2, Text3, Text4)
            End If
        ElseIf NowSelectWhichFamily = "DC6688" Then
            If NowSelectWhichDevice = "DC6688BT" Then
                UpdateCustomInfoDisplay11(Text2, Text3, Text4)
            ElseIf NowSelectWhichDevice = "DC6688FLP" Then
                UpdateCustomInfoDisplay8(Text2, Text3, Text4)
            ElseIf NowSelectWhichDevice = "DC6688FLE" Then
                UpdateCustomInfoDisplay4(Text2, Text3, Text4)
            ElseIf NowSelectWhichDevice = "DC6688FLT" Then
                UpdateCustomInfoDisplay6(Text2, Text3, Text4)
            ElseIf NowSelectWhichDevice = "DC6688FLX" Then
                UpdateCustomInfoDisplay2(Text2, Text3, Text4)
            Else
                ' Any other DC6688 device, DC6688FSB or DC6688F2T for example, gets the plain
                ' display with NowCheckSum(1) alone.
                UpdateCustomInfoDisplay(Text2, Text3, Text4)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Checks and loads a customer-information file, then refreshes the combo and the three text
    ''' boxes. It returns 0 on success, 1 when the file is missing, 2 for an empty name, and 3 when
    ''' CheckFile8 rejects the file. BufferA and IndexA are the history list and its count, updated
    ''' in place when UpdateCombo is True.
    ''' </summary>
    Public Function CheckFile3(ByRef Combo As ComboBox, ByRef BufferA() As String, ByRef IndexA As Integer, ByVal FileName As String, ByRef Text2 As TextBox, ByRef Text3 As TextBox, ByRef Text4 As TextBox, ByVal UpdateCombo As Boolean) As Integer

        Dim NowSelectWhichFamily As String
        Dim NowSelectWhichDevice As String
        Dim NowSelectWhichPartNo2 As String

        NowSelectWhichFamily = Launch_Wizard.NowSelectWhichFamily
        NowSelectWhichDevice = Launch_Wizard.NowSelectWhichDevice
        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2

        Dim SearchResult As Integer
        Dim FileLen As Integer
        Dim ii As Integer
        Dim CustomFileSize As Integer
        Dim CustomInfoResult As Integer

        ' From here on, runtime errors jump to err_routine, where FileErrors decides between
        ' retrying, continuing and leaving.
        On Error GoTo err_routine
        ' Existence is tested first, so a missing file clears the combo selection and returns 1.
        ' The empty-name test runs only when Dir found a match.
        If Dir(FileName) = "" Then
            DisplayErrMessage(ShowMsgMode, " Custom Info File not found !! ", sFile_SYS, ErrLineNo, 48, " Error ")
            LC_Toggle = False
            Combo.SelectedIndex = -1
            LC_Toggle = True
            CheckFile3 = 1
            Exit Function
        Else
            If FileName = "" Then
                CheckFile3 = 2
                Exit Function
            End If
        End If

        ' The expected size depends on the current family, device and part. The same value is used
        ' for the CheckFile8 test and for the load.
        CustomFileSize = Public2.CustomFileSize(NowSelectWhichFamily, NowSelectWhichDevice, NowSelectWhichPartNo2)

        ' A result of 1 rejects the file: the selection is cleared under SF_Toggle and 3 is
        ' returned, without touching the history, the wizard's values or the text boxes.
        If CheckFile8(FileName, "Customer Information", CustomFileSize) = 1 Then
            SF_Toggle = False
            Combo.SelectedIndex = -1
            SF_Toggle = True
            CheckFile3 = 3
            Exit Function
        Else

            ' With history, the name is looked up in BufferA, moved by ReorderArray, and the combo
            ' is rebuilt from the list. The index ReorderArray returns is the one selected.
            If UpdateCombo = True Then
                SearchResult = SearchStringArray(BufferA, IndexA, FileName)
                SearchResult = ReorderArray(SearchResult, BufferA, IndexA, FileName)
                UpdateFileHistoryInComboBox(Combo, BufferA, IndexA)
                LC_Toggle = False
                Combo.SelectedIndex = SearchResult
                LC_Toggle = True
            Else
                ' Without history, the combo shows only the bare file name and item 0 is selected.
                ' This branch lowers SF_Toggle rather than LC_Toggle.
                UpdateFileHistoryInComboBoxB(Combo, Path.GetFileName(FileName))
                SF_Toggle = False
                Combo.SelectedIndex = 0
                SF_Toggle = True
            End If

            ' The load must come before the display call, which reads the wizard's model, version
            ' and checksum values. CheckFile3 returns 0 whatever the load returns.
            CustomInfoResult = NowLoadFileCustomSubProcedure(FileName, CustomFileSize)

            Call UpdateCustomInfoDisplayA(Text2, Text3, Text4)

            CheckFile3 = 0 'OK
        End If
        Exit Function


err_routine:
        ' FileErrors result 0 retries the failing statement, 1 resumes at the next statement, and
        ' 2 leaves with the return value assigned so far, 0 if none.
        ii = FileErrors()

        Select Case ii

            Case 0
                Resume
            Case 1
                Resume Next
            Case 2
                Exit Function
            Case Else
                ' For any other result, the error number is copied into FileLen and the error
                ' cleared. The function then ends with the value assigned so far.
                FileLen = Err.Number
                Call Err.Clear()
        End Select


    End Function

    ''' <summary>
    ''' Reads the file into a buffer sized by CalBufferSize(FileSize, 2) with FillNotUsedByte as the
    ''' first argument, then sums it into the caller's CheckSum. It returns 1, with CheckSum
    ''' untouched, when the byte at index sFileSize is not zero.
    ''' </summary>
    Public Function CheckFile4(ByVal FileName As String, ByVal Message1 As String, ByVal FileSize As Integer, ByVal FillNotUsedByte As Integer, ByRef CheckSum As Long) As Integer

        Dim Buffer() As Byte
        Dim sFileSize As Integer

        Buffer = ReadBinaryToBuffer(FillNotUsedByte, CalBufferSize(FileSize, 2), FileName, Message1)

        sFileSize = CalBufferSize(FileSize, 2)

        If Buffer(sFileSize) <> 0 Then '這邊是檢查是否檔案太小  有客製化的委託上面會有填0用
            CheckFile4 = 1
            Exit Function
        End If

        ' CalculateCheckSum receives the caller's CheckSum by reference, the buffer, start 0 and
        ' length sFileSize.
        CalculateCheckSum(CheckSum, Buffer, 0, sFileSize)

        CheckFile4 = 0
    End Function
    ''' <summary>
    ''' Reads model and version from bytes 58 to 61 of the buffer rather than from its start. An
    ''' empty name or a failed buffer check sets both to &amp;HFFFF and returns 1.
    ''' </summary>
    Public Function CheckFile5(ByVal FileName As String, ByVal Message1 As String, ByVal FileSize As Integer, ByVal k As Integer) As Integer
        Dim Buffer() As Byte
        Dim sFileSize As Integer


        If FileName = "" Then
            NowCustModel = &HFFFF
            NowCustVersion = &HFFFF
            CheckFile5 = 1
        Else

            Buffer = ReadBinaryToBuffer(k, CalBufferSize(FileSize, 2), FileName, Message1)

            sFileSize = CalBufferSize(FileSize, 2)

            If Buffer(sFileSize) <> 0 Then '這邊是檢查是否檔案太小  有客製化的委託上面會有填0用
                NowCustModel = &HFFFF
                NowCustVersion = &HFFFF
                CheckFile5 = 1
                Exit Function
            Else
                ' Both values are big-endian: Buffer(58) = &H12 and Buffer(59) = &H34 give &H1200
                ' + &H34 = &H1234. The version comes from bytes 60 and 61 the same way.
                NowCustModel = Buffer(58) * &H100 + Buffer(59)
                NowCustVersion = Buffer(60) * &H100 + Buffer(61)

                CheckFile5 = 0
            End If
        End If

    End Function
    ''' <summary>
    ''' Same buffer check as CheckFile4, but which bytes feed CheckSum depends on the selected
    ''' family and device.
    ''' </summary>
    Public Function CheckFile6(ByVal FileName As String, ByVal Message1 As String,
                               ByVal FileSize As Integer, ByVal FillNotUsedByte As Integer,
                               ByRef CheckSum As Long) As Integer

        Dim Buffer() As Byte
        Dim sFileSize As Integer
        Dim NowSelectWhichFamily As String
        Dim NowSelectWhichDevice As String

        NowSelectWhichFamily = Launch_Wizard.NowSelectWhichFamily
        NowSelectWhichDevice = Launch_Wizard.NowSelectWhichDevice

        Buffer = ReadBinaryToBuffer(FillNotUsedByte, CalBufferSize(FileSize, 2), FileName, Message1)

        sFileSize = CalBufferSize(FileSize, 2)

        If Buffer(sFileSize) <> 0 Then '這邊是檢查是否檔案太小  有客製化的委託上面會有填0用
            CheckFile6 = 1
            Exit Function
        End If

        ' DC6288 and DC6388 sum the whole buffer length, as do DC6688 devices not listed below.
        If NowSelectWhichFamily = "DC6288" Then
            CalculateCheckSum(CheckSum, Buffer, 0, sFileSize)
        ElseIf NowSelectWhichFamily = "DC6388" Then
            CalculateCheckSum(CheckSum, Buffer, 0, sFileSize)
        ElseIf NowSelectWhichFamily = "DC6688" Then
            If NowSelectWhichDevice = "DC6688FSB" Then
                ' DC6688FSB leaves the last two bytes of the range out of the sum.
                CalculateCheckSum(CheckSum, Buffer, 0, sFileSize - 2)
            ElseIf NowSelectWhichDevice = "DC6688F2SEN" Or NowSelectWhichDevice = "DC6688F2T" Or NowSelectWhichDevice = "DC6688F05S" Or NowSelectWhichDevice = "DC6688F2SCN" Then

            Else
                CalculateCheckSum(CheckSum, Buffer, 0, sFileSize)

            End If
        ElseIf NowSelectWhichFamily = "DC6088" Then
        End If

        ' A 0 here only says the buffer check passed. For DC6088, for families not listed, and for
        ' the four DC6688 devices above, CheckSum was not touched.
        CheckFile6 = 0
    End Function
    ''' <summary>
    ''' The buffer check uses the given FileSize, but the sum always covers CalBufferSize(32, 2)
    ''' bytes and goes into NowCheckSum(1), whatever FileSize was.
    ''' </summary>
    Public Function CheckFile7(ByVal FileName As String, ByVal Message1 As String, ByVal FileSize As Integer, ByVal k As Integer) As Integer
        Dim Buffer() As Byte
        Dim sFileSize As Integer

        Buffer = ReadBinaryToBuffer(k, CalBufferSize(FileSize, 2), FileName, Message1)

        sFileSize = CalBufferSize(FileSize, 2)

        If Buffer(sFileSize) <> 0 Then '這邊是檢查是否檔案太小  有客製化的委託上面會有填0用
            CheckFile7 = 1
            Exit Function

        Else
            CalculateCheckSum(NowCheckSum(1), Buffer, 0, CalBufferSize(32, 2))

            CheckFile7 = 0
        End If

    End Function
    ''' <summary>
    ''' Reads the customer file named by the user and fills the wizard's model, version, stored
    ''' checksum and, for listed devices, trimming and OTP bytes. It returns 1 when the byte at
    ''' index sFileSize is not zero, otherwise 0.
    ''' </summary>
    Public Function NowLoadFileCustomSubProcedure(ByVal FileName1 As String, ByVal sFileSize As Integer) As Byte

        Dim Buffer() As Byte
        Dim k As Integer
        Dim FileExt As String
        Dim NowSelectWhichFamily As String
        Dim NowSelectWhichDevice As String
        Dim NowSelectWhichPartNo2 As String


        NowSelectWhichFamily = Launch_Wizard.NowSelectWhichFamily
        NowSelectWhichDevice = Launch_Wizard.NowSelectWhichDevice
        NowSelectWhichPartNo2 = Launch_Wizard.NowSelectWhichPartNo2


        FileExt = Path.GetExtension(FileName1)
        ' The extension test ignores case, so .BIN or .Tmp also select k = 2, and any other
        ' extension or none selects 1. k goes to ReadBinaryToBuffer in the position where
        ' CheckFile4 passes its fill byte.
        If FileExt.ToLower = ".bin" Or FileExt.ToLower = ".tmp" Then
            k = 2
        Else
            k = 1
        End If

        ' Unlike the CheckFile functions, sFileSize is passed to ReadBinaryToBuffer and used in
        ' the index test as given, without CalBufferSize.
        Buffer = ReadBinaryToBuffer(k, sFileSize, FileName1, "Customer Information")

        If Buffer(sFileSize) <> 0 Then
            NowLoadFileCustomSubProcedure = 1
            Exit Function
        Else
            ' Bytes 0 to 5 hold three big-endian 16-bit values: model, version and the checksum
            ' stored in the file. That last one goes to NowChecksum_FromCustomFile, not to
            ' NowCheckSum.
            NowCustModel = Buffer(0) * &H100 + Buffer(1) 'FE 9000
            NowCustVersion = Buffer(2) * &H100 + Buffer(3)
            Launch_Wizard.NowChecksum_FromCustomFile = Buffer(4) * &H100 + Buffer(5) 'checksum (add 00 00)

            ' Trimming bytes 6 and 7 are copied only for the devices and parts named below; for
            ' all others NowTriming keeps its previous contents.
            If NowSelectWhichFamily = "DC6288" Then
                If NowSelectWhichDevice = "DC6288FT" Or NowSelectWhichDevice = "DC6288FO" Then
                    Launch_Wizard.NowTriming(0) = Buffer(6)
                    Launch_Wizard.NowTriming(1) = Buffer(7)
                End If
            ElseIf NowSelectWhichFamily = "DC6688" Then
                If NowSelectWhichDevice = "DC6688BT" Then
                    If NowSelectWhichPartNo2 = "DC6688BT96UZ" Or NowSelectWhichPartNo2 = "DC6688BT32UL" Then
                        Launch_Wizard.NowTriming(0) = Buffer(6)
                        Launch_Wizard.NowTriming(1) = Buffer(7)
                    End If
                ElseIf NowSelectWhichDevice = "DC6688F2T" Then
                    ' DC6688F2T takes trimming bytes 6 and 7 and then seven OTP control bytes from
                    ' offsets 8 to 14 into NowOTP_Ctrl(0) to NowOTP_Ctrl(6).
                    Launch_Wizard.NowTriming(0) = Buffer(6)
                    Launch_Wizard.NowTriming(1) = Buffer(7)

                    ' twice write enable
                    Launch_Wizard.NowOTP_Ctrl(0) = Buffer(8)
                    Launch_Wizard.NowOTP_Ctrl(1) = Buffer(9)
                    Launch_Wizard.NowOTP_Ctrl(2) = Buffer(10)
                    Launch_Wizard.NowOTP_Ctrl(3) = Buffer(11)
                    Launch_Wizard.NowOTP_Ctrl(4) = Buffer(12)
                    Launch_Wizard.NowOTP_Ctrl(5) = Buffer(13)
                    Launch_Wizard.NowOTP_Ctrl(6) = Buffer(14)
                ElseIf NowSelectWhichDevice = "DC6688FST" Then
                    Launch_Wizard.NowTriming(0) = Buffer(6)
                    Launch_Wizard.NowTriming(1) = Buffer(7)
                ElseIf NowSelectWhichDevice = "DC6688FLT" Then

                    ' Only nine DC6688FLT parts get trimming bytes. DC6688FL96TE/TET,
                    ' DC6688FL64TE/TET and DC6688FL48T/TT, which UpdateCustomInfoDisplay6 also
                    ' handles, are not among them.
                    If NowSelectWhichPartNo2 = "DC6688FL96TH4" Or NowSelectWhichPartNo2 = "DC6688FL32TH6(ES_B6)" Or NowSelectWhichPartNo2 = "DC6688FL96TT/TH" Or NowSelectWhichPartNo2 = "DC6688FL64TT/TH" Or NowSelectWhichPartNo2 = "DC6688FL32TH" Or NowSelectWhichPartNo2 = "DC6688FL32TT" Or NowSelectWhichPartNo2 = "DC6688FL32TC" Or NowSelectWhichPartNo2 = "DC6688FL16TT" Or NowSelectWhichPartNo2 = "DC6688FL16TK/TV" Then
                        Launch_Wizard.NowTriming(0) = Buffer(6)
                        Launch_Wizard.NowTriming(1) = Buffer(7)
                    End If
                End If
            End If
        End If


        ' Reaching here returns 0 whether or not any trimming or OTP branch matched the selection.
        Return 0

    End Function

End Module
