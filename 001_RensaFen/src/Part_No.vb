''' <summary>
''' Builds the part-number choices for whichever family and device the wizard holds, and derives
''' follow-on values from that choice. All state lives in RensaFen.Launch_Wizard fields: family,
''' device, part number, flash size text, the two file names and the NowCheckSum array.
''' InitialPartNo seeds a default part number, PartNo_FormLoad routes to a per-device filler that
''' fills a ComboBox and sets its selection from that part number, PartNo_SettingSave writes the
''' user's pick back, and PartNo_Confirm2 copies it out. InitialChecksum and SelectPartNextStep
''' branch on the same exact strings, so a new part number must be spelled identically everywhere to
''' reach its branches.
''' </summary>
Module Part_No
    Public Const PN_Label2_Caption2 As String = "*Package type not shown"

    ''' <summary>
    ''' Every PartNo_ filler follows this shape: clear the list, add fixed part-number strings in
    ''' display order, then set SelectedIndex from SearchListIndex given the combo and the wizard's
    ''' current part number. Clearing first keeps entries from an earlier device out of the list.
    ''' ComboBox accepts only -1 up to Items.Count - 1 for SelectedIndex and raises
    ''' ArgumentOutOfRangeException otherwise, so that range must hold for whatever SearchListIndex
    ''' returns.
    ''' </summary>
    Public Sub PartNo_6288FT(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6288FT32")
        Combo.Items.Add("DC6288FT16")
        Combo.Items.Add("DC6288FT8")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' InitialPartNo's default for this device, DC6688BT32UL, is the second item here and not the
    ''' first.
    ''' </summary>
    Public Sub PartNo_6688BTT(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688BT96UZ")
        Combo.Items.Add("DC6688BT32UL")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6288Fo(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6288FO32(TC_12)")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F2SP(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SPN/K")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F2ST(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2STR/TK")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F2SE(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SENP")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' For the develop and labuser accounts the two 96 entries come first and shift every later
    ''' item down by two. InitialPartNo's default DC6388FD32A4 therefore sits at index 1 for other
    ''' accounts and at index 3 for these two, so only the text of an entry is stable, never its
    ''' position.
    ''' </summary>
    Public Sub PartNo_6388FD(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        If frm_login.Account = "develop" Or frm_login.Account = "labuser" Then
            Combo.Items.Add("DC6388FD96D4(TC_10)")
            Combo.Items.Add("DC6388FD96A4(TC_10)")
        End If
        Combo.Items.Add("DC6388FD32D4")
        Combo.Items.Add("DC6388FD32A4")
        Combo.Items.Add("DC6388FD16D4")
        Combo.Items.Add("DC6388FD16T4/A4")
        Combo.Items.Add("DC6388FD8T4/A4")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688FST(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F30ST/STT/STE")
        Combo.Items.Add("DC6688F16ETK/TV")
        Combo.Items.Add("DC6688F16ST/STT")
        Combo.Items.Add("DC6688F4STY")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688FL96P(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL96P(TC_A4)")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F2SER(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SER/ERD")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' For accounts other than develop and labuser nothing is added, Items.Count is 0, and -1 is
    ''' the only index the combo accepts. InitialPartNo's default DC6388FL32A appears in the list
    ''' only for those two accounts.
    ''' </summary>
    Public Sub PartNo_6388FL32(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        If frm_login.Account = "develop" Or frm_login.Account = "labuser" Then Combo.Items.Add("DC6388FL32A")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' InitialPartNo's default DC6388F30A matches the single entry added below, which exists only
    ''' for the two listed accounts.
    ''' </summary>
    Public Sub PartNo_6388F30(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        ' Like its siblings, this method restores SelectedIndex. For accounts other than
        ' "develop" and "labuser" the list stays empty.
        If frm_login.Account = "develop" Or frm_login.Account = "labuser" Then Combo.Items.Add("DC6388F30A")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F2T(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2TX")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' InitialPartNo's default for this device is DC6688F30SE/SET/SEE, the second item, not
    ''' DC6688F62SE/SER/SEE.
    ''' </summary>
    Public Sub PartNo_6688FSE(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F62SE/SER/SEE")
        Combo.Items.Add("DC6688F30SE/SET/SEE")
        Combo.Items.Add("DC6688F16SEEE")
        Combo.Items.Add("DC6688F16SE/SET")
        Combo.Items.Add("DC6688F8SE/SET")
        Combo.Items.Add("DC6688F4SE/SET")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' InitialChecksum sorts these eleven entries by their capacity digits: the 96 and 64 entries
    ''' are checked against a size limit, the 32 entries against 31, and the two 16 entries are
    ''' computed with no limit.
    ''' </summary>
    Public Sub PartNo_6688FL96T(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL96TE/TET")
        Combo.Items.Add("DC6688FL64TE/TET")
        Combo.Items.Add("DC6688FL96TH4")
        Combo.Items.Add("DC6688FL96TT/TH")
        Combo.Items.Add("DC6688FL64TT/TH")
        Combo.Items.Add("DC6688FL32TH6(ES_B6)")
        Combo.Items.Add("DC6688FL32TT")
        Combo.Items.Add("DC6688FL32TH")
        Combo.Items.Add("DC6688FL32TC")
        Combo.Items.Add("DC6688FL16TK/TV")
        Combo.Items.Add("DC6688FL16TT")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688FL96E(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL96E/ET")
        Combo.Items.Add("DC6688FL64E/ET/EE/EET")
        Combo.Items.Add("DC6688FL32E/ET")
        Combo.Items.Add("DC6688FL16E/ET")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F4SE(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F4SET/F4SEET")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F2SC(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SCN/F2SCNP")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' InitialPartNo's default for this device is the second item, DC6688F24SB/SBT.
    ''' </summary>
    Public Sub PartNo_6688FSB(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F30SB/SBT/SBE")
        Combo.Items.Add("DC6688F24SB/SBT")
        Combo.Items.Add("DC6688F16SB/SBT")
        Combo.Items.Add("DC6688F8SB/SBT")
        Combo.Items.Add("DC6688F4SB/SBT")
        Combo.Items.Add("DC6688F2SB/SBT")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F62SX(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F62SX/SXR/SXE")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688FLB(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL32B")
        Combo.Items.Add("DC6688FL16B/FL16BT")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688FL64X(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL64X/XE")
        Combo.Items.Add("DC6688FL48X")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    ''' <summary>
    ''' The size in brackets, including the space before it, is part of the item text;
    ''' InitialPartNo's default DC6088F5 (32KB) has to match it character for character.
    ''' </summary>
    Public Sub PartNo_6088F5(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6088F5 (32KB)")
        Combo.Items.Add("DC6088F5 (16KB)")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub
    Public Sub PartNo_6688F05S(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F05S/SN/SP")
        Combo.SelectedIndex = SearchListIndex(Combo, RensaFen.Launch_Wizard.NowSelectWhichPartNo2)
    End Sub


    ''' <summary>
    ''' Routes on family first and device second, so a device string is only found under its own
    ''' family. Device keys and filler names differ, for example DC6688BT goes to PartNo_6688BTT,
    ''' DC6688FLT to PartNo_6688FL96T and DC6688FSX to PartNo_6688F62SX. If neither family nor
    ''' device matches, no filler runs and the combo is not cleared, so it keeps whatever items and
    ''' selection it had. The selection a filler makes depends on NowSelectWhichPartNo2 already
    ''' holding a value, such as the one InitialPartNo sets.
    ''' </summary>
    Public Sub PartNo_FormLoad(ByRef Combo As ComboBox)
        Dim MyFamily As String = RensaFen.Launch_Wizard.NowSelectWhichFamily
        Dim MyDevice As String = RensaFen.Launch_Wizard.NowSelectWhichDevice

        If MyFamily = "DC6288" Then
            If MyDevice = "DC6288FT" Then
                PartNo_6288FT(Combo)

            ElseIf MyDevice = "DC6288FO" Then
                PartNo_6288Fo(Combo)

            End If
        ElseIf MyFamily = "DC6388" Then
            If MyDevice = "DC6388F30" Then
                PartNo_6388F30(Combo)

            ElseIf MyDevice = "DC6388FL32" Then
                PartNo_6388FL32(Combo)

            ElseIf MyDevice = "DC6388FD" Then
                PartNo_6388FD(Combo)

            End If
        ElseIf MyFamily = "DC6688" Then
            If MyDevice = "DC6688BT" Then
                PartNo_6688BTT(Combo)

            ElseIf MyDevice = "DC6688F2SPN" Then
                PartNo_6688F2SP(Combo)

            ElseIf MyDevice = "DC6688F2STR" Then
                PartNo_6688F2ST(Combo)

            ElseIf MyDevice = "DC6688F2SEN" Then
                PartNo_6688F2SE(Combo)

            ElseIf MyDevice = "DC6688FST" Then
                PartNo_6688FST(Combo)

            ElseIf MyDevice = "DC6688FLP" Then
                PartNo_6688FL96P(Combo)

            ElseIf MyDevice = "DC6688F2SER" Then
                PartNo_6688F2SER(Combo)

            ElseIf MyDevice = "DC6688F2T" Then
                PartNo_6688F2T(Combo)

            ElseIf MyDevice = "DC6688FSE" Then
                PartNo_6688FSE(Combo)

            ElseIf MyDevice = "DC6688FLT" Then
                PartNo_6688FL96T(Combo)

            ElseIf MyDevice = "DC6688FLE" Then
                PartNo_6688FL96E(Combo)

            ElseIf MyDevice = "DC6688F4SE" Then
                PartNo_6688F4SE(Combo)

            ElseIf MyDevice = "DC6688F2SCN" Then
                PartNo_6688F2SC(Combo)

            ElseIf MyDevice = "DC6688FSB" Then
                PartNo_6688FSB(Combo)

            ElseIf MyDevice = "DC6688FSX" Then
                PartNo_6688F62SX(Combo)

            ElseIf MyDevice = "DC6688FLX" Then
                PartNo_6688FL64X(Combo)

            ElseIf MyDevice = "DC6688FLB" Then
                PartNo_6688FLB(Combo)

            ElseIf MyDevice = "DC6688F05S" Then
                PartNo_6688F05S(Combo)

            End If
        ElseIf MyFamily = "DC6088" Then
            If MyDevice = "DC6088F5" Then
                PartNo_6088F5(Combo)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Copies the wizard's part number into the given profile as is; nothing here checks that it is
    ''' one of the listed items, and Nothing is copied through unchanged.
    ''' </summary>
    Public Sub PartNo_Confirm2(ByRef Profile As ProjectProfile)
        Profile.eSelectWhichPartNo2 = RensaFen.Launch_Wizard.NowSelectWhichPartNo2
    End Sub
    ''' <summary>
    ''' Same copy as the overload above, but into SelectWhichPartNo2, an unqualified name that is
    ''' not declared in this module.
    ''' </summary>
    Public Sub PartNo_Confirm2()
        SelectWhichPartNo2 = RensaFen.Launch_Wizard.NowSelectWhichPartNo2
    End Sub

    ''' <summary>
    ''' SelectedItem is an Object. With no selection, which is the case for an empty list such as
    ''' DC6388F30 for other accounts, it is Nothing, and Nothing replaces the stored part number.
    ''' Later equality tests in InitialChecksum and SelectPartNextStep then match no part-specific
    ''' branch.
    ''' </summary>
    Public Sub PartNo_SettingSave(ByRef Combo As ComboBox)
        RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = Combo.SelectedItem
    End Sub

    ''' <summary>
    ''' Sets one default part number for each known device, using the same family and device routing
    ''' as PartNo_FormLoad. An unknown family or device leaves NowSelectWhichPartNo2 holding its
    ''' previous value. Each default string equals an entry in the matching filler, but it is not
    ''' always the first entry, so it has to be edited along with that filler.
    ''' </summary>
    Public Sub InitialPartNo()
        Dim MyFamily As String = RensaFen.Launch_Wizard.NowSelectWhichFamily
        Dim MyDevice As String = RensaFen.Launch_Wizard.NowSelectWhichDevice

        If MyFamily = "DC6288" Then
            If MyDevice = "DC6288FT" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6288FT32"

            ElseIf MyDevice = "DC6288FO" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6288FO32(TC_12)"

            End If
        ElseIf MyFamily = "DC6388" Then
            ' This default is at index 1 or index 3 in PartNo_6388FD, depending on the account,
            ' because of the two account-only entries.
            If MyDevice = "DC6388FD" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6388FD32A4"

            ElseIf MyDevice = "DC6388F30" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6388F30A"

            ElseIf MyDevice = "DC6388FL32" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6388FL32A"

            End If
        ElseIf MyFamily = "DC6688" Then
            If MyDevice = "DC6688BT" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688BT32UL"

            ElseIf MyDevice = "DC6688F2SPN" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F2SPN/K"

            ElseIf MyDevice = "DC6688F2STR" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F2STR/TK"

            ElseIf MyDevice = "DC6688F2SEN" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F2SENP"

            ElseIf MyDevice = "DC6688FST" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F30ST/STT/STE"

            ElseIf MyDevice = "DC6688FLP" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688FL96P(TC_A4)"

            ElseIf MyDevice = "DC6688F2SER" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F2SER/ERD"

            ElseIf MyDevice = "DC6688F2T" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F2TX"

            ElseIf MyDevice = "DC6688FSE" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F30SE/SET/SEE"

            ElseIf MyDevice = "DC6688FLT" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688FL96TE/TET"

            ElseIf MyDevice = "DC6688FLE" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688FL96E/ET"

            ElseIf MyDevice = "DC6688F4SE" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F4SET/F4SEET"

            ElseIf MyDevice = "DC6688FLX" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688FL64X/XE"

            ElseIf MyDevice = "DC6688FSX" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F62SX/SXR/SXE"

            ElseIf MyDevice = "DC6688FSB" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F24SB/SBT"

            ElseIf MyDevice = "DC6688F2SCN" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F2SCN/F2SCNP"

            ElseIf MyDevice = "DC6688FLB" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688FL32B"

            ElseIf MyDevice = "DC6688F05S" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6688F05S/SN/SP"

            End If
        ElseIf MyFamily = "DC6088" Then
            If MyDevice = "DC6088F5" Then
                RensaFen.Launch_Wizard.NowSelectWhichPartNo2 = "DC6088F5 (32KB)"

            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills two NowCheckSum slots on their own terms: slot 1 becomes zero when no program file is
    ''' named, and slot 3 is derived from family, device, part number and flash size only when no
    ''' data file is named. When a file name is present its slot is left as it was. Many branches
    ''' carry no Else, so an unmatched part number also leaves slot 3 unchanged.
    ''' </summary>
    Public Sub InitialChecksum()
        Dim MyFamily As String = RensaFen.Launch_Wizard.NowSelectWhichFamily
        Dim MyDevice As String = RensaFen.Launch_Wizard.NowSelectWhichDevice
        Dim MyPartNo2 As String = RensaFen.Launch_Wizard.NowSelectWhichPartNo2
        Dim MyFlashSizeStr As String = RensaFen.Launch_Wizard.NowSelectFlashSize

        ' Only an empty string takes this branch; for any non-empty name, slot 1 keeps whatever
        ' value it already had.
        If RensaFen.Launch_Wizard.NowSelectedFileNameProgram = "" Then
            RensaFen.Launch_Wizard.NowCheckSum(1) = &H0
        End If

        ' Slot 3 is computed only in this case; once a data file name is set, this method never
        ' writes slot 3.
        If RensaFen.Launch_Wizard.NowSelectedFileNameData = "" Then

            If MyFamily = "DC6288" Then
                If MyDevice = "DC6288FT" Then
                    If MyPartNo2 = "DC6288FT32" Then
                        ' The formula is CInt((N - S * 2) * &HFF) * 512, where N is the branch
                        ' constant and S is the parsed size; multiplication binds before
                        ' subtraction, so this is N - 2S. For example, S = 30 gives 62 - 60 = 2,
                        ' then 2 * 255 = 510, then 510 * 512 = 261120. S = 30.5 gives 1 * 255 *
                        ' 512 = 130560. The guard at N / 2 sends S = 31 or more to zero, so the
                        ' result never goes negative. CInt rounds to the nearest integer, with
                        ' ties to even. Single.Parse uses the current culture and throws on text
                        ' that is not numeric.
                        If Single.Parse(MyFlashSizeStr) < 31 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((62 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If
                    ElseIf MyPartNo2 = "DC6288FT16" Then
                        ' This case has no size guard. S up to 16 gives zero or more, while S = 17
                        ' gives (32 - 34) * 255 * 512 = -261120. The FT8 line below behaves the
                        ' same way above 8.
                        RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((32 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                    ElseIf MyPartNo2 = "DC6288FT8" Then
                        RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((16 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                    End If

                ElseIf MyDevice = "DC6288FO" Then
                    If MyPartNo2 = "DC6288FO32(TC_12)" Then
                        ' This uses the same N = 62, limit 31 rule as DC6288FT32 above.
                        If Single.Parse(MyFlashSizeStr) < 31 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((62 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    End If

                End If
            ElseIf MyFamily = "DC6388" Then
                If MyDevice = "DC6388F30" Then
                    ' A fixed value. The flash size text is never parsed on this path, so text
                    ' that is not numeric cannot throw here.
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &H3FC0

                ElseIf MyDevice = "DC6388FL32" Then
                    If MyPartNo2 = "DC6388FL32A" Then
                        ' The limit of 31.5 is again half of N = 63. For example, S = 31 gives 63
                        ' - 62 = 1, so the result is 255 * 512 = 130560.
                        If Single.Parse(MyFlashSizeStr) < 31.5 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((63 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If
                    End If

                ElseIf MyDevice = "DC6388FD" Then
                    ' Select Case compares whole strings, so each Case must list the exact filler
                    ' text. The 96 pair is only offered to the develop and labuser accounts, but
                    ' it is handled for any account.
                    Select Case MyPartNo2
                        Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                            If Single.Parse(MyFlashSizeStr) < 95 Then
                                RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((190 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                            Else
                                RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                            End If
                        Case "DC6388FD32A4", "DC6388FD32D4"
                            If Single.Parse(MyFlashSizeStr) < 31 Then
                                RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((62 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                            Else
                                RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                            End If
                        Case "DC6388FD16T4/A4", "DC6388FD16D4"
                            ' Neither the 16 nor the 8 case has a size guard, so a size above 8 or
                            ' 16 gives a negative value, as in the DC6288FT16 example.
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((32 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Case "DC6388FD8T4/A4"
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((16 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                    End Select

                End If
            ElseIf MyFamily = "DC6688" Then

                ' DC6688BT has two parts with different constants: the 96 part uses N = 190 with
                ' limit 95, and the 32 part uses N = 62 with limit 31.
                If MyDevice = "DC6688BT" Then
                    If MyPartNo2 = "DC6688BT96UZ" Then
                        If Single.Parse(MyFlashSizeStr) < 95 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((190 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    ElseIf MyPartNo2 = "DC6688BT32UL" Then
                        If Single.Parse(MyFlashSizeStr) < 31 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((62 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    End If
                ElseIf MyDevice = "DC6688F2SPN" Then
                    ' The fixed values in this family skip parsing the flash size, just like
                    ' DC6388F30.
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &HFF0

                ElseIf MyDevice = "DC6688F2STR" Then
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &HFF0

                ElseIf MyDevice = "DC6688FST" Then
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &H3FC0


                ElseIf MyDevice = "DC6688FLP" Then
                    ' Only these three exact part strings are handled; any other part number under
                    ' this device leaves slot 3 unchanged.
                    If MyPartNo2 = "DC6688FL96P(TC_A4)" Then
                        If Single.Parse(MyFlashSizeStr) < 95 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((190 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    ElseIf MyPartNo2 = "DC6688FL64P" Then
                        If Single.Parse(MyFlashSizeStr) < 63.5 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((127 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    ElseIf MyPartNo2 = "DC6688FL48P" Then
                        ' There is no guard: S = 48 gives 0, and any larger S gives a negative
                        ' value.
                        RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((96 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512

                    End If

                ElseIf MyDevice = "DC6688F2SER" Then
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &HFF0

                ElseIf MyDevice = "DC6688FSE" Then
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &H3FC0

                ElseIf MyDevice = "DC6688FLT" Then
                    ' Parts are grouped by capacity: N = 190, 127, 96, 62 and 32, and the first,
                    ' second and fourth groups have limits at N / 2.
                    Select Case MyPartNo2
                        Case "DC6688FL96TE/TET", "DC6688FL96TH4", "DC6688FL96TT/TH"
                            If Single.Parse(MyFlashSizeStr) < 95 Then
                                RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((190 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                            Else
                                RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                            End If
                        Case "DC6688FL64TT/TH", "DC6688FL64TE/TET"
                            If Single.Parse(MyFlashSizeStr) < 63.5 Then
                                RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((127 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                            Else
                                RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                            End If
                        Case "DC6688FL48T/TT"
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((96 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512

                        Case "DC6688FL32TH6(ES_B6)", "DC6688FL32TT", "DC6688FL32TH", "DC6688FL32TC"
                            If Single.Parse(MyFlashSizeStr) < 31 Then
                                RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((62 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                            Else
                                RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                            End If
                        Case "DC6688FL16TT", "DC6688FL16TK/TV"
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((32 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512

                    End Select

                ElseIf MyDevice = "DC6688FLE" Then
                    If MyPartNo2 = "DC6688FL96E/ET" Then
                        If Single.Parse(MyFlashSizeStr) < 95 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((190 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    ElseIf MyPartNo2 = "DC6688FL64E/ET/EE/EET" Then
                        If Single.Parse(MyFlashSizeStr) < 63.5 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((127 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    ElseIf MyPartNo2 = "DC6688FL48E/ET" Then
                        RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((96 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512

                    ElseIf MyPartNo2 = "DC6688FL32E/ET" Then
                        ' This uses N = 63 with limit 31.5 rather than the 62 and 31 pair used for
                        ' the other 32 parts in DC6688FLT.
                        If Single.Parse(MyFlashSizeStr) < 31.5 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((63 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If

                    ElseIf MyPartNo2 = "DC6688FL16E/ET" Then
                        ' A fixed value whatever the flash size, and the size text is not parsed.
                        RensaFen.Launch_Wizard.NowCheckSum(3) = &HFF000

                    End If

                ElseIf MyDevice = "DC6688FLX" Then
                    If MyPartNo2 = "DC6688FL64X/XE" Then
                        If Single.Parse(MyFlashSizeStr) < 63.5 Then
                            RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((127 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512
                        Else
                            RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                        End If
                    ElseIf MyPartNo2 = "DC6688FL48X" Then
                        RensaFen.Launch_Wizard.NowCheckSum(3) = CInt((96 - (Single.Parse(MyFlashSizeStr)) * 2) * &HFF) * 512

                    End If

                ElseIf MyDevice = "DC6688FSX" Then
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &H3FC0


                ElseIf MyDevice = "DC6688FSB" Then
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &H3DC2


                ElseIf MyDevice = "DC6688FLB" Then
                    ' The constant is chosen by part; any other part string leaves slot 3
                    ' unchanged.
                    If MyPartNo2 = "DC6688FL16B/FL16BT" Then
                        RensaFen.Launch_Wizard.NowCheckSum(3) = &HFF000
                    ElseIf MyPartNo2 = "DC6688FL32B" Then
                        RensaFen.Launch_Wizard.NowCheckSum(3) = &H1FE000
                    End If
                Else
                    ' Any DC6688 device not listed above, for example DC6688F2SEN, DC6688F2T,
                    ' DC6688F4SE, DC6688F2SCN or DC6688F05S, gets zero. The other families have no
                    ' such Else, and DC6088 has no branch at all, so for them an unmatched device
                    ' keeps the old value.
                    RensaFen.Launch_Wizard.NowCheckSum(3) = &H0
                End If


            End If
        End If
    End Sub


    ''' <summary>
    ''' Calls InitialOtherSteps3 for a chosen set of devices and parts, and does nothing for the
    ''' rest. Checked case by case, each device or part routed to that call is one for which
    ''' InitialChecksum never parses the flash size: it either writes a fixed value, writes zero
    ''' through the DC6688 Else, or has no branch at all, as with DC6088F5. The devices left out,
    ''' such as DC6388FD and DC6688FLT, take the size-based formula.
    ''' </summary>
    Public Sub SelectPartNextStep()
        Dim MyFamily As String = RensaFen.Launch_Wizard.NowSelectWhichFamily
        Dim MyDevice As String = RensaFen.Launch_Wizard.NowSelectWhichDevice
        Dim MyPartNo2 As String = RensaFen.Launch_Wizard.NowSelectWhichPartNo2


        ' This empty branch is deliberate routing: no DC6288 device leads to the call.
        If MyFamily = "DC6288" Then
        ElseIf MyFamily = "DC6388" Then
            If MyDevice = "DC6388F30" Then
                InitialOtherSteps3()
            End If
        ElseIf MyFamily = "DC6688" Then
            ' These are the 13 DC6688 devices that always trigger the call, whatever their part
            ' number. Or evaluates every comparison, which has no effect here because each one is
            ' a plain string test.
            If MyDevice = "DC6688F2SPN" Or
               MyDevice = "DC6688F2STR" Or
               MyDevice = "DC6688F2SEN" Or
               MyDevice = "DC6688FST" Or
               MyDevice = "DC6688F2SER" Or
               MyDevice = "DC6688F2T" Or
               MyDevice = "DC6688FSE" Or
               MyDevice = "DC6688F4SE" Or
               MyDevice = "DC6688FSB" Or
               MyDevice = "DC6688F2SCN" Or
               MyDevice = "DC6688F05S" Or
               MyDevice = "DC6688FLB" Or
               MyDevice = "DC6688FSX" Then
                InitialOtherSteps3()

            ElseIf MyDevice = "DC6688FLE" Then
                ' Within DC6688FLE only this part triggers the call, the same part whose slot 3 is
                ' fixed at &HFF000. The DC6688BT, FLP, FLX and FLT branch that follows is an
                ' explicit no-op.
                If MyPartNo2 = "DC6688FL16E/ET" Then
                    InitialOtherSteps3()
                End If
            ElseIf MyDevice = "DC6688BT" Or
                   MyDevice = "DC6688FLP" Or
                   MyDevice = "DC6688FLX" Or
                   MyDevice = "DC6688FLT" Then
            End If
        ElseIf MyFamily = "DC6088" Then
            ' DC6088F5 is the only DC6088 device routed here.
            If MyDevice = "DC6088F5" Then
                InitialOtherSteps3()
            End If
        End If
    End Sub
End Module
